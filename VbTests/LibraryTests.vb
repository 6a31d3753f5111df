''' <summary>
''' Checks three library routines by driving them as a user would: registration, the disk identifier
''' and the update check. Each modal box the code opens is answered through User, in the order the
''' steps are given. The assertions then read the messages User collected and the values the code
''' saved as settings.
''' </summary>
Public Class LibraryTests

    <Fact>
    Public Sub RegistrationRefusesAShortKeyAndThreeWrongKeys()
        ' The saved UserID is cleared so that each run starts with none stored.
        SaveSetting("BravoTia", "GOON", "UserID", "")
        Dim reg As New BravoTia.BravoTia
        ' The steps answer the e-mail prompt, then the key prompt with a short key, then the OK of
        ' the short-key box, then two 32-character keys that are expected to be refused as well.
        Using New User(User.Type("user@mail.example"), User.Type("short"), User.Click("OK"), User.Type(New String("0"c, 32)), User.Type(New String("1"c, 32)))
            Assert.False(reg.Registration())
        End Using
        Assert.Contains("Too few characters in Registration Key", User.Messages)
        ' No RegKey may be saved after a refused registration.
        Assert.Equal("", GetSetting("BravoTia", "GOON", "RegKey", ""))
    End Sub

    <Fact>
    Public Sub RegistrationWithNoEmailIsRefused()
        SaveSetting("BravoTia", "GOON", "UserID", "")
        Using New User(User.Type(""))
            Assert.False(New BravoTia.BravoTia().Registration())
        End Using
    End Sub

    <Fact>
    Public Sub CurrentDiskNamesTheSystemVolumesSerialAndThisMachine()
        ' A serial of 0 would say the system volume was not read.
        Assert.Matches("^[1-9A-F][0-9A-F]* in " & Environment.MachineName & "$", New BravoTia.BravoTia().CurrentDisk)
    End Sub

    <Fact>
    Public Sub UpdateCheckWithNoSiteSaysTheLinkIsMissingAndGoesOn()
        Using New User(User.Click("Continue"))
            ' Nothing answers on the given site, so the test expects one box about the missing
            ' link, answered with Continue.
            Assert.False(TalvaLor.modUpdateCheck.CheckWeb(True, "- | -1.03.19.001- | -Adapt for faster CPU", 30, "TalvaLor", "127.0.0.1:9"))
        End Using
        Assert.StartsWith("The local link 'JaldeTor.html' is missing", User.Messages.Single())
        ' The check is expected to record today's date even when the site fails.
        Assert.Equal(Format(Now, "yyyy-MM-dd"), GetSetting("JaldeTor", "TalvaLor", "Last", ""))
    End Sub
End Class
