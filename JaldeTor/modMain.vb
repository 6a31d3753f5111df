Imports SyroRio

Module modMain
    Public msgBox As New Dialog

    Public m_FormWid As Integer
    Public m_FormHgt As Integer
    Public m_Font As Single
    Dim f_HeightRatio, f_WidthRatio As Single
    ''' <summary>
    ''' The stored form size must be set before this call; it is the base for both ratios.
    ''' </summary>
    Public Sub ResizeForm(objForm As Form, lstHeight As Integer, lstWidth As Integer)
        'Get Height of the form
        If (lstHeight - m_FormHgt) > 1 Then
            f_HeightRatio = lstHeight / m_FormHgt
        Else
            f_HeightRatio = 1
            lstHeight = m_FormHgt
        End If
        If (lstWidth - m_FormWid) > 1 Then
            f_WidthRatio = lstWidth / m_FormWid
        Else
            f_WidthRatio = 1
            lstWidth = m_FormWid
        End If
        ' Turns off automatic scaling so the font changes below do not rescale controls again.
        objForm.AutoScaleMode = AutoScaleMode.None
        Dim scaleFactor As New SizeF(f_WidthRatio, f_HeightRatio)
        objForm.Width = lstWidth
        objForm.Height = lstHeight
        For Each ctl As Control In objForm.Controls
            If ctl.HasChildren Then
                ResizeControlStore(ctl, scaleFactor)
            Else
                ctl.Scale(scaleFactor)
                ' Font size grows by the smaller ratio, e.g. 1.5 wide and 1.2 high gives 1.2 times
                ' the points, so the text still fits both ways.
                ctl.Font = New Font(ctl.Font.FontFamily, ctl.Font.SizeInPoints() * Math.Min(f_WidthRatio, f_HeightRatio))
            End If
        Next

        objForm.Font = New Font(objForm.Font.FontFamily, objForm.Font.SizeInPoints() * Math.Min(f_WidthRatio, f_HeightRatio))


    End Sub

    ''' <summary>
    ''' A container's own place and size are scaled, then the factor is passed down to its controls.
    ''' </summary>
    Private Sub ResizeControlStore(ctl As Control, s_scale As SizeF)
        If ctl.HasChildren Then
            ctl.SetBounds(CInt(ctl.Left * s_scale.Width), CInt(ctl.Top * s_scale.Height), CInt(ctl.Width * s_scale.Width), CInt(ctl.Height * s_scale.Height))
            For Each cctl As Control In ctl.Controls
                ResizeControlStore(cctl, s_scale)
            Next
        Else
            ctl.Scale(s_scale)
            ctl.Font = New Font(ctl.Font.FontFamily, ctl.Font.SizeInPoints() * Math.Min(f_WidthRatio, f_HeightRatio))
        End If
    End Sub
End Module
