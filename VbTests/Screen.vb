Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the program's main window as its own code reaches it, a click on a table in
''' its tree, and the test database on this machine's MariaDB.
''' </summary>
Friend Module Screen
    Public Const TestDb As String = "melsavia_test"

    Public ReadOnly Property Main As TalvaLor.fParent
        Get
            Return TalvaLor.My.MyProject.Forms.fParent
        End Get
    End Property

    ''' <summary>
    ''' Clicks the table's node in the tree with the mouse button, as DBView's NodeMouseClick hands it on.
    ''' </summary>
    Public Sub ClickTable(name As String, button As MouseButtons, Optional window As TalvaLor.fParent = Nothing)
        If window Is Nothing Then window = Main
        Dim node As TreeNode = window.DBView.Nodes("ndDB").Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = name)
        GetType(TalvaLor.fParent).GetMethod("DBView_NodeMouseClick", BindingFlags.Instance Or BindingFlags.NonPublic).
            Invoke(window, {window.DBView, New TreeNodeMouseClickEventArgs(node, button, 1, 0, 0)})
    End Sub

    ''' <summary>
    ''' The database "melsavia_test" with "items" (150 rows) and "colors" (2 rows).
    ''' </summary>
    Public Sub MakeTestDatabase()
        Using cn As New MySql.Data.MySqlClient.MySqlConnection("server=localhost;user id=tester;password=tester")
            cn.Open()
            Dim sql As New Text.StringBuilder("DROP DATABASE IF EXISTS melsavia_test; CREATE DATABASE melsavia_test; USE melsavia_test;" &
                "CREATE TABLE items (id INT PRIMARY KEY, name VARCHAR(20)); CREATE TABLE colors (code CHAR(2), label VARCHAR(10));" &
                "INSERT INTO colors VALUES (@code1, @label1), (@code2, @label2); INSERT INTO items VALUES (@id1, @name1)")
            For i As Integer = 2 To 150
                sql.Append($", (@id{i}, @name{i})")
            Next
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql.ToString(), cn)
                cmd.Parameters.AddWithValue("@code1", "rd")
                cmd.Parameters.AddWithValue("@label1", "red")
                cmd.Parameters.AddWithValue("@code2", "bl")
                cmd.Parameters.AddWithValue("@label2", "blue")
                For i As Integer = 1 To 150
                    cmd.Parameters.AddWithValue($"@id{i}", i)
                    cmd.Parameters.AddWithValue($"@name{i}", $"item {i}")
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub CloseChildren()
        For Each child As Form In Main.MdiChildren
            child.Close()
        Next
    End Sub
End Module
