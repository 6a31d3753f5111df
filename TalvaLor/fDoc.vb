Imports TalvaLor.modMain
Imports System.IO


Imports System.Runtime.InteropServices
Imports ADODB
''' <summary>
''' Child window that lists a table's schema. Its title may carry a "dbo." prefix and a " Schema"
''' suffix.
''' </summary>
Public Class fDoc


    Private Sub fDoc_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' DB window

        Me.Top = fParent.DBView.Top
        Me.Left = fParent.DBView.Left + fParent.DBView.Width
        fParent.PrintToolStripMenuItem.Enabled = True

    End Sub

    Private Sub fDoc_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move

        fParent.fParent_Resize(sender, e)

    End Sub

    Private Sub fDoc_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        LastTile = -1

    End Sub

    Private Sub fDoc_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing


        Dim sEntry As String = Me.Text ' the entry we are closing
        Dim cn As New ADODB.Connection
        Dim rs As New ADODB.Recordset

        If "DBO." = Strings.Left(UCase(sEntry), 4) Then
            sEntry = Strings.Right(sEntry, Len(sEntry) - 4)
        End If
        ' Example: "dbo.Orders Schema" becomes "Orders".
        If Strings.Right(UCase(sEntry), 7) = " SCHEMA" Then
            sEntry = Strings.Left(sEntry, Len(sEntry) - 7)
        End If

        If System.IO.File.Exists("C:\Temp\MELSAVIA ODBC Data.accdb") Then  ' if the file exists then something went wrong and needs to be deleted

            Try

                cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                                     "Data Source=C:\Temp\MELSAVIA ODBC Data.accdb;"
                cn.Open()
                Try

                    ' A table that opens and has at least one row is kept. An empty or missing
                    ' table falls through to the schema scan below.
                    rs.Open("SELECT * FROM [" & Replace(sEntry, "]", "]]") & "]", cn, CursorTypeEnum.adOpenDynamic) ' see if this is one that worked, no prefix

                    If rs.EOF = False Then
                        rs.Close()
                        cn.Close()
                        Exit Sub
                    End If
                    rs.Close()

                Catch ' an exception means it isn't in the tables with no prefix

                End Try

                ' Field 2 is TABLE_NAME. The first case-insensitive match is dropped whatever the
                ' keep option says.
                rs = cn.OpenSchema(ADODB.SchemaEnum.adSchemaTables)
                Do Until rs.EOF = True
                    If UCase(sEntry) = UCase(rs.Fields(2).Value) Then ' this one made it, with the prefix
                        cn.Execute("DROP TABLE [" & Replace(sEntry, "]", "]]") & "] ") ' drop it
                        Application.DoEvents()
                        rs.Close()
                        cn.Close()
                        Exit Sub
                    End If
                    rs.MoveNext()
                Loop
                rs.Close()
                cn.Close()
            Catch
                ' Errors are swallowed so closing never fails.
                If cn.State = ObjectStateEnum.adStateOpen Then
                    cn.Close()
                End If

            End Try
        End If

    End Sub

    Private Sub fDoc_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed


        Dispose()
        Application.DoEvents()
        ' Lets the parent re-arrange the windows that remain.
        fParent.tileTimer.Enabled = True


    End Sub

    'this will be invoked form the parent to restore the windows if needed after the window 
    'has been restored or sized larger
    Private Sub fDoc_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' -1, which is set on resize, or any unknown value tiles horizontally.
        Select Case LastTile
            Case 1
                fParent.TileHorizontallyToolStripMenuItem_Click(sender, e)
            Case 2
                fParent.TileVerticallyToolStripMenuItem_Click(sender, e)
            Case 3
                fParent.CascadeToolStripMenuItem_Click(sender, e)
            Case Else
                fParent.TileHorizontallyToolStripMenuItem_Click(sender, e)
        End Select

    End Sub


End Class
