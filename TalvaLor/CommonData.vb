''' <summary>
''' The folders that SetTBFini works in, each with its trailing "\".
''' </summary>
Public Class CommonData

    ''' <summary>
    ''' The Windows folder.
    ''' </summary>
    Public Function GetWinPath() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.Windows) & "\"
    End Function

    ''' <summary>
    ''' The user's application data folder.
    ''' </summary>
    Public Function GetAppPath() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\"
    End Function

    ''' <summary>
    ''' The profile folder shared by all users.
    ''' </summary>
    Public Function GetALLini() As String
        Return Environ("ALLUSERSPROFILE") & "\"
    End Function

    ''' <summary>
    ''' True when the file exists, or with Folder True, the folder.
    ''' </summary>
    Public Function FileExists(ByVal Path As String, Optional ByVal Folder As Boolean = False) As Boolean
        Return If(Folder, IO.Directory.Exists(Path), IO.File.Exists(Path))
    End Function

End Class
