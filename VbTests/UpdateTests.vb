Imports System.Net
Imports System.Threading

Public Class UpdateTests

    ''' <summary>
    ''' Serves JaldeTor.html, TalvaLor.inf (of the version given) and TalvaLor.exe on 127.0.0.1 while
    ''' the check runs, and answers the windows it opens with the steps.
    ''' </summary>
    Private Shared Function CheckAll(version As String, program As String, ParamArray steps() As Action(Of Form)) As JaldeTor.frmUpdate
        ' A random port from 18000 to 18999 makes clashes between runs less likely. The same
        ' number names the temp folder, so each run gets its own.
        Dim port As Integer = 18000 + New Random().Next(1000)
        Dim site As String = "127.0.0.1:" & port
        ' Requests are matched on AbsolutePath. The .inf text carries the version under test and
        ' two changes joined by "- | -", which the form is expected to show on two lines.
        Dim files As New Dictionary(Of String, String) From {
            {"/JaldeTor.html", "21," & site & ",user,drowssap,/,/"},
            {"/TalvaLor.inf", "[Version]" & vbCrLf & "Version=" & version & vbCrLf & "DOR=2026-12-01" & vbCrLf & "FileSize1=1" & vbCrLf &
                              "FileSize2=Mb" & vbCrLf & "Whatsnew=Faster- | -Smaller" & vbCrLf & "CloseProgramBeforeUpdate=Yes" & vbCrLf}}
        ' With Nothing, the exe is not served, so its download gets a 404.
        If program IsNot Nothing Then files.Add("/TalvaLor.exe", program)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://" & site & "/")
        listener.Start()
        ' The loop ends when listener.Stop makes GetContext throw, which the empty Catch absorbs.
        ' As a background thread, it cannot keep the test process alive.
        Dim server As New Thread(Sub()
                                     Try
                                         Do
                                             Dim ctx As HttpListenerContext = listener.GetContext()
                                             If files.ContainsKey(ctx.Request.Url.AbsolutePath) Then
                                                 Dim body() As Byte = Text.Encoding.ASCII.GetBytes(files(ctx.Request.Url.AbsolutePath))
                                                 ctx.Response.OutputStream.Write(body, 0, body.Length)
                                             Else
                                                 ctx.Response.StatusCode = 404
                                             End If
                                             ctx.Response.Close()
                                         Loop
                                     Catch
                                     End Try
                                 End Sub) With {.IsBackground = True}
        server.Start()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "jaldetor" & port)
        IO.Directory.CreateDirectory(folder)
        Dim upd As New JaldeTor.frmUpdate
        ' The local program, its .LIU file and version 1.3.19 are what the served version is
        ' compared against.
        upd.SetLocalProg(folder & "\TalvaLor.exe")
        upd.SetLocalINI(folder & "\TalvaLor.LIU")
        upd.SetLocalVer("1.3.19")
        upd.SetWebAddr(site)
        upd.SetTellMe(True)
        Using New User(steps)
            ' The result of CheckAll is kept in Tag so the tests can read it from the returned
            ' form.
            upd.Tag = upd.CheckAll()
        End Using
        listener.Stop()
        Return upd
    End Function

    <Fact>
    Public Sub ANewerVersionShowsTheChangesAndDownloadsIt()
        ' The steps answer Yes to the new-version box, then press Download on the update form that
        ' opens. The served text is expected to replace the local program file.
        Dim upd As JaldeTor.frmUpdate = CheckAll("1.3.20", "new program", User.Click("Yes"), Sub(f) DirectCast(f, JaldeTor.frmUpdate).cmdDownload.PerformClick())
        Assert.True(CBool(upd.Tag))
        Assert.StartsWith("A new version is available", User.Messages.Single())
        Assert.Equal("Faster" & vbCrLf & "Smaller", upd.txtUpdateInfo.Text)
        Assert.Equal("new program", IO.File.ReadAllText(upd.GetLocalProg()))
    End Sub

    <Fact>
    Public Sub ADownloadThatFailsSaysSoAndIsNoUpdate()
        ' Without the exe, the failed download gives a second box, which is answered with OK.
        Dim upd As JaldeTor.frmUpdate = CheckAll("1.3.20", Nothing, User.Click("Yes"), Sub(f) DirectCast(f, JaldeTor.frmUpdate).cmdDownload.PerformClick(), User.Click("OK"))
        Assert.False(CBool(upd.Tag))
        Assert.StartsWith("The download of 'TalvaLor.exe' failed", User.Messages(1))
        Assert.Equal("2", upd.GetStandalone())
    End Sub

    <Fact>
    Public Sub EnlargingTheUpdateFormGrowsItsTextByTheSmallerRatio()
        Dim upd As New JaldeTor.frmUpdate
        upd.SetWebAddr("127.0.0.1/")
        upd.Show()
        Dim points As Single = upd.lblStatus.Font.SizeInPoints
        Dim before As Drawing.Size = upd.Size
        ' Width grows by 3/2 and height by 6/5, so the font should scale by the smaller factor,
        ' 1.2; a 10 pt font would become about 12 pt.
        upd.Size = New Drawing.Size(before.Width * 3 \ 2, before.Height * 6 \ 5)
        ' ResizeEnd comes only from a user's drag, not from setting Size in code, so it is raised
        ' through reflection.
        GetType(Form).GetMethod("OnResizeEnd", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(upd, {EventArgs.Empty})
        ' The last argument compares to one decimal place, which allows for the integer rounding
        ' of the new size.
        Assert.Equal(points * Math.Min((before.Width * 3 \ 2) / before.Width, (before.Height * 6 \ 5) / before.Height), upd.lblStatus.Font.SizeInPoints, 1)
        upd.Dispose()
    End Sub

    <Fact>
    Public Sub TheSameVersionHasNoUpdates()
        ' Serving the local version itself should give one box saying there is nothing new.
        Dim upd As JaldeTor.frmUpdate = CheckAll("1.3.19", "new program", User.Click("OK"))
        Assert.False(CBool(upd.Tag))
        Assert.Equal("There are no updates available", User.Messages.Single())
    End Sub
    <Fact>
    Public Sub ShellStartStartsTheDownloadedProgramOrSaysItCannot()
        ' On a Unix-like host, /bin/true exists and exits at once, while the Windows path does not
        ' exist, so starting it fails.
        Assert.True(TalvaLor.modUpdateCheck.ShellStart("/bin/true"))
        Using New User(User.Click("OK"))
            Assert.False(TalvaLor.modUpdateCheck.ShellStart("C:\Updates\missing.exe"))
        End Using
        Assert.Equal("'C:\Updates\missing.exe' cannot be started", User.Messages.Single())
    End Sub
End Class
