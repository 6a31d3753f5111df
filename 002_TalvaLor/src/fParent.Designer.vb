Partial Class fParent
    Inherits System.Windows.Forms.Form

    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WindowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DBView As System.Windows.Forms.TreeView
    Friend WithEvents TileHorizontallyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileVerticallyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CascadeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenODBCToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenSQLAzureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Check4UpdatesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecordsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem100 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem200 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem300 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem400 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem500 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem600 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem700 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem800 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem900 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1000 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimeOutForReadToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents Rect As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents tileTimer As System.Windows.Forms.Timer
    Friend WithEvents KeepODBCdbToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Public Structure SCROLLINFO
        Public cbSize As Integer
        Public fMask As Integer
        Public nMin As Integer
        Public nMax As Integer
        Public nPage As Integer
        Public nPos As Integer
        Public nTrackPos As Integer
    End Structure
End Class
