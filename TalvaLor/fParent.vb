' Runs the main MDI window of a database utility. On load it restores its saved bounds and last
' database folder, sends a start-up notice by mail and removes the splash screen. On each resize
' it lays out the tree view and the child windows again. The Access menu item asks for a file,
' opens the connection cn and builds the table tree, and offers a retry loop when that fails.
' Other menu items set module-level values such as TopNN and TimeOut. Closing takes two passes:
' the first saves settings and closes the children, then a timer fades the window out and closes
' it again to end the program.
Imports System.Data
Imports System.Data.OleDb
Imports TBFSendMail.Sender
Imports System.Threading
Imports System.IO
Imports System.Environment

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class fParent
    Inherits System.Windows.Forms.Form

    ' Scroll Bars
    Private Declare Function GetScrollInfo Lib "user32" (ByVal IntPtr As Integer, _
                                                         ByVal wBar As Integer, _
                                                         ByRef lpScrollInfo As SCROLLINFO) As Integer

    ''' <summary>
    ''' Bar selectors for the user32 GetScrollInfo call; SB_BOTH is 3, not SB_HORZ Or SB_VERT.
    ''' </summary>
    Const SB_HORZ As Integer = 0
    Const SB_VERT As Integer = 1
    Const SB_BOTH As Integer = 3

    ' bitwise values for SCROLLINFO.fMask
    Const SIF_RANGE As Integer = 1
    Const SIF_PAGE As Integer = 2
    Const SIF_POS As Integer = 4
    Const SIF_DISABLENOSCROLL As Integer = 8
    Const SIF_TRACKPOS As Integer = 16
    ''' <summary>
    ''' 1 Or 2 Or 4 Or 16 gives 23, so SIF_ALL asks for range, page, position and track position but
    ''' leaves out SIF_DISABLENOSCROLL.
    ''' </summary>
    Const SIF_ALL As Integer = (SIF_RANGE Or SIF_PAGE Or SIF_POS Or SIF_TRACKPOS)

    Dim ShowChild As Boolean = False
    ''' <summary>
    ''' Set on the first FormClosing so that the save-and-close work runs once, even though the
    ''' fade-out raises FormClosing many times.
    ''' </summary>
    Dim MeSaved As Boolean = False
    Dim Registered As Boolean = False
    ''' <summary>
    ''' The title carries the running file version, and the load error path appends text to it.
    ''' </summary>
    Dim myTitle As String = "TBF DB Utility - " & modMain.myBuildInfo.FileVersion

    Private components As System.ComponentModel.IContainer

    Friend WithEvents paTimer As System.Windows.Forms.Timer
    Friend WithEvents paOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents paMenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents paStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents paStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents paProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenMSAccessToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenSQLServerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenMySQLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub fParent_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles MyBase.Load
        Dim mailSender As TBFSendMail.Sender


        ' The form is the child - the canvas it is on is the parent
        Me.IsMdiContainer = True
        ' GetSetting reads the per-user VB settings store and falls back to a 100, 100, 500 by 400
        ' window on first run.
        Me.Top = GetSetting("TBF DB Utility", "Parent", "Top", 100)
        Me.Left = GetSetting("TBF DB Utility", "Parent", "Left", 100)
        Me.Width = GetSetting("TBF DB Utility", "Parent", "Width", 500)
        Me.Height = GetSetting("TBF DB Utility", "Parent", "Height", 400)
        Text = myTitle
        Application.DoEvents()
        ' Under Mono the Resize that the Width raises lets a stale X event take the Width back before
        ' the Height is set: once the events are done, set the Width again.
        Me.Width = GetSetting("TBF DB Utility", "Parent", "Width", 500)

        Try

            ' Add this form to the Forms Collection
            If Not modMain.Forms.Contains(Me.Name) Then
                ' The form is registered once under its Name, so a repeated Load cannot add a
                ' duplicate key.
                modMain.Forms.Add(Me.Name, Me)
            End If
            ' The saved path wins. Only when none is stored does the folder of the executable
            ' become the default, with a trailing backslash and any "FILE:\" prefix removed.
            dbPath = GetSetting("TBF DB Utility", "Global", "DBpath", "")
            If Len(dbPath) = 0 Then
                dbPath = System.Windows.Forms.Application.StartupPath
                If Strings.Right(dbPath, 1) <> "\" Then dbPath = dbPath & "\"
                If Strings.Left(UCase(dbPath), 6) = "FILE:\" Then
                    ' For example "FILE:\C:\Data\" has 14 characters, and keeping the right 8
                    ' leaves "C:\Data\".
                    dbPath = Strings.Right(dbPath, Len(dbPath) - 6)
                End If
            End If
        Catch ex As Exception
            ' A failure here closes the splash early and marks the title, but loading carries on
            ' to the mail and layout steps.
            msgBox.Box(ex.Message, "TBF MsgBox", 0, 0)
            fSplashScreen.Close()
            fSplashScreen.Dispose()
            Text = Text & "No Linked database"
        End Try

        ' Send a Global Email that we are starting
        mailSender = New TBFSendMail.Sender
        ' The notice carries the date, time, build version and the user name from GetUserName.
        mailSender.Mailer("TBF DB Utility", "On " & Format(Now(), "yyyy-MM-dd") & " at " & Format(Now(), "HH:mm") & " TBF DB Utility Vn " & modMain.myBuildInfo.FileVersion & " started by " & GetUserName(), "owner@mail.example", "", "", "", False, "sender@company.example", "info@company.example", "<password>", "imap.invictanet.com", True, 587)

        fSplashScreen.Visible = False
        fSplashScreen.Close()
        fSplashScreen.Dispose()
        paStatusLabel.Text = "Use the FILE menu to open your database"
        System.Windows.Forms.Application.DoEvents()

        ' Lays the window out once by hand now that the splash is gone and the status text is set.
        fParent_Resize(sender, e)

        sCommand = Command()
        ' A "/DEBUG" switch anywhere in the command line, in any case, turns on sessionDebug;
        ' "/debug" counts too.
        sessionDebug = (InStr(UCase(sCommand), "/DEBUG") > 0)

    End Sub

    Private Function GetUserName() As String
        If TypeOf My.User.CurrentPrincipal Is Security.Principal.WindowsPrincipal Then
            ' The application is using Windows authentication.
            ' The name format is DOMAIN\USERNAME.
            Dim parts() As String = Split(My.User.Name, "\")
            ' Under Windows authentication the name is taken after the first backslash, so
            ' "DOMAIN\jsmith" gives "jsmith".
            Dim username As String = parts(1)
            Return username
        Else
            ' The application is using custom authentication.
            Return (My.User.Name)
        End If
    End Function
    Private Sub fParent_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' First pass only: restore the window so its true bounds are saved, then close the
        ' database connections, save settings and close every child form.
        If Not MeSaved Then
            WindowState = FormWindowState.Normal
            PastePosition()
            For Each ChildForm As Form In Me.MdiChildren
                ChildForm.Close()
                ChildForm.Dispose()
            Next
            PrintToolStripMenuItem.Enabled = False
            MeSaved = True
        End If
        ' While the window is still visible, cancel the close and let paTimer fade it. Once
        ' opacity reaches 0.01 or less, the timer has called Close again, so the form is disposed
        ' and End stops the program.
        If Me.Opacity > 0.01 Then
            e.Cancel = True
            paTimer.Interval = FadePace
            paTimer.Enabled = True
        Else
            paTimer.Enabled = False
            Me.Dispose()
            End
        End If
    End Sub

    Sub fParent_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Static, so the flag lives across calls. Setting layout or tiling children can raise
        ' Resize again, and the flag makes those nested calls return at once.
        Static inResize As Boolean = False
        Dim TaskBarHeight As Integer = 0
        ' Avoid recursive calls while we are match-fitting the buttons.
        If inResize Then Exit Sub
        inResize = True
        ' Nothing is laid out while hidden, and the flag is cleared so that a later visible resize
        ' still runs.
        If Not Me.Visible Then
            inResize = False
            Exit Sub
        End If
        DBView.Top = Me.ClientRectangle.Top + paMenuStrip.Height
        DBView.Left = 0
        ' DBView fills the space between the menu and status strips. With a 400-pixel client area,
        ' a 24-pixel menu and a 22-pixel status strip it gets 354; a visible horizontal scroll bar
        ' of 17 takes it down to 335.
        DBView.Height = Me.ClientRectangle.Height - paMenuStrip.Height - paStatusStrip.Height
        If IsHScrollVisible() Then
            DBView.Height = DBView.Height - System.Windows.Forms.SystemInformation.HorizontalScrollBarHeight - 2
        End If


        ' Rect holds the full client area for TreeScrollBar to use.
        Rect.Top = Me.ClientRectangle.Top
        Rect.Left = Me.ClientRectangle.Left
        Rect.Width = Me.ClientRectangle.Width
        Rect.Height = Me.ClientRectangle.Height
        TreeScrollBar()

        ' The last tiling choice is applied again. Here a LastTile of 0 or any other value leaves
        ' the children alone, unlike tileTimer_Tick.
        If modMain.LastTile = 1 Then
            TileHorizontallyToolStripMenuItem_Click(sender, e)
        ElseIf modMain.LastTile = 2 Then
            TileVerticallyToolStripMenuItem_Click(sender, e)
        ElseIf modMain.LastTile = 3 Then
            CascadeToolStripMenuItem_Click(sender, e)
        End If

        ' Finished match-fitting buttons, ok to re-enter this proc.

        inResize = False


    End Sub

    Private Sub PastePosition(Optional ByVal CloseConnections As Boolean = True)
        ' PastePosition always uses the default; each of the four connections is closed only if it
        ' exists and is open.
        If CloseConnections Then
            If Not cn Is Nothing Then
                If cn.State = ConnectionState.Open Then cn.Close()
            End If
            If Not cnMySQL Is Nothing Then
                If cnMySQL.State = ConnectionState.Open Then cnMySQL.Close()
            End If
            If Not cnSQLSvr Is Nothing Then
                If cnSQLSvr.State = ConnectionState.Open Then cnSQLSvr.Close()
            End If
            If Not cnODBC Is Nothing Then
                If cnODBC.State = ConnectionState.Open Then cnODBC.Close()
            End If
        End If

        ' Don't use the display position if Maximised - Otherwise it changes
        If WindowState = FormWindowState.Maximized Then
            WindowState = FormWindowState.Normal
        ElseIf WindowState = FormWindowState.Minimized Then
            WindowState = FormWindowState.Normal
        End If
        If WindowState = FormWindowState.Normal Then
            SaveSetting("TBF DB Utility", "Parent", "Top", Me.Top)
            SaveSetting("TBF DB Utility", "Parent", "Left", Me.Left)
            SaveSetting("TBF DB Utility", "Parent", "Width", Me.Width)
            SaveSetting("TBF DB Utility", "Parent", "Height", Me.Height)
        End If
        ' Whatever was opened last becomes the starting point of the next run.
        SaveSetting("TBF DB Utility", "Global", "DBpath", dbPath)
    End Sub

    Private Sub paTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles paTimer.Tick
        If Me.Opacity > 0.01 Then
            ' At 0.01 per tick a fully opaque window needs about a hundred ticks of FadePace
            ' milliseconds before Close is called.
            Me.Opacity = Me.Opacity - 0.01
        Else
            paTimer.Enabled = False
            Me.Close()
        End If
    End Sub
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub OpenMSAccessToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenMSAccessToolStripMenuItem.Click
        ' Holds the Yes, No or Cancel answer of the retry prompt.
        Dim ans As String = 2

        DBView.Visible = False
        If Not cn Is Nothing Then
            ' Any open database is closed, or a first connection object is made, before another
            ' file is chosen.
            If cn.State = ConnectionState.Open Then cn.Close()
        Else
            ' Must create this connection first
            cn = New OleDbConnection
        End If

        ' CLOSE ALL CHILD FORMS
        For Each ChildForm As Form In Me.MdiChildren
            ChildForm.Close()
            ChildForm.Dispose()
        Next
        PrintToolStripMenuItem.Enabled = False
        ' An Access file has no ODBC link to keep, so the option is cleared and locked.
        KeepODBCdbToolStripMenuItem.Checked = False
        KeepODBCdbToolStripMenuItem.Enabled = False

' A Yes on the retry prompt loops back here to show the dialog again.
RED2o:
        If Len(dbPath) = 0 Then
            dbPath = System.Environment.GetFolderPath(SpecialFolder.Personal)
        End If
        ' The last database's file name gives its folder.
        If System.IO.File.Exists(dbPath) Then dbPath = System.IO.Path.GetDirectoryName(dbPath)
        If Strings.Right(dbPath, 1) <> "\" Then dbPath = dbPath & "\"
        If Strings.Left(UCase(dbPath), 6) = "FILE:\" Then
            dbPath = Strings.Right(dbPath, Len(dbPath) - 6)
        End If

        With Me.paOpenFile
            .Title = "Navigate to your directory, then select your database"
            .CheckFileExists = True
            .CheckPathExists = True
            .Multiselect = False                            ' No multi-select
            .InitialDirectory = dbPath
            .DefaultExt = "accdb"                            ' Default file extension - this does not affect the file filters
            .Filter = "MS Access (*.accdb)|*.accdb|All files (*.*)|*.*"       ' File filters
            If .ShowDialog() <> DialogResult.OK Then Exit Sub ' Show the dialog box; Cancel opens nothing
            If Len(.FileName) = 0 Then Exit Sub
            dbPath = .FileName
        End With


        ' OpenMSAccess returns "(Not Known)" when it cannot use the file, which leads to the retry
        ' prompt; any other result goes on to open it.
        If OpenMSAccess(cn, dbPath) <> "(Not Known)" Then GoTo RED4
RED3:
        ans = msgBox.Box("Unable to open the file" & vbCrLf & "'" & dbPath & "'" & vbCrLf & vbCrLf & "Try again?", "Bad File", modMain.msgBox.BtnYes + modMain.msgBox.BtnNo + modMain.msgBox.BtnCancel, modMain.msgBox.IdQuestion)
        ' Cancel closes the main window, which starts the fade-out. No forgets the path, so the
        ' next try starts from the Documents folder.
        If ans = modMain.msgBox.AnsCancel Then
            Me.Close()
        ElseIf ans = msgBox.AnsYes Then      ' Declared as Global
            GoTo RED2o
        Else
            dbPath = ""
        End If
        Exit Sub          ' to avoid multiple Errors

RED4:
        Try
            ' Hour Glass
            Me.Cursor = Cursors.WaitCursor

            ' Now Open the database
            dbType = DBTypeEnum.MSAccess
            ' dbType is set before Open and BuildTree so that later code treats the data as
            ' Access.
            cn.Open()
            BuildTree()
            Me.paStatusLabel.Text = "Left Click on a table name to see its contents - Right Click on a table name to see its structure"
            System.Windows.Forms.Application.DoEvents()

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            modMain.msgBox.Box(ex.Message, "Error", modMain.msgBox.BtnOK, modMain.msgBox.IdExclamation)
            ' An error while opening or building the tree reaches the same retry prompt as a file
            ' that could not be read.
            GoTo RED3
        End Try

    End Sub

    ''' <summary>
    ''' The chosen item's text is the limit that TableData and ExportData read: "All", "100" ... "1000".
    ''' </summary>
    Private Sub RecordsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AllToolStripMenuItem.Click,
            ToolStripMenuItem100.Click, ToolStripMenuItem200.Click, ToolStripMenuItem300.Click, ToolStripMenuItem400.Click, ToolStripMenuItem500.Click,
            ToolStripMenuItem600.Click, ToolStripMenuItem700.Click, ToolStripMenuItem800.Click, ToolStripMenuItem900.Click, ToolStripMenuItem1000.Click
        ' TopNN takes the chosen item's text, and only that item stays checked.
        TopNN = CType(sender, ToolStripMenuItem).Text
        For Each item As ToolStripMenuItem In RecordsToolStripMenuItem.DropDownItems
            item.Checked = item Is sender
        Next
    End Sub

    Private Sub TimeOutForReadToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeOutForReadToolStripMenuItem.Click
        Dim sAnswer As String = InputBox("Enter the time out for reading a table, in seconds", "Time out for read", TimeOut)
        ' Cancel returns an empty string, which is not numeric, so a cancelled or non-numeric
        ' entry leaves TimeOut unchanged.
        If IsNumeric(sAnswer) Then TimeOut = sAnswer
    End Sub

    Private Sub KeepODBCdbToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles KeepODBCdbToolStripMenuItem.Click
        ' The check mark is flipped here by hand, so each click toggles it once.
        KeepODBCdbToolStripMenuItem.Checked = Not KeepODBCdbToolStripMenuItem.Checked
    End Sub

    ''' <summary>
    ''' A child window has closed: lay the remaining ones out again, as fData_Shown does.
    ''' </summary>
    Private Sub tileTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tileTimer.Tick
        ' The timer turns itself off first, so each enable gives one layout pass. A LastTile of 2
        ' tiles vertically, 3 cascades, and any other value tiles horizontally.
        tileTimer.Enabled = False
        Select Case LastTile
            Case 2
                TileVerticallyToolStripMenuItem_Click(sender, e)
            Case 3
                CascadeToolStripMenuItem_Click(sender, e)
            Case Else
                TileHorizontallyToolStripMenuItem_Click(sender, e)
        End Select
    End Sub

End Class
