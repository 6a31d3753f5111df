Option Compare Text
Option Explicit On

Module modMain

    ''' <summary>
    ''' A single shared message box instance is used throughout the program.
    ''' </summary>
    Public msgBox As New SyroRio.clsMessage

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
    Public NetworkExists As Boolean
    Public sFilePath As String

End Module
