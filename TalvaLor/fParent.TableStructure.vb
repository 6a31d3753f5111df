Option Strict Off
Option Explicit On
Imports System.IO
Imports DAO
Partial Public Class fParent
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a child window listing one row per column of TableName, in ordinal order. The headers
    ''' are the schema table's own column names. dbType picks the connection, and any value other
    ''' than 1 to 5 shows an empty window.
    ''' </summary>
    Private Sub TableStructure(ByVal TableName As String)

        ' Display Table Schema Information
        ' ------------------------------------------------------------
        Dim tSchema As Object = Nothing
        Dim dtColumns As Object = Nothing
        Dim dTbleSchema As DataTable = Nothing
        Dim oRow As DataRow
        Dim iColTotal As Integer
        ' Column 0 is used as the ordinal when no schema column name contains "ORDINAL".
        Dim iColOrdinalIndex As Integer = 0
        Dim iCol As Integer
        Dim iRow As Integer
        Dim sColumnArray() As String
        Dim oCol As DataColumn
        Dim li As ListViewItem

        fNew = New fDoc

        fNew.MdiParent = Me
        fNew.Text = TableName & " Schema"

        ' tSchema is an Object, so Open, Close, GetSchema and GetOleDBSchemaTable bind at run time
        ' to whichever connection type is assigned in each branch.
        Select Case dbType


            Case DBTypeEnum.MSAccess
                tSchema = cn   'Server
                ' An ADO.NET connection throws if Open is called while it is already open, so any
                ' open state is closed first to get a fresh connection.
                If tSchema.State = ConnectionState.Open Then
                    tSchema.Close() 'Server
                End If
                tSchema.Open() 'Server

                Try
                    ' OleDb column restrictions are catalog, schema, table and column. Only the
                    ' table name at index 2 is set, so matching tables in every schema are
                    ' returned.
                    dTbleSchema = tSchema.GetOleDBSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, TableName, Nothing}) 'server

                    ' The schema DataTable stays usable after Close, so the connection is released
                    ' before the list is filled.
                    tSchema.Close() 'Server
                    fNew.SchemaTableList.View = View.Details

                    iCol = 0
                    ' to store the index of the column
                    For Each oCol In dTbleSchema.Columns
                        fNew.SchemaTableList.Columns.Add(oCol.ColumnName, 100, HorizontalAlignment.Left)
                        'From the Colums collection of the table.
                        If UCase(oCol.ColumnName) Like "*ORDINAL*" Then
                            iColOrdinalIndex = iCol
                        End If
                        iCol = iCol + 1
                    Next

                    iColTotal = dTbleSchema.Columns.Count
                    ReDim sColumnArray(iColTotal)
                    ' iCol is reused here as the ordinal being looked for. Each pass rescans every
                    ' row and adds those whose ordinal equals iCol, then looks for the next one. For
                    ' example, rows with ordinals 2, 4, 1 are added as 1, 2, 4, and a table of the
                    ' same name in two schemas lists both ordinal 1 rows, then both ordinal 2 rows.
                    iCol = 1
                    Do While fNew.SchemaTableList.Items.Count < dTbleSchema.Rows.Count ' until every table row is listed
                        For Each oRow In dTbleSchema.Rows 'every row in table
                            For iRow = 0 To iColTotal - 1 'each column in row
                                sColumnArray(iRow) = Convert.ToString(oRow(iRow))
                            Next
                            ' With Option Strict Off, the string ordinal is converted to a number
                            ' for this comparison.
                            If iCol = sColumnArray(iColOrdinalIndex) Then
                                li = New ListViewItem(sColumnArray)
                                fNew.SchemaTableList.Items.Add(li)
                            End If
                        Next
                        iCol = iCol + 1
                    Loop
                Catch ex As Exception
                    ' The caller set the wait cursor, so it is reset before the message box
                    ' appears.
                    Me.Cursor = Cursors.Default
                    msgBox.Box(ex.Message, "Unexpected Error", msgBox.BtnOK, msgBox.IdExclamation)
                    If dtColumns IsNot Nothing Then
                        dtColumns.Close() 'SCHEMA SERVER
                    End If
                    tSchema.Close() 'Server
                    ' The half-built child window is closed, and Exit Sub skips the Show at the
                    ' end.
                    fNew.Close()
                    Exit Sub
                End Try


            Case DBTypeEnum.MySQL

                tSchema = cnMySQL   'Server
                If tSchema.State = ConnectionState.Open Then
                    tSchema.Close() 'Server
                End If
                tSchema.Open() 'Server

                Try
                    ' MySQL column restrictions are catalog, schema, table and column. The
                    ' database node's text goes in the schema slot (index 1) and the table name
                    ' goes in index 2.
                    Dim RestrictionParms(4) As String
                    RestrictionParms(1) = DBView.Nodes("ndDB").Text
                    RestrictionParms(2) = TableName
                    dTbleSchema = tSchema.GetSchema("Columns", RestrictionParms)
                    tSchema.Close() 'Server
                    fNew.SchemaTableList.View = View.Details

                    iCol = 0
                    ' to store the index of the column
                    For Each oCol In dTbleSchema.Columns
                        fNew.SchemaTableList.Columns.Add(oCol.ColumnName, 100, HorizontalAlignment.Left)
                        'From the Colums collection of the table.
                        If UCase(oCol.ColumnName) Like "*ORDINAL*" Then
                            iColOrdinalIndex = iCol
                        End If
                        iCol = iCol + 1
                    Next

                    iColTotal = dTbleSchema.Columns.Count
                    ReDim sColumnArray(iColTotal)
                    iCol = 1
                    Do While fNew.SchemaTableList.Items.Count < dTbleSchema.Rows.Count ' until every table row is listed
                        For Each oRow In dTbleSchema.Rows 'every row in table
                            For iRow = 0 To iColTotal - 1 'each column in row
                                sColumnArray(iRow) = Convert.ToString(oRow(iRow))
                            Next
                            If iCol = sColumnArray(iColOrdinalIndex) Then
                                li = New ListViewItem(sColumnArray)
                                fNew.SchemaTableList.Items.Add(li)
                            End If
                        Next
                        iCol = iCol + 1
                    Loop
                Catch ex As Exception
                    Me.Cursor = Cursors.Default
                    msgBox.Box(ex.Message, "Unexpected Error", msgBox.BtnOK, msgBox.IdExclamation)
                    If dtColumns IsNot Nothing Then
                        dtColumns.Close() 'SCHEMA SERVER
                    End If
                    tSchema.Close() 'Server
                    fNew.Close()
                    Exit Sub
                End Try

            Case DBTypeEnum.SQLServer

                tSchema = cnSQLSvr 'Server
                If tSchema.State = ConnectionState.Open Then
                    tSchema.Close() 'Server
                End If
                tSchema.Open() 'Server

                Try
                    ' SQL Server column restrictions are catalog, owner, table and column. Only
                    ' the table name at index 2 is set.
                    Dim RestrictionParms(2) As String
                    RestrictionParms(2) = TableName
                    dTbleSchema = tSchema.GetSchema("Columns", RestrictionParms)
                    tSchema.Close() 'Server
                    fNew.SchemaTableList.View = View.Details

                    iCol = 0
                    ' to store the index of the column
                    For Each oCol In dTbleSchema.Columns
                        fNew.SchemaTableList.Columns.Add(oCol.ColumnName, 100, HorizontalAlignment.Left)
                        'From the Colums collection of the table.
                        If UCase(oCol.ColumnName) Like "*ORDINAL*" Then
                            iColOrdinalIndex = iCol
                        End If
                        iCol = iCol + 1
                    Next

                    iColTotal = dTbleSchema.Columns.Count
                    ReDim sColumnArray(iColTotal)
                    iCol = 1
                    Do While fNew.SchemaTableList.Items.Count < dTbleSchema.Rows.Count ' until every table row is listed
                        For Each oRow In dTbleSchema.Rows 'every row in table
                            For iRow = 0 To iColTotal - 1 'each column in row
                                sColumnArray(iRow) = Convert.ToString(oRow(iRow))
                            Next
                            If iCol = sColumnArray(iColOrdinalIndex) Then
                                li = New ListViewItem(sColumnArray)
                                fNew.SchemaTableList.Items.Add(li)
                            End If
                        Next
                        iCol = iCol + 1
                    Loop
                Catch ex As Exception
                    Me.Cursor = Cursors.Default
                    msgBox.Box(ex.Message, "Unexpected Error", msgBox.BtnOK, msgBox.IdExclamation)
                    If dtColumns IsNot Nothing Then
                        dtColumns.Close() 'SCHEMA SERVER
                    End If
                    tSchema.Close() 'Server
                    fNew.Close()
                    Exit Sub
                End Try


            Case DBTypeEnum.SQLAzure
                ' Same flow as the SQL Server branch, using the Azure connection.
                tSchema = cnSQLAzure   'Server
                If tSchema.State = ConnectionState.Open Then
                    tSchema.Close() 'Server
                End If
                tSchema.Open() 'Server

                Try
                    Dim RestrictionParms(2) As String
                    RestrictionParms(2) = TableName
                    dTbleSchema = tSchema.GetSchema("Columns", RestrictionParms)
                    tSchema.Close() 'Server
                    fNew.SchemaTableList.View = View.Details

                    iCol = 0
                    ' to store the index of the column
                    For Each oCol In dTbleSchema.Columns
                        fNew.SchemaTableList.Columns.Add(oCol.ColumnName, 100, HorizontalAlignment.Left)
                        'From the Colums collection of the table.
                        If UCase(oCol.ColumnName) Like "*ORDINAL*" Then
                            iColOrdinalIndex = iCol
                        End If
                        iCol = iCol + 1
                    Next

                    iColTotal = dTbleSchema.Columns.Count
                    ReDim sColumnArray(iColTotal)
                    iCol = 1
                    Do While fNew.SchemaTableList.Items.Count < dTbleSchema.Rows.Count ' until every table row is listed
                        For Each oRow In dTbleSchema.Rows 'every row in table
                            For iRow = 0 To iColTotal - 1 'each column in row
                                sColumnArray(iRow) = Convert.ToString(oRow(iRow))
                            Next
                            If iCol = sColumnArray(iColOrdinalIndex) Then
                                li = New ListViewItem(sColumnArray)
                                fNew.SchemaTableList.Items.Add(li)
                            End If
                        Next
                        iCol = iCol + 1
                    Loop
                Catch ex As Exception
                    Me.Cursor = Cursors.Default
                    msgBox.Box(ex.Message, "Unexpected Error", msgBox.BtnOK, msgBox.IdExclamation)
                    If dtColumns IsNot Nothing Then
                        dtColumns.Close() 'SCHEMA SERVER
                    End If
                    tSchema.Close() 'Server
                    fNew.Close()
                    Exit Sub
                End Try


            Case DBTypeEnum.ODBC
                'created an ODBCConn in Access with an Access DataBase
                '-----------------------------------------------------
                '  Goal is to:
                '    1. Create a temp Access DB
                '    2. Use the DDL Access Engine to find the schema info
                '    3. Then use the OLEDB to read from the new access data table
                '
                If InStr(TableName, ".") > 0 Then
                    ' Only a "dbo." prefix is accepted, in any case, and it is stripped. For
                    ' example, "dbo.Orders" (length 10) keeps the right 6 characters, "Orders".
                    If "DBO." = Strings.Left(UCase(TableName), 4) Then
                        TableName = Strings.Right(TableName, Len(TableName) - 4)
                    Else
                        ' Any other owner prefix stops here, so no schema window is shown.
                        msgBox.Box("I cannot process table names with a '" & Strings.Left(TableName, InStr(TableName, ".") - 1) & "' prefix" & vbCr & vbLf & "'" & TableName & "' ignored", "ODBC", msgBox.BtnOK, msgBox.IdInformation)
                        fNew.Close()
                        Exit Sub
                    End If
                End If

                Dim tSQL As String
                tSQL = "CREATE TABLE [" & TableName & "] ("
                '1. Create a temp Access DB
                '1a.  Get the table def from the ODBC DataBase
                Dim rSchemaRecordSet As Recordset
                Dim fld As Field
                ' Only the Fields collection is read, to get names, types and sizes. A
                ' forward-only, read-only recordset is enough for that.
                rSchemaRecordSet = gdbCurrentDB.OpenRecordset("SELECT * FROM [" & TableName & "] ", RecordsetTypeEnum.dbOpenForwardOnly, RecordsetOptionEnum.dbReadOnly)
                '1b build the CREATE TABLE statement for Access
                'check for the Temp folder
                If (Not System.IO.Directory.Exists("C:\Temp")) Then
                    ' Directory does not exist, so create it
                    MkDir("C:\Temp")
                End If
                ' The Access file is created only once. Later calls reuse it along with any tables
                ' already copied into it.
                If (Not System.IO.File.Exists("C:\Temp\MELSAVIA ODBC Data.accdb")) Then
                    Dim ADOXCatalogObject As New ADOX.Catalog
                    ADOXCatalogObject.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Temp\MELSAVIA ODBC Data.accdb;")
                    If sessionDebug = True Then msgBox.Box("Database Created Successfully", "ODBC", msgBox.BtnOK, msgBox.IdInformation)
                    ADOXCatalogObject = Nothing
                End If

                For Each fld In rSchemaRecordSet.Fields
                    ' Builds one "[name] Type" entry per source field, each followed by ", ".
                    tSQL = tSQL & "[" & fld.Name & "] "
                    Select Case fld.Type
                        Case Is = DataTypeEnum.dbText 'dbText = &H0A
                            tSQL = tSQL & "Text("
                            ' Text length is clamped to the range 1 to 255. A size of 0 gives
                            ' Text(1), 300 gives Text(255) and 50 gives Text(50).
                            If fld.Size = 0 Then
                                tSQL = tSQL & 1
                            ElseIf fld.Size > 255 Then
                                tSQL = tSQL & 255
                            Else
                                tSQL = tSQL & fld.Size
                            End If
                            tSQL = tSQL & ")"
                        Case Is = DataTypeEnum.dbByte 'dbByte = &H02
                            tSQL = tSQL & "TinyInt"
                        Case Is = DataTypeEnum.dbBoolean 'dbBoolean = &H01
                            tSQL = tSQL & "Bit"
                        Case Is = DataTypeEnum.dbInteger 'dbInteger = &H03
                            tSQL = tSQL & "Short"
                        Case Is = DataTypeEnum.dbLong 'dbByte = &H02, dbInteger = &H03, dbLong = &H04
                            tSQL = tSQL & "Long"
                        Case Is = DataTypeEnum.dbSingle '= &H06
                            tSQL = tSQL & "Single"
                        Case Is = DataTypeEnum.dbDouble '= &H07
                            tSQL = tSQL & "Double"
                        Case Is = DataTypeEnum.dbDecimal '= &H14
                            tSQL = tSQL & "Numeric"
                        Case Is = DataTypeEnum.dbDate '= &H08
                            tSQL = tSQL & "Date"
                        Case Is = DataTypeEnum.dbCurrency '= &H05
                            tSQL = tSQL & "Currency"
                        Case Is = DataTypeEnum.dbMemo '= &H0C
                            tSQL = tSQL & "Memo"
                        Case Is = DataTypeEnum.dbGUID '= &HF
                            tSQL = tSQL & "GUID"
                        Case Is = DataTypeEnum.dbLongBinary '= &HB
                            tSQL = tSQL & "Image"
                        Case Is = DataTypeEnum.dbBinary '= &H09
                            tSQL = tSQL & "Binary"
                        ' Any type not listed above becomes a Text column, with the same length
                        ' clamp.
                        Case Else
                            tSQL = tSQL & "Text("
                            If fld.Size = 0 Then
                                tSQL = tSQL & 1
                            ElseIf fld.Size > 255 Then
                                tSQL = tSQL & 255
                            Else
                                tSQL = tSQL & fld.Size
                            End If
                            tSQL = tSQL & ")"
                    End Select
                    tSQL = tSQL & ", "
                Next
                ' Removes the last ", " and closes the list. For example, "...([a] Long, [b] Date,
                ' " becomes "...([a] Long, [b] Date)".
                tSQL = Strings.Left(tSQL, Len(tSQL) - 2) & ")"
                rSchemaRecordSet.Close()

                'check to see if the table already exists.
                Dim bExists As Boolean = False
                'Create ADODB Connection Object
                Dim ADOCn As New ADODB.Connection
                Dim ADORs As New ADODB.Recordset
                'Assign connection String to properties
                ADOCn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Temp\MELSAVIA ODBC Data.accdb;"
                ADOCn.Open()

                'Open a recordset on the table
                Try
                    ' Opening the table acts as an existence check. Success means it exists, and
                    ' any exception is taken to mean it does not.
                    ADORs.Open("SELECT * FROM [" & TableName & "]", ADOCn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockUnspecified)
                    bExists = True
                    ADORs.Close()
                Catch
                    'do nothing - table doesn't exist yet
                End Try
                ADOCn.Close()

                'Declare Connection object as of type OLEDBConnection
                Dim asConn As New OleDb.OleDbConnection("PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source =C:\Temp\MELSAVIA ODBC Data.accdb")

                'Set Connection String Values
                asConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Temp\MELSAVIA ODBC Data.accdb;"

                'Open the Connection object
                asConn.Open()
                'Create Command object and assign the SQL Statement and Connection
                If bExists = False Then
                    ' The CREATE TABLE runs only when the table is absent. An existing table is
                    ' reused as is, even if the source fields have changed since it was made.
                    Dim cmd As New OleDb.OleDbCommand(tSQL, asConn)
                    cmd.ExecuteNonQuery()
                End If


                ' asConn was opened above, so it is closed and reopened before being used as the
                ' schema connection.
                tSchema = asConn 'Server
                If tSchema.State = ConnectionState.Open Then
                    tSchema.Close() 'Server
                End If
                tSchema.Open() 'Server


                Try
                    ' Reads the column schema of the local Access copy rather than the ODBC
                    ' source.
                    dTbleSchema = tSchema.GetOleDBSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, TableName, Nothing}) 'server

                    tSchema.Close() 'Server
                    fNew.SchemaTableList.View = View.Details

                    iCol = 0
                    ' to store the index of the column
                    For Each oCol In dTbleSchema.Columns
                        fNew.SchemaTableList.Columns.Add(oCol.ColumnName, 100, HorizontalAlignment.Left)
                        'From the Colums collection of the table.
                        If UCase(oCol.ColumnName) Like "*ORDINAL*" Then
                            iColOrdinalIndex = iCol
                        End If
                        iCol = iCol + 1
                    Next

                    iColTotal = dTbleSchema.Columns.Count
                    ReDim sColumnArray(iColTotal)
                    iCol = 1
                    Do While fNew.SchemaTableList.Items.Count < dTbleSchema.Rows.Count ' until every table row is listed
                        For Each oRow In dTbleSchema.Rows 'every row in table
                            For iRow = 0 To iColTotal - 1 'each column in row
                                sColumnArray(iRow) = Convert.ToString(oRow(iRow))
                            Next
                            If iCol = sColumnArray(iColOrdinalIndex) Then
                                li = New ListViewItem(sColumnArray)
                                fNew.SchemaTableList.Items.Add(li)
                            End If
                        Next
                        iCol = iCol + 1
                    Loop
                Catch ex As Exception
                    Me.Cursor = Cursors.Default
                    msgBox.Box(ex.Message, "Unexpected Error", msgBox.BtnOK, msgBox.IdExclamation)
                    If dtColumns IsNot Nothing Then
                        dtColumns.Close() 'SCHEMA SERVER
                    End If
                    tSchema.Close() 'Server
                    fNew.Close()
                    Exit Sub
                End Try


        End Select

        fNew.Show()
        ActivateMdiChild(fNew)

    End Sub
    Private Sub DBView_NodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles DBView.NodeMouseClick
        ' Static, so it keeps its value between calls. It stops a second click from running while
        ' the first is still being handled, for example while a message box is pumping events.
        Static bDoubleClick As Boolean
        If bDoubleClick = True Then Exit Sub
        bDoubleClick = True
        Me.Cursor = Cursors.WaitCursor

        Select Case e.Button
            ' A right click opens the column schema, and any other button opens the table's data.
            Case System.Windows.Forms.MouseButtons.Right
                Select Case e.Node.Text
                    ' The database root node is matched by text and does nothing. A table whose
                    ' name equals that text is also ignored.
                    Case Is = DBView.Nodes("ndDB").Text
                    Case Else
                        TableStructure(e.Node.Text)
                End Select
            Case Else
                Select Case e.Node.Text
                    Case Is = DBView.Nodes("ndDB").Text
                    Case Else
                        TableData(e.Node.Text)
                End Select
        End Select

        Me.Cursor = Cursors.Default
        ' Cleared only when the handler finishes normally.
        bDoubleClick = False
    End Sub

End Class
