' Collects Azure SQL Database connection details, keeps them per user in the Visual Basic settings
' store, and on Connect fills the parent window's tree with the database's user table names. Load
' restores the saved values, and FormClosing writes them back. The password is saved protected by
' the Windows data protection API under the current user. Connect reuses or creates cnSQLAzure and
' sets dbType and dbPath, which live outside this class, before opening the connection.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text

Public Class fSQLAzure

    Private Sub connectBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles connectBtn.Click

        Dim sSQL As String = "SELECT * FROM [" & txtDatabase.Text & "]"
        dbPath = "\" & txtDatabase.Text & "."
        Try
            dbType = DBTypeEnum.SQLAzure
            fParent.paStatusLabel.Text = "Left Click on a table name to see its contents - Right Click on a table name to see its structure"
            Application.DoEvents()

            Dim oNd As TreeNode
            fParent.DBView.Nodes("ndDB").Nodes.Clear()
            fParent.DBView.Width = 100

            ' dbPath is built as "\name." so these two steps strip it back to the bare name:
            ' "\Sales." loses its trailing dot to give "\Sales", then everything after the last
            ' backslash gives "Sales".
            Dim sDBName As String = Strings.Left(dbPath, InStrRev(dbPath, ".") - 1)
            sDBName = Strings.Right(sDBName, Len(sDBName) - InStrRev(sDBName, "\"))
            fParent.DBView.Nodes("ndDB").Text = sDBName
            ' Widens the tree to the name's character count plus 140, so "Sales" gives 145, which
            ' beats the preset 100.
            If (Len(fParent.DBView.Nodes("ndDB").Text) + 140) > fParent.DBView.Width Then
                fParent.DBView.Width = Len(fParent.DBView.Nodes("ndDB").Text) + 140
            End If

            ' The connection is closed first because SqlConnection rejects a ConnectionString
            ' change while it is open.
            If Not (cnSQLAzure Is Nothing) Then
                If cnSQLAzure.State = ConnectionState.Open Then
                    cnSQLAzure.Close()
                End If
            Else
                cnSQLAzure = New SqlConnection()
            End If

            Dim csb As New SqlConnectionStringBuilder()
            csb.DataSource = "tcp:" & server.Text & ".database.windows.net"
            csb.InitialCatalog = txtDatabase.Text
            ' Sends the login in user@server form, e.g. "admin@myserver".
            csb.UserID = userid.Text & "@" & server.Text
            csb.Password = password.Text
            csb.IntegratedSecurity = False
            csb.Encrypt = True
            cnSQLAzure.ConnectionString = csb.ConnectionString
            cnSQLAzure.Open()

            ' Type 'U' limits sys.objects to user tables, and column 0 of each row is the table
            ' name used for each node.
            Dim command As SqlCommand = New SqlCommand("Select * From sys.objects Where type = 'U'  order by name", cnSQLAzure)
            Dim ds As DataSet = New DataSet()
            Dim da As SqlDataAdapter = New SqlDataAdapter(command)
            da.Fill(ds)
            If ds.Tables(0).Rows.Count > 0 Then
                For iCount As Integer = 0 To ds.Tables(0).Rows.Count - 1
                    oNd = New TreeNode
                    oNd.Text = ds.Tables(0).Rows(iCount)(0).ToString()
                    fParent.DBView.Nodes("ndDB").Nodes.Add(oNd)
                Next
                fParent.DBView.Nodes("ndDB").Expand()
                fParent.DBView.Visible = True
                fParent.TreeScrollBar()
            Else
                msgBox.Box("No tables found for database '" & fParent.DBView.Nodes("ndDB").Text & "'", "Empty Database", msgBox.BtnOK, msgBox.IdInformation)
            End If
        Catch ex As Exception
            MessageBox.Show("Failed to populate table list: " & ex.Message)
        End Try
        Me.Hide()
    End Sub

    Private Sub fSQLAzure_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim sHash As String = ""

        For Each ChildForm As Form In fParent.MdiChildren
            ChildForm.Close()
        Next

        ' A non-numeric stored port falls back to 1433.
        txtPort.Text = GetSetting("MELSAVIA DB Utility", "SQL Azure", "Port", "1433")
        If Not IsNumeric(txtPort.Text) Then
            txtPort.Text = "1433"
        End If

        server.Text = GetSetting("MELSAVIA DB Utility", "SQL Azure", "Server", "db")
        userid.Text = GetSetting("MELSAVIA DB Utility", "SQL Azure", "User Id", "sa")
        sHash = GetSetting("MELSAVIA DB Utility", "SQL Azure", "Password", "")

        password.Text = ""
        ' UnprotectPassword yields Nothing for text that is not Base64 or cannot be decrypted,
        ' which sends control to the reversed-text reader.
        Dim sPassword As String = If(Len(sHash) > 0, UnprotectPassword(sHash), Nothing)
        If sPassword IsNot Nothing Then
            password.Text = sPassword
        Else
            ' Each pass moves the last character to the end of the box, so a stored "cba" comes
            ' out as "abc".
            Do While Len(sHash) > 0 ' read a password stored in the older reversed form
                password.Text = password.Text & Strings.Right(sHash, 1)
                sHash = Strings.Left(sHash, Len(sHash) - 1)
            Loop
        End If

        txtDatabase.Text = GetSetting("MELSAVIA DB Utility", "SQL Azure", "Database", "")

        fParent.paStatusLabel.Text = "Enter relevant data and click Connect"
        connectBtn.Visible = True

        ' Places the form 100 pixels down and right of the parent's corner.
        Me.Top = fParent.Top + 100
        Me.Left = fParent.Left + 100
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        fParent.paStatusLabel.Text = "Use the FILE menu to open your database"
        Application.DoEvents()

        Me.Close()
        MyBase.Dispose()
    End Sub

    Private Sub fSQLAzure_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' save desktop settings and empty form

        Dim sHash As String = ""
        SaveSetting("MELSAVIA DB Utility", "SQL Azure", "Server", server.Text & "")
        SaveSetting("MELSAVIA DB Utility", "SQL Azure", "Port", txtPort.Text & "")
        SaveSetting("MELSAVIA DB Utility", "SQL Azure", "User Id", userid.Text & "")

        If Len(password.Text) > 0 Then ' protect the password with the user's data protection key
            ' Only the same Windows user can decrypt this value. An empty password stays "" so
            ' Load skips decoding.
            sHash = Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(password.Text), Nothing, DataProtectionScope.CurrentUser))
        End If
        ' Clears the box so the plain password does not remain on the hidden form.
        password.Text = ""
        SaveSetting("MELSAVIA DB Utility", "SQL Azure", "Password", sHash & "")

        SaveSetting("MELSAVIA DB Utility", "SQL Azure", "Database", txtDatabase.Text & "")

        Me.Hide()
    End Sub

    ''' <summary>
    ''' Swallows only bad-format and decryption errors, such as data protected for another user, and
    ''' turns them into Nothing.
    ''' </summary>
    Private Shared Function UnprotectPassword(ByVal sStored As String) As String
        Try
            Return Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(sStored), Nothing, DataProtectionScope.CurrentUser))
        Catch ex As FormatException
            Return Nothing
        Catch ex As CryptographicException
            Return Nothing
        End Try
    End Function
End Class
