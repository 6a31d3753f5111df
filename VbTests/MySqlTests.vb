Imports TalvaLor

Public Class MySqlTests

    ''' <summary>
    ''' Handed to User as the step for the fMySQL dialog that File &gt; Open MySQL shows. It fills
    ''' in the local server's sign-in and the test database, then presses connect.
    ''' </summary>
    Friend Shared Sub LogOn(f As Form)
        Dim dialog As fMySQL = DirectCast(f, fMySQL)
        dialog.server.Text = "localhost"
        dialog.txtPort.Text = "3306"
        dialog.userid.Text = "tester"
        dialog.password.Text = "tester"
        dialog.databaseList.Text = TestDb
        dialog.connectBtn.PerformClick()
    End Sub

    ''' <summary>
    ''' File > Open MySQL on the test database, with exports going to the temp folder.
    ''' </summary>
    Friend Shared Sub OpenTestDatabase()
        MakeTestDatabase()
        ' The tests read each export back from AppData & "MELSAVIA DB Utility.xlsm", so the file
        ' lands in the temp folder.
        modMain.AppData = IO.Path.GetTempPath()
        Main.Show()
        ' User watches for the modal fMySQL and hands it to LogOn while the menu click waits on
        ' it.
        Using New User(AddressOf LogOn)
            Main.OpenMySQLToolStripMenuItem.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub OpenMySqlListsTablesShowsRowsAndColumnsAndPrintExportsThem()
        OpenTestDatabase()
        ' Sorting makes the check independent of the order in which the server lists its tables.
        Assert.Equal({"colors", "items"}, Main.DBView.Nodes("ndDB").Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).OrderBy(Function(t) t))
        Assert.Equal("localhost", GetSetting("MELSAVIA DB Utility", "MySQL", "Server", ""))
        Assert.True(Main.Enabled)

        ' With a limit of 100, the 150-row items table is expected to load only 100 rows into the
        ' grid's DataTable.
        Main.ToolStripMenuItem100.PerformClick()
        ClickTable("items", MouseButtons.Left)
        Dim rows As fData = Main.MdiChildren.OfType(Of fData)().Single()
        Assert.Equal(100, DirectCast(rows.dtaGrid.DataSource, DataTable).Rows.Count)
        ' The next click opens a second fData for the same table, and keeping this one lets the
        ' test tell the two apart by reference.
        Dim first As fData = rows

        ' All 150 records are more than the export's first 100: it asks for 20 records from record 11
        Main.AllToolStripMenuItem.PerformClick()
        ClickTable("items", MouseButtons.Left)
        rows = Main.MdiChildren.OfType(Of fData)().Single(Function(f) f IsNot first)
        Assert.Equal(150, rows.dtaGrid.RowCount)
        rows.Activate()
        ' The input boxes are answered in order: 20 records to export, then 11 as the first
        ' record, so rows 11 to 30 go out.
        Using New User(User.Type("20"), User.Type("11"))
            Main.PrintToolStripMenuItem.PerformClick()
        End Using
        ' The stub writes the sheet's name first, then one line per row, so index 3 is row 3. One
        ' name line, 4 heading rows and 20 records make 25 lines.
        Dim sheet() As String = IO.File.ReadAllLines(modMain.AppData & "MELSAVIA DB Utility.xlsm")
        Assert.Equal("items data", sheet(0))
        Assert.Equal("Records" & vbTab & "11 to 30", sheet(3))
        Assert.Equal("id" & vbTab & "name", sheet(4))
        Assert.Equal("11" & vbTab & "item 11", sheet(5))
        Assert.Equal("30" & vbTab & "item 30", sheet(24))
        Assert.Equal(25, sheet.Length)

        ' Escape at the first record's prompt starts at record 1
        Using New User(User.Type("20"), User.Click("Cancel"))
            Main.PrintToolStripMenuItem.PerformClick()
        End Using
        sheet = IO.File.ReadAllLines(modMain.AppData & "MELSAVIA DB Utility.xlsm")
        ' The count stays 20 from the first answer, so only the start falls back to 1.
        Assert.Equal("Records" & vbTab & "1 to 20", sheet(3))
        Assert.Equal("1" & vbTab & "item 1", sheet(5))

        ClickTable("colors", MouseButtons.Right)
        Dim columns As fDoc = Main.MdiChildren.OfType(Of fDoc)().Single()
        ' SubItems(3) is the list's fourth column, which holds the column names.
        Assert.Equal({"code", "label"}, columns.SchemaTableList.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(3).Text))
        ' Main is the one shared window, so children left open would show up in later tests'
        ' MdiChildren queries.
        CloseChildren()
    End Sub

    ''' <summary>
    ''' Prints the active window while the other one is closed under the export's first DoEvents.
    ''' </summary>
    Private Shared Sub PrintWhileClosing(other As Form)
        ' A WinForms timer ticks only from the message loop, so nothing fires until the export
        ' pumps messages. Sleeping 50 ms first means the tick is already due by then. Stopping
        ' inside the handler closes the window only once.
        Using closer As New Timer With {.Interval = 1}
            AddHandler closer.Tick, Sub()
                                        closer.Stop()
                                        other.Close()
                                    End Sub
            closer.Start()
            Threading.Thread.Sleep(50)
            Main.PrintToolStripMenuItem.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub AnExportStoppedByAClosedWindowLeavesTheNextOneWorking()
        OpenTestDatabase()
        Main.AllToolStripMenuItem.PerformClick()
        ClickTable("items", MouseButtons.Left)
        ' Both tables get a rows window (left click) and a columns window (right click), so each
        ' export has another window of its own kind to close beneath it.
        ClickTable("colors", MouseButtons.Left)
        ClickTable("colors", MouseButtons.Right)
        ClickTable("items", MouseButtons.Right)
        Dim rows As fData = Main.MdiChildren.OfType(Of fData)().Single(Function(f) f.Text = "colors")
        Dim columns As fDoc = Main.MdiChildren.OfType(Of fDoc)().First()

        rows.Activate()
        ' Closing the items window during the colors export is expected to end that export with a
        ' status message rather than an error.
        PrintWhileClosing(Main.MdiChildren.OfType(Of fData)().Single(Function(f) f.Text = "items"))
        Assert.Equal("Export Database Data terminated", Main.paStatusLabel.Text)
        ' The file is deleted so that the next read proves the second export wrote it afresh.
        IO.File.Delete(modMain.AppData & "MELSAVIA DB Utility.xlsm")
        Main.PrintToolStripMenuItem.PerformClick()
        Assert.Equal("colors data", IO.File.ReadAllLines(modMain.AppData & "MELSAVIA DB Utility.xlsm")(0))

        columns.Activate()
        PrintWhileClosing(Main.MdiChildren.OfType(Of fDoc)().Single(Function(f) f IsNot columns))
        Assert.Equal("Export Database Shema terminated", Main.paStatusLabel.Text)
        Main.PrintToolStripMenuItem.PerformClick()
        ' The first line is the sheet's name, which the export is expected to build from the
        ' window title, cut to 24 characters, plus " schema".
        Assert.Equal(Strings.Left(columns.Text, 24) & " schema", IO.File.ReadAllLines(modMain.AppData & "MELSAVIA DB Utility.xlsm")(0))
        CloseChildren()
    End Sub

    <Fact>
    Public Sub AWrongPasswordOrPortShowsTheErrorAndConnectAgain()
        Dim dialog As New fMySQL
        dialog.Show()
        dialog.server.Text = "localhost"
        dialog.userid.Text = "tester"
        ' Each pair is a password and a port. A wrong password and a port that is not a number
        ' should each give exactly one box and leave the connect button showing for another try.
        For Each wrong As String() In {New String() {"wrong", "3306"}, New String() {"tester", "abc"}}
            dialog.password.Text = wrong(0)
            dialog.txtPort.Text = wrong(1)
            Using New User(User.Click("OK"))
                dialog.connectBtn.PerformClick()
            End Using
            Assert.Single(User.Messages)
            Assert.True(dialog.connectBtn.Visible)
        Next
        dialog.Dispose()
    End Sub

    <Fact>
    Public Sub ADatabaseThatCannotBeOpenedIsSaidAndAnotherCanBePicked()
        MakeTestDatabase()
        Dim dialog As New fMySQL
        dialog.Show()
        dialog.server.Text = "localhost"
        dialog.txtPort.Text = "3306"
        dialog.userid.Text = "tester"
        dialog.password.Text = "tester"
        ' An empty database name is expected to make connect fill the list with the server's
        ' databases.
        dialog.databaseList.Text = ""
        dialog.connectBtn.PerformClick()
        Assert.Contains(TestDb, dialog.databaseList.Items.Cast(Of String)())
        ' Listed, but gone by the time it is picked
        dialog.databaseList.Items.Add("melsavia_gone")
        Using New User(User.Click("OK"))
            ' Selecting the item is expected to try opening that database at once. The OK step
            ' answers the error box, and the dialog stays open.
            dialog.databaseList.SelectedItem = "melsavia_gone"
        End Using
        Assert.Single(User.Messages)
        Assert.True(dialog.Visible)
        dialog.Dispose()
    End Sub
End Class
