' Collects MySQL connection settings, connects, and fills the parent form's tree view with the
' tables of the chosen database. On load it restores saved settings, closes the parent's other
' child windows and decrypts the stored password. Connecting with no database named logs in
' through information_schema and fills the database list; connecting with a name, or choosing one,
' goes straight to the table listing and hides the form. It sets the shared cnMySQL, cn, dbPath
' and dbType values used elsewhere. On closing, the settings are saved and the password is stored
' encrypted for the current Windows user.
Imports MySql.Data.MySqlClient
Imports System.Security.Cryptography
Partial Public Class fMySQL
    Dim data As DataTable
    Dim da As MySqlDataAdapter
    Dim cb As MySqlCommandBuilder

    ''' <summary>
    ''' _db's Connection result is checked before cnMySQL is opened, so a login failure is reported
    ''' with _db.ErrorMessage and no connection is opened.
    ''' </summary>
    Dim _db As New mySQLdatabase
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub connectBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles connectBtn.Click
        ' The button stays hidden while connecting to block a second click, and each failure path
        ' makes it visible again.
        connectBtn.Visible = False
        Dim dbName As String
        fParent.paStatusLabel.Text = ""
        ' DoEvents lets the cleared status label repaint before the blocking connection attempt.
        System.Windows.Forms.Application.DoEvents()
        ' An empty entry falls back to information_schema so a login can succeed before any
        ' database name is known.
        If (databaseList.Text Is Nothing) OrElse (databaseList.Text = "") Then
            dbName = "information_schema"
        Else
            dbName = databaseList.Text
        End If
        Try
            With _db
                .ServerName = server.Text
                .DatabaseName = dbName
                .UserID = userid.Text
                .Password = password.Text
                'Connect to the server using the parameters set above
                If Not .Connection() Then   'If the connection failed
                    fParent.paStatusLabel.Text = ""
                    System.Windows.Forms.Application.DoEvents()
                    MessageBox.Show("Error connecting to the server '" & server.Text & "'" & vbCrLf & vbCrLf & _db.ErrorMessage)
                    Me.connectBtn.Visible = True
                    Exit Sub
                End If
            End With
            ' Convert Zero DateTime=True makes the connector return DateTime.MinValue for zero
            ' dates instead of throwing when they are read.
            Dim connStr As String = _
              String.Format("Persist Security Info=False; Convert Zero DateTime=True; server={0}; port={1}; user id={2}; password={3}; database={4}; pooling=false", server.Text, txtPort.Text, userid.Text, password.Text, dbName)
            cnMySQL = New MySqlConnection(connStr)
            cnMySQL.Open()
            If dbName <> "information_schema" Then
                ' Calls the selection handler directly so a typed or restored database name loads
                ' its tables without a list selection.
                databaseList_SelectedIndexChanged(sender, e)
            Else
                GetDatabases()
                label5.Text = "Databases"
                fParent.paStatusLabel.Text = "Select a database from the drop list"
                System.Windows.Forms.Application.DoEvents()
            End If
        Catch myerror As Exception
            fParent.paStatusLabel.Text = ""
            System.Windows.Forms.Application.DoEvents()
            MessageBox.Show("Error connecting to the server '" & server.Text & "'" & vbCrLf & vbCrLf & myerror.Message)
            Me.connectBtn.Visible = True
        End Try
    End Sub

    Private Sub GetDatabases()
        'this procedure will populate the databaselist combo box with the names of the databases on the specified server
        Dim reader As MySqlDataReader = Nothing
        Dim command As New MySqlCommand("SHOW DATABASES", cnMySQL)

        Try
            ' If ExecuteReader throws, the Clear below is skipped and the old list entries stay.
            reader = command.ExecuteReader
            databaseList.Items.Clear()
            While reader.Read
                databaseList.Items.Add(reader.GetString(0))
            End While
        Catch myerror As MySqlException
            MessageBox.Show("Failed to populate database list: " & myerror.Message)
        Finally
            ' The reader must be closed because a MySQL connection cannot run another command
            ' while a reader is open on it.
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
    End Sub

    Private Sub databaseList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles databaseList.SelectedIndexChanged
        Dim reader As MySql.Data.MySqlClient.MySqlDataReader = Nothing
        Dim DBNameTemp As String
        Dim tNode As TreeNode
        Dim command As MySql.Data.MySqlClient.MySqlCommand

        Try
            'Set current database name
            DBNameTemp = databaseList.SelectedItem.ToString
            'Change to the selected database
            cnMySQL.ChangeDatabase(databaseList.SelectedItem.ToString)
        Catch ex As Exception
            ' SelectedItem is Nothing when the name was typed or restored rather than picked, so
            ' ToString throws and the typed text is tried instead.
            DBNameTemp = databaseList.Text
            ' Appending an empty string makes a Nothing text count as length zero.
            If Len(DBNameTemp & "") = 0 Then
                MessageBox.Show("No database was selected" & vbCrLf & ex.Message)
                Exit Sub
            Else
                Try
                    cnMySQL.ChangeDatabase(DBNameTemp)
                Catch myerror As MySqlException
                    MessageBox.Show("Failed to open database '" & DBNameTemp & "': " & myerror.Message)
                    Exit Sub
                End Try
            End If

        End Try
        ' For database shop, dbPath becomes \shop.
        dbPath = "\" & DBNameTemp & "."
        command = New MySqlCommand("SHOW TABLES", cnMySQL)
        Try
            ' The OleDb connection is closed and reopened on the new database; any failure here is
            ' ignored and the table listing still runs.
            If Not cn Is Nothing Then
                If cn.State = ConnectionState.Open Then cn.Close()
            Else
                cn = New OleDb.OleDbConnection
            End If
            OpenMySQL(cn, DBNameTemp, userid.Text, password.Text)
        Catch
        End Try

        Try
            dbType = DBTypeEnum.MySQL
            fParent.paStatusLabel.Text = "Left Click on a table name to see its contents - Right Click on a table name to see its structure"
            System.Windows.Forms.Application.DoEvents()
            reader = command.ExecuteReader
            fParent.DBView.Nodes.Item("ndDB").Nodes.Clear()
            fParent.DBView.Width = 100
            Dim strTemp As String
            ' Worked example: \shop. is cut before its last dot to \shop, then everything up to
            ' the last backslash is dropped, leaving shop as the root node text.
            strTemp = Strings.Left(dbPath, InStrRev(dbPath, ".") - 1)
            strTemp = Strings.Right(strTemp, Len(strTemp) - InStrRev(strTemp, "\"))
            fParent.DBView.Nodes.Item("ndDB").Text = strTemp
            ' Len counts characters, not pixels; for shop, 4 + 140 = 144 exceeds 100, so the width
            ' becomes 144.
            If Len(fParent.DBView.Nodes.Item("ndDB").Text) + 140 > fParent.DBView.Width Then _
            fParent.DBView.Width = Len(fParent.DBView.Nodes.Item("ndDB").Text) + 140
            Do While reader.Read
                tNode = New TreeNode
                tNode.Text = reader.GetString(0)
                fParent.DBView.Nodes.Item("ndDB").Nodes.Add(tNode)
            Loop
            fParent.DBView.Nodes.Item("ndDB").Expand()
            fParent.DBView.Visible = True
            fParent.TreeScrollBar()
        Catch myerror As MySqlException
            MessageBox.Show("Failed to populate table list: " & myerror.Message)
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try

        ' The form is hidden, not closed, after a successful or failed table listing.
        Me.Hide()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        fParent.paStatusLabel.Text = "Use the FILE menu to open your database"
        ' Close raises FormClosing, which saves the settings before Dispose runs.
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub fMySQL_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim strTemp As String
        strTemp = ""
        ' SaveSetting stores each value under the current user's registry section for the program;
        ' appending an empty string turns a Nothing text into an empty one.
        SaveSetting("MELSAVIA DB Utility", "MySQL", "Server", server.Text & "")
        SaveSetting("MELSAVIA DB Utility", "MySQL", "Port", txtPort.Text & "")
        SaveSetting("MELSAVIA DB Utility", "MySQL", "User Id", userid.Text & "")
        SaveSetting("MELSAVIA DB Utility", "MySQL", "db", databaseList.Text & "")
        strTemp = ProtectPassword(password.Text & "")
        ' The plain password is cleared from the box once it has been encrypted.
        password.Text = ""
        SaveSetting("MELSAVIA DB Utility", "MySQL", "Password", strTemp & "")
        Me.Hide()
    End Sub

    Private Sub fMySQL_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strTemp As String
        strTemp = ""
        For Each frm As Form In fParent.MdiChildren
            ' Other child windows are closed so nothing stays bound to the previous connection.
            frm.Close()
        Next
        server.Text = GetSetting("MELSAVIA DB Utility", "MySQL", "Server", "localhost")
        txtPort.Text = GetSetting("MELSAVIA DB Utility", "MySQL", "Port", "3306")
        userid.Text = GetSetting("MELSAVIA DB Utility", "MySQL", "User Id", "root")
        databaseList.Text = GetSetting("MELSAVIA DB Utility", "MySQL", "db", "")
        ' A saved information_schema is cleared so that connecting takes the database-listing path
        ' again.
        If databaseList.Text = "information_schema" Then databaseList.Text = ""
        strTemp = GetSetting("MELSAVIA DB Utility", "MySQL", "Password", "DROWSSAP_RUOY")
        ' The stored value goes through UnprotectPassword, which also takes values that are not
        ' valid encrypted Base64.
        password.Text = UnprotectPassword(strTemp & "")
        fParent.paStatusLabel.Text = "Select a database from the drop-down list"
        Me.connectBtn.Visible = True
        Me.Top = fParent.Top + 100
        Me.Left = fParent.Left + 100
    End Sub

    Friend Shared Function ProtectPassword(ByVal plain As String) As String
        ' An empty password is stored as an empty string rather than being encrypted.
        If Len(plain) = 0 Then Return ""
        Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(plain)
        ' DPAPI with CurrentUser scope ties the result to the Windows account, so another user
        ' cannot decrypt it; Base64 makes the bytes safe to store as a setting string.
        Return Convert.ToBase64String(ProtectedData.Protect(bytes, Nothing, DataProtectionScope.CurrentUser))
    End Function

    Friend Shared Function UnprotectPassword(ByVal stored As String) As String
        If Len(stored) = 0 Then Return ""
        ' Either a Base64 format error or a decryption failure is caught here and falls through to
        ' the reversal below.
        Try
            Dim bytes As Byte() = ProtectedData.Unprotect(Convert.FromBase64String(stored), Nothing, DataProtectionScope.CurrentUser)
            Return System.Text.Encoding.UTF8.GetString(bytes)
        Catch ex As FormatException
        Catch ex As CryptographicException
        End Try
        'Values written by earlier versions are stored reversed
        Return StrReverse(stored)
    End Function

End Class
