' Opens a database table in a new MDI child data form and manages how the child windows are
' arranged. TableData builds a row-limited SELECT for the current database type and binds the
' result to the form's grid. The MySQL path runs its own LIMIT query and returns early. The
' Access, SQL Server, Azure and ODBC paths fall through to a shared block that tries four
' spellings of the table name in turn. ODBC sources are first copied through DAO into a local Jet
' database under C:\Temp, and the shared block then reads that copy through cn. The three layout
' handlers arrange the children, set LastTile and move any child that overlaps the DBView panel.
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.Win32

Partial Public Class fParent
	Inherits System.Windows.Forms.Form

#Region "Menu Functions"
	''' <summary>
	''' Reads TopNN, dbType, TimeOut, the shared connections and the text of DBView's "ndDB" node,
	''' which is used as the database name. On any load failure it shows two messages, closes the
	''' child form and exits.
	''' </summary>
	Private Sub TableData(TableName As String)
		Dim TopLimit As String = ""
		Dim r As Integer = 0
		Dim t As Integer = -1
		Dim conn As Object = Nothing
		Dim cmd As Object = Nothing
		Dim Data As New DataTable

		' A new fData is created on every call and assigned to the shared fDta field, so fDta
		' always refers to the most recently opened table.
		fDta = New fData
		fDta.MdiParent = Me
		fDta.Text = TableName
		fDta.dtaGrid.Rows.Clear()
		fDta.dtaGrid.DataSource = Nothing

		' TopNN becomes a "Top N " prefix, with a trailing space so it joins the "*". For example,
		' "300" gives "Select Top 300 * FROM [T] ". Any unlisted value leaves TopLimit empty, the
		' same as "All".
		Select Case TopNN
			Case "All"
				TopLimit = ""
			Case "100"
				TopLimit = "Top 100 "
			Case "200"
				TopLimit = "Top 200 "
			Case "300"
				TopLimit = "Top 300 "
			Case "400"
				TopLimit = "Top 400 "
			Case "500"
				TopLimit = "Top 500 "
			Case "600"
				TopLimit = "Top 600 "
			Case "700"
				TopLimit = "Top 700 "
			Case "800"
				TopLimit = "Top 800 "
			Case "900"
				TopLimit = "Top 900 "
			Case "1000"
				TopLimit = "Top 1000 "
		End Select

		' Each case closes its connection if it is already open and then reopens it, so the
		' command always starts on a freshly opened connection.
		Select Case dbType
			Case DBTypeEnum.MSAccess
				conn = cn
				If conn.State = ConnectionState.Open Then conn.Close()
				conn.Open()
				cmd = New OleDb.OleDbCommand
			' MySQL has no TOP, so TopNN goes into a LIMIT clause instead. For example, "100"
			' gives "SELECT * FROM db.T LIMIT 100". The query and the form display happen here,
			' and the method exits before reaching the shared block.
			Case DBTypeEnum.MySQL
				conn = cnMySQL
				If conn.State = ConnectionState.Open Then conn.Close()
				conn.Open()
				cmd = New MySql.Data.MySqlClient.MySqlCommand
				With cmd
					.CommandType = CommandType.Text
					.CommandTimeout = CInt(TimeOut)
					.Connection = conn
					Data.Clear()

					Try
						If TopNN = "All" Then
							.CommandText = "SELECT * FROM " & DBView.Nodes("ndDB").Text & "." & TableName & " "
						Else
							.CommandText = "SELECT * FROM " & DBView.Nodes("ndDB").Text & "." & TableName & " LIMIT " & TopNN
						End If
						Data.Load(cmd.ExecuteReader)
						fDta.dtaGrid.DataSource = Data
						conn.Close()
					Catch ex As Exception
						Cursor = Cursors.Default
						msgBox.Box(ex.Message, "Unexpected Error", msgBox.BtnOK, msgBox.IdExclamation)
						msgBox.Box("Unable to open table '" & TableName & "'", "Bad Table", msgBox.BtnOK, msgBox.IdExclamation)
						conn.close()
						fDta.Close()
						Exit Sub
					End Try
				End With

				fDta.Show()
				Me.ActivateMdiChild(fDta)
				Exit Sub
			Case DBTypeEnum.SQLServer
				conn = cnSQLSvr
				If conn.State = ConnectionState.Open Then conn.Close()
				conn.Open()
				cmd = New SqlClient.SqlCommand
			Case DBTypeEnum.SQLAzure
				conn = cnSQLAzure
				If conn.State = ConnectionState.Open Then conn.Close()
				conn.Open()
				cmd = New SqlClient.SqlCommand
			Case DBTypeEnum.ODBC
				' A dotted name is accepted only when it starts with "DBO.", compared
				' case-insensitively. The first four characters are then stripped, so "dbo.Orders"
				' becomes "Orders". Any other prefix is reported and the table is skipped.
				If InStr(TableName, ".") > 0 Then
					Select Case "DBO."
						Case Strings.Left(UCase(TableName), 4)
							TableName = Strings.Right(TableName, Len(TableName) - 4)
						Case Else
							msgBox.Box("I cannot process table names with a '" & Strings.Left(TableName, InStr(TableName, ".") - 1) & "' prefix" & vbCrLf &
								"'" & TableName & "' ignored", "ODBC", msgBox.BtnOK, msgBox.IdInformation)
							fDta.Close()
							Exit Sub
					End Select
				End If

				' sSQL accumulates the CREATE TABLE column list for the local copy.
				Dim sSQL As String = "CREATE TABLE [" & TableName & "] ("
				' The source recordset is forward-only and read-only and uses the same TopLimit,
				' so only the rows that will be displayed are copied.
				Dim rstSource As DAO.Recordset = gdbCurrentDB.OpenRecordset("SELECT " & TopLimit & "* FROM [" & TableName & "] ", DAO.RecordsetTypeEnum.dbOpenForwardOnly, DAO.RecordsetOptionEnum.dbReadOnly)
				Dim connP As New ADODB.Connection
				Dim rstP As New ADODB.Recordset

				' The local Jet database lives in C:\Temp, so the folder must exist before the
				' file can be created.
				If Not System.IO.Directory.Exists("C:\Temp") Then
					MkDir("C:\Temp")
				End If

				' cn is closed if open, or created if absent. Its connection string is later
				' pointed at the local file so that the shared block reads the copy.
				If Not cn Is Nothing Then
					If cn.State = ConnectionState.Open Then cn.Close()
				Else
					cn = New OleDb.OleDbConnection
				End If

				'Test to see if we have already processed this file
				If System.IO.File.Exists("C:\Temp\MELSAVIA ODBC Data.accdb") Then
					'Process this table at record level
					If sessionDebug Then msgBox.Box("Check for duplicate Table", "ODBC", msgBox.BtnOK, msgBox.IdInformation)
					' Field 2 of the tables schema rowset is the table name. If a table with this
					' name exists and has rows, the user is told it was already processed and the
					' method exits. If it exists but is empty, or cannot be read, creation is
					' skipped and the code jumps straight to LoadTable to fill it.
					connP.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Temp\MELSAVIA ODBC Data.accdb;"
					cn.ConnectionString = connP.ConnectionString
					Try
						connP.Open()
						Application.DoEvents()

						rstP = connP.OpenSchema(ADODB.SchemaEnum.adSchemaTables)
						Do Until rstP.EOF
							If UCase(TableName) = UCase(rstP.Fields(2).Value) Then
								rstP.Close()
								Dim bHasRows As Boolean = False
								Try
									rstP.Open("SELECT * FROM [" & TableName & "]", connP, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockUnspecified)
									If Not rstP.EOF Then bHasRows = True
									rstP.Close()
								Catch
								End Try
								connP.Close()
								If bHasRows Then
									msgBox.Box("I have already processed table '" & TableName & "'", "ODBC", msgBox.BtnOK, msgBox.IdInformation)
									rstSource.Close()
									fDta.Close()
									Exit Sub
								End If
								GoTo LoadTable
							End If
							rstP.MoveNext()
						Loop
						rstP.Close()
						connP.Close()
					Catch
						' Any failure while scanning the schema closes connP and continues on to
						' the CREATE TABLE step.
						If connP.State = ADODB.ObjectStateEnum.adStateOpen Then connP.Close()
					End Try
				End If


				' A new Jet database file is created with ADOX only when none exists. connP and cn
				' are both pointed at it.
				If Not System.IO.File.Exists("C:\Temp\MELSAVIA ODBC Data.accdb") Then
					Dim ADOXCatalogObject As New ADOX.Catalog
					ADOXCatalogObject.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Temp\MELSAVIA ODBC Data.accdb;")
					If sessionDebug Then msgBox.Box("Database Created Successfully", "ODBC", msgBox.BtnOK, msgBox.IdInformation)
					ADOXCatalogObject = Nothing
					connP.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Temp\MELSAVIA ODBC Data.accdb;"
					cn.ConnectionString = connP.ConnectionString
				End If

				' Maps each DAO field type to a Jet column type. Text widths are clamped to
				' 1..255: size 0 gives Text(1), 300 gives Text(255) and 50 gives Text(50).
				' Unlisted types fall back to the same Text rule.
				For Each Fld As DAO.Field In rstSource.Fields
					sSQL = sSQL & "[" & Fld.Name & "] "
					Select Case Fld.Type
						Case DAO.DataTypeEnum.dbText
							sSQL = sSQL & "Text("
							Select Case Fld.Size
								Case 0
									sSQL = sSQL & 1
								Case Is > 255
									sSQL = sSQL & 255
								Case Else
									sSQL = sSQL & Fld.Size
							End Select
							sSQL = sSQL & ")"
						Case DAO.DataTypeEnum.dbByte
							sSQL = sSQL & "TinyInt"
						Case DAO.DataTypeEnum.dbBoolean
							sSQL = sSQL & "Bit"
						Case DAO.DataTypeEnum.dbInteger
							sSQL = sSQL & "Short"
						Case DAO.DataTypeEnum.dbLong
							sSQL = sSQL & "Long"
						Case DAO.DataTypeEnum.dbSingle
							sSQL = sSQL & "Single"
						Case DAO.DataTypeEnum.dbDouble
							sSQL = sSQL & "Double"
						Case DAO.DataTypeEnum.dbDecimal
							sSQL = sSQL & "Numeric"
						Case DAO.DataTypeEnum.dbDate
							sSQL = sSQL & "Date"
						Case DAO.DataTypeEnum.dbCurrency
							sSQL = sSQL & "Currency"
						Case DAO.DataTypeEnum.dbMemo
							sSQL = sSQL & "Memo"
						Case DAO.DataTypeEnum.dbGUID
							sSQL = sSQL & "GUID"
						Case DAO.DataTypeEnum.dbLongBinary
							sSQL = sSQL & "Image"
						Case DAO.DataTypeEnum.dbBinary
							sSQL = sSQL & "Binary"
						Case Else
							sSQL = sSQL & "Text("
							Select Case Fld.Size
								Case 0
									sSQL = sSQL & 1
								Case Is > 255
									sSQL = sSQL & 255
								Case Else
									sSQL = sSQL & Fld.Size
							End Select
							sSQL = sSQL & ")"
					End Select
					sSQL = sSQL & ", "
				Next Fld

				' Drops the trailing ", " and closes the list, producing for example "CREATE TABLE
				' [T] ([A] Long, [B] Text(50))".
				sSQL = Strings.Left(sSQL, Len(sSQL) - 2) & ")"
				' A separate OleDb connection runs the DDL, leaving connP free for the row copy.
				Dim Cnxn As New OleDb.OleDbConnection("PROVIDER=Microsoft.Jet.OLEDB.4.0;" &
					"Data Source =C:\Temp\MELSAVIA ODBC Data.accdb")

				Cnxn.Open()
				Dim Cmd1 As New OleDb.OleDbCommand(sSQL, Cnxn)
				Cmd1.ExecuteNonQuery()

				If sessionDebug Then msgBox.Box("Temporary table Created Successfully", "ODBC", msgBox.BtnOK, msgBox.IdInformation)
				Cnxn.Close()

' Also reached directly when an empty table of this name already exists. connP opens with the
' connection string it was given earlier.
LoadTable:
				'Now we have a good Temp table structure we can download data into it
				connP.Open("", "", "", -1)
				' Static cursor with optimistic locking so AddNew/Update can write. Values
				' are copied by ordinal, so the local columns must follow rstSource.Fields order.
				rstP.Open("Select * FROM [" & TableName & "]", connP, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)
				Dim fld1 As Integer
				r = 0
				' Copies every source row. The status label is refreshed on rows 10, 20, 30 and so
				' on, and DoEvents keeps the window responsive during long copies.
				Do Until rstSource.EOF
					'Do the mdb records first ine by one
					r = r + 1
					If r Mod 10 = 0 Then
						paStatusLabel.Text = "Loading temporary database with record " & Format(r, "###,###,##0")
						Application.DoEvents()
					End If
					rstP.AddNew()
					For fld1 = 0 To rstSource.Fields.Count - 1
						rstP.Fields(fld1).Value = rstSource.Fields(fld1).Value
					Next fld1
					rstP.Update()
					rstSource.MoveNext()
				Loop

				' Reports the final count, using the singular only when r = 1. For example,
				' "Loaded temporary database with 1,234 records".
				paStatusLabel.Text = "Loaded temporary database with " & Format(r, "###,###,##0") & " record" & IIf(r = 1, "", "s")
				Application.DoEvents()

				rstSource.Close()
				rstP.Close()
				connP.Close()
				If sessionDebug Then msgBox.Box("Temporary table populated successfully", "ODBC", msgBox.BtnOK, msgBox.IdInformation)

				'Now let's use it
				cn.Open()
				' conn now refers to cn, which points at the local copy. It ends up open so the
				' shared block queries the copied table.
				conn = cn
				If conn.State = ConnectionState.Open Then
					cn.Close()
					conn.Close()
				End If
				conn.Open()
				cmd = New OleDb.OleDbCommand
		End Select

		' The four table-name spellings are tried in order: bracketed, bare, bracketed with the
		' database prefix, and dotted database.table. The first one that loads wins, and only the
		' last failure's message is shown.
		With cmd
			.CommandType = CommandType.Text
			.CommandTimeout = CInt(TimeOut)
			.Connection = conn
			Data.Clear()

			Try
				' For example, with TopNN "100" and table Orders this gives "Select Top 100 * FROM
				' [Orders] ".
				.CommandText = "Select " & TopLimit & "* FROM [" & TableName & "] "
				Data.Load(cmd.ExecuteReader)
				fDta.dtaGrid.DataSource = Data

				conn.Close()
			Catch
				Try
					.CommandText = "Select " & TopLimit & "* FROM " & TableName & " "
					Data.Load(cmd.ExecuteReader)
					fDta.dtaGrid.DataSource = Data
					conn.Close()
				Catch
					Try
						.CommandText = "Select " & TopLimit & "* FROM [" & DBView.Nodes("ndDB").Text & "].[" & TableName & "] "
						Data.Load(cmd.ExecuteReader)
						fDta.dtaGrid.DataSource = Data
						conn.Close()
					Catch
						Try
							.CommandText = "Select " & TopLimit & "* FROM " & DBView.Nodes("ndDB").Text & "." & TableName & " "
							Data.Load(cmd.ExecuteReader)
							fDta.dtaGrid.DataSource = Data
							conn.Close()
						Catch ex As Exception
							Cursor = Cursors.Default
							msgBox.Box(ex.Message, "Unexpected Error", msgBox.BtnOK, msgBox.IdExclamation)
							msgBox.Box("Unable To open table '" & TableName & "'", "Bad Table", msgBox.BtnOK, msgBox.IdExclamation)
							conn.close()
							fDta.Close()
							Exit Sub
						End Try
					End Try
				End Try
			End Try
		End With

		' The form is shown only after the grid has been bound successfully.
		fDta.Show()
		Me.ActivateMdiChild(fDta)

	End Sub

	''' <summary>
	''' The static bInProcess flag ignores re-entrant calls. LastTile is -1 while the layout runs
	''' and 1 afterwards. Children are made sizable before LayoutMdi. Any child whose left edge lies
	''' under DBView is moved to DBView.Width and narrowed by the same amount; with DBView 200 wide,
	''' a child at Left 0 and Width 800 becomes Left 200 and Width 600.
	''' </summary>
	Public Sub TileHorizontallyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TileHorizontallyToolStripMenuItem.Click
		Static bInProcess As Boolean

		If bInProcess Then Exit Sub
		bInProcess = True
		LastTile = -1
		For Each ctl In MdiChildren
			ctl.FormBorderStyle = FormBorderStyle.Sizable
		Next ctl
		LayoutMdi(MdiLayout.TileHorizontal)
		Me.fParent_Resize(sender, e)
		For Each f As Form In MdiChildren
			If f.Left < DBView.Width Then
				f.Width = f.Width - DBView.Width
				f.Left = DBView.Width
			End If
		Next
		LastTile = 1

		bInProcess = False
	End Sub

	''' <summary>
	''' Works the same as the horizontal tiling handler but uses TileVertical and leaves LastTile at
	''' 2.
	''' </summary>
	Public Sub TileVerticallyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TileVerticallyToolStripMenuItem.Click
		Static bInProcess As Boolean

		If bInProcess Then Exit Sub
		bInProcess = True
		LastTile = -1
		For Each ctl In MdiChildren
			ctl.FormBorderStyle = FormBorderStyle.Sizable
		Next ctl
		LayoutMdi(MdiLayout.TileVertical)
		Me.fParent_Resize(sender, e)
		For Each f As Form In MdiChildren
			If f.Left < DBView.Width Then
				f.Width = f.Width - DBView.Width
				f.Left = DBView.Width
			End If
		Next
		LastTile = 2

		bInProcess = False
	End Sub

	''' <summary>
	''' Works the same as the tiling handlers but uses Cascade and leaves LastTile at 3.
	''' </summary>
	Public Sub CascadeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CascadeToolStripMenuItem.Click
		Static bInProcess As Boolean

		If bInProcess Then Exit Sub
		bInProcess = True
		LastTile = -1
		For Each ctl In MdiChildren
			ctl.FormBorderStyle = FormBorderStyle.Sizable
		Next ctl
		LayoutMdi(MdiLayout.Cascade)
		Me.fParent_Resize(sender, e)
		For Each f As Form In MdiChildren
			If f.Left < DBView.Width Then
				f.Width = f.Width - DBView.Width
				f.Left = DBView.Width
			End If
		Next
		LastTile = 3

		bInProcess = False
	End Sub

#End Region


End Class
