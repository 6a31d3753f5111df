Imports TalvaLor

Public Class OptionsTests

    <Fact>
    Public Sub RecordsSetsTheLimitAndChecksOnlyTheChosenItem()
        Main.ToolStripMenuItem300.PerformClick()
        Assert.Equal("300", modMain.TopNN)
        ' Only the clicked item of the Records menu may be checked, so exactly one text, "300", is
        ' expected.
        Assert.Equal({"300"}, Main.RecordsToolStripMenuItem.DropDownItems.Cast(Of ToolStripMenuItem)().Where(Function(i) i.Checked).Select(Function(i) i.Text))
        Main.AllToolStripMenuItem.PerformClick()
        Assert.Equal("All", modMain.TopNN)
    End Sub

    <Fact>
    Public Sub TimeOutForReadTakesOnlyANumber()
        ' The same box opens twice. The first answer, 5, is taken, and "abc" is expected to leave
        ' the value at 5.
        Using New User(User.Type("5"), User.Type("abc"))
            Main.TimeOutForReadToolStripMenuItem.PerformClick()
            Assert.Equal("5", modMain.TimeOut)
            Main.TimeOutForReadToolStripMenuItem.PerformClick()
            Assert.Equal("5", modMain.TimeOut)
        End Using
    End Sub
End Class
