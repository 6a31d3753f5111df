Imports System.IO
Imports System.Net
Imports System.Net.WebClient
Imports System.ComponentModel
Imports System.Threading

''' <summary>
''' Checks a remote server for a newer build of a calling program and offers it for download.
''' CheckAll reads the connection fields from a web page, VersionCheck fetches a version .inf file
''' and compares versions, and the form is shown modally only when the remote version is newer. The
''' download runs asynchronously from the Download button, and its completion handler closes the
''' form. The caller learns the outcome from the Boolean return value and from Stopper, which
''' GetStandalone reports.
''' </summary>
Public Class frmUpdate
  '=====================================================================================
  'Call Syntax
  '  JaldeTor.GetLocalINI
  '  JaldeTor.SetLocalINI(VersionKey)
  '  JaldeTor.GetLocalProg
  '  JaldeTor.SetLocalProg(GetLocalDestination)
  '  JaldeTor.SetLocalVer(GetCurVersion)
  '  JaldeTor.GetMyVer(True) '=====> Please ignore statement to not check
  '  JaldeTor.CancelCaller(True) '=====> Please ignore statement to not check
  '        Then
  '  tubUsers = JaldeTor.VersionCheck
  '=====================================================================================

  '=====================================================================================
  ' Graphical interation with the user
  '=====================================================================================
  ' <Download> Button =========> Load the files from web to local storage
  '
  ' <Close> Button ============> Exit without updating
  '=====================================================================================

  '=====================================================================================
  'Object Calls that can be made
  'JaldeTor.VersionCheck()               This is to check for any updates availble
  'JaldeTor.GetMyVer(True or False)     This is if you want MY version report
  '                                       If you set it using the above syntax
  '                                       then you can quietly call MsgBox
  '                                       the value.
  'JaldeTor.GetLocalINI()                Returns the local full path of the .INI 
  '                                       that contains the 3 Update Version keys
  'JaldeTor.SetLocalINI(Vaule)           Sets the variable from what should be a 
  '                                       Drive:\Path format
  'JaldeTor.GetLocalProg                 Returns the full local path of the .exe 
  '                                       that is checking for updates
  'JaldeTor.SetLocalProg(Vaule)          Sets the variable from what should be a 
  '                                       Path Variable format
  'JaldeTor.SetLocalVer(Vaule)           Sets the variable from what should be the
  '                                       4 part Current Version of the program
  '                                       that is checking for updates
  'JaldeTor.CancelCaller(True or False)  This is if you want your calling program to
  '                                       have the option to know if the answer is no.
  '=====================================================================================

  '=====================================================================================
  ' Public Structure Variables
  '=====================================================================================
  Public MyVer As String = "1.0.0.0"
  ''' <summary>
  ''' Caption for every message box raised here; VersionCheck appends " - " and the file version to
  ''' it.
  ''' </summary>
  Public MsgTitle As String = "JaldeTor.NET"
  ''' <summary>
  ''' Set through GetMyVer; when True, CheckAll shows the running file version in a message box
  ''' before checking.
  ''' </summary>
  Public ReportMyVer As Boolean = False
  '=====================================================================================
  ' Public Class Variables
  '=====================================================================================
  Public EnableCancel As Boolean = False
  ''' <summary>
  ''' Path of the calling program. SetLocalProg ensures it has an extension, and a successful
  ''' download replaces it with the path of the downloaded file.
  ''' </summary>
  Public LocalEXE As String
  ''' <summary>
  ''' Local .ini path. VersionCheck derives the remote .inf name from it and stores the downloaded
  ''' .inf beside it.
  ''' </summary>
  Public LocalPath As String
  ''' <summary>
  ''' Dotted version of the calling program, compared segment by segment against the Version key of
  ''' the downloaded .inf.
  ''' </summary>
  Public LocalVersion As String
  ''' <summary>
  ''' Host plus optional folders. VersionCheck and cmdDownload_Click make it end with "/", so file
  ''' names can be appended directly.
  ''' </summary>
  Public FTPaddr As String
  Public UserName As String
  Public Pwd As String
  ''' <summary>
  ''' Kept as text. Any non-numeric value or value below 1 is replaced by "21" before use.
  ''' </summary>
  Public PortNum As String
  Public FTPpath01 As String
  Public FTPpath02 As String
  ''' <summary>
  ''' Shared 512-character buffer for GetPrivateProfileString; Parmlen receives the number of
  ''' characters actually copied.
  ''' </summary>
  Public Parm As String
  Public Parmlen As Integer
  Public StartAt As String
  ''' <summary>
  ''' Outcome code read through GetStandalone: 0 means nothing was checked, 1 means checked or
  ''' closed normally, 2 means the download failed, and 3 means the user chose Cancel.
  ''' </summary>
  Public Stopper As Integer = 0
  Public ProgId As String
  ''' <summary>
  ''' When True, CheckAll reports "no updates". Failure, No and Cancel paths clear it so that
  ''' message is not shown after them.
  ''' </summary>
  Public bReport As Boolean
  ''' <summary>
  ''' When True, VersionCheck also compares the fourth version segment; otherwise only the first
  ''' three decide.
  ''' </summary>
  Public bCheck4 As Boolean = False
  '=====================================================================================
  'Private Class Variables
  '=====================================================================================
  Private FilePathName As String
  Private Filename As String
  Private FormName As String
  Private NewVersion As String
  Private OldVersion As String
  ''' <summary>
  ''' Set by the download completion handler or the Close button, and returned by VersionCheck once
  ''' ShowDialog ends.
  ''' </summary>
  Private XfrSuccess As Boolean
  Private Started As String

  '=====================================================================================
  ' Private Structure Variables
  '=====================================================================================
  Private Structure ControlPositionType
    ''' <summary>
    ''' Design-time geometry of one control, captured by SaveSizes and restored by ResizeControls.
    ''' </summary>
    Dim Left As Integer
    Dim Top As Integer
    Dim Width As Integer
    Dim Height As Integer
    Dim FontSize As Single
  End Structure
#Disable Warning IDE1006 ' Naming Styles
  ''' <summary>
  ''' Filled from index 1 upward in Me.Controls order. Entry 0 stays unused, which is why ReDim uses
  ''' Count and not Count - 1.
  ''' </summary>
  Private m_ControlPositions() As ControlPositionType
#Enable Warning IDE1006 ' Naming Styles
  '============================================================================================================
  ' This code automatically resizes controls
  '============================================================================================================
  Private mySize As Integer
  ''' <summary>
  ''' Puts the form and every control back to the geometry captured by SaveSizes. Entries are
  ''' matched by position only, so Me.Controls must keep the same order and count as when the sizes
  ''' were saved.
  ''' </summary>
  Public Sub ResizeControls()
    ' While minimised, the form reports tiny dimensions, and applying the saved layout then could
    ' leave controls unusable.
    If Me.WindowState = FormWindowState.Minimized Then Return ' This keeps Controls from going invisible

    ' Reposition the controls.
    Me.Width = m_FormWid
    Me.Height = m_FormHgt
    Me.Font = New System.Drawing.Font(Me.Font.FontFamily, m_Font)

    Dim i As Integer = 1

    For Each ctl As Control In Me.Controls
      ' Index i walks in step with the For Each, starting at 1 just as SaveSizes did.
      With m_ControlPositions(i)
        ctl.Left = .Left
        ctl.Top = .Top
        ctl.Width = .Width
        ctl.Height = .Height
      End With
      i += 1
    Next ctl
    ' Lets the form repaint at once after all the bounds changes.
    Application.DoEvents()
  End Sub

  ''' <summary>
  ''' Captures the form size, its font size and each control's bounds. It runs once from the Load
  ''' handler, so the design layout becomes the reference that ResizeControls restores.
  ''' </summary>
  Private Sub SaveSizes()
    ' Count + 1 slots, because entries are stored from index 1 to Count.
    ReDim m_ControlPositions(Me.Controls.Count)
    Dim i As Integer = 1
    For Each ctl As Control In Me.Controls
      With m_ControlPositions(i)
        .Left = ctl.Left
        .Top = ctl.Top
        .Width = ctl.Width
        .Height = ctl.Height
        .FontSize = ctl.Font.Size
      End With
      i += 1
    Next ctl

    m_FormWid = Me.Width
    m_FormHgt = Me.Height
    m_Font = Me.Font.Size
  End Sub
  ''' <summary>
  ''' Downloads the remote &lt;name&gt;.inf, reads its [Version] keys and compares Version with
  ''' LocalVersion. It returns True only when the form was shown and the download then completed.
  ''' All other paths return False, with Stopper set to 1 or 3, or to 2 after a failed download.
  ''' </summary>
  Public Function VersionCheck() As Boolean
    Dim FilePathName As String = ""
    Dim NewVersion As String = ""
    Dim OldVersion As String = ""
    Dim DOR As String = ""
    Dim FileSize01 As String = ""
    Dim FileSize02 As String = ""
    Dim Whatsnew As String = ""
    Dim FTPdir As String = ""
    Dim FTPfile As String = ""
    Dim LocalFILEdir As String = ""
    Dim RetainVersionCode As String = ""
    Dim DownFile As String = ""
    Dim iOldCnt As Integer
    Dim iNewCnt As Integer
    Dim iOldNum As Integer
    Dim iNewNum As Integer
    Dim iOldPnt As Integer
    Dim iNewPnt As Integer
    Dim SaveMsg As String

    '=====================================================================================
    Dim HisVer As String
    ' Only the final assignment to MyVer is kept: the FileVersion of the assembly this code runs
    ' in.
    Dim ThisAssem As System.Reflection.Assembly = _
    System.Reflection.Assembly.GetExecutingAssembly()
    Dim sVersion As String = ThisAssem.Location
    Dim VersionInformation As FileVersionInfo = _
             FileVersionInfo.GetVersionInfo(sVersion)
    MyVer = "File Name: " & VersionInformation.FileName
    MyVer = "Company Name: " & VersionInformation.CompanyName
    MyVer = "File Description: " & VersionInformation.FileDescription
    MyVer = "File Version: " & VersionInformation.FileVersion
    MyVer = "File Language: " & VersionInformation.Language
    MyVer = "File Product Name: " & VersionInformation.ProductName
    MyVer = "File Product Version: " & VersionInformation.ProductVersion
    MyVer = VersionInformation.FileVersion
    '=====================================================================================

    MsgTitle &= " - " & MyVer

    VersionCheck = False
    ' Strips the folder and a four-character extension from LocalEXE. For example,
    ' "C:\App\Tool.exe" has its last "\" at 7 and length 15, so Mid(…, 8, 4) gives "Tool".
    ProgId = Mid(LocalEXE, InStrRev(LocalEXE, "\") + 1, (Len(LocalEXE) - InStrRev(LocalEXE, "\")) - 4)
    HisVer = Mid(LocalPath, InStrRev(LocalPath, "\") + 1, (Len(LocalPath) - InStrRev(LocalPath, "\")) - 4)
    NewVersion = "none"
    OldVersion = "none"
    Filename = Strings.Left(LocalPath, InStrRev(LocalPath, "\"))
    OldVersion = LocalVersion
    FilePathName = LocalPath
    ' Swaps the .ini extension for "inf" and keeps only the file name. For example,
    ' "C:\App\Tool.ini" becomes "C:\App\Tool.inf", and then Right(…, 15 - 7) gives "Tool.inf".
    FTPdir = Strings.Left(FilePathName, InStrRev(FilePathName, ".")) & "inf"
    FTPdir = Strings.Right(FTPdir, Len(FTPdir) - InStrRev(FTPdir, "\"))

    ' With no address set, a default host with both folders is used. Otherwise a trailing "/" is
    ' ensured and each non-empty folder is appended with its own "/".
    If Len(FTPaddr & "") = 0 Then
      FTPaddr = "www.software-vendor.example/" & FTPpath01 & "/" & FTPpath02 & "/"
    Else
      If Strings.Right(FTPaddr, 1) <> "/" Then
        FTPaddr &= "/"
      End If
      If Len(FTPpath01) <> 0 Then
        FTPaddr = FTPaddr & FTPpath01 & "/"
      End If
      If Len(FTPpath02) <> 0 Then
        FTPaddr = FTPaddr & FTPpath02 & "/"
      End If
    End If
    ' IsNumeric is checked first so the CInt below cannot be given non-numeric text.
    If Not IsNumeric(PortNum) Then
      PortNum = "21"
    End If
    If CInt(PortNum) < 1 Then
      PortNum = "21"
    End If

    Started = Now
    Dim MyWebClient As New System.Net.WebClient()
    ' The Using block disposes the client after the synchronous .inf download, whether or not it
    ' succeeded.
    Using MyWebClient
      MyWebClient.Credentials = New System.Net.NetworkCredential(UserName, Pwd)

      Try
        ' The .inf is saved into the folder of LocalPath under the same file name it has on the
        ' server.
        MyWebClient.DownloadFile("http://" & FTPaddr & FTPdir, Strings.Left(FilePathName, InStrRev(FilePathName, "\")) & FTPdir)
      Catch ex As Exception
        Console.WriteLine(ex.Message)
        ' Second attempt with "public_html/" removed from the address. A failure here ends the
        ' check through NotEqual, without comparing versions.
        FTPaddr = FTPaddr.Replace("public_html/", "")
        Try
          MyWebClient.DownloadFile("http://" & FTPaddr & FTPdir, Strings.Left(FilePathName, InStrRev(FilePathName, "\")) & FTPdir)
        Catch ex2 As Exception
          Console.WriteLine(ex2.Message)
          msgBox.Box("'" & FTPdir & "' could not be downloaded" & vbNewLine & _
          "The check for updates was not completed", MsgTitle, msgBox.BtnContinue, msgBox.IdInformation)
          bReport = False
          GoTo NotEqual
        End Try
      End Try
    End Using

    OldVersion = LocalVersion

    ' From here on, FilePathName points at the local copy of the .inf, which every
    ' GetPrivateProfileString call below reads.
    FilePathName = Strings.Left(FilePathName, InStrRev(FilePathName, "\")) & FTPdir

    ' Each key follows the same pattern: refill the buffer with 512 spaces, read it with an empty
    ' default, and keep the first Parmlen characters. A missing key therefore yields "", and
    ' longer values are cut to the buffer size.
    Parm = Space(512)
    Parmlen = Len(Parm)
    Parmlen = SafeNativeMethods.GetPrivateProfileString("Version", "Version", "", Parm, Len(Parm), FilePathName)
    NewVersion = Strings.Left(Parm, Parmlen)

    Me.NewVersion = NewVersion

    Parm = Space(512)
    Parmlen = Len(Parm)
    Parmlen = SafeNativeMethods.GetPrivateProfileString("Version", "DOR", "", Parm, Len(Parm), FilePathName)
    DOR = Strings.Left(Parm, Parmlen)

    Parm = Space(512)
    Parmlen = Len(Parm)
    Parmlen = SafeNativeMethods.GetPrivateProfileString("Version", "FileSize1", "", Parm, Len(Parm), FilePathName)
    FileSize01 = Strings.Left(Parm, Parmlen)

    Parm = Space(512)
    Parmlen = Len(Parm)
    Parmlen = SafeNativeMethods.GetPrivateProfileString("Version", "FileSize2", "", Parm, Len(Parm), FilePathName)
    FileSize02 = Strings.Left(Parm, Parmlen)

    Parm = Space(512)
    Parmlen = Len(Parm)
    Parmlen = SafeNativeMethods.GetPrivateProfileString("Version", "Whatsnew", "", Parm, Len(Parm), FilePathName)
    ' "- | -" marks line breaks in the Whatsnew value, and leading breaks are removed. For
    ' example, "- | -Fix A- | -Fix B" becomes "Fix A" and "Fix B" on two lines.
    SaveMsg = Replace(Strings.Left(Parm, Parmlen), "- | -", vbNewLine)
    Do While Strings.Left(SaveMsg, 2) = vbNewLine
      SaveMsg = Strings.Right(SaveMsg, Len(SaveMsg) - 2)
    Loop
    Whatsnew = SaveMsg

    Parm = Space(512)
    Parmlen = Len(Parm)
    Parmlen = SafeNativeMethods.GetPrivateProfileString("Version", "DownloadSite", "", Parm, Len(Parm), FilePathName)
    FTPfile = Strings.Left(Parm, Parmlen)

    Parm = Space(512)
    Parmlen = Len(Parm)
    Parmlen = SafeNativeMethods.GetPrivateProfileString("Version", "DownloadPath", "", Parm, Len(Parm), FilePathName)
    LocalFILEdir = Strings.Left(Parm, Parmlen)
    ' With no DownloadPath key, downloads go to an "Updates\" folder next to the .inf. The path
    ' ends in "\", which the folder-creation loop in cmdDownload_Click relies on.
    If Len(LocalFILEdir) = 0 Then
      LocalFILEdir = Strings.Left(FilePathName, InStrRev(FilePathName, "\")) & "Updates\"
    End If

    Parm = Space(512)
    Parmlen = Len(Parm)
    Parmlen = SafeNativeMethods.GetPrivateProfileString("Version", "DownloadFile", "", Parm, Len(Parm), FilePathName)
    DownFile = Strings.Left(Parm, Parmlen)
    ' With no DownloadFile key, the .inf name is reused with "exe": "Tool.inf" becomes "Tool.exe".
    If Len(DownFile) = 0 Then
      DownFile = Strings.Left(FTPdir, InStrRev(FTPdir, ".")) & "exe"
    End If

    Parm = Space(512)
    Parmlen = Len(Parm)
    ' A CloseProgramBeforeUpdate value of "yes", in any case, makes BeginUpdate ask the user
    ' before showing details.
    Parmlen = SafeNativeMethods.GetPrivateProfileString("Version", "CloseProgramBeforeUpdate", "", Parm, Len(Parm), FilePathName)
    RetainVersionCode = Strings.Left(Parm, Parmlen)

    ' An empty local or remote version cannot be compared and is treated as up to date.
    If (OldVersion = "") Or (NewVersion = "") Then
      GoTo NotEqual
    End If
    ' Compares versions numerically, one dotted segment at a time, so "1.2.10" is newer than
    ' "1.2.3". At each step, the first unequal segment decides: smaller local means BeginUpdate,
    ' larger means NotEqual. Segments missing at the end or left empty count as 0, so "1.2" equals
    ' "1.2.0". Each segment must be numeric text for CInt.
    iOldCnt = 1
    iNewCnt = 1

    iOldPnt = InStr(iOldCnt, OldVersion, ".", vbBinaryCompare)
    If iOldPnt = 0 Then
      iOldPnt = Len(OldVersion) + 1
    End If
    ' The segment ends at the next "." or one past the end. When that position is not beyond the
    ' start, the segment is empty or past the string, and it counts as 0.
    If iOldPnt > iOldCnt Then
      iOldNum = CInt(Mid(OldVersion, iOldCnt, iOldPnt - iOldCnt))
    Else
      iOldNum = 0
      iOldCnt = iOldCnt - 1
    End If

    iNewPnt = InStr(iNewCnt, NewVersion, ".", vbBinaryCompare)
    If iNewPnt = 0 Then
      iNewPnt = Len(NewVersion) + 1
    End If
    If iNewPnt > iNewCnt Then
      iNewNum = CInt(Mid(NewVersion, iNewCnt, iNewPnt - iNewCnt))
    Else
      iNewNum = 0
      iNewCnt = iNewCnt - 1
    End If

    If iOldNum < iNewNum Then
      GoTo BeginUpdate
    End If
    If iOldNum > iNewNum Then
      GoTo NotEqual
    End If

    ' Move both cursors past the dot that ended the previous segment.
    iOldCnt = iOldPnt + 1
    iNewCnt = iNewPnt + 1

    iOldPnt = InStr(iOldCnt, OldVersion, ".", vbBinaryCompare)
    If iOldPnt = 0 Then
      iOldPnt = Len(OldVersion) + 1
    End If
    If iOldPnt > iOldCnt Then
      iOldNum = CInt(Mid(OldVersion, iOldCnt, iOldPnt - iOldCnt))
    Else
      iOldNum = 0
      iOldCnt = iOldCnt - 1
    End If

    iNewPnt = InStr(iNewCnt, NewVersion, ".", vbBinaryCompare)
    If iNewPnt = 0 Then
      iNewPnt = Len(NewVersion) + 1
    End If
    If iNewPnt > iNewCnt Then
      iNewNum = CInt(Mid(NewVersion, iNewCnt, iNewPnt - iNewCnt))
    Else
      iNewNum = 0
      iNewCnt = iNewCnt - 1
    End If

    If iOldNum < iNewNum Then
      GoTo BeginUpdate
    End If
    If iOldNum > iNewNum Then
      GoTo NotEqual
    End If

    iOldCnt = iOldPnt + 1
    iNewCnt = iNewPnt + 1

    iOldPnt = InStr(iOldCnt, OldVersion, ".", vbBinaryCompare)
    If iOldPnt = 0 Then
      iOldPnt = Len(OldVersion) + 1
    End If
    If iOldPnt > iOldCnt Then
      iOldNum = CInt(Mid(OldVersion, iOldCnt, iOldPnt - iOldCnt))
    Else
      iOldNum = 0
      iOldCnt = iOldCnt - 1
    End If

    iNewPnt = InStr(iNewCnt, NewVersion, ".", vbBinaryCompare)
    If iNewPnt = 0 Then
      iNewPnt = Len(NewVersion) + 1
    End If
    If iNewPnt > iNewCnt Then
      iNewNum = CInt(Mid(NewVersion, iNewCnt, iNewPnt - iNewCnt))
    Else
      iNewNum = 0
      iNewCnt = iNewCnt - 1
    End If

    If iOldNum < iNewNum Then
      GoTo BeginUpdate
    End If
    If iOldNum > iNewNum Then
      GoTo NotEqual
    End If

    ' Without bCheck4, both numbers still hold the equal third segment, so the test below fails
    ' and control falls through to NotEqual.
    If bCheck4 Then
      iOldCnt = iOldPnt + 1
      iNewCnt = iNewPnt + 1

      iOldPnt = InStr(iOldCnt, OldVersion, ".", vbBinaryCompare)
      If iOldPnt = 0 Then
        iOldPnt = Len(OldVersion) + 1
      End If
      If iOldPnt > iOldCnt Then
        iOldNum = CInt(Mid(OldVersion, iOldCnt, iOldPnt - iOldCnt))
      Else
        iOldNum = 0
        iOldCnt = iOldCnt - 1
      End If

      iNewPnt = InStr(iNewCnt, NewVersion, ".", vbBinaryCompare)
      If iNewPnt = 0 Then
        iNewPnt = Len(NewVersion) + 1
      End If
      If iNewPnt > iNewCnt Then
        iNewNum = CInt(Mid(NewVersion, iNewCnt, iNewPnt - iNewCnt))
      Else
        iNewNum = 0
        iNewCnt = iNewCnt - 1
      End If
    End If

    ' Only a newer fourth segment reaches here as an update. Equal or older versions drop into
    ' NotEqual.
    If iOldNum < iNewNum Then GoTo BeginUpdate

' Up-to-date path: it clears the detail fields, disables Download and falls through to EndEnd,
' which calls Close.
NotEqual:
    cmdDownload.Enabled = False
    txtUpdateVersion.Text = NewVersion
    txtUpdateFileName.Text = ""
    txtUpdateDate.Text = ""
    txtUpdateSize.Text = ""
    txtUpdateInfo.Text = ""
    DwnLoadSite.Text = ""
    DwnLoadPath.Text = ""
    DwnLoadFile.Text = ""
    CloseB4Update.Text = ""
    lblStatus.Text = "Status: You are Up to Date"
    VersionCheck = False
    Stopper = 1
    GoTo EndEnd

' Update path. It fills the form from the .inf values and shows it modally, and the result is
' decided by the Download or Close handlers.
BeginUpdate:
    If UCase(RetainVersionCode) = "YES" Then
      If EnableCancel Then
        ' Cancel is offered only when the caller enabled it through CancelCaller.
        SaveMsg = msgBox.Box("A new version is available" & vbNewLine & _
        "Do you wish to view the changes?", MsgTitle, _
       msgBox.BtnYes + msgBox.BtnNo + msgBox.BtnCancel, msgBox.IdQuestion)
      Else
        SaveMsg = msgBox.Box("A new version is available" & vbNewLine & _
        "Do you wish to view the changes?", MsgTitle, _
       msgBox.BtnYes + msgBox.BtnNo, msgBox.IdQuestion)
      End If
      ' No and Cancel both jump to NewEnd, which skips Close. They differ only in Stopper: 1 for
      ' No and 3 for Cancel.
      If msgBox.AnsNo = CInt(SaveMsg) Then
        bReport = False
        VersionCheck = False
        Stopper = 1
        GoTo NewEnd
      End If
      If msgBox.AnsCancel = CInt(SaveMsg) Then
        bReport = False
        VersionCheck = False
        Stopper = 3
        GoTo NewEnd
      End If
    End If
    ' Stopper is preset to 1 so that closing the dialog without a download still reports a normal
    ' result.
    Stopper = 1
    txtUpdateVersion.Text = NewVersion
    txtUpdateDate.Text = DOR
    txtUpdateFileName.Text = DownFile
    txtUpdateSize.Text = FileSize01 & " " & FileSize02
    txtUpdateInfo.Text = Whatsnew
    DwnLoadSite.Text = FTPfile
    DwnLoadPath.Text = LocalFILEdir
    DwnLoadFile.Text = DownFile
    CloseB4Update.Text = RetainVersionCode
    cmdDownload.Enabled = True
    lblStatus.Text = "Status: Update Available"
    Dim SourceURL As String = "http://" & FTPaddr & DownFile

    Filename = LocalFILEdir & DownFile
    ' Blocks until a handler closes the form. The Load handler runs here and captures the layout
    ' before the user can resize.
    ShowDialog()

    ' Holds True only when client_DownloadCompleted finished without error or cancellation.
    VersionCheck = XfrSuccess
EndEnd:
    Close()
NewEnd:
  End Function
  ''' <summary>
  ''' Captures the design layout first, then fills the title and the header fields from values
  ''' VersionCheck has already prepared.
  ''' </summary>
  Private Sub frmUpdate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    SaveSizes()
    Me.Top = 50
    Me.Left = 50
    Me.Text = "(" & MyVer & ") update for " & ProgId
    txtCurVersion.Text = LocalVersion
    ' Shows the host part of FTPaddr up to its first "/". VersionCheck has already ended the
    ' address with "/", so for "host/Web/Download/" this shows "host".
    FTPadd.Text = Strings.Left(FTPaddr, InStr(FTPaddr, "/") - 1)
    EXE.Text = LocalEXE
    lblDuration.Text = Format(Now, "HH:mm:ss")
  End Sub
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106 ' Function doesn't return a value on all code paths
  ' Asynchronously download the file.
  Private Sub cmdDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDownload.Click
    ' Creates each missing folder along DwnLoadPath, one backslash at a time. For example,
    ' "C:\App\Updates\" checks "C:\", then "C:\App\", then "C:\App\Updates\". A final folder
    ' without a trailing "\" is not created.
    Dim iSlashPos As Integer = 1
    cmdDownload.Enabled = False
    iSlashPos = InStr(iSlashPos, DwnLoadPath.Text, "\")
    Do While iSlashPos > 0
      iSlashPos = InStr(iSlashPos, DwnLoadPath.Text, "\")
      If iSlashPos > 0 Then
        If Not Directory.Exists(Strings.Left(DwnLoadPath.Text, iSlashPos)) Then
          MkDir(Strings.Left(DwnLoadPath.Text, iSlashPos))
        End If
        iSlashPos += 1
      End If
    Loop

    ' Fills empty connection fields with fallback values and normalises the port before the
    ' download starts.
    If Len(FTPaddr & "") = 0 Then
      FTPaddr = "www.software-vendor.example"
    End If
    If Strings.Right(FTPaddr, 1) <> "/" Then
      FTPaddr &= "/"
    End If
    If Len(UserName & "") = 0 Then
      UserName = "YOUR_USER_NAME"
    End If
    If Len(Pwd & "") = 0 Then
      Pwd = "YOUR_PASSWORD"
    End If
    If Not IsNumeric(PortNum) Then
      PortNum = "21"
    End If
    If CInt(PortNum) < 1 Then
      PortNum = "21"
    End If

    If Len(FTPpath01 & "") = 0 Then
      FTPpath01 = "Web"
    End If
    If Len(FTPpath02 & "") = 0 Then
      FTPpath02 = "Download"
    End If

    Dim MyWebClient As New System.Net.WebClient()
    lblDuration.Text = Format(Now, "HH:mm:ss")
    lblStatus.Text = "Downloading - Please be patient"
    progressBar.Visible = True
    Me.lblHowLong.Visible = True
    Application.DoEvents()
    ' Handlers are attached before DownloadFileAsync starts. The call is made from the UI thread,
    ' so the WebClient raises its events back on that thread, and the handlers can update controls
    ' directly.
    AddHandler MyWebClient.DownloadProgressChanged, AddressOf client_ProgressChanged
    AddHandler MyWebClient.DownloadFileCompleted, AddressOf client_DownloadCompleted

    ' Download the file into the downloads folder
    MyWebClient.DownloadFileAsync( _
        New Uri("http://" & FTPaddr & DwnLoadFile.Text), _
        DwnLoadPath.Text & DwnLoadFile.Text)
  End Sub
  ' The event that will fire whenever the ProgressChanged event is raised'
  Private Sub client_ProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs)
    ' Calculate the download progress in percentages'
    Dim bytesIn As Double = e.BytesReceived
    ' A server that does not send a length reports -1 here.
    Dim totalBytes As Double = e.TotalBytesToReceive
    ' A server that sends no length gives -1 bytes to receive; the bar then stays at 0
    Dim percentage As Double = If(totalBytes > 0, bytesIn / totalBytes * 100, 0)

    ' Update the progress bar'
    progressBar.Value = CInt(Math.Truncate(percentage))
    lblHowLong.Text = Format(Now, "HH:mm:ss")
    ' Comparing against 99.99 rather than 100 lets rounding in the division still hide the bar
    ' when the download ends.
    If percentage >= 99.99 Then
      lblStatus.Text = "Download completed"
      progressBar.Visible = False
      Application.DoEvents()
    End If
  End Sub

  ' The event that will trigger when the WebClient is completed
  Private Sub client_DownloadCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    ' Final step of the download. It records the outcome in XfrSuccess and Stopper, then closes
    ' the form so that ShowDialog in VersionCheck returns.
    Dim WaitCntr As Integer
    ' Handle anything after the 
    ' download complete
    '
    If e.Cancelled Or e.Error IsNot Nothing Then
      ' stopper "2": this program failed to update
      progressBar.Visible = False
      ' e.Error is Nothing when the download was only cancelled, so the detail line is then left
      ' blank.
      msgBox.Box("The download of '" & DwnLoadFile.Text & "' failed" & vbNewLine & If(e.Error Is Nothing, "", e.Error.Message), MsgTitle, msgBox.BtnOK, msgBox.IdExclamation)
      bReport = False
      XfrSuccess = False
      Stopper = 2
      Me.Close()
      Exit Sub
    End If
    lblStatus.Text = "Download completed"
    progressBar.Visible = False
    Application.DoEvents()

    ' From now on, GetLocalProg reports the downloaded file rather than the original program.
    LocalEXE = DwnLoadPath.Text & DwnLoadFile.Text
    ' Twelve pauses of 250 ms, about three seconds, while still pumping window messages so the
    ' form keeps repainting.
    For WaitCntr = 1 To 12
      System.Threading.Thread.Sleep(250)
      Application.DoEvents()
    Next WaitCntr

    '  CloseB4Update "yes/no/acknowlege-none" Check for reply
    '  stopper "0" means this program did not update the EXE
    '  stopper "1" means this program did update the EXE
    '  stopper "2" means this program failed to update
    '
    XfrSuccess = True
    ' 1 marks an update completed. Together with XfrSuccess = True, it makes VersionCheck return
    ' True.
    Stopper = 1
    Me.Close()
  End Sub
  ''' <summary>
  ''' Closing without downloading still counts as a normal result: Stopper 1, and VersionCheck
  ''' returns False.
  ''' </summary>
  Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
    cmdClose.Enabled = False
    Stopper = 1
    XfrSuccess = False
    Me.Close()
  End Sub
  ''' <summary>
  ''' Entry point for callers. LocalEXE, LocalPath and LocalVersion must already be set. It reads
  ''' connection fields from "JaldeTor.html" at the configured address, replaces the current fields
  ''' with them, then runs VersionCheck. It returns True only when an update was downloaded.
  ''' </summary>
  Public Function CheckAll() As Boolean
    Dim ThisAssem As System.Reflection.Assembly = _
    System.Reflection.Assembly.GetExecutingAssembly()
    Dim sVersion As String = ThisAssem.Location
    Dim VersionInformation As FileVersionInfo = _
             FileVersionInfo.GetVersionInfo(sVersion)
    MyVer = "File Name: " & VersionInformation.FileName
    MyVer = "Company Name: " & VersionInformation.CompanyName
    MyVer = "File Description: " & VersionInformation.FileDescription
    MyVer = "File Version: " & VersionInformation.FileVersion
    MyVer = "File Language: " & VersionInformation.Language
    MyVer = "File Product Name: " & VersionInformation.ProductName
    MyVer = "File Product Version: " & VersionInformation.ProductVersion
    MyVer = VersionInformation.FileVersion

    If ReportMyVer Then
      msgBox.Box("You are using JaldeTor.Net version " & MyVer, "Debugging", msgBox.BtnOK, msgBox.IdInformation)
    End If

    ' Stays 0, with False returned, when any of LocalEXE, LocalPath or LocalVersion is empty.
    Stopper = 0
    CheckAll = False
    Dim iPwdChar As Integer
    Dim iFieldStart As Integer
    Dim sPwdField As String
    Dim WebLocation0 As String

    '  stopper "0" means this program did not update the EXE
    '  stopper "1" means this program did update the EXE
    '  stopper "2" means this program failed to update
    '
    If LocalEXE = "" Then GoTo OutOfVerChk
    If LocalPath = "" Then GoTo OutOfVerChk
    If LocalVersion = "" Then GoTo OutOfVerChk

    If FTPaddr = "" Then
      FTPaddr = "www.update-host.example"
    End If
    ' The trailing "/" is removed so the folders can be joined with a leading "/" each.
    If Strings.Right(FTPaddr, 1) = "/" Then
      FTPaddr = Strings.Left(FTPaddr, Len(FTPaddr) - 1)
    End If
    WebLocation0 = FTPaddr
    If Len(FTPpath01 & "") > 0 Then
      WebLocation0 &= "/" & FTPpath01
    End If
    If Len(FTPpath02 & "") > 0 Then
      WebLocation0 &= "/" & FTPpath02
    End If
    WebLocation0 &= "/JaldeTor.html"

    WebLocation0 = Replace(WebLocation0, "//", "/")
    WebLocation0 = "http://" & WebLocation0

    Try
      ' Uses the default Windows credentials, not UserName and Pwd. Any failure in the request or
      ' the parsing ends in the Catch below.
      Dim req As System.Net.WebRequest = System.Net.WebRequest.Create(WebLocation0)
      req.Credentials = System.Net.CredentialCache.DefaultCredentials
      Dim resp As System.Net.HttpWebResponse = CType(req.GetResponse(), System.Net.HttpWebResponse)
      Dim stream As Stream = resp.GetResponseStream()
      Dim reader As New StreamReader(stream)
      Dim sLink As String = reader.ReadToEnd()
      reader.Close()
      resp.Close()

      ' Every field is cleared first, so each "Len = 0" test below picks the next unfilled field
      ' in fixed order: port, address, user, password, folder 1, folder 2.
      PortNum = ""
      FTPaddr = ""
      UserName = ""
      Pwd = ""
      FTPpath01 = ""
      FTPpath02 = ""
      Dim ctr As Integer = 1

      ' Splits the page on commas. For example, "21,host,me,cba,,Download" gives port "21",
      ' address "host", user "me", password "abc", folder 1 empty and folder 2 "Download". Fields
      ' after the sixth are ignored.
      Do While ctr > 0
        iFieldStart = ctr
        ctr = InStr(ctr, sLink, ",", vbBinaryCompare)
        If ctr = 0 Then ctr = Len(sLink) + 1
        ' An empty port becomes "21", and a non-numeric one abandons the check. An empty address,
        ' user or password also abandons it.
        If Len(PortNum) = 0 Then
          PortNum = Mid(sLink, iFieldStart, ctr - iFieldStart)
          If PortNum = "" Then PortNum = "21"
          If Not IsNumeric(PortNum) Then
            GoTo OutOfVerChk
          End If
        ElseIf Len(FTPaddr) = 0 Then
          FTPaddr = Mid(sLink, iFieldStart, ctr - iFieldStart)
          If FTPaddr = "" Then
            GoTo OutOfVerChk
          End If
        ElseIf Len(UserName) = 0 Then
          UserName = Mid(sLink, iFieldStart, ctr - iFieldStart)
          If UserName = "" Then
            GoTo OutOfVerChk
          End If
        ElseIf Len(Pwd) = 0 Then
          sPwdField = Mid(sLink, iFieldStart, ctr - iFieldStart)
          If sPwdField = "" Then GoTo OutOfVerChk
          ' The password field is stored reversed, so its characters are appended from last to
          ' first: "cba" becomes "abc".
          For iPwdChar = Len(sPwdField) To 1 Step -1
            Pwd &= Mid(sPwdField, iPwdChar, 1)
          Next iPwdChar
        ElseIf Len(FTPpath01) = 0 Then
          FTPpath01 = Mid(sLink, iFieldStart, ctr - iFieldStart)
          ' An empty folder is held as "/" so it counts as filled and the next field goes to
          ' folder 2. It is turned back into "" after the loop.
          If FTPpath01 = "" Then FTPpath01 = "/"
        ElseIf Len(FTPpath02) = 0 Then
          FTPpath02 = Mid(sLink, iFieldStart, ctr - iFieldStart)
          If FTPpath02 = "" Then FTPpath02 = "/"
        End If
        ' ctr is the position of the comma just found. Stepping past it starts the next field, and
        ' a comma or field end at the last character ends the loop.
        If ctr < Len(sLink) Then
          ctr += 1
        Else
          ctr = 0
        End If
      Loop
    Catch ex As Exception
      Console.WriteLine(ex.Message)

      msgBox.Box("The local link 'JaldeTor.html' is missing" & vbNewLine & _
      "The check for updates was not completed", _
      MsgTitle, msgBox.BtnContinue, msgBox.IdInformation)
      GoTo OutOfVerChk
    End Try

    If FTPpath01 = "/" Then FTPpath01 = ""
    If FTPpath02 = "/" Then FTPpath02 = ""

    ' The "no updates" message appears only when bReport is still True. VersionCheck clears it on
    ' its failure, No and Cancel paths.
    If Not (VersionCheck()) Then
      If bReport Then
        msgBox.Box("There are no updates available", MsgTitle, msgBox.BtnOK, msgBox.IdInformation)
      End If
    Else
      CheckAll = True
    End If

OutOfVerChk:
  End Function
#Enable Warning BC42106 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
  Public Function GetLocalINI() As String
    GetLocalINI = LocalPath
  End Function

  Public Sub SetLocalINI(ByVal vLocalINI As String)
    LocalPath = vLocalINI
  End Sub

  Public Function GetLocalProg() As String
    GetLocalProg = LocalEXE
  End Function

  ''' <summary>
  ''' Appends ".exe" unless the part from the last "." is 4 or 6 characters long. For example,
  ''' "C:\App\Tool.exe" gives 1 + 15 - 12 = 4 and is kept. "C:\App\Tool" has no dot, giving 12, and
  ''' becomes "C:\App\Tool.exe".
  ''' </summary>
  Public Sub SetLocalProg(ByVal vLocalEXE As String)
    Dim iExtLen As Integer
    LocalEXE = vLocalEXE
    iExtLen = InStrRev(LocalEXE, ".")
    iExtLen = 1 + Len(LocalEXE) - iExtLen
    If 4 <> iExtLen And 6 <> iExtLen Then
      LocalEXE &= ".exe"
    End If
  End Sub

  Public Sub SetLocalVer(ByVal vLocalVer As String)
    LocalVersion = vLocalVer
  End Sub

  Public Sub GetMyVer(ByVal vGetMyVer As Boolean)
    ReportMyVer = vGetMyVer
  End Sub

  Public Sub CancelCaller(ByVal vCancelCaller As Boolean)
    EnableCancel = vCancelCaller
  End Sub

  Public Sub SetUser(ByVal vUser As String)
    UserName = vUser
  End Sub

  Public Sub SetWebAddr(ByVal vWebAddr As String)
    FTPaddr = vWebAddr
  End Sub

  Public Sub SetPassword(ByVal vPassWord As String)
    Pwd = vPassWord
  End Sub

  Public Sub SetPath01(ByVal vPath01 As String)
    FTPpath01 = vPath01
  End Sub

  Public Sub SetPath02(ByVal vPath02 As String)
    FTPpath02 = vPath02
  End Sub

  Public Sub SetPortNumber(ByVal vPortNumber As String)
    PortNum = vPortNumber
  End Sub
  ''' <summary>
  ''' Returns Stopper as text: "0", "1", "2" or "3".
  ''' </summary>
  Public Function GetStandalone() As String
    GetStandalone = CStr(Stopper)
  End Function

  Public Function GetTellMe() As Boolean
    GetTellMe = bReport
  End Function

  Public Sub SetTellMe(ByVal vUser As Boolean)
    bReport = vUser
  End Sub

  ''' <summary>
  ''' Sets whether VersionCheck compares the fourth version segment.
  ''' </summary>
  Public Sub Check4(ByVal vCheck4 As Boolean)
    bCheck4 = vCheck4
  End Sub

  Private Sub frmUpdate_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
    Dim InptHgt As Integer
    Dim InptWid As Integer
    ' The size must be read before ResizeControls runs, because that call puts the form back to
    ' its saved dimensions.
    InptHgt = Me.Height
    InptWid = Me.Width
    ResizeControls()
    ResizeForm(Me, InptHgt, InptWid)
  End Sub

  ''' <summary>
  ''' Shows the current time in lblDuration and lets the form repaint.
  ''' </summary>
  Private Sub tDown_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    lblDuration.Text = Format(Now, "HH:mm:ss")
    Application.DoEvents()
  End Sub
End Class
