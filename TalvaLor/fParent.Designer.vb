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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.paMenuStrip = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&File")
        Me.OpenMSAccessToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Open MS &Access")
        Me.OpenSQLServerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Open SQL &Server")
        Me.OpenMySQLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Open &MySQL")
        Me.OpenODBCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Open &ODBC")
        Me.OpenSQLAzureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Open SQL A&zure")
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Print") With {.Enabled = False}
        Me.Check4UpdatesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Check for updates")
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("E&xit")
        Me.WindowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Window")
        Me.TileHorizontallyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Tile &horizontally")
        Me.TileVerticallyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Tile &vertically")
        Me.CascadeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Cascade")
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Options")
        Me.RecordsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Records")
        Me.AllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("All")
        Me.ToolStripMenuItem100 = New System.Windows.Forms.ToolStripMenuItem("100") With {.Checked = True}
        Me.ToolStripMenuItem200 = New System.Windows.Forms.ToolStripMenuItem("200")
        Me.ToolStripMenuItem300 = New System.Windows.Forms.ToolStripMenuItem("300")
        Me.ToolStripMenuItem400 = New System.Windows.Forms.ToolStripMenuItem("400")
        Me.ToolStripMenuItem500 = New System.Windows.Forms.ToolStripMenuItem("500")
        Me.ToolStripMenuItem600 = New System.Windows.Forms.ToolStripMenuItem("600")
        Me.ToolStripMenuItem700 = New System.Windows.Forms.ToolStripMenuItem("700")
        Me.ToolStripMenuItem800 = New System.Windows.Forms.ToolStripMenuItem("800")
        Me.ToolStripMenuItem900 = New System.Windows.Forms.ToolStripMenuItem("900")
        Me.ToolStripMenuItem1000 = New System.Windows.Forms.ToolStripMenuItem("1000")
        Me.TimeOutForReadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Time out for read")
        Me.KeepODBCdbToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Keep ODBC db") With {.Enabled = False}
        Me.DBView = New System.Windows.Forms.TreeView()
        Me.paStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.paStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.paProgressBar = New System.Windows.Forms.ToolStripProgressBar() With {.Visible = False}
        Me.paOpenFile = New System.Windows.Forms.OpenFileDialog()
        Me.paTimer = New System.Windows.Forms.Timer(Me.components) With {.Interval = FadePace}
        Me.tileTimer = New System.Windows.Forms.Timer(Me.components) With {.Interval = 100}
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.Rect = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenMSAccessToolStripMenuItem, Me.OpenSQLServerToolStripMenuItem, Me.OpenMySQLToolStripMenuItem, Me.OpenODBCToolStripMenuItem, Me.OpenSQLAzureToolStripMenuItem, Me.ToolStripSeparator1, Me.PrintToolStripMenuItem, Me.Check4UpdatesToolStripMenuItem, Me.ToolStripSeparator2, Me.ExitToolStripMenuItem})
        Me.WindowToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TileHorizontallyToolStripMenuItem, Me.TileVerticallyToolStripMenuItem, Me.CascadeToolStripMenuItem})
        Me.RecordsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AllToolStripMenuItem, Me.ToolStripMenuItem100, Me.ToolStripMenuItem200, Me.ToolStripMenuItem300, Me.ToolStripMenuItem400, Me.ToolStripMenuItem500, Me.ToolStripMenuItem600, Me.ToolStripMenuItem700, Me.ToolStripMenuItem800, Me.ToolStripMenuItem900, Me.ToolStripMenuItem1000})
        Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RecordsToolStripMenuItem, Me.TimeOutForReadToolStripMenuItem, Me.KeepODBCdbToolStripMenuItem})
        Me.paMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.WindowToolStripMenuItem, Me.OptionsToolStripMenuItem})
        Me.paMenuStrip.MdiWindowListItem = Me.WindowToolStripMenuItem
        Me.DBView.Nodes.Add("ndDB", "Database")
        Me.DBView.Width = 100
        Me.DBView.Visible = False
        Me.paStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.paStatusLabel, Me.paProgressBar})
        Me.Controls.Add(Me.DBView)
        Me.Controls.Add(Me.paStatusStrip)
        Me.Controls.Add(Me.paMenuStrip)
        Me.MainMenuStrip = Me.paMenuStrip
        Me.Name = "fParent"
    End Sub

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
