''' <summary>
''' The splash window that start-up shows while it works; its Copyright label shows each step.
''' </summary>
Public Class fSplashScreen
    Inherits Form

    Friend WithEvents Copyright As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter,
                                                   .Font = New Font("Arial", 12), .Text = "MELSAVIA DB Utility"}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedSingle
        ControlBox = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(400, 160)
        Controls.Add(Copyright)
    End Sub
End Class
