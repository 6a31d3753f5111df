''' <summary>
''' The system information that start-up reads.
''' </summary>
Public Class WMI

    ''' <summary>
    ''' The Windows folder; empty where there is none.
    ''' </summary>
    Public ReadOnly Property WindowsDirectory As String = Environment.GetFolderPath(Environment.SpecialFolder.Windows)

End Class
