Imports System.IO

Module modUpdateCheck
    ''' <summary>
    ''' Version information of the running executable, read once when the module is first used. Its
    ''' FileVersion is both seeded into and compared against the local .LIU file.
    ''' </summary>
    Private myBuildInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
    ''' <summary>
    ''' Chooses which set of default FTP settings CheckWeb fills in. UCase makes the match
    ''' case-insensitive. Any value other than "LTD", including an unset one, takes the second set.
    ''' </summary>
    Public WebHost As String
    ''' <summary>
    ''' ANSI Win32 call that reads one key from an INI-format file. It returns the number of
    ''' characters copied into the padded buffer, or the default text when the key is absent.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String,
                                                                                                      ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Private Declare Function GetDesktopWindow Lib "user32" () As Integer


    ' This function will return TRUE if there is a new version (tell me), it will also ask if you want to download said new version and will do it, 
    ' otherwise, it will just return FALSE. The first time it is run each day, it will do the check, subsequent calls on the same day return FALSE. 
    ' Pass TRUE for eg CheckNow to force the check.  UpdateTxt is the "what's new" text, FileSizeIn just give the user a rough idea of the 
    ' size of the file and must be in Mb.  InstallStub is the app and the .inf and .exe that the user must have to do the upate.
    Public Function CheckWeb(CheckNow As Boolean,
                             UpdateTxt As String,
                             FileSizeIn As Integer,
                             InstallStub As String,
                             Optional FTPPath As String = "",
                             Optional FTPUser As String = "",
                             Optional FTPPwd As String = "") _
            As Boolean
        Dim RetVal As Boolean
        Dim myUpdateInfo As String
        Dim InfFile As String = ""
        Dim WhatsNew As String
        Dim NewFile As String
        Dim NewVersion As String
        Dim NewLast As String
        Dim FSize As Integer
        Dim GetINI As String
        Dim INILen As Integer
        Dim i As Integer
        ' Created up front. It is released unused when the once-a-day check returns early.
        Dim UpdateCheck As New JaldeTor.frmUpdate

        'Set the pointers and defaults
        RetVal = False
        ' Local application data folder, given a trailing backslash so file names can be appended
        ' directly.
        myUpdateInfo = Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)
        If Right(myUpdateInfo, 1) <> "\" Then
            myUpdateInfo = myUpdateInfo & "\"
        End If

        ' Only empty optional arguments are replaced, so a caller's own FTPPath, FTPUser or FTPPwd
        ' always wins.
        Select Case UCase(WebHost)
            Case "LTD"
                If FTPUser = "" Then
                    FTPUser = "<FTP_USER>"
                End If
                If FTPPwd = "" Then
                    FTPPwd = "<FTP_PASSWORD>"
                End If
                If FTPPath = "" Then
                    FTPPath = "www.downloads-one.example/public_html/downloads"
                End If
            Case Else
                If FTPUser = "" Then
                    FTPUser = "<FTP_USER_2>"
                End If
                If FTPPwd = "" Then
                    FTPPwd = "<FTP_PASSWORD_2>"
                End If
                If FTPPath = "" Then
                    FTPPath = "www.downloads-two.example/Web/Download"
                End If
        End Select

        For i = 1 To 1
            ' The local state file is InstallStub plus ".LIU", and its companion copy strips those
            ' four characters. For example, "Setup" gives "Setup.LIU" and "Setup.inf".
            InfFile = InstallStub & ".LIU"
            If Not File.Exists(myUpdateInfo & InfFile) Then
                Using BaseFile As New StreamWriter(myUpdateInfo & InfFile, True)
                    BaseFile.WriteLine("; This file is read by JaldeTor.NET.DLL")
                    BaseFile.WriteLine("; It was not provided by the Install Suite")
                    BaseFile.WriteLine("; A compare copy of " & Mid(InfFile, 1, Len(InfFile) - 4) & ".inf is stored on the web site")
                    BaseFile.WriteLine("")
                    BaseFile.WriteLine("[Version]")
                    BaseFile.WriteLine("Version=" & Left(myBuildInfo.FileVersion, InStrRev(myBuildInfo.FileVersion, ".") - 1))
                    BaseFile.WriteLine("DOR=" & Format(Now(), "yyyy-MM-dd"))
                    BaseFile.WriteLine("FileSize1=" & FileSizeIn)
                    BaseFile.WriteLine("FileSize2=Mb")
                    BaseFile.WriteLine("CloseProgramBeforeUpdate=Yes")
                    BaseFile.Close()
                End Using
                ' The seed file is created only when missing, then copied to the .inf name so both
                ' files exist for the rewrite test below.
                FileCopy(myUpdateInfo & InfFile, myUpdateInfo & Left(InfFile, Len(InfFile) - 4) & ".inf")
            End If
        Next i

        ' Get the previous web copy
        GetINI = Space(32768)
        ' Each read takes Left(buffer, returned length) to drop the space padding. A missing
        ' WhatsNew key yields UpdateTxt itself, so a freshly seeded file does not differ on that
        ' key.
        INILen = GetPrivateProfileString("Version", "WhatsNew", UpdateTxt, GetINI, Len(GetINI), myUpdateInfo & InfFile)
        WhatsNew = Left(GetINI, INILen)

        GetINI = Space(512)
        INILen = GetPrivateProfileString("Version", "FileSize1", "10", GetINI, Len(GetINI), myUpdateInfo & InfFile)
        ' FileSize1 falls back to "10" when the key is absent.
        FSize = CInt(Left(GetINI, INILen))

        GetINI = Space(512)
        INILen = GetPrivateProfileString("Version", "DownloadFile", InstallStub & ".exe", GetINI, Len(GetINI), myUpdateInfo & InfFile)
        NewFile = Left(GetINI, INILen)

        GetINI = Space(512)
        INILen = GetPrivateProfileString("Version", "Version", "0.0.0", GetINI, Len(GetINI), myUpdateInfo & InfFile)
        NewVersion = Left(GetINI, INILen)

        ' Update the local copy for subsequent enquiries
        If File.Exists(myUpdateInfo & InfFile) Then
            ' A missing .inf is restored from the .LIU. Copy errors are swallowed so the check can
            ' continue.
            If Not File.Exists(myUpdateInfo & Mid(InfFile, 1, Len(InfFile) - 4) & ".inf") Then
                Try
                    FileCopy(myUpdateInfo & InfFile, myUpdateInfo & Left(InfFile, Len(InfFile) - 4) & ".inf")
                Catch
                End Try
            End If
        End If
        If File.Exists(myUpdateInfo & InfFile) And File.Exists(myUpdateInfo & Mid(InfFile, 1, Len(InfFile) - 4) & ".inf") Then
            If WhatsNew <> UpdateTxt Or NewVersion <> myBuildInfo.FileVersion Then
                WhatsNew = UpdateTxt
                NewVersion = myBuildInfo.FileVersion
                Using objWriter As System.IO.TextWriter = File.CreateText(myUpdateInfo & InfFile)
                    objWriter.WriteLine("; This file is read by JaldeTor.NET.DLL")
                    objWriter.WriteLine("; A compare copy of " & Mid(InfFile, 1, Len(InfFile) - 4) & ".inf is stored on the web site")
                    objWriter.WriteLine("")
                    objWriter.WriteLine("[Version]")
                    objWriter.WriteLine("Version=" & NewVersion)
                    objWriter.WriteLine("DOR=" & Format(Now(), "yyyy-MM-dd"))
                    objWriter.WriteLine("FileSize1=" & FileSizeIn)
                    objWriter.WriteLine("FileSize2=Mb")
                    objWriter.WriteLine("WhatsNew=" & WhatsNew)
                    objWriter.WriteLine("CloseProgramBeforeUpdate=Yes")
                    objWriter.Close()
                End Using
            End If
        Else
        End If

        ' Do the check
        NewLast = GetSetting("JaldeTor", InstallStub, "Last", "1945-11-18")
        If CheckNow = True Then
            UpdateCheck.SetTellMe(True)
        Else
            ' The last check date is kept in the registry under InstallStub. A zero-day difference
            ' means a check already finished today, so False is returned at once without saving.
            ' CheckNow skips this test.
            If DateDiff("d", NewLast, Format(Now(), "yyyy-MM-dd")) = 0 Then
                UpdateCheck = Nothing
                Return RetVal
            End If
        End If
        ' The running assembly's path is handed to the form; ShellStart relaunches it after an
        ' update.
        UpdateCheck.SetLocalProg(System.Reflection.Assembly.GetExecutingAssembly().Location)
        i = 0
        If If(Environ("ApplicationData"), "") <> "" Then
            Console.WriteLine(Format(i, "00") & " - " & Environ("ApplicationData"))
        End If
        UpdateCheck.SetLocalINI(myUpdateInfo)
        If Not Directory.Exists(myUpdateInfo) Then
            MkDir(myUpdateInfo)
        End If
        If Right(myUpdateInfo, 1) <> "\" Then
            UpdateCheck.SetLocalINI(myUpdateInfo & "\")
        End If
        ' This last SetLocalINI call sets the value actually used: the full path of the .LIU file,
        ' which must exist for the check to go on.
        UpdateCheck.SetLocalINI(myUpdateInfo & InfFile)
        If File.Exists(UpdateCheck.GetLocalINI) Then
            UpdateCheck.SetLocalVer(NewVersion)
            UpdateCheck.SetWebAddr(FTPPath)
            UpdateCheck.SetUser(FTPUser)
            UpdateCheck.SetPassword(FTPPwd)

            ' When CheckAll returns True, GetStandalone is polled. Application.DoEvents keeps the
            ' form responsive while waiting. A value of 2 ends the whole process at once. The -1
            ' loop waits in one-second steps. Any other final value relaunches the program and
            ' ends this instance, so CheckWeb never returns on this path.
            If UpdateCheck.CheckAll = True Then
                While UpdateCheck.GetStandalone = 0
                    Threading.Thread.Sleep(500)
                    Application.DoEvents()
                End While
                If UpdateCheck.GetStandalone = 2 Then
                    End
                End If
                While UpdateCheck.GetStandalone = -1
                    Threading.Thread.Sleep(1000)
                    Application.DoEvents()
                    RetVal = True
                End While
                If UpdateCheck.GetStandalone = 2 Then
                    End
                End If
                ShellStart(UpdateCheck.GetLocalProg, "", False, True)
                End
            End If
        End If
        UpdateCheck = Nothing
        ' The date is saved only when no update was pursued. An interrupted or ended check is
        ' therefore retried on the next call the same day.
        SaveSetting("JaldeTor", InstallStub, "Last", Format(Now(), "yyyy-MM-dd"))

        Return RetVal
    End Function

    ''' <summary>
    ''' Starts a file or program through the shell, optionally elevated, and reports whether the
    ''' shell accepted it.
    ''' </summary>
    Public Function ShellStart(Parm As String,
                               Optional Arg As String = "",
                               Optional AsAdmin As Boolean = False,
                               Optional SaySo As Boolean = True) _
            As Boolean
        Dim hwnd As Integer
        Dim RetVal As Boolean
        Dim lResult As Integer

        RetVal = False
        ' An empty or Nothing Parm returns False without calling the shell or showing any message.
        If Len(If(Parm, "")) = 0 Then
        Else
            hwnd = GetDesktopWindow()
            If AsAdmin Then
                ' The "runas" verb asks Windows to start the target with elevation. Show command
                ' 10 lets the started program use its default window state.
                lResult = ShellExecute(hwnd, "runas", Parm, Arg, "", 10)
            Else
                lResult = ShellExecute(hwnd, "Open", Parm, Arg, "", 10)
            End If
            Application.DoEvents()
            ' The one-second pause, with message pumping on both sides, gives the started program
            ' time to appear before the caller continues or ends.
            System.Threading.Thread.Sleep(1000)
            Application.DoEvents()
            ' ShellExecute reports success with a value above 32; smaller values are error codes.
            ' On failure SaySo decides whether msgBox.Box names the file that could not start.
            If lResult <= 32 Then
                If SaySo Then
                    msgBox.Box("'" & Parm & "' cannot be started", "Bad Filename", msgBox.BtnOK, msgBox.IdInformation)
                End If
            Else
                RetVal = True
            End If
        End If

        Return RetVal
    End Function

End Module
