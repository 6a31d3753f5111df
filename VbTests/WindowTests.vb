Imports TalvaLor

Public Class WindowTests

    <Fact>
    Public Sub TheWindowLayoutIsKeptWhenAChildCloses()
        MySqlTests.OpenTestDatabase()
        ClickTable("items", MouseButtons.Left)
        ClickTable("colors", MouseButtons.Left)
        ClickTable("colors", MouseButtons.Right)
        ' LastTile is expected to start at 1 and then follow the layout last chosen: 2 after
        ' tiling vertically, 3 after cascading.
        Assert.Equal(1, modMain.LastTile)
        Main.TileVerticallyToolStripMenuItem.PerformClick()
        Assert.Equal(2, modMain.LastTile)
        Main.CascadeToolStripMenuItem.PerformClick()
        Assert.Equal(3, modMain.LastTile)
        ' Every child must start to the right of the tree, not beneath it.
        Assert.All(Main.MdiChildren, Sub(child) Assert.True(child.Left >= Main.DBView.Width, "left"))

        Dim columns As fDoc = Main.MdiChildren.OfType(Of fDoc)().Single()
        columns.Close()
        Assert.True(columns.IsDisposed)
        ' Closing a child starts tileTimer. The loop pumps messages for up to 50 × 20 ms = 1 s
        ' until the timer stops, and the cascade layout must still be in place afterwards.
        Assert.True(Main.tileTimer.Enabled, "timer")
        Dim waited As Integer = 0
        While Main.tileTimer.Enabled AndAlso waited < 50
            Application.DoEvents()
            Threading.Thread.Sleep(20)
            waited += 1
        End While
        Assert.False(Main.tileTimer.Enabled)
        Assert.Equal(3, modMain.LastTile)
        CloseChildren()
    End Sub

    <Fact>
    Public Sub TheProgramStartsToItsMainWindowAndASecondLaunchHandsOverToIt()
        ' The main window comes back at its saved place and size.
        SaveSetting("TBF DB Utility", "Parent", "Top", 40)
        SaveSetting("TBF DB Utility", "Parent", "Left", 60)
        SaveSetting("TBF DB Utility", "Parent", "Width", 908)
        SaveSetting("TBF DB Utility", "Parent", "Height", 677)
        ' A new fParent is shown rather than the shared Main, so its start-up reads the bounds
        ' just saved.
        Dim window As New fParent
        window.Show()
        Assert.Equal(New Drawing.Rectangle(60, 40, 908, 677), window.Bounds)
        window.Hide()

        ' Today's date goes under the same setting that CheckWeb writes, before the program is
        ' launched.
        SaveSetting("JaldeTor", "TalvaLor", "Last", Format(Now, "yyyy-MM-dd"))
        Dim exe As String = GetType(fParent).Assembly.Location
        ' The built program runs under mono. MONO_IOMAP=all lets its Windows-style paths resolve
        ' without regard to case or slash direction.
        Dim start As New ProcessStartInfo("mono", """" & exe & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = IO.Path.GetDirectoryName(exe)}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using first As Process = Process.Start(start)
            Try
                ' fParent_Load's start-up mail is the first thing the program writes; its host is out of reach here.
                Dim line As Task(Of String) = first.StandardOutput.ReadLineAsync()
                Assert.True(line.Wait(60000))
                Assert.StartsWith("Mail 'TBF DB Utility' not sent", line.Result)
                ' A second copy is expected to exit within 20 s while the first keeps running.
                Using second As Process = Process.Start(start)
                    Assert.True(second.WaitForExit(20000))
                End Using
                Assert.False(first.HasExited)
            Finally
                ' Killing in Finally leaves no copy running even when an assertion fails.
                first.Kill()
            End Try
        End Using

        ' No to "start another copy?" leaves the running copy as it is.
        Dim app As Object = Activator.CreateInstance(GetType(fParent).Assembly.GetType("TalvaLor.My.MyApplication"), True)
        Using New User(User.Click("No"))
            app.GetType().GetMethod("MyApplication_StartupNextInstance", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).
                Invoke(app, {app, New ApplicationServices.StartupNextInstanceEventArgs(New ObjectModel.ReadOnlyCollection(Of String)({}), False)})
        End Using
        Assert.StartsWith("MELSAVIA DB Utility is already running", User.Messages.Single())
    End Sub
End Class
