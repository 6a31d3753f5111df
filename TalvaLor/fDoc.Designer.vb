<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fDoc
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fDoc))
        Me.SchemaTableList = New System.Windows.Forms.ListView()
        Me.SuspendLayout()
        '
        'SchemaTableList
        '
        Me.SchemaTableList.BackColor = System.Drawing.Color.FloralWhite
        Me.SchemaTableList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SchemaTableList.Location = New System.Drawing.Point(0, 0)
        Me.SchemaTableList.Name = "SchemaTableList"
        Me.SchemaTableList.Size = New System.Drawing.Size(284, 261)
        Me.SchemaTableList.TabIndex = 1
        Me.SchemaTableList.UseCompatibleStateImageBehavior = False
        '
        'fDoc
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(284, 261)
        Me.Controls.Add(Me.SchemaTableList)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "fDoc"
        Me.Text = "Doc"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SchemaTableList As System.Windows.Forms.ListView
End Class
