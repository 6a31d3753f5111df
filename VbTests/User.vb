''' <summary>
''' Plays the user at the screen: each modal window that the program opens (message box, input box,
''' dialog) is handed, in turn, to the next of the given steps.
''' </summary>
Friend Class User
    Implements IDisposable

    Private WithEvents tmr As New Timer With {.Interval = 150}
    Private ReadOnly steps As Queue(Of Action(Of Form))
    Private ReadOnly handled As New HashSet(Of Form)
    Public Shared ReadOnly Messages As New List(Of String)

    Public Sub New(ParamArray steps() As Action(Of Form))
        Me.steps = New Queue(Of Action(Of Form))(steps)
        Messages.Clear()
        tmr.Start()
    End Sub

    Private Sub tmr_Tick(sender As Object, e As EventArgs) Handles tmr.Tick
        handled.RemoveWhere(Function(f) Not f.Visible)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.Visible AndAlso f.Modal AndAlso Not handled.Contains(f) AndAlso steps.Count > 0 Then
                handled.Add(f)
                ' Posted, so that a window the step opens runs its own loop outside this tick.
                Dim stepNow As Action(Of Form) = steps.Dequeue()
                f.BeginInvoke(Sub() stepNow(f))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the box's message, then clicks the button whose label starts with the text.
    ''' </summary>
    Public Shared Function Click(label As String) As Action(Of Form)
        Return Sub(f)
                   Dim box As Control = f.Controls.Find("txtBox", True).FirstOrDefault()
                   Messages.Add(If(box Is Nothing, f.Text, box.Text))
                   ButtonOf(f, label).PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' Types the answer into an input box and presses OK.
    ''' </summary>
    Public Shared Function Type(answer As String) As Action(Of Form)
        Return Sub(f)
                   Messages.Add(f.Text)
                   AllOf(Of TextBox)(f).First().Text = answer
                   ButtonOf(f, "OK").PerformClick()
               End Sub
    End Function

    Public Shared Function ButtonOf(f As Form, label As String) As Button
        Return AllOf(Of Button)(f).First(Function(b) b.Visible AndAlso b.Text.Replace("&", "").StartsWith(label))
    End Function

    Public Shared Function AllOf(Of T As Control)(parent As Control) As IEnumerable(Of T)
        Dim found As New List(Of T)
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then found.Add(DirectCast(c, T))
            found.AddRange(AllOf(Of T)(c))
        Next
        Return found
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        tmr.Dispose()
    End Sub
End Class

