Imports System.ComponentModel
Imports Microsoft.SqlServer.Management.Smo
Imports System.IO
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Module DoUpdates
    Public NewStyle As Boolean 'True="PROVIDER=Microsoft.ACE.OLEDB.12.0;" False="PROVIDER=Microsoft.Jet.OLEDB.4.0;"
    Public WebHost As String

    Private Declare Function GetPrivateProfileString Lib "kernel32" _
        Alias "GetPrivateProfileStringA" ( _
        ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpDefault As String, _
        ByVal lpReturnedString As String, _
        ByVal nSize As Integer, _
        ByVal lpFileName As String) As Integer

    Public objCommonData As CommonData
    Public ALLini As String 'C:\Documents and Settings\All Users\
    Public MYini As String  'C:\Documents and Settings\[user]\MELSAVIA\[app name]\

    ''' <summary>
    ''' Tries OLE DB providers on MyDS until one opens, closes the connection again and returns the
    ''' provider prefix; the caller adds Data Source itself. It returns "" or "Unknown" on failure,
    ''' and in both cases the connection string is cleared.
    ''' </summary>
    Public Function SetProvider(ByRef MyCn As OleDb.OleDbConnection, ByRef MyDS As String) As String
        Dim ThisProvider As String = ""
        ' These flags are Static, so a flag set by an earlier call still counts in later calls.
        ' The first flag that matches the extension, checked in the order A, C, D, B, decides the
        ' result.
        Static B As Boolean
        Static C As Boolean
        Static D As Boolean

        Static A As Boolean
        SetProvider = ""

On Error GoTo Err_V3

Start:
        Application.DoEvents()
        If Len(ThisProvider) > 0 Then
            ' ThisProvider is empty on entry, so these checks only run after a successful open in
            ' this call. The extension test looks only at the last letters, with no dot and in any
            ' case, so "x.mdb" and "xmdb" both match "MDB".
            If A And (Right(UCase(MyDS), 5) = "ACCDR" Or Right(UCase(MyDS), 5) = "ACCDE" Or Right(UCase(MyDS), 5) = "ACCDB" Or Right(UCase(MyDS), 3) = "MDB") Then
                SetProvider = "PROVIDER=Microsoft.ACE.OLEDB.12.0;"
                NewStyle = True
                Exit Function
            End If
            If C And (Right(UCase(MyDS), 5) = "ACCDR" Or Right(UCase(MyDS), 5) = "ACCDE" Or Right(UCase(MyDS), 5) = "ACCDB" Or Right(UCase(MyDS), 3) = "MDB") Then
                SetProvider = "PROVIDER=Microsoft.ACE.OLEDB.12.0;"
                NewStyle = True
                Exit Function
            End If
            If D And (Right(UCase(MyDS), 5) = "ACCDR" Or Right(UCase(MyDS), 5) = "ACCDE" Or Right(UCase(MyDS), 5) = "ACCDB" Or Right(UCase(MyDS), 3) = "MDB") Then
                SetProvider = "PROVIDER=Microsoft.ACE.OLEDB.12.0;"
                NewStyle = True
                Exit Function
            End If
            ' Jet 4.0 is returned only for MDB files; ACCDB, ACCDE and ACCDR need the ACE
            ' provider.
            If B And Right(UCase(MyDS), 3) = "MDB" Then
                SetProvider = "PROVIDER=Microsoft.Jet.OLEDB.4.0;"
                NewStyle = False
                Exit Function
            End If
            ' Any other extension, such as MDE, takes the provider that opened it.
            SetProvider = ThisProvider
            Exit Function
        End If

        'unless we find otherwise, there has been a corruption in thes database, Jet 4 says it is not a database that 
        'it recognises and Provider Microsoft.Jet.OLEDB.4.0 works
        'with the new db's corruption is most likely and this procedure will probably cause an error in the db for the user

        On Error Resume Next

        ' From here on each failed Open is cleared and the next attempt is made. The first success
        ' jumps to V2, so V1 and V3 are reached only if an earlier identical attempt failed.
        MyCn.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" & MyDS & ";"
        MyCn.Open()
        If Err.Number = 0 Then GoTo V2 Else Err.Clear() 'This opens fine when the database is ACCDB or ACCDR

        MyCn.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" & MyDS & ";"
        MyCn.Open()
        If Err.Number = 0 Then GoTo V1 Else Err.Clear()

        MyCn.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" & MyDS & ";"
        MyCn.Open()
        If Err.Number = 0 Then GoTo V3 Else Err.Clear()

        MyCn.ConnectionString = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=" & MyDS & ";"
        MyCn.Open()
        ' Reached only when all three ACE attempts failed. If Jet also fails, Err still holds that
        ' failure for the message at Err_V4.
        If Err.Number = 0 Then GoTo V4 Else GoTo Err_V4 '...its a bad database.

V1:
        Application.DoEvents()
        MyCn.Close()
        ThisProvider = "PROVIDER=Microsoft.ACE.OLEDB.12.0;"
        A = True
        GoTo Start

V2:
        Application.DoEvents()
        MyCn.Close()
        ThisProvider = "PROVIDER=Microsoft.ACE.OLEDB.12.0;"
        C = True
        GoTo Start

V3:
        Application.DoEvents()
        MyCn.Close()
        ThisProvider = "PROVIDER=Microsoft.ACE.OLEDB.12.0;"
        D = True
        GoTo Start

V4:
        Application.DoEvents()
        MyCn.Close()
        ThisProvider = "PROVIDER=Microsoft.Jet.OLEDB.4.0;"
        B = True
        GoTo Start


Err_V3:
        ' Reached only through On Error GoTo Err_V3, which is in force before the Resume Next
        ' above. SetProvider stays "".
        msgBox.Box(Err.Number & " - " & Err.Description, "Bad Provider in Connection String", msgBox.BtnOK, msgBox.IdCritical)
        MyCn.ConnectionString = ""
        Exit Function


Err_V4:
        msgBox.Box("Err Number: " & Err.Number & vbCrLf & Err.Description & vbCrLf & " in SetProvider", "Too Bad", msgBox.BtnOK, msgBox.IdCritical)
        SetProvider = "Unknown"
        MyCn.ConnectionString = ""
        Exit Function
    End Function

    Public Sub SetTBFini()
        Dim EditEnvironmentVars As String
        Dim WinPath As String
        Dim sITEM As String
        Dim cFILE As String
        Dim cFILEnum As Integer

        Dim iITEM As Integer

        EditEnvironmentVars = ""
        WinPath = objCommonData.GetWinPath
        If InStr(EditEnvironmentVars, "DEBUG") > 0 Then
            'so that the user may edit the environment variables and add these two lines
            'Windows=c:\winXPSP3
            'WindowsDir=c:\winXPSP3
            'Set EditEnvironmentVars =.t. in talvalor.ini
            'The application will now run and immediately output the users environment variables to AppData\EnvData.TXT
            'it will open automatically in Notepad
            'you must remove the 'Windows' and 'WindowsDir' variables from talvalor.ini
            'otherwise they will be effective in all melsavia applications
            cFILE = Environ("AppData")
            If Right(cFILE, 1) <> "\" Then cFILE = cFILE & "\"
            cFILE = cFILE & "EnvData.TXT"
            cFILEnum = FreeFile()
            FileOpen(cFILEnum, cFILE, OpenMode.Output)
            iITEM = 1
            Do
                sITEM = Environ(iITEM)
                If sITEM <> "" Then PrintLine(cFILEnum, "Environment Variable number " & Format(iITEM, "00") & " - " & sITEM)
                iITEM += 1
            Loop Until sITEM = ""
            FileClose()
            Application.DoEvents()
            Shell("Notepad.EXE """ & cFILE & """", AppWinStyle.MaximizedFocus, False)
            For iITEM = 1 To 10
                Threading.Thread.Sleep(1000)
                Application.DoEvents()
            Next
            Kill(cFILE)
        End If

        'set CommonApplicationData 'C:\ProgramData\MELSAVIA\[App Name]
        'set UserApplicationDate   'C:\Users\[Profile name]\AppData\Local
        'set CommonAppData         'C:\Documents and Settings\All Users\Application Data
        'set UserAppData           'C:\Documents and Settings\[Windows logon profile name]\Application Data

        MYini = objCommonData.GetAppPath & "MELSAVIA\"
        ' MkDir creates only the last folder, so each level is checked and made in turn, parent
        ' first. MYini ends with "\" so later names can be appended directly.
        If Not objCommonData.FileExists(MYini, True) Then MkDir(MYini)
        MYini += My.Application.Info.AssemblyName & "\"
        If Not objCommonData.FileExists(MYini, True) Then MkDir(MYini)

        ' Gives "...\Application Data\<folder>\" with a trailing backslash, made parent first as
        ' above.
        ALLini = objCommonData.GetALLini & "Application Data\"
        If Not objCommonData.FileExists(ALLini, True) Then MkDir(ALLini)
        ALLini = ALLini & "MELSAVIA\"
        If Not objCommonData.FileExists(ALLini, True) Then MkDir(ALLini)
    End Sub

    ''' <summary>
    ''' Rewrites "&lt;InstallStub&gt;.LIU" in the program folder from the caller's values, then
    ''' copies it to "&lt;InstallStub&gt;.inf". SetUpdate is never set True, so callers get False on
    ''' every path.
    ''' </summary>
    Public Function SetUpdate(ByRef CheckNow As Boolean _
                            , ByRef UpdateTxt As String _
                            , ByRef Interval As Integer _
                            , ByRef SizeMB As Integer _
                            , ByRef InstallStub As String _
                            , Optional ByRef FTPPath As Object = Nothing _
                            , Optional ByRef FTPUser As Object = Nothing _
                            , Optional ByRef FTPPwd As Object = Nothing _
                           ) As Boolean
        'SetUpdate performs type 2 of the update process

        ' Each project that needs to use the update function MUST provide a copy of that project.info file
        'Each project that needs to use the update function MUST provide a.inf file and an .inf.bck file
        'These two files must be in the working folder of the project installed
        'These two files MUST be identical
        'These two files MUST be identical on the MELSAVIA web site

        'The .inf file under bin\debug or bin\release is used to update the .inf file in the working folder
        'The .inf.bck file under bin\debug or bin\release is used to update the .inf file on the web site

        'A new .exe must be uploaded to the MELSAVIA web site in the download folder with the correct name
        'This version must have been built against a copy of the .inf on the web site
        'the SizeMB parameter can be incorrect as this will be updated by JaldeTor.dll if required
        'A new .inf file build for the release can be generated if the version is incremented ready

        Dim InfFil As Integer
        Dim INFfilename As String
        Dim WhatsNewtxt As String
        Dim DownloadFiletxt As String
        Dim tmpstr As String
        Dim FileSizeMB As Double
        Dim RC As Integer
        Dim ErrMsg As String
        Dim cUpdate As JaldeTor.frmUpdate

        cUpdate = New JaldeTor.frmUpdate
        SetUpdate = False

        Select Case UCase(WebHost)
            Case "LTD"
                ' Defaults fill only the parameters passed as Nothing; values given by the caller
                ' are kept.
                If IsNothing(FTPUser) Then FTPUser = "ftpuser1"
                If IsNothing(FTPPwd) Then FTPPwd = "YOUR_FTP_PASSWORD"
                If IsNothing(FTPPath) Then FTPPath = "www.company.example/public_html/downloads"
            Case Else
                'uses arbitary login and path until the real project is set up
                If IsNothing(FTPUser) Then
                    FTPUser = "ftpuser2"
                End If
                If IsNothing(FTPPwd) Then FTPPwd = "YOUR_FTP_PASSWORD_2"
                ' The default path is built from FTPUser, so a user passed in by the caller also
                ' changes the path.
                If IsNothing(FTPPath) Then FTPPath = "www.site.example/" & FTPUser & "/Web/Download"
        End Select
        Do
            ' The leading "\" is needed because My.Application.Info.DirectoryPath has no trailing
            ' separator.
            INFfilename = "\" & InstallStub & ".LIU" 'an actual working copy of infile.inf this is read by JaldeTor.DLL
            InfFil = FreeFile()
            On Error Resume Next
            FileOpen(InfFil, My.Application.Info.DirectoryPath & INFfilename, OpenMode.Input)
            If Err.Number Then 'file not open - i.e. not found on my.application.path
                ' Error 53 is "file not found". A missing .LIU is allowed because it is created by
                ' the Output write below. Any other open error ends the function before anything
                ' is written.
                If Err.Number = 53 Then
                    Err.Clear()
                    FileClose(InfFil)
                Else
                    Err.Clear()
                    FileClose(InfFil)
                    cUpdate = Nothing
                    Exit Function
                End If
            End If
        Loop Until True

        On Error GoTo 0
        ' FileClose with no argument closes every file opened through FileOpen, not just InfFil.
        FileClose()

        ' GetPrivateProfileString returns the number of characters copied, so Left(..., RC) cuts
        ' off the unused padding. Values longer than the buffer are truncated.
        WhatsNewtxt = New String(Chr(1), 32768) '32KB arbitary size string
        'Read the WhatsNew value form the current update .inf file (build inf file with the updated version number!)
        RC = GetPrivateProfileString("Version", "WhatsNew", UpdateTxt, WhatsNewtxt, Len(WhatsNewtxt), My.Application.Info.DirectoryPath & INFfilename)
        WhatsNewtxt = Left(WhatsNewtxt, RC) 'holds the contents of WhatsNew

        tmpstr = New String(Chr(1), 512) '512 byte arbitary size string
        'Read the FileSize1 value form the current update version .inf file
        RC = GetPrivateProfileString("Version", "FileSize1", "10", tmpstr, Len(tmpstr), My.Application.Info.DirectoryPath & INFfilename)
        ' Error handling is off here, so a FileSize1 value that is not numeric raises an error to
        ' the caller. A missing key gives the default "10", which becomes 10.0.
        FileSizeMB = CDbl(Left(tmpstr, RC))

        DownloadFiletxt = New String(Chr(1), 512) '512 byte arbitary size string
        'Get a working file name from the recently read working .inf file
        RC = GetPrivateProfileString("Version", "DownloadFile", InstallStub & ".exe", DownloadFiletxt, Len(DownloadFiletxt), My.Application.Info.DirectoryPath & INFfilename)
        DownloadFiletxt = Left(DownloadFiletxt, RC)
        'end of prethe current application exe must be built from the current .inf file on the web site

        tmpstr = New String(Chr(1), 512) '512 byte arbitary size string
        'Read the project version number from the current update version .inf file
        RC = GetPrivateProfileString("Version", "Version", My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Revision, tmpstr, Len(tmpstr), My.Application.Info.DirectoryPath & INFfilename)
        tmpstr = Left(tmpstr, RC)

        ' The file is written from the caller's UpdateTxt and SizeMB, not from the values read
        ' above.
        WhatsNewtxt = UpdateTxt 'UpdateTxt was a quoted string delimited withe |<cr><lf> in normal text
        FileSizeMB = SizeMB 'an Integer value should indicate a minimum size

        tmpstr = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Revision

        'Write to the version .inf file of My.Application.Info.DirectoryPath
        ' this is used as a reference for future test connectivity and content change - a PreRelease Type 2 update
        '[Version]
        'Version=
        '          Version number
        'DOR=
        '          Date the file was released to the customer - not the .inf file or the calling .exe
        'FileSize1=
        '          Set to a typical working installation
        'FileSize2=
        '          [Mb|Gb]
        'WhatsNewtxt=
        '          quoted string delimited with |<cr><lf> in and between the maimr and sub-sentences
        InfFil = FreeFile()
        FileOpen(InfFil, My.Application.Info.DirectoryPath & INFfilename, OpenMode.Output)
        PrintLine(InfFil, "; This file is read by JaldeTor.DLL")
        ' This drops the leading "\" and the 4-character ".LIU"; for example, "\Setup.LIU" (length
        ' 10) gives Mid from 2 for 5 characters, which is "Setup".
        PrintLine(InfFil, "; A compare copy of " & Mid(INFfilename, 2, Len(INFfilename) - 5) & ".inf is stored on the web site")
        PrintLine(InfFil, "")
        PrintLine(InfFil, "[Version]")
        PrintLine(InfFil, "Version=" & tmpstr)
        ' Month abbreviations follow the current culture, so DOR text differs between machines.
        PrintLine(InfFil, "DOR=" & Format(Today, "dd MMM yyyy"))
        PrintLine(InfFil, "FileSize1=" & FileSizeMB)
        PrintLine(InfFil, "FileSize2=Mb")
        PrintLine(InfFil, "WhatsNew=" & WhatsNewtxt)
        PrintLine(InfFil, "CloseProgramBeforeUpdate=Yes")
        FileClose(InfFil)

        'once the developer is happy with the content and the version number as the previous release then the current code
        'can be uploaded and the version number may be changed to update the application version number AND the file length
        FileCopy(My.Application.Info.DirectoryPath & INFfilename, My.Application.Info.DirectoryPath & Left(INFfilename, Len(INFfilename) - 4) & ".inf") 'remove the LIU ext

        cUpdate = Nothing
        Exit Function

    End Function

End Module
