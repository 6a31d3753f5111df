''' <summary>
''' Logon to an ODBC source: a DSN, or "(None)" with a driver and a server, then the user, password
''' and database. OK opens gdbCurrentDB; Cancel, or an open that fails, leaves it Nothing.
''' </summary>
Public Class frmODBCLogon
    Inherits Form

    ''' <summary>
    ''' Its Text is either "(None)" or a DSN name, and cmdOK_Click picks the form of the connect
    ''' string from it.
    ''' </summary>
    Friend WithEvents cboDSN As New ComboBox
    Friend WithEvents txtDriver As New TextBox
    Friend WithEvents txtServer As New TextBox
    Friend WithEvents txtUID As New TextBox
    Friend WithEvents txtPWD As New TextBox With {.PasswordChar = "*"c}
    Friend WithEvents txtDatabase As New TextBox
    Friend WithEvents cmdOK As New Button With {.Text = "&OK"}
    Friend WithEvents cmdCancel As New Button With {.Text = "&Cancel"}

    Public Sub New()
        Dim layout As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(8)}
        Dim labels() As String = {"DSN:", "Driver:", "Server:", "UID:", "Password:", "Database:"}
        Dim fields() As Control = {cboDSN, txtDriver, txtServer, txtUID, txtPWD, txtDatabase}
        ' The labels and fields arrays are paired by index, six rows 0 to 5, so both must keep the
        ' same length and order; the buttons take row 6.
        For i As Integer = 0 To 5
            layout.Controls.Add(New Label With {.Text = labels(i), .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, i)
            fields(i).Width = 220
            layout.Controls.Add(fields(i), 1, i)
        Next
        layout.Controls.Add(cmdOK, 0, 6)
        layout.Controls.Add(cmdCancel, 1, 6)
        Controls.Add(layout)
        Text = "ODBC Logon"
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(340, 250)
    End Sub

    Private Sub frmODBCLogon_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadRegistrySettings()
        cboDSN.Items.Add("(None)")
        ' "(None)" is always the first item; the saved DSN is added only when it is neither empty
        ' nor "(None)", so the list holds no duplicate.
        If Len(gsODBCDatasource) > 0 And gsODBCDatasource <> "(None)" Then cboDSN.Items.Add(gsODBCDatasource)
        cboDSN.Text = If(Len(gsODBCDatasource) > 0, gsODBCDatasource, "(None)")
        txtDriver.Text = gsODBCDriver
        txtServer.Text = gsODBCServer
        txtUID.Text = gsODBCUserName
        txtPWD.Text = gsODBCPassword
        txtDatabase.Text = gsODBCDatabase
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim sConnect As String = "ODBC;"
        gsODBCDatasource = cboDSN.Text
        ' DSN "Sales" with user "u", password "p" and database "d" gives
        ' "ODBC;DSN=Sales;UID=u;PWD=p;DATABASE=d;"; with "(None)" the DSN part is replaced by the
        ' Driver and Server pair.
        If cboDSN.Text = "(None)" Then
            sConnect &= "Driver=" & txtDriver.Text & ";Server=" & txtServer.Text & ";"
        Else
            sConnect &= "DSN=" & cboDSN.Text & ";"
        End If
        sConnect &= "UID=" & txtUID.Text & ";PWD=" & txtPWD.Text & ";DATABASE=" & txtDatabase.Text & ";"
        GetODBCConnectParts(sConnect)
        Try
            gwsMainWS = DAODBEngine_definst.Workspaces(0)
            gdbCurrentDB = gwsMainWS.OpenDatabase("", 0, 0, sConnect)
            ' Settings are saved only after OpenDatabase succeeds, so a failed logon does not
            ' overwrite them.
            SaveRegistrySettings()
        Catch ex As Exception
            gdbCurrentDB = Nothing
            msgBox.Box(ex.Message, "ODBC Logon", msgBox.BtnOK, msgBox.IdExclamation)
        End Try
        ' The form closes after success and failure alike; callers tell them apart by whether
        ' gdbCurrentDB is Nothing.
        Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        gdbCurrentDB = Nothing
        Close()
    End Sub
End Class
