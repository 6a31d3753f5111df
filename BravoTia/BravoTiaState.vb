''' <summary>
''' The rest of BravoTia: its state, the program it serves, and the hashing, encryption and machine
''' identity that registration rests on.
''' </summary>
Partial Public NotInheritable Class BravoTia
    Private msgBox As SyroRio.Dialog
    Private AppName, AppVn, AppPath, PortNum, FTPAddr, FTPpath01, FTPpath02 As String
    Private letLapse As Boolean
    Private myHash, vaSource, vaDest, EMAIL, urHash As String
    Private newMan As Boolean
    Private GraceDays As Integer
    Private TBFclass As BravoTia

    Private Declare Function GetVolumeInformation Lib "kernel32" Alias "GetVolumeInformationA" (ByVal lpRootPathName As String, ByVal lpVolumeNameBuffer As String, ByVal nVolumeNameSize As Integer, ByRef lpVolumeSerialNumber As Integer, ByRef lpMaximumComponentLength As Integer, ByRef lpFileSystemFlags As Integer, ByVal lpFileSystemNameBuffer As String, ByVal nFileSystemNameSize As Integer) As Integer

    ''' <summary>
    ''' The registry name of the program that uses the library: its entry assembly's name.
    ''' </summary>
    Private ReadOnly Property RegID As String
        Get
            Return Assembly.GetEntryAssembly().GetName().Name
        End Get
    End Property

    ''' <summary>
    ''' The version information of the program that uses the library.
    ''' </summary>
    Private ReadOnly Property myBuildInfo As FileVersionInfo
        Get
            Return FileVersionInfo.GetVersionInfo(System.Windows.Forms.Application.ExecutablePath)
        End Get
    End Property

    ''' <summary>
    ''' The drive that holds the Windows folder, with its "\".
    ''' </summary>
    Private ReadOnly Property cDrive As String
        Get
            Dim winDir As String = Environment.GetFolderPath(Environment.SpecialFolder.Windows)
            Return Left(winDir, InStr(winDir, ":")) & "\"
        End Get
    End Property

    ''' <summary>
    ''' Stores the renewal date followed by the version as CurrentDate.
    ''' </summary>
    Public Sub SetKey(vDate As String)
        CurrentDate = vDate & AppVn
    End Sub

    Private Shared Function MD5_string(vText As String) As String
        Dim sHash As New StringBuilder
        Using md5Hash As MD5 = MD5.Create()
            For Each b As Byte In md5Hash.ComputeHash(Encoding.UTF8.GetBytes(vText))
                sHash.Append(b.ToString("x2"))
            Next
        End Using
        Return sHash.ToString()
    End Function

    Private Shared Function EncryptStringToBytes(plainText As String, Key() As Byte, IV() As Byte) As Byte()
        Using rijAlg As Rijndael = Rijndael.Create(), msEncrypt As New MemoryStream()
            Using csEncrypt As New CryptoStream(msEncrypt, rijAlg.CreateEncryptor(Key, IV), CryptoStreamMode.Write), swEncrypt As New StreamWriter(csEncrypt)
                swEncrypt.Write(plainText)
            End Using
            Return msEncrypt.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' The serial number of the system disk's volume.
    ''' </summary>
    Private Function GetSerial() As String
        Dim serial, maxLength, flags As Integer
        GetVolumeInformation(cDrive, Space(256), 256, serial, maxLength, flags, Space(256), 256)
        Return Hex(serial)
    End Function

    Private Shared Function ComputerName() As String
        Return Environment.MachineName
    End Function
End Class
