' Lists the current database's tables under the tree's root node and sizes the tree to fit.
' BuildTree names the root from dbPath, reopens the shared connection cn, adds one child per table
' from its schema, then runs the form's resize handler. TreeScrollBar widens the tree to its
' horizontal scroll range.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports MySql.Data.MySqlClient
Imports Microsoft.Win32

Partial Public Class fParent
    Inherits Form

    Public Sub BuildTree()
        Dim node1 As TreeNode, i As Integer, DBName As String
        Dim dt As DataTable = Nothing

        DBView.Nodes("ndDB").Nodes.Clear()
        DBView.Width = 100

        ' The extension is stripped here and the folder below, so "C:\data\shop.mdb" gives "shop".
        DBName = Microsoft.VisualBasic.Left(dbPath, (InStrRev(dbPath, ".") - 1))
        DBName = Microsoft.VisualBasic.Right(DBName, Len(DBName) - InStrRev(DBName, "\"))
        DBView.Nodes("ndDB").Text = DBName
        If (Len(DBView.Nodes("ndDB").Text) + 140) > DBView.Width Then
            DBView.Width = Len(DBView.Nodes("ndDB").Text) + 140
        End If

        If cn.State = ConnectionState.Open Then
            cn.Close()
        End If
        cn.Open()

        ' The fourth restriction keeps only entries of type "Table", and column 2 of each row
        ' holds the table name.
        dt = cn.GetSchema("Tables", New String() {Nothing, Nothing, Nothing, "Table"})

        For i = 0 To dt.Rows.Count - 1
            node1 = New TreeNode
            node1.Text = dt.Rows(i).Item(2).ToString()
            DBView.Nodes("ndDB").Nodes.Add(node1)
        Next

        DBView.Nodes("ndDB").Expand()
        DBView.Visible = True
        fParent_Resize(Me, Nothing)
    End Sub
    Public Function TreeScrollBar() As Boolean
        Dim rValue As Boolean = False, si As New SCROLLINFO
        Static running As Boolean

        ' The static flag blocks reentry while DoEvents below dispatches pending events.
        If running Then Exit Function Else running = True
        Me.Refresh()
        Application.DoEvents()

        si.cbSize = Marshal.SizeOf(si)
        ' Only nMin and nMax are filled.
        si.fMask = SIF_RANGE
        If GetScrollInfo(DBView.Handle, SB_HORZ, si) Then
            If si.nMax > 0 Then
                ' A scroll range of 300 with 17-pixel scroll bars gives a width of 300 + 34 + 5 =
                ' 339.
                DBView.Width = si.nMax + (2 * SystemInformation.VerticalScrollBarWidth) + 5
                rValue = True
            End If
        End If
        If DBView.Width < 100 Then
            DBView.Width = 100
        End If
        running = False
        Return rValue
    End Function
End Class
