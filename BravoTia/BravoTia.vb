Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Security.Cryptography
Imports System.Reflection
Imports System.Windows.Forms
<ProgId("BravoTiaNET.BravoTia")>
Partial Public NotInheritable Class BravoTia : Implements IDisposable

    ''' <summary>
    ''' Dialog object used for every prompt in RegistrationCheck, including the Trap handler;
    ''' Registration shows its messages through msgBox, which the constructor assigns.
    ''' </summary>
    Public m As New SyroRio.Dialog
    ''' <summary>
    ''' Shared by EncryptMe and DecryptMe. The constructor sets its Key and IV from fixed inputs, so
    ''' every instance encrypts the same way and a new instance can decrypt the Hash At value
    ''' another instance saved. Dispose releases it.
    ''' </summary>
    Private TripleDes As New TripleDESCryptoServiceProvider
    ''' <summary>
    ''' Builds a byte array of exactly length bytes from a string by hashing its UTF-16 bytes with
    ''' SHA-1 (20 bytes). For the default TripleDES sizes, the key request is 192 \ 8 = 24 bytes, so
    ''' the 20 hash bytes are followed by 4 zero bytes. The IV request is 64 \ 8 = 8 bytes, so only
    ''' the first 8 hash bytes are kept.
    ''' </summary>
    Private Function TruncateHash(key As String, length As Integer) As Byte()
        'Truncates hash for byte Array
        Dim sha1 As New SHA1CryptoServiceProvider
        Dim Key_Bytes() As Byte = System.Text.Encoding.Unicode.GetBytes(key)            ' Hash the key 
        Dim h() As Byte = sha1.ComputeHash(Key_Bytes)
        ' ReDim Preserve keeps the existing elements up to the new upper bound, drops any beyond
        ' it and fills any added slots with zeros.
        ReDim Preserve h(length - 1)
        Return h
    End Function
    ''' <summary>
    ''' Encodes the text as UTF-16 and encrypts it into memory with the shared TripleDES key and IV.
    ''' It returns Base64 so the CurrentDate setter can store the result as a registry string.
    ''' </summary>
    Public Function EncryptMe(plaintext As String) As String
        Dim plaintextBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(plaintext)
        Dim ms As New MemoryStream
        Dim encStream As New CryptoStream(ms, TripleDes.CreateEncryptor(), CryptoStreamMode.Write)
        encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
        ' Writes the padded final block. Without it the stream would lack its last block and
        ' DecryptMe would fail. For example, 5 characters make 10 bytes, which pad to one 16-byte
        ' ciphertext and 24 Base64 characters.
        encStream.FlushFinalBlock()
        Return Convert.ToBase64String(ms.ToArray)
    End Function
    ''' <summary>
    ''' Reverses EncryptMe. Any error, such as text that is not Base64, a different key or bad
    ''' padding, jumps to ErrorExit, so the caller receives an empty string instead of an exception.
    ''' </summary>
    Public Function DecryptMe(encryptedtext As String) As String
        On Error GoTo ErrorExit
        Dim encryptedBytes() As Byte = Convert.FromBase64String(encryptedtext)
        Dim ms As New MemoryStream
        Dim decStream As New CryptoStream(ms, TripleDes.CreateDecryptor(), CryptoStreamMode.Write)
        decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
        decStream.FlushFinalBlock()
        ' Decoding must use the same Unicode encoding that EncryptMe used to encode.
        Return System.Text.Encoding.Unicode.GetString(ms.ToArray)
' Reached only through the error handler, because the Return above leaves the function on success.
ErrorExit:
        Return ""
    End Function

    Private passPhrase As String = "yourPassPhrase"
    Private saltValue As String = "mySaltValue"
    ''' <summary>
    ''' Sets the key and IV before anything else so that EncryptMe and DecryptMe work on a new
    ''' instance, then prepares the dialog and a default AppPath.
    ''' </summary>
    Public Sub New()
        passPhrase = "<passphrase>"
        saltValue = "<salt>"
        ' TripleDES needs a 24-byte key at its default size, which TruncateHash derives from the
        ' passphrase.
        TripleDes.Key = TruncateHash(passPhrase, TripleDes.KeySize \ 8)
        TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)

        msgBox = New SyroRio.Dialog
        ' A default is computed only when AppPath is empty: the ApplicationData folder, with any
        ' case-insensitive "FILE:\" prefix (6 characters) removed.
        If Len(AppPath) = 0 Then     'set up default path
            AppPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            If UCase(Left(AppPath, 6)) = "FILE:\" Then AppPath = Right(AppPath, Len(AppPath) - 6)
        End If
        ' Guarantees a trailing backslash, so "C:\Data" becomes "C:\Data\" and file names can be
        ' appended directly.
        If Right(AppPath, 1) <> "\" Then AppPath = AppPath & "\"
    End Sub
    ''' <summary>
    ''' Stores the value unchanged in PortNum. Like the other Set properties up to SetVn, it does no
    ''' checking and only fills a field that other members of the class read.
    ''' </summary>
    Public WriteOnly Property SetPortNum As String
        Set(ByVal value As String)
            PortNum = value
        End Set
    End Property
    Public WriteOnly Property SetFTPAddr As String
        Set(ByVal value As String)
            FTPAddr = value
        End Set
    End Property
    Public WriteOnly Property SetFTPpath01 As String
        Set(ByVal value As String)
            FTPpath01 = value
        End Set
    End Property
    Public WriteOnly Property SetFTPpath02 As String
        Set(ByVal value As String)
            FTPpath02 = value
        End Set
    End Property
    ''' <summary>
    ''' Writes the value into letLapse. RegistrationCheck assigns True here on every pass that gets
    ''' past first-time setup.
    ''' </summary>
    Public WriteOnly Property liteRenewal As Boolean
        Set(ByVal value As Boolean)
            letLapse = value
        End Set
    End Property
    Public WriteOnly Property SetName As String
        Set(ByVal value As String)
            AppName = value
        End Set
    End Property
    Public WriteOnly Property SetVn As String
        Set(ByVal value As String)
            AppVn = value
        End Set
    End Property
    ''' <summary>
    ''' Adds the trailing backslash before testing the folder, so the check uses the same form that
    ''' AppPath keeps.
    ''' </summary>
    Public WriteOnly Property SetPath As String
        Set(ByVal value As String)
            AppPath = value
            If Right(AppPath, 1) <> "\" Then AppPath = AppPath & "\"
            ' For a folder that does not exist, AppPath ends up empty rather than keeping the bad
            ' value, so callers must allow for an empty path.
            If Not Directory.Exists(AppPath) Then AppPath = ""      'Path not found
        End Set
    End Property
    ''' <summary>
    ''' Returns whatever myHash last held, either from SetResult or from the formatted key that
    ''' Registration builds.
    ''' </summary>
    Public ReadOnly Property Result As String
        Get
            Return myHash
        End Get
    End Property
    Public ReadOnly Property CurrentEmail As String
        Get
            ' When no name has been set, the assembly's simple name is used, taken from the text
            ' before the first comma. For example, "BravoTia, Version=…, Culture=…" gives
            ' "BravoTia".
            If Len(AppName) = 0 Then AppName = Left(Assembly.GetExecutingAssembly.ToString, InStr(Assembly.GetExecutingAssembly.ToString, ",") - 1)
            Return GetSetting(AppName, "GOON", "UserID", "Not Set")
        End Get
    End Property
    Public Property CurrentDate As String
        Get
            If Len(AppName) = 0 Then AppName = Left(Assembly.GetExecutingAssembly.ToString, InStr(Assembly.GetExecutingAssembly.ToString, ",") - 1)
            ' "Not Set" marks an absent value; the fixed fallback date is used in that case.
            Dim myResult As String = GetSetting(AppName, "GOON", "Hash At", "Not Set")
            If myResult <> "Not Set" Then
                ' The value is read again with an empty default, which is safe because the check
                ' above shows that it exists.
                vaDest = GetSetting(AppName, "GOON", "Hash At", "")
                Try
                    myResult = DecryptMe(vaDest)
                Catch ex As COMException
                    myResult = "20100101V01.00"
                End Try
            Else : myResult = "20100101V01.00"
            End If
            ' Also catches the empty string that DecryptMe returns on failure. Left("", 8) is not
            ' numeric, so the result becomes "20100101" plus the current AppVn.
            If IsNumeric(Left(myResult, 8)) = False Then myResult = "20100101" + AppVn
            Return myResult
        End Get
        Set(ByVal value As String)
            ' Unlike the getter, the setter does not fill in an empty AppName, so AppName should
            ' be set before assigning a value.
            SaveSetting(AppName, "GOON", "Hash At", EncryptMe(value))
        End Set
    End Property
    ''' <summary>
    ''' Formats the value as "&lt;serial&gt; in &lt;computer&gt;". RegistrationCheck splits on " in
    ''' " to recover both parts.
    ''' </summary>
    Public ReadOnly Property CurrentDisk As String
        Get
            Return GetSerial() + " in " + ComputerName()
        End Get
    End Property
    ''' <summary>
    ''' Replaces myHash with MD5_string of the input; callers read it back through Result.
    ''' </summary>
    Public Sub SetResult(vBase As String)
        myHash = ""
        myHash = MD5_string(vBase)
    End Sub

    ''' <summary>
    ''' Obtains an email and asks for a registration key that must equal the hash of EMAIL\year. On
    ''' a match it stores the user ID, an encrypted renewal date and a machine-bound key under the
    ''' GOON section. It returns False on cancel or after too many attempts.
    ''' </summary>
    Public Function Registration() As Boolean
        Dim Login As Integer
        If Len(AppName) = 0 Then AppName = Left(Assembly.GetExecutingAssembly.ToString, InStr(Assembly.GetExecutingAssembly.ToString, ",") - 1)
        'To Register
        Do While newMan = False
            ' The loop runs only while the shared newMan field is False. An empty stored ID leads
            ' to the email prompt, which sets newMan. A stored ID leads to the question, where one
            ' answer keeps it and the other clears the setting so the next pass prompts for a new
            ' email.
            EMAIL = GetSetting(AppName, "GOON", "UserID", "")
            Do While Len(EMAIL) = 0
                newMan = True
                EMAIL = LCase(InputBox("Please enter your email address for registration" + vbCrLf + "(Press ESCAPE to Cancel)", "Registering User ID", "", 10, 10))
                If Len(EMAIL) = 0 Then
                    Registration = False    'Set Call Status
                    GoTo veryLastExit
                End If
            Loop
            If newMan = False Then
                msgBox.Top = 10
                msgBox.Left = 10
                If vbNo = msgBox.Box("Do you wish to register with a new Email Address?" + vbCrLf + "(Current User ID is " + EMAIL + ")", "New UserID?", msgBox.BtnOK, msgBox.IdQuestion) Then
                    newMan = True
                Else : SaveSetting(AppName, "GOON", "UserID", "")
                End If
            End If
        Loop
        ' When the two-digit value is "12", next year is used instead of the current year, so the
        ' expected key is the hash of "EMAIL\2025" rather than "EMAIL\2024".
        vaSource = Format(Today, "mm")      'If month is 12 make year next year
        If vaSource = "12" Then
            vaSource = Format(DateAdd(DateInterval.Year, 1, Today), "yyyy")
        Else
            vaSource = Format(Today, "yyyy")
        End If
        Dim vaBase As String = EMAIL + "\" + vaSource
        ' A separate instance computes the hash; it is released on every exit from here on.
        TBFclass = New BravoTia
        TBFclass.SetResult(vaBase)
        myHash = TBFclass.Result
        ' urHash is a shared field, so if it already equals the expected hash, no prompt appears.
        ' Login is checked before each prompt, so prompts run on passes 1 to 3 and the fourth pass
        ' fails.
        Do While myHash <> urHash
            Login = Login + 1
            If Login > 3 Then Registration = False : TBFclass = Nothing : GoTo veryLastExit 'Authorization failed
            urHash = InputBox("Enter your Registration Key" + vbCrLf + "(Press ESCAPE to cancel)", "Registration Key", "", 10, 10)
            If Len(urHash) = 0 Then Registration = False : TBFclass = Nothing : GoTo veryLastExit 'Authorization failed
            ' Keys shorter than 32 characters are refused but still use up an attempt. Longer keys
            ' have every dash removed, so a 35-character "8-8-8-8" dashed form becomes 32
            ' characters.
            If Len(urHash) < 32 Then
                msgBox.Top = 10
                msgBox.Left = 10
                msgBox.Box("Too few characters in Registration Key", "Please rekey", msgBox.BtnOK, msgBox.IdInformation)
            Else
                GraceDays = 1
                While GraceDays > 0                                         'v01.07.07 remove embedded dashes
                    GraceDays = InStr(urHash, "-")
                    If GraceDays > 0 Then
                        ' Joins the text before and after the dash. For "AB-CD" the dash is at 3,
                        ' giving "AB" + "CD". GraceDays only holds the dash position here.
                        urHash = Left(urHash, GraceDays - 1) + Right(urHash, Len(urHash) - GraceDays)
                    End If
                End While
            End If
        Loop
        ' Gives the last day of the month twelve months ahead. From 15 Mar 2024, adding 13 months
        ' gives Apr 2025, "01 Apr 2025" minus one day gives 31 Mar 2025, and the result is
        ' "20250331".
        vaSource = Format(DateAdd(DateInterval.Day, -1, CDate("01 " + Format(DateAdd(DateInterval.Month, 13, Today), "MMM yyyy"))), "yyyyMMdd")
        ' The date is encrypted with a Rijndael key and IV created for this call. The cipher bytes
        ' are read as UTF-16 text to get a string that SaveSetting can store as Hash At.
        Using myRijndael As Rijndael = Rijndael.Create()            'Encrypt new information
            vaDest = System.Text.Encoding.Unicode.GetString(EncryptStringToBytes(vaSource, myRijndael.Key, myRijndael.IV))
        End Using
        ' Builds EMAIL\date+version\serial\computer. RegistrationCheck rebuilds the same layout,
        ' so the stored key matches only for the same email, date, version, disk and machine name.
        TBFclass.SetResult(EMAIL + "\" + vaSource + AppVn + "\" + GetSerial() + "\" + ComputerName())
        myHash = TBFclass.Result
        SaveSetting(AppName, "GOON", "UserID", EMAIL)
        SaveSetting(AppName, "GOON", "Hash At", vaDest)
        ' Splits the 32-character hash into four groups of 8 joined by dashes. RegistrationCheck
        ' removes the dashes before comparing.
        myHash = Left(myHash, 8) + "-" + Mid(myHash, 9, 8) + "-" + Mid(myHash, 17, 8) + "-" + Right(myHash, 8)
        SaveSetting(AppName, "GOON", "RegKey", myHash)
        Dim fFile As Integer
        fFile = FreeFile()
        Registration = True    'Set Call Status
        TBFclass = Nothing
' Every failure jump lands here with the function result still at its default of False.
veryLastExit:
    End Function
    ''' <summary>
    ''' Loads the application identity and version, handles first-run setup, then rebuilds the
    ''' machine-bound hash from the stored email, date, disk and computer and compares it with the
    ''' stored RegKey.
    ''' </summary>
    Public Function RegistrationCheck() As Boolean      'Check for Activated Registration
        'Verify Registration
        Dim aPath As String = ""
        ' Errors go to Trap, whose Resume Next continues at the statement after the failing one,
        ' so an error does not stop the check. Later On Error Resume Next statements replace this
        ' handler for the rest of the function.
        On Error GoTo Trap                              'Implement the error trap.
        Dim myEmail, myComp, vdate, xVersion As String
        FTPAddr = "www.vendor.example"
        AppName = RegID
        xVersion = myBuildInfo.FileVersion                     'myVersion string
        AppVn = xVersion
        AppPath = System.Windows.Forms.Application.StartupPath
        ' The first-time block runs only until the Register flag is saved as "True".
        If GetSetting(RegID, "GOON", "Register", "") <> "True" Then
            ' This is the software EMAIL
            myEmail = GetSetting(RegID, "GOON", "UserID", "")
            ' Writes back the value just read (empty if absent), so the UserID entry exists
            ' afterward.
            SaveSetting(RegID, "GOON", "UserID", myEmail)
            'Set the default date
            SetKey("20991231")
            ' With no RegKey stored, errors are ignored from here on, which covers DeleteSetting
            ' when the Register entry does not exist yet.
            If Len(GetSetting(RegID, "GOON", "RegKey", "")) = 0 Then        'There is no hash
                'First time setup
                On Error Resume Next
                DeleteSetting(RegID, "GOON", "Register")
                ' The marker "STOP" in Hash At ends the check with the default result of False.
                If GetSetting(RegID, "GOON", "Hash At", "") = "STOP" Then
                    On Error Resume Next
                    Exit Function
                End If
                ' Both the Abort answer and Continue end with False here. Abort exits immediately,
                ' while Continue falls through to the Return below.
                If Len(GetSetting(RegID, "GOON", "UserID", "")) = 0 _
                Or GetSetting(RegID, "GOON", "UserID", "") = "Email Not Provided" Then
                    m.Top = 10
                    m.Left = 10
                    m.ButtonLabels("Continue", "Abort", "")
                    If m.AnsNo = m.Box("Initial Registration failed" + vbCrLf + "(Please provide an email address)" + vbCrLf + vbCrLf + "Continue?", _
                                   "No Email", _
                                   m.BtnYes + m.BtnNo, m.IdQuestion) Then
                        'Terminate Program
                        On Error Resume Next
                        Exit Function
                    End If
                End If
                Return False    'Not registered, but originally asked to do a Lite Registration
                'First time setup is a "Lite" version
            End If
            ' Reached only when a RegKey exists. Saving the flag means later calls skip this
            ' block.
            RegistrationCheck = True
            SaveSetting(RegID, "GOON", "Register", "True")
        End If
        liteRenewal = True
        ' CurrentEmail yields "Not Set" for an absent entry, so the fallback below applies only to
        ' an empty stored value.
        myEmail = CurrentEmail
        If Len(myEmail) = 0 Then
            myEmail = "Do Not Register"
        End If
        ' Splits "ABC123 in PC01": InStr gives 7, aPath becomes "ABC123", and Right takes 14 − 6 −
        ' 3 = 5 characters, which trims to "PC01".
        myComp = CurrentDisk
        If InStr(myComp, " in ") > 0 Then
            aPath = Trim(Left(myComp, InStr(myComp, " in ")))
            myComp = Trim(Right(myComp, Len(myComp) - Len(aPath) - 3))
        End If
        vdate = CurrentDate
        vdate = Left(vdate, 8)
        ' Same layout as the key built in Registration, with xVersion equal to the AppVn set
        ' above.
        SetResult(myEmail + "\" + vdate + xVersion + "\" + aPath + "\" + myComp)
        myComp = Result
        ' The default key applies when none is stored; after the dashes are removed it is compared
        ' like any other key.
        vdate = GetSetting(RegID, "GOON", "RegKey", "11111111-22222222-33333333-44444444")
        Dim hashCheck As Integer = 1
        While hashCheck > 0                                         'v01.07.07 remove embedded dashes
            hashCheck = InStr(vdate, "-")
            If hashCheck > 0 Then
                vdate = Left(vdate, hashCheck - 1) + Right(vdate, Len(vdate) - hashCheck)
            End If
        End While
        If myComp <> vdate Then         'Mismatch may be caused by new version
            'Only rehash on a version change
            If xVersion <> Right(CurrentDate, Len(CurrentDate) - 8) Then
                AppName = RegID
                xVersion = myBuildInfo.FileVersion                     'myVersion string
                SetVn = xVersion
                SetPath = System.Windows.Forms.Application.StartupPath
                SetKey("20991231")
            End If
            ' When UserID is absent, the left side is "" while CurrentEmail gives "Not Set", so
            ' the result is False.
            If GetSetting(RegID, "GOON", "UserID", "") = CurrentEmail _
            And CurrentEmail <> "Email Not Provided" Then Return (True) Else : Return (False)
        Else
            ' Turns the date into a form DateDiff can read: 20250331 formatted with "0000-00-00"
            ' gives "2025-03-31".
            vdate = Format$(CInt(Left(CurrentDate, 8)), "0000-00-00")
            If DateDiff("d", Now(), vdate) <= 31 Then
                Return (True)
            Else
                Return (True)
            End If
        End If
' Every branch of the If above ends in Return, so this code runs only through the error handler.
Trap:                                                           'An error has occurred.
        Dim s As String                                         'Alloc a string variable. 
        s = Err.Description                                     'Get the error description.
        'Display an error message and exit the subroutine.
        m.Top = 10
        m.Left = 10
        m.Box(s, "Bad Registration Check", m.BtnOK, m.IdExclamation)
        Resume Next
    End Function
    ''' <summary>
    ''' Writes a plain-text account of the registration scheme to a temporary file, opens it in
    ''' Notepad without waiting, then deletes it after a pause.
    ''' </summary>
    Public Sub Help()
        Dim aFile As Integer
        Dim bFile As String
        bFile = (cDrive + "Temp\MELSAVIA Hash.TXT")
        ' The folder is created first because FileOpen cannot create missing folders. Output mode
        ' overwrites any existing file with the same name.
        If Directory.Exists(cDrive + "Temp\") = False Then MkDir(cDrive + "Temp\")
        aFile = FreeFile()
        FileOpen(aFile, bFile, OpenMode.Output)
        PrintLine(aFile, " A P P L I C T I O N ( X Y Z   C R M )")
        PrintLine(aFile, " -------------------------------------")
        PrintLine(aFile, " 1)   If there is no registered User (email address)")
        PrintLine(aFile, " 1.1)    The system computes a renewal date as six months ahead")
        PrintLine(aFile, " 1.2)    The renewal date is encrypted")
        PrintLine(aFile, " 1.3)    The User enters their email address")
        PrintLine(aFile, " 1.4)    A key is established")
        PrintLine(aFile, "         EMAIL\Renewal Date & Vn\Hard Drive Serial Number\Computer Name")
        PrintLine(aFile, " 1.5)    The key is hashed (MD5) into a 32 character string")
        PrintLine(aFile, " 1.6)    The email, encrypted renewal date plus version, and hashed key (with dash separaters) are stored in the registry")
        PrintLine(aFile, " 1.7)    The email, renewal date, hard disk serial number and computer name are stored on the XYZ web site")
        PrintLine(aFile, "")
        PrintLine(aFile, " R E G I S T R A T I O N   C H E C K")
        PrintLine(aFile, " -----------------------------------")
        PrintLine(aFile, " 2)   The encrypted renewal date is read from the registry")
        PrintLine(aFile, " 2.1)    If no date is stored a default value of 01 Jan 2010 is used")
        PrintLine(aFile, "")
        PrintLine(aFile, " 3)   The renewal date is decrypted")
        PrintLine(aFile, "")
        PrintLine(aFile, " 4)   The email is read from the registry")
        PrintLine(aFile, " 4.1)    If no email is stored the User is invited to enter an email address")
        PrintLine(aFile, " 4.2)    If no email address is entered the system reports a Failed Registration Check")
        PrintLine(aFile, "")
        PrintLine(aFile, " 5)   A key is established")
        PrintLine(aFile, "      EMAIL\Renewal Date\Hard Drive Serial Number\Computer Name")
        PrintLine(aFile, " 5.1)    The key is hashed (MD5) into a 32 character string")
        PrintLine(aFile, " 5.2)    If the user entered an email address at step 4.1,")
        PrintLine(aFile, "         the email, encrypted renewal date and hashed key (with dash separaters) are stored")
        PrintLine(aFile, "         in the registry")
        PrintLine(aFile, "")
        PrintLine(aFile, " 6)   The hashed key is read from the registry")
        PrintLine(aFile, " 6.1)    If no key is stored a default value of 11111111-22222222-33333333-44444444 is used")
        PrintLine(aFile, "")
        PrintLine(aFile, " 7)   The dashes are removed from the hashed keys obtained at steps 5 and 6")
        PrintLine(aFile, "")
        PrintLine(aFile, " 8)   The hashed keys are compared")
        PrintLine(aFile, " 8.1)    If the keys do not match the system reports a Failed Registration Check")
        PrintLine(aFile, "")
        PrintLine(aFile, " 9)   If the hashed keys do match the Renewal Date is checked")
        PrintLine(aFile, " 9.1)    If the renewal date is NOT due in the next 30 days")
        PrintLine(aFile, "         The system reports a Successful Registration Check")
        PrintLine(aFile, " 9.2)    If the renewal date is due in the next 30 days a warning message is reported")
        PrintLine(aFile, "         The system reports a Successful Registration Check")
        PrintLine(aFile, " 9.3)    If the renewal date has passed, an error message is reported")
        PrintLine(aFile, "         The system reports a Failed Registration Check")
        PrintLine(aFile, "")
        PrintLine(aFile, " A P P L I C T I O N ( X Y Z   C R M )")
        PrintLine(aFile, " -------------------------------------")
        PrintLine(aFile, " A)  If the Registration Check fails")
        PrintLine(aFile, " A.1)    The User is invited to Register")
        PrintLine(aFile, " A.1.1)     If the User declines then the Application terminates, otherwise")
        PrintLine(aFile, " A.1.2)     If the User accepts the email address in the registry is cleared")
        PrintLine(aFile, "            The Registration Check is repeated from step 2")
        PrintLine(aFile, "")
        PrintLine(aFile, " R E G I S T R A T I O N")
        PrintLine(aFile, " -----------------------")
        PrintLine(aFile, " A.2)    The email is read from the registry")
        PrintLine(aFile, " A.3)    If no email is stored the User is invited to enter an email address")
        PrintLine(aFile, " A.3.1)     If no email address is entered the system reports a Failed Registration Check")
        PrintLine(aFile, " A.4)    If an email is found the User is invited to register with a new email address")
        PrintLine(aFile, " A.4.1)     If the User elects to use a new email address")
        PrintLine(aFile, "            the system clears the email in the registry and returns to step A.2")
        PrintLine(aFile, " A.5)    A key is established")
        PrintLine(aFile, "         EMAIL\YYYY where YYYY is the current year unless the month is December")
        PrintLine(aFile, "         in which case YYYY is the next year")
        PrintLine(aFile, " A.6)    The User enters a registration key, it is checked for length and stripped of embedded")
        PrintLine(aFile, "         dashes, then compared with the key from A.5. Three attempts are permitted. If the")
        PrintLine(aFile, "         keys do not match the system reports a Failed Registration Check")
        PrintLine(aFile, " A.7)    The renewal date (today + 1 year - 1 day) is established and encrypted")
        PrintLine(aFile, " A.8)    A key is established")
        PrintLine(aFile, "         EMAIL\Renewal Date\Hard Drive Serial Number\Computer Name")
        PrintLine(aFile, " A.9)    The key is hashed (MD5) into a 32 character string")
        PrintLine(aFile, " A.A)    The email, encrypted renewal date and hashed key (with dash separaters) are stored")
        PrintLine(aFile, "         in the registry")
        PrintLine(aFile, "")
        ' With no arguments, FileClose closes every file opened through FileOpen, so the text is
        ' flushed before Notepad reads it and before Kill deletes it.
        FileClose()
        Application.DoEvents()
        Call Shell("NotePad.EXE " + bFile, AppWinStyle.NormalFocus, False)
        Application.DoEvents()
        ' Gives Notepad time to open the file before Kill removes it.
        Threading.Thread.Sleep(5000)  'User Wait in milliseconds
        Application.DoEvents()
        Kill(bFile)
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Set after the first Dispose so that repeated calls release nothing twice.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Sub Dispose(disposing As Boolean)
        ' TripleDes is the only object this class releases.
        If Not Me.disposedValue Then
            If disposing Then
                TripleDes.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Visual Basic .NET implements the new Dispose method in IDisposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing) above.
        Dispose(True)
    End Sub
#End Region

End Class
