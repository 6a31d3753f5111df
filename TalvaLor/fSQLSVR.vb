' Signs in to SQL Server, lists its databases and opens the chosen one as the shared connection
' behind the parent window's table tree. The connect button tries four sign-in routes in turn
' through nested Try blocks, and each one falls back to the next on any exception. Whichever route
' succeeds fills the drop-down. Picking a database opens cnSQLSvr from a connection string built
' from the same boxes, sets dbPath and dbType, and lists the base tables in fParent's tree.
' Server, port, user and a DPAPI-encrypted password are read from the user's settings on load and
' written back on closing.
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports System.Security.Cryptography
Partial Public Class fSQLSVR

    Public Sub New()
        InitializeComponent()
        ' The handler has no Handles clause, so it is wired here once InitializeComponent has
        ' created the combo box; without this line, picking a database would do nothing.
        AddHandler databaseList.SelectedIndexChanged, AddressOf databaseList_SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Tries four routes in order: Windows sign-in, a SQL login on a Server object, a SQL login
    ''' through a ServerConnection on the local machine, and a SQL login through a ServerConnection
    ''' to the server as typed. The first route that can read the server's details and databases
    ''' hides the connect button and leaves the drop-down filled. One message, carrying the last
    ''' exception's text, is shown only when all four fail.
    ''' </summary>
    Private Sub connectBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles connectBtn.Click

        'Source https://www.connectionstrings.com/
        'Declarations
        Dim errorstep As Integer
        Dim errmessage As String = ""
        fParent.paStatusLabel.Text = "Connecting to SQL Server using Windows Authentication - Please wait"
        ' DoEvents lets the status text repaint before the blocking connection attempt starts.
        Application.DoEvents()


        'Connecting using Windows Authentication
        Try
            ' errorstep records which route was running, and the final catch turns it into the
            ' list of routes that failed.
            errorstep = 1 'we are going to check the error trap for windows authentication first
            If sessionDebug = True Then
                msgBox.Box("Connecting to a remote instance of SQL Server using Windows Authentication", "SQL Server", msgBox.BtnOK, msgBox.IdInformation)
            End If

            'Windows Authentication with the ServerInstance default property is a remote connection, remote server name / ServerInstance; Integrated Security=SSPI
            Dim smoServer As New Microsoft.SqlServer.Management.Smo.Server(ServerAndPort())

            Console.Write("SQL Server version ")
            ' SMO connects on first use, so reading Information here is where a failed Windows
            ' sign-in throws and passes control to the SQL login route.
            Console.WriteLine(smoServer.Information.Version)

            'the next line of code loads the database names into the combobox 
            databaseList.Items.Clear()
            For Each db As Database In smoServer.Databases
                databaseList.Items.Add(db.Name)
            Next
            ' Hiding the button stops a second connect; only the form's Load handler makes it
            ' visible again.
            connectBtn.Visible = False
            fParent.paStatusLabel.Text = "Select a database from the drop-down list"
            Application.DoEvents()
            If sessionDebug = True Then
                msgBox.Box("Connected to a remote instance of SQL Server using Windows Authentication", "SQL Server", msgBox.BtnOK, msgBox.IdInformation)
            End If

        Catch ex As Exception

            'SQL Server Authentication
            Try
                errorstep = 2 'Connecting using Windows Authentication failed - moving to the next error trap for SQL Server Authentication
                If sessionDebug = True Then
                    msgBox.Box("Connecting to an instance of SQL Server using SQL Server Authentication", "SQL Server", msgBox.BtnOK, msgBox.IdInformation)
                End If
                fParent.paStatusLabel.Text = "Connecting to an instance of SQL Server using SQL Server Authentication - Please wait"
                Application.DoEvents()
                ' Server has to be declared to become objects
                Dim smoServer As New Microsoft.SqlServer.Management.Smo.Server(ServerAndPort())
                ' LoginSecure False switches the context from Windows sign-in to the user id and
                ' password boxes, and it has to be set before Information is read below, which is
                ' when the connection opens.
                smoServer.ConnectionContext.LoginSecure = False
                smoServer.ConnectionContext.Login = userid.Text
                smoServer.ConnectionContext.Password = password.Text
                Console.WriteLine("Edition: " + smoServer.Information.Edition.ToString())
                Console.WriteLine("Version: " + smoServer.Information.Version.ToString())
                Console.WriteLine("Urn: " + smoServer.Information.Urn.ToString())
                Console.WriteLine("Parent: " + smoServer.Information.Parent.ToString())

                'the next line of code loads the database names into the combobox
                databaseList.Items.Clear()
                For Each db As Database In smoServer.Databases
                    databaseList.Items.Add(db.Name)
                Next
                connectBtn.Visible = False
                fParent.paStatusLabel.Text = "Select a database from the drop-down list"
                Application.DoEvents()
                If sessionDebug = True Then
                    msgBox.Box("Connected to an instance of SQL Server using SQL Server Authentication", "SQL Server", msgBox.BtnOK, msgBox.IdInformation)
                End If
            Catch ex2 As Exception
                'Connecting using SQL Server Authentication failed
                fParent.paStatusLabel.Text = "Connecting to a named instance of SQL Server with SQL Server Authentication using ServerConnection - Please wait"
                Application.DoEvents()
                Try
                    errorstep = 3 'Connecting using SQL Server Authentication failed - moving to the next error trap for ServerConnection
                    If sessionDebug = True Then
                        msgBox.Box("Connecting to a named instance of SQL Server with SQL Server Authentication using ServerConnection", "SQL Server", msgBox.BtnOK, msgBox.IdInformation)
                    End If

                    'Using a ServerConnection object
                    Dim srvConnection As New ServerConnection
                    ' The local-machine prefix turns the server box into an instance name on this
                    ' computer; for example, server SQLEXPRESS gives .\SQLEXPRESS, and with port
                    ' 1500 it gives .\SQLEXPRESS,1500.
                    srvConnection.ServerInstance = ".\" & ServerAndPort()
                    srvConnection.LoginSecure = False
                    srvConnection.Login = userid.Text
                    srvConnection.Password = password.Text
                    Dim smoServer As New Microsoft.SqlServer.Management.Smo.Server(srvConnection)
                    Console.WriteLine(smoServer.Information.Version)

                    'the next line of code loads the database names into the combobox
                    databaseList.Items.Clear()
                    For Each db As Database In smoServer.Databases
                        databaseList.Items.Add(db.Name)
                    Next
                    connectBtn.Visible = False
                    fParent.paStatusLabel.Text = "Select a database from the drop-down list"
                    Application.DoEvents()
                    If sessionDebug = True Then
                        msgBox.Box("Connected to a named instance of SQL Server with SQL Server Authentication using ServerConnection", "SQL Server", msgBox.BtnOK, msgBox.IdInformation)
                    End If
                Catch ex3 As Exception
                    'Connecting using a ServerConnection for a named instance failed

                    fParent.paStatusLabel.Text = "Connecting to a remote connection of SQL Server - Please wait"
                    Application.DoEvents()
                    Try
                        errorstep = 4
                        If sessionDebug = True Then
                            msgBox.Box("Connecting using a remote connection, remote server name / ServerInstance", "SQL Server", msgBox.BtnOK, msgBox.IdInformation)
                        End If


                        'Using a remote connection, remote server name / ServerInstance
                        Dim srvConnection As New ServerConnection(ServerAndPort())

                        ' This is the same SQL login as the third route, but the server string is
                        ' used as given, so a remote host, or host,port, is reached.
                        srvConnection.LoginSecure = False
                        srvConnection.Login = userid.Text
                        srvConnection.Password = password.Text
                        Dim smoServer As New Microsoft.SqlServer.Management.Smo.Server(srvConnection)
                        Console.WriteLine(smoServer.Information.Version)

                        'the next line of code loads the database names into the combobox
                        databaseList.Items.Clear()
                        For Each db As Database In smoServer.Databases
                            databaseList.Items.Add(db.Name)
                        Next
                        connectBtn.Visible = False
                        fParent.paStatusLabel.Text = "Select a database from the drop-down list"
                        Application.DoEvents()
                        If sessionDebug = True Then
                            msgBox.Box("Connected using a remote connection, remote server name / ServerInstance", "SQL Server", msgBox.BtnOK, msgBox.IdInformation)
                        End If

                    Catch ex4 As Exception
                        'Connecting using a remote connection, remote server name / ServerInstance failed after all attempts encountered errors

                        'Presentation of error trap messages
                        Select Case errorstep
                            ' Each case lists every route up to and including the one errorstep
                            ' names.
                            Case 1
                                errmessage = "Windows Authentication failed"
                            Case 2
                                errmessage = "Windows Authentication failed" & vbCrLf & "SQL Server Authentication failed"
                            Case 3
                                errmessage = "Windows Authentication failed" & vbCrLf & "SQL Server Authentication failed" & vbCrLf & "ServerConnection failed"
                            Case 4
                                errmessage = "Windows Authentication failed" & vbCrLf & "SQL Server Authentication failed" & vbCrLf & "ServerConnection failed" & vbCrLf & "Remote connection, remote server name / ServerInstance failed"
                        End Select
                        ' ex4 is the last route's exception, so its text is what the user sees
                        ' below the list of failed routes.
                        msgBox.Box(errmessage & vbCrLf & vbCrLf & ex4.Message, "Bad Connection", msgBox.BtnOK, msgBox.IdExclamation)
                        ' The connect button stays visible, so the user can change the boxes and
                        ' try again.
                        fParent.paStatusLabel.Text = "Retry your connection to SQL Server"
                    End Try


                End Try

            End Try
        End Try


    End Sub
    Private Sub fSQLSVR_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Load
        Dim xPSWD As String = ""

        ' Closes every child window of the parent before the dialog fills its boxes.
        For Each ChildForm As Form In fParent.MdiChildren
            ChildForm.Close()
        Next


        'retreiving saved settings for SQL Server
        server.Text = GetSetting("MELSAVIA DB Utility", "SQL Server", "Server", "localhost")
        ' GetSetting reads the current user's saved values, falling back to localhost, port 1433
        ' and user sa when nothing was saved.
        txtPort.Text = GetSetting("MELSAVIA DB Utility", "SQL Server", "Port", "1433")
        userid.Text = GetSetting("MELSAVIA DB Utility", "SQL Server", "User Id", "sa")

        ' The saved password is Base64 text of DPAPI data bound to the current Windows user; the
        ' fallback applies when no password entry exists.
        xPSWD = GetSetting("MELSAVIA DB Utility", "SQL Server", "Password", "PASSWORD")
        password.Text = ""
        If Len(xPSWD) > 0 Then
            Try
                ' Decryption works only for the same Windows user. On success xPSWD is cleared so
                ' the loop below is skipped, while a value that isn't Base64 or can't be decrypted
                ' leaves xPSWD as it was.
                password.Text = System.Text.Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(xPSWD), Nothing, DataProtectionScope.CurrentUser))
                xPSWD = ""
            Catch ex As FormatException
                password.Text = ""
            Catch ex As CryptographicException
                password.Text = ""
            End Try
        End If
        ' While xPSWD still holds text, its characters are appended from last to first, so the box
        ' gets the stored string reversed (abc becomes cba). An empty stored value skips both
        ' steps and leaves the box blank.
        Do While Len(xPSWD) > 0
            password.Text &= Strings.Right(xPSWD, 1)
            xPSWD = Strings.Left(xPSWD, Len(xPSWD) - 1)
        Loop
        fParent.paStatusLabel.Text = "Select a database from the drop-down list"
        connectBtn.Visible = True
        ' Offsets the dialog 100 pixels down and right of the parent's top-left corner.
        Top = fParent.Top + 100
        Left = fParent.Left + 100

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        fParent.paStatusLabel.Text = "Use the FILE menu to open your database"
        Application.DoEvents()
        ' Close raises FormClosing, which saves the settings, before Dispose releases the form.
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Runs on every close and saves the four boxes to the current user's settings. An empty
    ''' password is saved as an empty string, so the next load leaves the box blank.
    ''' </summary>
    Private Sub fSQLSVR_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim encryptPSWD As String = ""
        'saving SQL Server settings for the next time
        SaveSetting("MELSAVIA DB Utility", "SQL Server", "Server", server.Text & "")
        SaveSetting("MELSAVIA DB Utility", "SQL Server", "Port", txtPort.Text & "")
        SaveSetting("MELSAVIA DB Utility", "SQL Server", "User Id", userid.Text & "")
        If Len(password.Text) > 0 Then
            ' Protect binds the bytes to this Windows user, and clearing the box afterwards means
            ' the plain text no longer sits on the form.
            encryptPSWD = Convert.ToBase64String(ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(password.Text), Nothing, DataProtectionScope.CurrentUser))
            password.Text = ""
        End If
        SaveSetting("MELSAVIA DB Utility", "SQL Server", "Password", encryptPSWD & "")

        Me.Hide()

    End Sub

    ''' <summary>
    ''' Opens the chosen database on the dialog's server with its sign-in and fills the tree with its
    ''' tables.
    ''' </summary>
    Private Sub databaseList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' This is always a SQL login with the user id and password boxes, whichever route filled
        ' the list, and the server string comes from ServerAndPort.
        Dim csb As New SqlClient.SqlConnectionStringBuilder With {.DataSource = ServerAndPort(), .InitialCatalog = databaseList.Text,
                                                                 .UserID = userid.Text, .Password = password.Text}
        Try
            ' cnSQLSvr is shared beyond this form, so an earlier open connection is closed before
            ' it is replaced.
            If Not (cnSQLSvr Is Nothing) Then
                If cnSQLSvr.State = ConnectionState.Open Then cnSQLSvr.Close()
            End If
            cnSQLSvr = New SqlClient.SqlConnection(csb.ConnectionString)
            cnSQLSvr.Open()
            ' For example, database Sales gives \Sales. as dbPath.
            dbPath = "\" & databaseList.Text & "."
            dbType = DBTypeEnum.SQLServer
            fParent.DBView.Nodes("ndDB").Nodes.Clear()
            fParent.DBView.Width = 100
            fParent.DBView.Nodes("ndDB").Text = databaseList.Text
            ' Width is reset to 100 and then set to the name's length plus 140, which always
            ' exceeds 100; for example, Sales gives 145.
            If Len(fParent.DBView.Nodes("ndDB").Text) + 140 > fParent.DBView.Width Then fParent.DBView.Width = Len(fParent.DBView.Nodes("ndDB").Text) + 140
            ' The restriction array is catalog, schema, table name and type. Only the type is set,
            ' so views are left out and every base table of the open database becomes a child
            ' node.
            For Each oRow As DataRow In cnSQLSvr.GetSchema("Tables", New String() {Nothing, Nothing, Nothing, "BASE TABLE"}).Rows
                fParent.DBView.Nodes("ndDB").Nodes.Add(oRow("TABLE_NAME").ToString())
            Next
            fParent.DBView.Nodes("ndDB").Expand()
            fParent.DBView.Visible = True
            fParent.TreeScrollBar()
            fParent.paStatusLabel.Text = "Left Click on a table name to see its contents - Right Click on a table name to see its structure"
            ' The dialog hides only on success; on failure the message is shown and it stays up so
            ' another database can be picked.
            Me.Hide()
        Catch ex As Exception
            msgBox.Box(ex.Message, "Bad Connection", msgBox.BtnOK, msgBox.IdExclamation)
        End Try
    End Sub

    ''' <summary>
    ''' The server box with the port box, as "server,port". No port, or the default 1433, leaves the
    ''' name as it is, so that a named instance is still found by its name.
    ''' </summary>
    Private Function ServerAndPort() As String
        ' For example, server db01 with port 1500 gives db01,1500, while port 1433 or a blank port
        ' gives db01.
        If txtPort.Text = "" Or txtPort.Text = "1433" Then Return server.Text
        Return server.Text & "," & txtPort.Text
    End Function
End Class
