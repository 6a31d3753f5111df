<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fData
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
        Dim AlternatingRowsDefaultCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim RowsDefaultCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fData))
        Me.dtaGrid = New System.Windows.Forms.DataGridView()
        CType(Me.dtaGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dtaGrid
        '
        Me.dtaGrid.AllowUserToAddRows = False
        Me.dtaGrid.AllowUserToDeleteRows = False
        AlternatingRowsDefaultCellStyle1.BackColor = System.Drawing.Color.GhostWhite
        Me.dtaGrid.AlternatingRowsDefaultCellStyle = AlternatingRowsDefaultCellStyle1
        Me.dtaGrid.BackgroundColor = System.Drawing.Color.Lavender
        Me.dtaGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dtaGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtaGrid.Location = New System.Drawing.Point(0, 0)
        Me.dtaGrid.Name = "dtaGrid"
        Me.dtaGrid.ReadOnly = True
        RowsDefaultCellStyle1.BackColor = System.Drawing.Color.Lavender
        Me.dtaGrid.RowsDefaultCellStyle = RowsDefaultCellStyle1
        Me.dtaGrid.Size = New System.Drawing.Size(284, 261)
        Me.dtaGrid.TabIndex = 0
        '
        'fData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Lavender
        Me.ClientSize = New System.Drawing.Size(284, 261)
        Me.Controls.Add(Me.dtaGrid)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "fData"
        Me.Text = "Data"
        CType(Me.dtaGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dtaGrid As System.Windows.Forms.DataGridView
End Class
