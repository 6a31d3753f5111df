Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Data
Imports System.Windows.Forms

Imports BravoTia
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

''' <summary>
''' Its public fields are shared state for every form: the fSQLAzure form, for instance, writes
''' dbType, dbPath and cnSQLAzure here.
''' </summary>
Module modMain

    ''' <summary>
    ''' A single shared message box instance is used throughout the program.
    ''' </summary>
    Public msgBox As SyroRio.Dialog = New SyroRio.Dialog

    '-- Update the program from internet
    Public UpdateObj As New UpdateDLL.clsUpdate("", "", False)
    Public MELSAVIAVerInternet As Version

    '-- Other Public variables
    Public AppData As String                              'Location of Application Data
    ''' <summary>
    ''' Holds only the drive letter and colon, with no trailing backslash, e.g. "C:".
    ''' </summary>
    Public CDrive As String                               'Drive where windows is running from
    Public sCommand As String                             'Command line from shortcut start
    Public NetworkExists As Boolean = True
    Public sFilePath As String
    Public fNew As fDoc
    Public fDta As fData
    ''' <summary>
    ''' Holds one DBTypeEnum value as a plain Integer; fSQLAzure sets it to DBTypeEnum.SQLAzure,
    ''' which is 4.
    ''' </summary>
    Public dbType As Integer
    ''' <summary>
    ''' The xl constants carry Excel's numeric values; with xlApp declared As Object, calls through
    ''' it are late bound and take plain numbers rather than typed enums.
    ''' </summary>
    Public Const xlAscending = 1
    Public Const xlYes = 1
    Public Const xlNo = 2
    Public Const xlTopToBottom = 1
    Public Const xlSortTextAsNumbers = 1
    Public Const xlGeneral = 1
    Public Const xlThin As Integer = 2
    Public Const xlMedium = 4
    Public Const xlDouble = -4119
    Public Const xlBottom = -4107
    Public Const xlCenter = -4108
    Public Const xlRight = -4152
    Public Const xlLeft = -4131
    Public Const xlContext = -5002
    Public Const xlPrintNoComments = -4142
    Public Const xlLandscape = 2
    Public Const xlPortrait = 1
    Public Const xlPaperA4 = 9
    Public Const xlAutomatic = -4105
    Public Const xlDownThenOver = 1
    Public Const xlPrintErrorsDisplayed = 0
    Public Const xlEdgeLeft = 7
    Public Const xlEdgeTop = 8
    Public Const xlEdgeBottom = 9
    Public Const xlEdgeRight = 10
    Public Const xlContinuous = 1
    Public Const xlInsideVertical = 11
    Public Const xlInsideHorizontal = 12
    Public Const fFormView As Integer = 1
    Public Const fDataSheetView As Integer = 2
    Public Const xlPasteValues = -4163
    Public Const xlUp = -4162
    Public Const xlOpenXMLWorkbookMacroEnabled = 52
    Public myStub As String
    Public cnODBC As System.Data.Odbc.OdbcConnection
    Public cnMySQL As MySql.Data.MySqlClient.MySqlConnection
    Public cnSQLSvr As SqlClient.SqlConnection
    ''' <summary>
    ''' fSQLAzure reuses this one connection across logons, closing it when open before it sets a
    ''' new connection string.
    ''' </summary>
    Public cnSQLAzure As SqlClient.SqlConnection
    Public cn As OleDb.OleDbConnection
    ''' <summary>
    ''' Each provider string ends at "Data Source=", so the file path is appended directly; the
    ''' 2007, 2010 and 2013 entries are identical and all use the ACE 12.0 provider.
    ''' </summary>
    Public Const Access2003 = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source="
    Public Const Access2007 = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source="
    Public Const Access2010 = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source="
    Public Const Access2013 = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source="
    ''' <summary>
    ''' Shown by OpenSQLServer's Case Else just before it ends the program.
    ''' </summary>
    Public Const NoDBengine As String = "Not MS Access 2007, Access 2010 nor MS Access 2013" & vbCrLf & _
                                        "Please download and install a (32-bit) Runtime version" & vbCrLf & _
                                        "of MS Access from the Microsoft Web Site" & vbCrLf & vbCrLf & _
                                        "Program terminating"
    Public Const tmpDB As String = "C:\Temp\MELSAVIA ODBC Data.accdb"
    Public Const RegID As String = "MELSAVIA DB Utility"
    Public Const ExcelFile = "MELSAVIA DB Utility.xlsm"
    Public xlApp As Object = Nothing

    ' Selection Parameters
    Public TopNN As String = "100"
    Public TimeOut As String = "60"
    ' 
    Public Forms As Hashtable = New Hashtable
    Public sessionDebug As Boolean = False
    Public busyExporting As Boolean = False
    Public LastTile As Integer = -1
    ''' <summary>
    ''' fSQLAzure sets this to "\" &amp; database &amp; "."; OpenSQLServer takes both its Initial
    ''' Catalog and its tree label from this field, stripping the folder and extension for the
    ''' label.
    ''' </summary>
    Public dbPath As String = ""
    Public objDBcommand As New Data.OleDb.OleDbCommand
    Public MSAccessVn As Integer = 0
    ''' <summary>
    ''' Read once for the running executable; RegistrationCheck puts its FileVersion into the
    ''' compared string and checks it against the tail of CurrentDate.
    ''' </summary>
    Public myBuildInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
    '---------------------------------------------------------  
    Public Const FadePace = 15

    ''' <summary>
    ''' The kinds of database; dbType holds one of them.
    ''' </summary>
    Public Enum DBTypeEnum
        ''' <summary>
        ''' Numbering starts at 1, so a dbType of 0 matches no kind.
        ''' </summary>
        MSAccess = 1
        MySQL = 2
        SQLServer = 3
        SQLAzure = 4
        ODBC = 5
    End Enum

    ''' <summary>
    ''' True when a process of that name runs. With AskToClose it asks whether to close it, and ends
    ''' it on Yes.
    ''' </summary>
    Public Function fIsAppRunning(ByVal AppName As String, Optional ByVal AskToClose As Boolean = False) As Boolean
        ' GetProcessesByName takes the name without ".exe". The function stays False when no
        ' process matches; with several matches it asks once per process.
        For Each p As Process In Process.GetProcessesByName(AppName)
            fIsAppRunning = True
            ' AndAlso keeps the question from appearing unless AskToClose is set; the result is
            ' True even when the process was killed.
            If AskToClose AndAlso msgBox.AnsYes = msgBox.Box(AppName & " is running" & vbCrLf & "Close it?", "Close " & AppName, msgBox.BtnYes + msgBox.BtnNo, msgBox.IdQuestion) Then p.Kill()
        Next
    End Function

    Public Function IsHScrollVisible() As Boolean
        ' Static keeps the value between calls: a call while no MDI child is open records the
        ' MdiClient's DisplayRectangle.Height as the baseline, and later calls with children
        ' compare against it. If no call has yet recorded it, the baseline is 0 and the result is
        ' False.
        Static nMaxWidth As Integer

        Dim nClientWidth As Integer
        Dim ctrl As MdiClient = Nothing
        Dim i As Integer

        For i = 0 To fParent.Controls.Count - 1
            ' Option Compare Text makes Like case-insensitive; "System.Windows.Forms.MdiClient"
            ' matches because it ends in MdiClient.
            If fParent.Controls(i).GetType.ToString Like "*MdiClient" Then
                ctrl = DirectCast(fParent.Controls(i), MdiClient)
                Exit For
            End If
        Next

        ' With no MdiClient, or in the baseline branch with no children, the function returns its
        ' default of False.
        If ctrl Is Nothing Then Exit Function
        If fParent.MdiChildren.Count = 0 Then
            nMaxWidth = ctrl.DisplayRectangle.Height
        Else
            nClientWidth = ctrl.DisplayRectangle.Height
            ' A baseline of 500 and a current height of 480 gives True; 500 and 520 gives False.
            IsHScrollVisible = (nMaxWidth > nClientWidth)
        End If
    End Function
    Public Function IsVScrollVisible() As Boolean
        ' Mirrors IsHScrollVisible, but the Static baseline and the comparison use
        ' DisplayRectangle.Width.
        Static nMaxHeight As Integer

        Dim nClientHeight As Integer
        Dim ctrl As MdiClient = Nothing
        Dim i As Integer

        For i = 0 To fParent.Controls.Count - 1
            If fParent.Controls(i).GetType.ToString Like "*MdiClient" Then
                ctrl = DirectCast(fParent.Controls(i), MdiClient)
                Exit For
            End If
        Next

        If ctrl Is Nothing Then Exit Function
        If fParent.MdiChildren.Count = 0 Then
            nMaxHeight = ctrl.DisplayRectangle.Width
        Else
            nClientHeight = ctrl.DisplayRectangle.Width
            IsVScrollVisible = (nMaxHeight > nClientHeight)
        End If
    End Function
    '=========================================================================
    Public Declare Function GetThreadLocale Lib "kernel32" Alias "GetThreadLocale" () As Integer
    Public Declare Function GetSystemDefaultLCID Lib "kernel32" () As Integer
    ''' <summary>
    ''' The "A" entry point is the ANSI form; a ByVal String in a Declare is marshaled as a writable
    ''' character buffer that the call fills.
    ''' </summary>
    Public Declare Function GetLocaleInfo Lib "kernel32" Alias "GetLocaleInfoA" (ByVal Locale As Integer, ByVal LCType As Integer, ByVal lpLCData As String, ByVal cchData As Integer) As Integer

    Public Const LOCALE_ILANGUAGE = &H1
    Public Const LOCALE_SLANGUAGE = &H2
    Public Const LOCALE_SENGLANGUAGE = &H1001     ' English name of language
    Public Const LOCALE_SABBREVLANGNAME = &H3
    Public Const LOCALE_SNATIVELANGNAME = &H4
    Public Const LOCALE_ICOUNTRY = &H5
    Public Const LOCALE_SCOUNTRY = &H6
    Public Const LOCALE_SENGCOUNTRY = &H1002     ' English name of country
    Public Const LOCALE_SABBREVCTRYNAME = &H7
    Public Const LOCALE_SNATIVECTRYNAME = &H8
    Public Const LOCALE_SINTLSYMBOL = &H15
    Public Const LOCALE_IDEFAULTLANGUAGE = &H9
    Public Const LOCALE_IDEFAULTCOUNTRY = &HA
    Public Const LOCALE_IDEFAULTCODEPAGE = &HB
    Public Const LOCALE_IDEFAULTANSICODEPAGE = &H1004
    Public Const LOCALE_IDEFAULTMACCODEPAGE = &H1011
    Public Const LOCALE_IMEASURE = &HD     ' 0 = metric, 1 = US
    Public Const LOCALE_SISO639LANGNAME = &H59
    Public Const LOCALE_SISO3166CTRYNAME = &H5A
    Public Const LOCALE_SNATIVECURRNAME = &H1008
    Public Const LOCALE_IDEFAULTEBCDICCODEPAGE = &H1012
    Public Const LOCALE_SSORTNAME = &H1013

    Public Function GetUserLocaleInfo(ByVal dwLocaleID As Integer, ByVal dwLCType As Integer) As String
        Dim sTemp As String = ""
        Dim nLenOfStr As Integer
        Dim s As String = ""

        GetUserLocaleInfo = ""
        ' The first call passes a zero-length buffer, so GetLocaleInfo returns only the size
        ' needed, counting the terminating null.
        nLenOfStr = GetLocaleInfo(dwLocaleID, dwLCType, sTemp, Len(sTemp))
        If nLenOfStr <> 0 Then
            sTemp = Space$(nLenOfStr)
            nLenOfStr = GetLocaleInfo(dwLocaleID, dwLCType, sTemp, Len(sTemp))
            If nLenOfStr <> 0 Then
                ' The null counted in the size is dropped: a 7-letter name returns 8, and Left
                ' keeps 7. If either call returns 0 the result stays empty.
                s = Left$(sTemp, nLenOfStr - 1)
            End If
        End If
        Return s
    End Function
    '=========================================================================
    ' to replace GetPrivateProfileString
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    'Color Declarations
    Public Red As Integer = RGB(145, 30, 0)
    Public Blue As Integer = RGB(0, 0, 128)
    Public PaleBlue As Integer = RGB(0, 255, 255)
    Public Yellow As Integer = RGB(235, 205, 0)
    Public Green As Integer = RGB(0, 128, 0)
    Public Pearl As Integer = RGB(255, 255, 190)
    Public Black As Integer = RGB(0, 0, 0)
    Public Grey As Integer = RGB(215, 215, 215)
    Public White As Integer = RGB(255, 255, 255)

    ''' <summary>
    ''' Reads the CurVer value under Access.Application in HKEY_CLASSES_ROOT and returns the number
    ''' after its last dot, so "Access.Application.14" gives 14; a missing key gives 0.
    ''' </summary>
    Public Function VersionInstalled() As Integer
        ' Note: that Access 2000 skips this numbering so these version numbers
        ' are #0, 1, 2, 4, 5, 6, 7, 9, 10, 11  not the accepted version numbers

        Dim rk As RegistryKey = Nothing
        Dim valName As String = String.Empty
        Dim valValue As String = String.Empty
        Dim verMaj As Integer = 0

        Try
            rk = Registry.ClassesRoot.OpenSubKey("\Access.Application\CurVer", False)
            If rk Is Nothing Then
                verMaj = 0
                Return verMaj
            End If

            'Get the value for the given value key name.
            valValue = rk.GetValue(valName)

            'output the value
            Dim a() As String = valValue.Split(".")
            ' A last part that is not a number, or a missing value, throws; the Catch shows the
            ' error and returns 0.
            Return CInt(a(a.Length - 1))

        Catch ex As Exception
            msgBox.Box(ex.ToString, "Error", msgBox.BtnOK, msgBox.IdInformation)
            Return 0
        Finally
            'close the key
            If Not (rk Is Nothing) Then
                ' Finally runs on every path, including the early Return, so the key is closed
                ' whenever it was opened.
                rk.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Doubles each single and each double quote, then trims outer spaces; a Nothing argument gives
    ''' an empty result. Example: O'Neil becomes O''Neil.
    ''' </summary>
    Public Function AllowQuote(ByVal Parm As String) As String
        ' Routine to ensure that all single quotes in a database
        ' string are converted to double single quotes to allow
        ' MS Access and SQLserver to accept the string
        ' Updated to also handle double quotes
        Dim i As Integer
        Dim p As String = Parm
        If p Is Nothing Then p = ""
        i = 1
        While i > 0
            i = InStr(i, p, "'", vbTextCompare)
            If i > 0 Then
                ' For "O'Neil", i is 2: Left gives "O'" and Right gives the 5 characters "'Neil",
                ' so the quote at 2 appears twice.
                p = Left(p, i) & Right(p, Len(p) - i + 1)
                ' Stepping 2 past the match skips the copy just inserted; without it the same
                ' quote would be found again forever.
                i = i + 2
            End If
        End While
        i = 1
        While i > 0
            i = InStr(i, p, """", vbTextCompare)
            If i > 0 Then
                p = Left(p, i) & Right(p, Len(p) - i + 1)
                i = i + 2
            End If
        End While
        Return Trim(p)
    End Function
    ' Routine to replace carriage return/line feeds with a blank
    Public Function LoseBreak(ByVal Parm As String) As String
        Dim i As Integer
        Dim p As String = Parm
        i = 1
        While i > 0
            i = InStr(p, vbCr)
            ' With "a" & vbCr & "b", i is 2: Left(p, 1) & " " & Right(p, 1) gives "a b".
            If i > 0 Then p = Left(p, i - 1) & " " & Right(p, Len(p) - i)
        End While
        i = 1
        While i > 0
            i = InStr(p, vbLf)
            If i > 0 Then p = Left(p, i - 1) & " " & Right(p, Len(p) - i)
        End While
        LoseBreak = p
    End Function
    '-----------------------------------------------------------------------------
    ' Routine to verify date fields entered by the user
    Public Function ValidateDate(ByVal Parm)
        ValidateDate = False
        If Len(Parm.Text & "") = 0 Then
        ElseIf Not IsDate(Parm.Text) Then
            msgBox.Box("Please enter a valid date", "Bad Date", msgBox.BtnOK, msgBox.IdInformation)
            Parm.SelectAll()
        Else
            Parm.Text = Format(CType(Parm.Text, Date), "yyyy-MM-dd")
            ValidateDate = True
        End If
    End Function
    '-----------------------------------------------------------------------------
    Public Function RegistrationCheck() As Boolean
        'Called with an instruction to update the database.  The
        'contents of the instruction are put in strInstr'
        '
        Dim myHash As BravoTia.BravoTia = New BravoTia.BravoTia
        ' Any runtime error after this jumps to DoneWithThis, which shows the error and resumes at
        ' L3, so an error there yields True, until a later On Error Resume Next replaces the
        ' handler.
        On Error GoTo DoneWithThis
        Dim pwd, myKey, myCode, myPath, myName, DskVol, myResp As String
        myHash.SetFTPAddr = "www.regserver.example"
        myName = RegID
        myHash.SetName = myName
        myCode = myBuildInfo.FileVersion
        myHash.SetVn = myCode
        myPath = Application.StartupPath
        myHash.SetPath = myPath
        'Is registration turned off
        If GetSetting(RegID, "GOON", "Register", "") <> "True" Then
            pwd = GetSetting(RegID, "GOON", "UserID", "")
            SaveSetting(RegID, "GOON", "UserID", If(pwd Is Nothing, "", pwd))
            myHash.SetKey("20991231")
            If Len(GetSetting(RegID, "GOON", "RegKey", "")) = 0 Then
                ' From here to the Exit Function, errors are skipped rather than sent to
                ' DoneWithThis.
                On Error Resume Next

                DeleteSetting(RegID, "GOON", "Register")
                myHash = Nothing
                ' With "Hash At" set to "STOP", End stops the program at once, with no form
                ' closing events.
                If GetSetting(RegID, "GOON", "Hash At", "") = "STOP" Then 'Stop Execution
                    On Error Resume Next
                    End
                End If
                If ((Len(GetSetting(RegID, "GOON", "UserID", "")) = 0) Or (GetSetting(RegID, "GOON", "UserID", "") = "Email Not Provided")) Then
                    msgBox.Top = 10 : msgBox.Left = 10 : msgBox.ButtonLabels("Continue", "Abort", "")
                    ' Answering with the button that returns AnsNo ends the program; otherwise the
                    ' function returns False.
                    If msgBox.AnsNo = msgBox.Box("Initial Registration failed" & vbCrLf & _
                                                "(Please provide an email address)" & vbCrLf & vbCrLf & _
                                                "Continue?", "No Email", msgBox.BtnNo + msgBox.BtnYes, msgBox.IdQuestion) Then
                        On Error Resume Next
                        End
                    End If
                End If
                RegistrationCheck = False
                Exit Function
            Else
                RegistrationCheck = True
                SaveSetting(RegID, "GOON", "Register", "True")
            End If
        End If
        myHash.liteRenewal = True
        myName = myHash.CurrentEmail
        If Len(myName) = 0 Then myName = "Do Not Register"
        DskVol = myHash.CurrentDisk
        myResp = ""
        ' DskVol is split at " in ": "AB in CD" puts "AB" in myResp and "CD" in DskVol, since the
        ' Right length 8 − 2 − 3 = 3 gives " CD" before Trim.
        If InStr(DskVol, " in ", vbTextCompare) > 0 Then
            myResp = Trim(Left(DskVol, InStr(DskVol, " in ", vbTextCompare)))
            DskVol = Trim(Right(DskVol, Len(DskVol) - Len(myResp) - 3))
        End If
        myCode = myHash.CurrentDate
        ' CurrentDate is read as eight leading characters followed by a version: only the first
        ' eight go into the compared string, while the rest is matched against FileVersion below.
        myCode = Left(myCode, 8)
        ' The parts are joined with backslashes, name\first-eight-plus-version\myResp\DskVol, and
        ' Result is read back into DskVol for the comparison.
        myHash.SetResult(myName & "\" & myCode & myBuildInfo.FileVersion & "\" & myResp & "\" & DskVol)
        DskVol = myHash.Result
        myCode = GetSetting(RegID, "GOON", "RegKey", "11111111-22222222-33333333-44444444")
        'Remove dash characters
        Dim iii As Integer
        iii = 1
        ' Removes every dash so "AB-CD" compares as "ABCD".
        While iii > 0
            iii = InStr(myCode, "-", vbTextCompare)
            If iii > 0 Then myCode = Left(myCode, iii - 1) & Right(myCode, Len(myCode) - iii)
        End While

        ' On a mismatch the result is True only when the saved UserID equals CurrentEmail and that
        ' email is not "Email Not Provided".
        If DskVol <> myCode Then
            ' When the version after the first eight characters differs from FileVersion, the
            ' name, version, path and key are set again before the email check.
            If myBuildInfo.FileVersion <> Right(myHash.CurrentDate, Len(myHash.CurrentDate) - 8) Then
                myHash.SetName = RegID
                myCode = myBuildInfo.FileVersion
                myHash.SetVn = myCode
                myPath = Application.StartupPath
                myHash.SetPath = myPath
                myHash.SetKey("20991231")
            End If
            If GetSetting(RegID, "GOON", "UserID", "") = myHash.CurrentEmail And myHash.CurrentEmail <> "Email Not Provided" Then
                RegistrationCheck = True
            Else
                RegistrationCheck = False
            End If
            myHash = Nothing
            Exit Function
        End If
        '
        myCode = Format(CInt(Left(myHash.CurrentDate, 8)), "0000-00-00")
        ' Both this branch and the fall-through to L3 return True.
        If DateDiff("d", Now, myCode) <= 31 Then
            myHash = Nothing
            RegistrationCheck = True
            Exit Function
        End If
L3:
        myHash = Nothing
        RegistrationCheck = True
        Exit Function
DoneWithThis:
        msgBox.Top = 10 : msgBox.Left = 10
        msgBox.Box(Err.Description, "Bad Registration Check", msgBox.BtnOK, msgBox.IdExclamation)
        ' Resume L3 clears the error and continues at L3, which returns True.
        Resume L3
        Resume
    End Function
    '-----------------------------------------------------------------------------
    Public Function OpenMSAccess(ByVal vCon As OleDb.OleDbConnection, ByVal vPath As String) As String
        Dim ca As TortaRa.ClsAccessInterop = New TortaRa.ClsAccessInterop
        ca.VPath = vPath
        ca.Voledb = vCon
        ca.OpenOLEDB()
        OpenMSAccess = ca.Vname
        ca = Nothing
    End Function
    ''' <summary>
    ''' Same sequence as OpenMSAccess, but with an ODBC connection and OpenODBC.
    ''' </summary>
    Public Function OpenODBC(ByVal vCon As Odbc.OdbcConnection, ByVal vPath As String) As String
        Dim ca As TortaRa.ClsAccessInterop = New TortaRa.ClsAccessInterop
        ca.VPath = vPath
        ca.Vodbc = vCon
        ca.OpenODBC()
        OpenODBC = ca.Vname
        ca = Nothing
    End Function
    ''' <summary>
    ''' Only sets vCon's connection string from vPath, vUser and vPwd; the connection is not opened
    ''' here and the return value is always "(MySQL)".
    ''' </summary>
    Public Function OpenMySQL(ByVal vCon As OleDb.OleDbConnection, _
                              ByVal vPath As String, _
                              ByVal vUser As String, _
                              ByVal vPwd As String) As String
        Dim dbPath As String
        If Right(vPath, 1) = ";" Then
            dbPath = Left(vPath, Len(vPath) - 1)
        Else
            dbPath = vPath
        End If
        OpenMySQL = "(Not Known)"
        vCon.ConnectionString = _
            "Provider=MySQLProv;" & _
            "Data Source=" & vPath & ";" & _
            "User Id=" & vUser & ";" & _
            "Password=" & vPwd & ";"
        OpenMySQL = "(MySQL)"
    End Function
    ''' <summary>
    ''' Asks for a user name and password, opens a SQL Server connection to localhost and fills the
    ''' tree view's "ndDB" node with table names; returns "(Microsoft)" when that completes and
    ''' "(Not Known)" otherwise.
    ''' </summary>
    Public Function OpenSQLServer(ByVal vCon As SqlClient.SqlConnection, ByVal vPath As String) As String

        Dim Vname As String = "mt"
        Dim VpW As String = "mt"
        Dim Vstate As String = "Microsoft"
        'vPath holds a path to a backup of the sql server database

        Dim myPath As String
        If Right(vPath, 1) = ";" Then
            myPath = Left(vPath, Len(vPath) - 1)
        Else
            myPath = vPath
        End If
        Debugger.Break()
        OpenSQLServer = "(Not Known)"
        Dim myDB As System.Windows.Forms.TreeNode
        Select Case Vstate
            Case "Microsoft"
                Try
                    ' Vname starts as "mt", so the prompt appears at least once and repeats only
                    ' while the answer is "mt" in any case; Escape returns an empty answer, which
                    ' ends the loop and skips the rest.
                    Do Until Vname <> "mt"
                        Vname = InputBox("Enter your User Name" & vbCrLf & _
                        "(Press Escape to cancel)", "User Name")
                    Loop
                    If Len(Vname) > 0 Then
                        Do Until VpW <> "mt"
                            VpW = InputBox("Enter your Password" & vbCrLf & _
                            "(Press Escape to cancel)", "User Name")
                        Loop
                        If Len(VpW) > 0 Then

                            ' Initial Catalog comes from the module-level dbPath field; the user
                            ' name and password go into the string as typed.
                            Dim newCon = New SqlClient.SqlConnection( _
                            "Initial Catalog=" & dbPath & "; " & _
                            "Data Source=localhost; " & _
                            "User Id=" & Vname & "; " & _
                            "Password=" & VpW & "; ")

                            If newCon.State = ConnectionState.Open Then newCon.Close()
                            newCon.Open()
                            ' Populate the Database view with this data
                            fParent.DBView.Nodes("ndDB").Nodes.Clear()          ' List of TABLES
                            ' Reset database width so we can get a good measure
                            fParent.DBView.Width = 100
                            ' Drops the extension and folder: for "C:\Data\Sales.bak" Left keeps
                            ' "C:\Data\Sales", the last backslash is at 8, and Right takes 13 − 8
                            ' = 5 characters, "Sales". A path with no dot makes Left's length −1,
                            ' which throws and lands in the Catch.
                            Dim myDBname As String = Left(dbPath, InStrRev(dbPath, ".", , vbTextCompare) - 1)
                            myDBname = Right(myDBname, Len(myDBname) - InStrRev(myDBname, "\", , vbTextCompare))
                            fParent.DBView.Nodes("ndDB").Text = myDBname        ' List of the DATABASE
                            ' A 5-character name gives 145, wider than the reset 100, so the view
                            ' widens to 145.
                            If Len(fParent.DBView.Nodes("ndDB").Text) + 140 > fParent.DBView.Width Then fParent.DBView.Width = Len(fParent.DBView.Nodes("ndDB").Text) + 140

                            ' Populate database's tree-view with the table names
                            Dim dbTables As DataTable = Nothing
                            ' In the OLE DB Tables schema the four restrictions are catalog,
                            ' schema, table name and table type, so only the type is set; column 2
                            ' of each row is the table name.
                            Dim Restrictions(3) As String
                            Restrictions(3) = "Table"

                            ' The schema comes from the shared OleDb connection cn, not from
                            ' newCon.
                            dbTables = cn.GetSchema("Tables", Restrictions)

                            For i As Integer = 0 To dbTables.Rows.Count - 1
                                myDB = New System.Windows.Forms.TreeNode
                                myDB.Text = dbTables.Rows(i)(2).ToString
                                fParent.DBView.Nodes("ndDB").Nodes.Add(myDB)
                            Next
                            fParent.TreeScrollBar()
                            fParent.DBView.Nodes("ndDB").Expand()
                            fParent.DBView.Visible = True
                            OpenSQLServer = "(Microsoft)"  'store

                        End If
                    End If
                Catch ex As System.Exception
                    msgBox.Box(ex.Message, "Unexpected Error", msgBox.BtnOK, msgBox.IdExclamation)
                    If (Not cnSQLSvr Is Nothing) Then
                        cnSQLSvr.Close()
                    End If
                End Try
            Case Else
                ' Reached only when Vstate is not "Microsoft"; End then stops the program.
                msgBox.Box("Version " & OpenSQLServer & " found" & vbCrLf & _
                            NoDBengine, "Missing DB Engine", msgBox.BtnOK, msgBox.IdCritical)
                End
        End Select

    End Function   ' Open a SQLserver database to review
End Module
