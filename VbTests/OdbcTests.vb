Imports TalvaLor

Public Class OdbcTests

    ''' <summary>
    ''' Builds a User step for frmODBCLogon that connects by driver with no DSN, using the given
    ''' password, so one helper serves both the good and the wrong sign-in.
    ''' </summary>
    Private Shared Function LogOn(password As String) As Action(Of Form)
        Return Sub(f)
                   Dim dialog As frmODBCLogon = DirectCast(f, frmODBCLogon)
                   dialog.cboDSN.Text = "(None)"
                   dialog.txtDriver.Text = "MariaDB Unicode"
                   dialog.txtServer.Text = "localhost"
                   dialog.txtUID.Text = "tester"
                   dialog.txtPWD.Text = password
                   dialog.txtDatabase.Text = TestDb
                   dialog.cmdOK.PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub OpenOdbcByDriverListsTheSourcesTablesAndKeepsTheValues()
        MakeTestDatabase()
        Main.Show()
        Using New User(LogOn("tester"))
            Main.OpenODBCToolStripMenuItem.PerformClick()
        End Using
        Assert.Equal({"colors", "items"}, Main.DBView.Nodes("ndDB").Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).OrderBy(Function(t) t))
        Assert.Equal(TestDb, Main.DBView.Nodes("ndDB").Text)
        Assert.Equal(CInt(modMain.DBTypeEnum.ODBC), modMain.dbType)
        Assert.True(Main.KeepODBCdbToolStripMenuItem.Enabled)
        ' Reloading the settings before reading the gs values means the checks see what was
        ' stored, not what was typed.
        LoadRegistrySettings()
        Assert.Equal("MariaDB Unicode", gsODBCDriver)
        Assert.Equal("(None)", gsODBCDatasource)
        ' The password is kept, but not as plain text.
        Assert.Equal("tester", gsODBCPassword)
        Assert.NotEqual("tester", GetSetting(APP_CATEGORY, APPNAME, "ODBCPassword", ""))
    End Sub

    <Fact>
    Public Sub AWrongPasswordShowsItsMessageAndNoTree()
        Main.Show()
        ' A stale node checks that a failed log-on empties the tree rather than leaving it as it
        ' was.
        Main.DBView.Nodes("ndDB").Nodes.Add("left over")
        Using New User(LogOn("wrong"), User.Click("OK"))
            Main.OpenODBCToolStripMenuItem.PerformClick()
        End Using
        Assert.Contains("Access denied", User.Messages.Single())
        ' After the failure no database may be left current.
        Assert.Null(gdbCurrentDB)
        Assert.Empty(Main.DBView.Nodes("ndDB").Nodes)
    End Sub
End Class
