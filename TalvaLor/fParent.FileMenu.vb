Partial Public Class fParent
    Inherits System.Windows.Forms.Form

    Private Sub OpenMySQLToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenMySQLToolStripMenuItem.Click

        'Retain the MDI form
        DBView.Visible = False

        ' Child windows hold data from the previous source, so close them before the tree is
        ' reset.
        For Each childForm As Form In Me.MdiChildren
            childForm.Close()
            childForm.Dispose()
        Next

        '130125 added
        PrintToolStripMenuItem.Enabled = False
        KeepODBCdbToolStripMenuItem.Checked = False
        KeepODBCdbToolStripMenuItem.Enabled = False

        DBView.Nodes("ndDB").Nodes.Clear()
        DBView.Width = 100

        fMySQL.ShowDialog()
        ' Mono leaves the other windows disabled when a modal dialog ends by hiding itself.
        Enabled = True

        fMySQL.Close()
        fMySQL.Dispose()

    End Sub

    Private Sub OpenSQLServerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenSQLServerToolStripMenuItem.Click
        'Retain the MDI form
        DBView.Visible = False

        For Each childForm As Form In Me.MdiChildren
            childForm.Close()
            childForm.Dispose()
        Next

        '130125 added
        PrintToolStripMenuItem.Enabled = False
        KeepODBCdbToolStripMenuItem.Checked = False
        KeepODBCdbToolStripMenuItem.Enabled = False

        DBView.Nodes("ndDB").Nodes.Clear()
        DBView.Width = 100


        fSQLSVR.ShowDialog()
        ' Mono leaves the other windows disabled when a modal dialog ends by hiding itself.
        Enabled = True

    End Sub

    Private Sub OpenODBCToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenODBCToolStripMenuItem.Click
        Dim sTmpODBCconnectionString As String = ""
        Dim sTmpODBCconnectionString2 As String = ""

        'Retain the MDI form
        DBView.Visible = False

        For Each childForm As Form In Me.MdiChildren
            childForm.Close()
            childForm.Dispose()
        Next

        '130125 added
        PrintToolStripMenuItem.Enabled = False
        ' Keeping the ODBC database applies only to ODBC, so only this menu enables it.
        KeepODBCdbToolStripMenuItem.Enabled = True
        KeepODBCdbToolStripMenuItem.Checked = False

        DBView.Nodes("ndDB").Nodes.Clear()
        DBView.Width = 100


        'Show the frmlogon dialog
        frmODBCLogon.ShowDialog()
        'Ignore and exit if gdbCurrentDB is empty
        If gdbCurrentDB Is Nothing Then
            ' Nothing here means the logon dialog left no open connection, so there is nothing to
            ' map.
            Exit Sub
        Else
            'Close this working ODBC connection
            Try
                If sessionDebug Then msgBox.Box("Closing the temporary ODBC connection", "ODBC", msgBox.BtnOK, msgBox.IdInformation)
                ' The logon dialog's connection is closed and reopened below with the string built
                ' from the saved values.
                gdbCurrentDB.Close()
                gdbCurrentDB = Nothing
            Catch
            End Try
        End If
        'Display all of the DSN values in DEBUG
        If sessionDebug Then msgBox.Box("ODBC Values" & Chr(13) & Chr(10) & "DSN='" & gsODBCDatasource & "'" & Chr(13) & Chr(10) & "Driver='" & gsODBCDriver & "'" & Chr(13) & Chr(10) & "Server='" & gsODBCServer & "'" & Chr(13) & Chr(10) & "Database='" & gsODBCDatabase & "'", "ODBC", msgBox.BtnOK, msgBox.IdInformation)
        'Connect using either the DSN or the Driver/Server/User/Password/database
        If Len(gsODBCDatasource) > 0 And gsODBCDatasource <> "(None)" Then
            'use the DSN
            sTmpODBCconnectionString = "ODBC;DSN=" & gsODBCDatasource & ";"
        Else
            sTmpODBCconnectionString = "ODBC;Driver={" & gsODBCDriver & "};"
            sTmpODBCconnectionString = sTmpODBCconnectionString & "Server=" & gsODBCServer & ";"
        End If
        ' Credentials are added only when both the user name and the password are non-empty.
        If Len(gsODBCUserName) > 0 And Len(gsODBCPassword) > 0 Then
            sTmpODBCconnectionString = sTmpODBCconnectionString & "UID=" & gsODBCUserName & ";"
            sTmpODBCconnectionString = sTmpODBCconnectionString & "PWD=" & gsODBCPassword & ";"
        End If
        'set the database if necessary
        If Len(gsODBCDatabase) > 0 Then
            sTmpODBCconnectionString = sTmpODBCconnectionString & "Database=" & gsODBCDatabase & ";"
        End If
        'Display ODBC Tesing message in DEBUG
        If sessionDebug Then
            ' Debug copy of the string with the password masked. InStr gives where "PWD=" starts,
            ' and adding 3 cuts just after the "=". For "ODBC;DSN=x;UID=u;PWD=abc;" it finds 18
            ' and keeps 21 characters.
            sTmpODBCconnectionString2 = Microsoft.VisualBasic.Left(sTmpODBCconnectionString, InStr(UCase(sTmpODBCconnectionString), "PWD=", CompareMethod.Binary) + 3)
            ' One asterisk per password character, so the Right call below skips exactly the
            ' password. In the example the copy grows to 24 of 25 characters and only ";" is
            ' appended.
            For i = 1 To Len(gsODBCPassword)
                sTmpODBCconnectionString2 = sTmpODBCconnectionString2 & "*"
            Next
            sTmpODBCconnectionString2 = sTmpODBCconnectionString2 & Microsoft.VisualBasic.Right(sTmpODBCconnectionString, Len(sTmpODBCconnectionString) - Len(sTmpODBCconnectionString2))
            msgBox.Box("Connecting to the ODBC DSN using a DAO connection" & Chr(13) & Chr(10) & sTmpODBCconnectionString2, "ODBC", msgBox.BtnOK, msgBox.IdInformation)
        End If
        'Test the connection
        gdbCurrentDB = gwsMainWS.OpenDatabase("", 0, 0, sTmpODBCconnectionString)
        Application.DoEvents()
        If sessionDebug Then msgBox.Box("Connected to the ODBC DSN using a DAO connection", "ODBC", msgBox.BtnOK, msgBox.IdInformation)

        Try
            Cursor = Cursors.WaitCursor

            'set the DB name to something similer to the DDL naming so that the code will not have to change
            If Len(gsODBCDatabase) > 0 Then
                ' Build a path-like "\name." from the database, or from the DSN if no database is
                ' set, so code expecting a file path keeps working.
                dbPath = "\" & gsODBCDatabase & "."
            Else
                dbPath = "\" & gsODBCDatasource & "."
            End If

            'Map out the tables The code is setup to add parameters as if it is a program access database
            DBView.Nodes("ndDB").Nodes.Clear()
            DBView.Width = 100

            'The current requirement is to show only the isolated DB name
            sTmpODBCconnectionString = Microsoft.VisualBasic.Left(dbPath, InStrRev(dbPath, ".") - 1)
            sTmpODBCconnectionString = Microsoft.VisualBasic.Right(sTmpODBCconnectionString, Len(sTmpODBCconnectionString) - InStrRev(sTmpODBCconnectionString, "\"))
            DBView.Nodes("ndDB").Text = sTmpODBCconnectionString


            ' Widen the tree by the node text's character count plus 140, never narrowing it below
            ' its current width.
            If Len(DBView.Nodes("ndDB").Text) + 140 > DBView.Width Then DBView.Width = Len(DBView.Nodes("ndDB").Text) + 140
            Dim tTable As DAO.TableDef
            Dim Child As TreeNode
            If sessionDebug Then msgBox.Box("Preparing the Database Schema", "ODBC", msgBox.BtnOK, msgBox.IdInformation)

            For Each tTable In gdbCurrentDB.TableDefs
                Child = New TreeNode With {
                    .Text = tTable.Name
                }
                DBView.Nodes("ndDB").Nodes.Add(Child)
            Next

            DBView.Nodes("ndDB").Expand()

            DBView.Visible = True
            Me.TreeScrollBar()
            paStatusLabel.Text = "Left Click on a table name to see its contents"
            Application.DoEvents()

            ' dbType is set only after the tree has been filled without error.
            dbType = DBTypeEnum.ODBC

            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            msgBox.Box(ex.Message, "Error", msgBox.BtnOK, msgBox.IdExclamation)

            sTmpODBCconnectionString = msgBox.Box("Unable to open the file" & Chr(13) & Chr(10) & "'" & dbPath & "'" & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "Try again?", "Bad File", msgBox.BtnYes + msgBox.BtnNo + msgBox.BtnCancel, msgBox.IdQuestion)
            ' No and Cancel both close the main form. Yes only clears dbPath and does not retry
            ' here.
            If sTmpODBCconnectionString = msgBox.AnsCancel Then
                Me.Close()
            ElseIf sTmpODBCconnectionString = MsgBoxResult.Yes Then
                dbPath = ""
            Else
                Me.Close()
            End If
        End Try

    End Sub

    Private Sub DBView_ClientSizeChanged(sender As Object, e As EventArgs) Handles DBView.ClientSizeChanged
        fParent_Resize(sender, e) 'not sure why it would work but it does

    End Sub

    Private Sub Check4UpdatesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Check4UpdatesToolStripMenuItem.Click
        UpdateCheck(True)

    End Sub

    Private Sub OpenSQLAzureToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenSQLAzureToolStripMenuItem.Click
        'Retain the MDI form
        DBView.Visible = False

        For Each childForm As Form In Me.MdiChildren
            childForm.Close()
            childForm.Dispose()
        Next

        '130125 added
        PrintToolStripMenuItem.Enabled = False
        KeepODBCdbToolStripMenuItem.Checked = False
        KeepODBCdbToolStripMenuItem.Enabled = False

        DBView.Nodes("ndDB").Nodes.Clear()
        DBView.Width = 100


        fSQLAzure.ShowDialog()
        ' Mono leaves the other windows disabled when a modal dialog ends by hiding itself.
        Enabled = True
    End Sub

    Private Sub PrintToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PrintToolStripMenuItem.Click

        If ActiveMdiChild Is Nothing Then Exit Sub
        ' The export is chosen by the child form's Name. Other children do nothing.
        If ActiveMdiChild.Name = "fData" Then
            ExportData()
        ElseIf ActiveMdiChild.Name = "fDoc" Then
            ExportSchema()
        End If


    End Sub
End Class
