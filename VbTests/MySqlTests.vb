Imports TalvaLor

Public Class MySqlTests

    Friend Shared Sub LogOn(f As Form)
        Dim dialog As fMySQL = DirectCast(f, fMySQL)
        dialog.server.Text = "localhost"
        dialog.txtPort.Text = "3306"
        dialog.userid.Text = "tester"
        dialog.password.Text = "tester"
        dialog.databaseList.Text = TestDb
        dialog.connectBtn.PerformClick()
    End Sub

    <Fact>
    Public Sub OpenMySqlListsTablesShowsRowsAndColumnsAndPrintExportsThem()
        MakeTestDatabase()
        modMain.AppData = IO.Path.GetTempPath()
        Main.Show()
        Using New User(AddressOf LogOn)
            Main.OpenMySQLToolStripMenuItem.PerformClick()
        End Using
        Assert.Equal({"colors", "items"}, Main.DBView.Nodes("ndDB").Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).OrderBy(Function(t) t))
        Assert.Equal("localhost", GetSetting("MELSAVIA DB Utility", "MySQL", "Server", ""))
        Assert.True(Main.Enabled)

        Main.ToolStripMenuItem100.PerformClick()
        ClickTable("items", MouseButtons.Left)
        Dim rows As fData = Main.MdiChildren.OfType(Of fData)().Single()
        Assert.Equal(100, DirectCast(rows.dtaGrid.DataSource, DataTable).Rows.Count)
        Dim first As fData = rows

        ' All 150 records are more than the export's first 100: it asks for 20 records from record 11
        Main.AllToolStripMenuItem.PerformClick()
        ClickTable("items", MouseButtons.Left)
        rows = Main.MdiChildren.OfType(Of fData)().Single(Function(f) f IsNot first)
        Assert.Equal(150, rows.dtaGrid.RowCount)
        rows.Activate()
        Using New User(User.Type("20"), User.Type("11"))
            Main.PrintToolStripMenuItem.PerformClick()
        End Using
        Dim sheet() As String = IO.File.ReadAllLines(modMain.AppData & "MELSAVIA DB Utility.xlsm")
        Assert.Equal("items data", sheet(0))
        Assert.Equal("Records" & vbTab & "11 to 30", sheet(3))
        Assert.Equal("id" & vbTab & "name", sheet(4))
        Assert.Equal("11" & vbTab & "item 11", sheet(5))
        Assert.Equal("30" & vbTab & "item 30", sheet(24))
        Assert.Equal(25, sheet.Length)

        ClickTable("colors", MouseButtons.Right)
        Dim columns As fDoc = Main.MdiChildren.OfType(Of fDoc)().Single()
        Assert.Equal({"code", "label"}, columns.SchemaTableList.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(3).Text))
        CloseChildren()
    End Sub

    <Fact>
    Public Sub AWrongPasswordShowsTheErrorAndConnectAgain()
        Dim dialog As New fMySQL
        dialog.Show()
        dialog.server.Text = "localhost"
        dialog.userid.Text = "tester"
        dialog.password.Text = "wrong"
        Using New User(User.Click("OK"))
            dialog.connectBtn.PerformClick()
        End Using
        Assert.Single(User.Messages)
        Assert.True(dialog.connectBtn.Visible)
        dialog.Dispose()
    End Sub
End Class
