''' <summary>
''' Declares the ANSI kernel32 call that reads a value from an INI-style file, skipping security
''' stack checks on the native call.
''' </summary>
<System.Security.SuppressUnmanagedCodeSecurity()> _
Friend NotInheritable Class SafeNativeMethods

    ''' <summary>
    ''' The value is written into lpReturnedString, so pass a preallocated string of at least nSize
    ''' characters; the return is the count copied.
    ''' </summary>
    Public Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

End Class
