<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdate
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUpdate))
        Me.txtCurVersion = New System.Windows.Forms.TextBox
        Me.lblCurVersion = New System.Windows.Forms.Label
        Me.lblUpdateDate = New System.Windows.Forms.Label
        Me.txtUpdateDate = New System.Windows.Forms.TextBox
        Me.lblUpdateVersion = New System.Windows.Forms.Label
        Me.txtUpdateVersion = New System.Windows.Forms.TextBox
        Me.lblUpdateSize = New System.Windows.Forms.Label
        Me.txtUpdateSize = New System.Windows.Forms.TextBox
        Me.lblUpdateFileName = New System.Windows.Forms.Label
        Me.txtUpdateFileName = New System.Windows.Forms.TextBox
        Me.cmdDownload = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.txtUpdateInfo = New System.Windows.Forms.TextBox
        Me.lblDuration = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.FTPadd = New System.Windows.Forms.TextBox
        Me.DwnLoadSite = New System.Windows.Forms.TextBox
        Me.DwnLoadFile = New System.Windows.Forms.TextBox
        Me.CloseB4Update = New System.Windows.Forms.TextBox
        Me.DwnLoadPath = New System.Windows.Forms.TextBox
        Me.EXE = New System.Windows.Forms.TextBox
        Me.lblHowLong = New System.Windows.Forms.Label
        Me.progressBar = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'txtCurVersion
        '
        Me.txtCurVersion.BackColor = System.Drawing.Color.AliceBlue
        Me.txtCurVersion.Enabled = False
        Me.txtCurVersion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtCurVersion.Location = New System.Drawing.Point(12, 67)
        Me.txtCurVersion.Name = "txtCurVersion"
        Me.txtCurVersion.ReadOnly = True
        Me.txtCurVersion.Size = New System.Drawing.Size(75, 20)
        Me.txtCurVersion.TabIndex = 0
        '
        'lblCurVersion
        '
        Me.lblCurVersion.AutoSize = True
        Me.lblCurVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblCurVersion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblCurVersion.Location = New System.Drawing.Point(10, 49)
        Me.lblCurVersion.Name = "lblCurVersion"
        Me.lblCurVersion.Size = New System.Drawing.Size(79, 13)
        Me.lblCurVersion.TabIndex = 1
        Me.lblCurVersion.Text = "Current Version"
        '
        'lblUpdateDate
        '
        Me.lblUpdateDate.AutoSize = True
        Me.lblUpdateDate.BackColor = System.Drawing.Color.Transparent
        Me.lblUpdateDate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblUpdateDate.Location = New System.Drawing.Point(121, 6)
        Me.lblUpdateDate.Name = "lblUpdateDate"
        Me.lblUpdateDate.Size = New System.Drawing.Size(72, 13)
        Me.lblUpdateDate.TabIndex = 3
        Me.lblUpdateDate.Text = "Release Date"
        '
        'txtUpdateDate
        '
        Me.txtUpdateDate.BackColor = System.Drawing.Color.AliceBlue
        Me.txtUpdateDate.Enabled = False
        Me.txtUpdateDate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtUpdateDate.Location = New System.Drawing.Point(123, 24)
        Me.txtUpdateDate.Name = "txtUpdateDate"
        Me.txtUpdateDate.ReadOnly = True
        Me.txtUpdateDate.Size = New System.Drawing.Size(75, 20)
        Me.txtUpdateDate.TabIndex = 2
        '
        'lblUpdateVersion
        '
        Me.lblUpdateVersion.AutoSize = True
        Me.lblUpdateVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblUpdateVersion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblUpdateVersion.Location = New System.Drawing.Point(10, 6)
        Me.lblUpdateVersion.Name = "lblUpdateVersion"
        Me.lblUpdateVersion.Size = New System.Drawing.Size(80, 13)
        Me.lblUpdateVersion.TabIndex = 5
        Me.lblUpdateVersion.Text = "Update Version"
        '
        'txtUpdateVersion
        '
        Me.txtUpdateVersion.BackColor = System.Drawing.Color.AliceBlue
        Me.txtUpdateVersion.Enabled = False
        Me.txtUpdateVersion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtUpdateVersion.Location = New System.Drawing.Point(12, 24)
        Me.txtUpdateVersion.Name = "txtUpdateVersion"
        Me.txtUpdateVersion.ReadOnly = True
        Me.txtUpdateVersion.Size = New System.Drawing.Size(75, 20)
        Me.txtUpdateVersion.TabIndex = 4
        '
        'lblUpdateSize
        '
        Me.lblUpdateSize.AutoSize = True
        Me.lblUpdateSize.BackColor = System.Drawing.Color.Transparent
        Me.lblUpdateSize.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblUpdateSize.Location = New System.Drawing.Point(232, 6)
        Me.lblUpdateSize.Name = "lblUpdateSize"
        Me.lblUpdateSize.Size = New System.Drawing.Size(46, 13)
        Me.lblUpdateSize.TabIndex = 7
        Me.lblUpdateSize.Text = "File Size"
        '
        'txtUpdateSize
        '
        Me.txtUpdateSize.BackColor = System.Drawing.Color.AliceBlue
        Me.txtUpdateSize.Enabled = False
        Me.txtUpdateSize.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtUpdateSize.Location = New System.Drawing.Point(234, 24)
        Me.txtUpdateSize.Name = "txtUpdateSize"
        Me.txtUpdateSize.ReadOnly = True
        Me.txtUpdateSize.Size = New System.Drawing.Size(75, 20)
        Me.txtUpdateSize.TabIndex = 6
        '
        'lblUpdateFileName
        '
        Me.lblUpdateFileName.AutoSize = True
        Me.lblUpdateFileName.BackColor = System.Drawing.Color.Transparent
        Me.lblUpdateFileName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblUpdateFileName.Location = New System.Drawing.Point(345, 6)
        Me.lblUpdateFileName.Name = "lblUpdateFileName"
        Me.lblUpdateFileName.Size = New System.Drawing.Size(92, 13)
        Me.lblUpdateFileName.TabIndex = 9
        Me.lblUpdateFileName.Text = "Update File Name"
        '
        'txtUpdateFileName
        '
        Me.txtUpdateFileName.BackColor = System.Drawing.Color.AliceBlue
        Me.txtUpdateFileName.Enabled = False
        Me.txtUpdateFileName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtUpdateFileName.Location = New System.Drawing.Point(346, 24)
        Me.txtUpdateFileName.Name = "txtUpdateFileName"
        Me.txtUpdateFileName.ReadOnly = True
        Me.txtUpdateFileName.Size = New System.Drawing.Size(201, 20)
        Me.txtUpdateFileName.TabIndex = 8
        '
        'cmdDownload
        '
        Me.cmdDownload.BackColor = System.Drawing.Color.LightGreen
        Me.cmdDownload.ForeColor = System.Drawing.Color.DarkRed
        Me.cmdDownload.Location = New System.Drawing.Point(349, 67)
        Me.cmdDownload.Name = "cmdDownload"
        Me.cmdDownload.Size = New System.Drawing.Size(99, 26)
        Me.cmdDownload.TabIndex = 10
        Me.cmdDownload.Text = "Download"
        Me.cmdDownload.UseVisualStyleBackColor = False
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.Color.MistyRose
        Me.cmdClose.ForeColor = System.Drawing.Color.DarkRed
        Me.cmdClose.Location = New System.Drawing.Point(483, 67)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(68, 26)
        Me.cmdClose.TabIndex = 11
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'txtUpdateInfo
        '
        Me.txtUpdateInfo.BackColor = System.Drawing.Color.AliceBlue
        Me.txtUpdateInfo.Enabled = False
        Me.txtUpdateInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtUpdateInfo.Location = New System.Drawing.Point(12, 95)
        Me.txtUpdateInfo.Multiline = True
        Me.txtUpdateInfo.Name = "txtUpdateInfo"
        Me.txtUpdateInfo.ReadOnly = True
        Me.txtUpdateInfo.Size = New System.Drawing.Size(535, 136)
        Me.txtUpdateInfo.TabIndex = 12
        '
        'lblDuration
        '
        Me.lblDuration.AutoSize = True
        Me.lblDuration.ForeColor = System.Drawing.Color.ForestGreen
        Me.lblDuration.Location = New System.Drawing.Point(480, 236)
        Me.lblDuration.Name = "lblDuration"
        Me.lblDuration.Size = New System.Drawing.Size(49, 13)
        Me.lblDuration.TabIndex = 13
        Me.lblDuration.Text = "00:00:00"
        Me.lblDuration.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblStatus
        '
        Me.lblStatus.ForeColor = System.Drawing.Color.ForestGreen
        Me.lblStatus.Location = New System.Drawing.Point(12, 236)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(326, 17)
        Me.lblStatus.TabIndex = 14
        Me.lblStatus.Text = "Status:"
        '
        'FTPadd
        '
        Me.FTPadd.Location = New System.Drawing.Point(101, 142)
        Me.FTPadd.Name = "FTPadd"
        Me.FTPadd.ReadOnly = True
        Me.FTPadd.Size = New System.Drawing.Size(80, 20)
        Me.FTPadd.TabIndex = 18
        Me.FTPadd.TabStop = False
        Me.FTPadd.WordWrap = False
        '
        'DwnLoadSite
        '
        Me.DwnLoadSite.Location = New System.Drawing.Point(187, 142)
        Me.DwnLoadSite.Name = "DwnLoadSite"
        Me.DwnLoadSite.ReadOnly = True
        Me.DwnLoadSite.Size = New System.Drawing.Size(80, 20)
        Me.DwnLoadSite.TabIndex = 19
        Me.DwnLoadSite.TabStop = False
        Me.DwnLoadSite.WordWrap = False
        '
        'DwnLoadFile
        '
        Me.DwnLoadFile.Location = New System.Drawing.Point(273, 142)
        Me.DwnLoadFile.Name = "DwnLoadFile"
        Me.DwnLoadFile.ReadOnly = True
        Me.DwnLoadFile.Size = New System.Drawing.Size(80, 20)
        Me.DwnLoadFile.TabIndex = 20
        Me.DwnLoadFile.TabStop = False
        Me.DwnLoadFile.WordWrap = False
        '
        'CloseB4Update
        '
        Me.CloseB4Update.Location = New System.Drawing.Point(273, 168)
        Me.CloseB4Update.Name = "CloseB4Update"
        Me.CloseB4Update.ReadOnly = True
        Me.CloseB4Update.Size = New System.Drawing.Size(80, 20)
        Me.CloseB4Update.TabIndex = 23
        Me.CloseB4Update.TabStop = False
        Me.CloseB4Update.WordWrap = False
        '
        'DwnLoadPath
        '
        Me.DwnLoadPath.Location = New System.Drawing.Point(187, 168)
        Me.DwnLoadPath.Name = "DwnLoadPath"
        Me.DwnLoadPath.ReadOnly = True
        Me.DwnLoadPath.Size = New System.Drawing.Size(80, 20)
        Me.DwnLoadPath.TabIndex = 22
        Me.DwnLoadPath.TabStop = False
        Me.DwnLoadPath.WordWrap = False
        '
        'EXE
        '
        Me.EXE.Location = New System.Drawing.Point(101, 168)
        Me.EXE.Name = "EXE"
        Me.EXE.ReadOnly = True
        Me.EXE.Size = New System.Drawing.Size(80, 20)
        Me.EXE.TabIndex = 21
        Me.EXE.TabStop = False
        Me.EXE.WordWrap = False
        '
        'lblHowLong
        '
        Me.lblHowLong.AutoSize = True
        Me.lblHowLong.ForeColor = System.Drawing.Color.ForestGreen
        Me.lblHowLong.Location = New System.Drawing.Point(357, 236)
        Me.lblHowLong.Name = "lblHowLong"
        Me.lblHowLong.Size = New System.Drawing.Size(49, 13)
        Me.lblHowLong.TabIndex = 24
        Me.lblHowLong.Text = "00:00:00"
        Me.lblHowLong.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblHowLong.Visible = False
        '
        'progressBar
        '
        Me.progressBar.Location = New System.Drawing.Point(123, 50)
        Me.progressBar.Name = "progressBar"
        Me.progressBar.Size = New System.Drawing.Size(425, 14)
        Me.progressBar.TabIndex = 25
        Me.progressBar.Visible = False
        '
        'frmUpdate
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.AliceBlue
        Me.ClientSize = New System.Drawing.Size(555, 256)
        Me.Controls.Add(Me.progressBar)
        Me.Controls.Add(Me.txtUpdateInfo)
        Me.Controls.Add(Me.txtUpdateFileName)
        Me.Controls.Add(Me.txtUpdateSize)
        Me.Controls.Add(Me.txtUpdateVersion)
        Me.Controls.Add(Me.txtUpdateDate)
        Me.Controls.Add(Me.txtCurVersion)
        Me.Controls.Add(Me.lblHowLong)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblDuration)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdDownload)
        Me.Controls.Add(Me.CloseB4Update)
        Me.Controls.Add(Me.DwnLoadPath)
        Me.Controls.Add(Me.EXE)
        Me.Controls.Add(Me.DwnLoadFile)
        Me.Controls.Add(Me.DwnLoadSite)
        Me.Controls.Add(Me.FTPadd)
        Me.Controls.Add(Me.lblUpdateFileName)
        Me.Controls.Add(Me.lblCurVersion)
        Me.Controls.Add(Me.lblUpdateSize)
        Me.Controls.Add(Me.lblUpdateDate)
        Me.Controls.Add(Me.lblUpdateVersion)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUpdate"
        Me.Text = "frmUpdate"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtCurVersion As System.Windows.Forms.TextBox
    Friend WithEvents lblCurVersion As System.Windows.Forms.Label
    Friend WithEvents lblUpdateDate As System.Windows.Forms.Label
    Friend WithEvents txtUpdateDate As System.Windows.Forms.TextBox
    Friend WithEvents lblUpdateVersion As System.Windows.Forms.Label
    Friend WithEvents txtUpdateVersion As System.Windows.Forms.TextBox
    Friend WithEvents lblUpdateSize As System.Windows.Forms.Label
    Friend WithEvents txtUpdateSize As System.Windows.Forms.TextBox
    Friend WithEvents lblUpdateFileName As System.Windows.Forms.Label
    Friend WithEvents txtUpdateFileName As System.Windows.Forms.TextBox
    Friend WithEvents cmdDownload As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents txtUpdateInfo As System.Windows.Forms.TextBox
    Friend WithEvents lblDuration As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents FTPadd As System.Windows.Forms.TextBox
    Friend WithEvents DwnLoadSite As System.Windows.Forms.TextBox
    Friend WithEvents DwnLoadFile As System.Windows.Forms.TextBox
    Friend WithEvents CloseB4Update As System.Windows.Forms.TextBox
    Friend WithEvents DwnLoadPath As System.Windows.Forms.TextBox
    Friend WithEvents EXE As System.Windows.Forms.TextBox
    Friend WithEvents lblHowLong As System.Windows.Forms.Label
    Friend WithEvents progressBar As System.Windows.Forms.ProgressBar
End Class
