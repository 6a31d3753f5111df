' Exports the rows of the active data window's grid into an Excel worksheet through late-bound COM
' automation. ExportData attaches to a running Excel or starts a new one, then names the active
' sheet after the table. It writes a database, table and record-range header, the column headings
' and the chosen rows, then formats, saves and shows the workbook. The Excel reference lives in
' the form's xlApp field and is set back to Nothing on each exit path, so the next call attaches
' again. A static Busy flag and a count of open child windows guard the export against re-entry
' and against windows closed during Application.DoEvents pauses.
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports ADODB
Imports ADOX
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common

Partial Public Class fParent
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the active MDI child as fData, so it must only run while a data window is active; that
    ''' window's Text serves as both the table name and the sheet name.
    ''' </summary>
    Private Sub ExportData()

        Dim CurrentRow As Integer
        Dim RowCount As Integer
        Dim RowFirst As Integer
        Dim ColC As Integer
        Dim TopNum As Integer
        Dim TopN As String = "ALL"
        Dim ChldForm As fData = CType(Me.ActiveMdiChild, fData)
        ' The number of open child windows is captured now and compared before each exported row;
        ' a change means a window was closed during a DoEvents pause, and the export is abandoned.
        Dim FormCount As Integer = Me.MdiChildren.Count 'what windows are open

        Dim xlWkBks As Object = Nothing 'excel workbooks object
        Dim xlWkBk As Object = Nothing 'excel one workbook
        Dim xlSheets As Object 'excel worksheets object
        Dim xlSheet As Object
        Dim NewSheet As Boolean = False
        ' Static, so it keeps its value across calls; it stops a second export from starting
        ' during a DoEvents pause while this one runs, and each exit path below resets it.
        Static Busy As Boolean

        If Busy Then
            Exit Sub
        End If
        Busy = True

        Cursor.Current = Cursors.WaitCursor
        paStatusLabel.Text = "Preparing MS Excel"
        Application.DoEvents()

        ' Excel is attached only when xlApp is empty. GetObject with no path attaches to an Excel
        ' that is already running and throws if none is, which sends control to the Catch that
        ' starts a new instance.
        If xlApp Is Nothing Then
            Try
                xlApp = GetObject(, "Excel.Application")
                xlApp.Visible = True
                xlWkBks = xlApp.Workbooks
                ' An Excel with no open workbook gets a new one; otherwise the first open workbook
                ' receives the export.
                If xlWkBks.Count < 1 Then
                    xlWkBk = xlWkBks.Add
                Else
                    xlWkBk = xlWkBks.Item(1)
                End If
                xlSheets = xlWkBk.Worksheets
                'find a Sheet# to put data
                For Each xlSheet In xlSheets
                    If xlSheets.Count > 1 Then
                        If xlSheet.Name Like "Sheet*" Then
                            xlSheet.Delete()
                        End If
                    Else
                        If Not xlSheet.Name Like "Sheet*" Then
                            xlSheet = xlSheets.Add
                        End If
                        Exit Try
                    End If
                Next
                ' Reached only when the loop ends while more than one sheet still remains, so the
                ' export gets a new sheet of its own.
                xlSheet = xlSheets.Add

            Catch ex As Exception
                xlSheet = Nothing
                xlSheets = Nothing
                xlWkBk = Nothing

                ' A new Excel instance is started and its workbook is trimmed down to one default
                ' sheet, which is reused. NewSheet marks that this workbook must be given a file
                ' name with SaveAs at the end.
                xlApp = Nothing
                xlApp = CreateObject("Excel.Application", "")
                xlApp.Visible = True
                xlWkBks = xlApp.Workbooks
                xlWkBk = xlWkBks.Add
                xlSheets = xlWkBk.Worksheets
                'find a Sheet# to put data
                For Each xlSheet In xlSheets
                    If xlSheets.Count > 1 Then
                        If xlSheet.Name Like "Sheet*" Then
                            xlSheet.Delete()
                        End If
                    Else
                        Exit For
                    End If
                Next

                xlSheet = xlSheets.Item(1)
                NewSheet = True
            End Try
        End If
        Application.DoEvents()

        ' The sheet that is active receives the data, whichever branch above ran.
        xlSheet = xlWkBk.ActiveSheet
        Try
            ' The table name is cut to 26 characters so that, with ' data' added, it stays within
            ' Excel's 31-character sheet name limit. Excel rejects a name that another sheet
            ' already uses, and that error lands in the Catch.
            xlSheet.Name = Strings.Left(ChldForm.Text, 26) & " data"
        Catch ex As Exception
            msgBox.Box("I cannot add the worksheet '" & ChldForm.Text & " data'" & vbNewLine _
                        & "(It may exist already)", "Bad Name", msgBox.BtnOK, msgBox.IdInformation)
            ' The references are dropped and Busy is cleared before leaving, so the next call
            ' attaches to Excel again.
            xlSheet = Nothing
            xlSheets = Nothing
            xlWkBk = Nothing
            xlWkBks = Nothing

            xlApp = Nothing
            Busy = False
            Exit Sub
        End Try

        With xlSheet
            .Range("A1") = "Database"
            ' The database name comes from the 'ndDB' node of the DBView tree.
            .Range("B1") = DBView.Nodes("ndDB").Text
            .Range("A2") = "Table"
            .Range("B2") = ChldForm.Text
        End With

        'tables are often very large, ask the user how many rows to export.
        If TopNN = "All" Then 'user preference
            ' TopNN holds the user's row-limit preference. Here 'All' does not export everything;
            ' it starts the prompt at 100 rows.
            TopNum = 100              'set a starting default
        Else
            TopNum = CInt(TopNN)      'set user preference
        End If

        ' When the table holds no more rows than the limit, every grid row is exported without
        ' asking. Example: with a limit of 100, a table of 80 rows exports records 1 to 80, while
        ' a table of 1,000 rows opens the prompt below.
        If TopNum >= ChldForm.dtaGrid.RowCount Then 'use starting default or user preference
            RowCount = ChldForm.dtaGrid.RowCount
        Else
            ' TopN starts as 'ALL', which is not numeric, so the prompt shows at least once. Each
            ' pass either leaves TopN numeric or exits, so the body runs once. A non-numeric
            ' answer such as 'None', or the empty string from Cancel, leaves TopN non-numeric and
            ' the export is abandoned below.
            While Not IsNumeric(TopN)
                TopN = InputBox("The table contains " & _
                                Format(ChldForm.dtaGrid.RowCount, "###,###,##0") & " records" & vbNewLine & _
                                "Enter the number of records to export" & vbNewLine & _
                                "Enter 'None' to exit", "Limited Data", TopNum)
                If IsNumeric(TopN) Then
                    ' The numeric answer is converted implicitly to the Integer count. A count
                    ' above the table size is clamped to the whole table from record 1, without
                    ' asking for a first record.
                    RowCount = TopN
                    If RowCount > ChldForm.dtaGrid.RowCount Then
                        RowCount = ChldForm.dtaGrid.RowCount
                        RowFirst = 1
                    Else
                        TopN = InputBox("The table contains " & _
                                Format(ChldForm.dtaGrid.RowCount, "###,###,##0") & " records" & vbNewLine & _
                                "Enter the number of the first record to export" & vbNewLine & _
                                "Press ESCAPE to start at record 1", "Limited Data", "1")
                        ' Escape makes InputBox return an empty string, which is taken as record
                        ' 1.
                        If TopN = "" Then TopN = "1"
                        If IsNumeric(TopN) Then
                            RowFirst = CInt(TopN)
                            ' A first record of 0 or less sets TopN to 'None', so the non-numeric
                            ' check below cancels the export.
                            If RowFirst < 1 Then
                                TopN = "None"
                                Exit While
                            Else
                                ' RowCount becomes the last record number, not a count: 50 records
                                ' from record 11 gives records 11 to 60, and no more than the table
                                ' holds.
                                RowCount = RowCount + (RowFirst - 1)
                                If RowCount > ChldForm.dtaGrid.RowCount Then RowCount = ChldForm.dtaGrid.RowCount
                            End If
                        Else
                            Exit While
                        End If
                    End If
                Else
                    Exit While
                End If
            End While

            ' Reached when the user gave no usable count or first record; at that point only the
            ' header cells in A1:B2 have been written.
            If Not IsNumeric(TopN) Then
                xlSheet = Nothing
                xlSheets = Nothing
                xlWkBk = Nothing
                xlWkBks = Nothing

                xlApp = Nothing
                Busy = False
                Exit Sub
            End If
        End If
        ' RowFirst is still 0 when the whole table is exported without a prompt, so it defaults to
        ' record 1.
        If RowFirst = 0 Then
            RowFirst = 1
        End If
        'Add the range info
        With xlSheet
            .Range("A3") = "Records"
            ' Shows the inclusive record range, for example '11 to 60'.
            .Range("B3") = Format(RowFirst, "###,###,##0") & " to " & _
                                Format(RowCount, "###,###,##0")
        End With

        paStatusLabel.Text = "Exporting Database Data"
        Application.DoEvents()
        'Add the columns names
        For Each dtaGridCol As DataGridViewColumn In ChldForm.dtaGrid.Columns
            Try
                ' Grid columns are zero-based and Excel columns one-based, so grid column 0 goes
                ' to column A. The headings fill row 4, below the three header rows, and an error
                ' on a single cell is ignored.
                xlSheet.Cells(4, dtaGridCol.Index + 1).value = dtaGridCol.HeaderText.ToString
            Catch
            End Try
        Next

        Cursor = Cursors.WaitCursor

        'Add the source data top-down  
        For CurrentRow = RowFirst To RowCount
            If FormCount <> Me.MdiChildren.Count Then
                Try
                    ' Excel is quit, not only released, before the export is abandoned.
                    xlApp.Quit()
                Catch
                End Try
                xlApp = Nothing
                paStatusLabel.Text = "Export Database Data terminated"
                Application.DoEvents()
                Busy = False
                Exit Sub 'user closed a table while me was busy
            End If

            ' The status update and DoEvents run only on every tenth record rather than on each
            ' one.
            If CurrentRow Mod 10 = 0 Then
                paStatusLabel.Text = "Exporting Database Data row " & _
                                        Format(CurrentRow, "###,###,##0") & " of " & _
                                        Format(RowCount, "###,###,##0")
                Application.DoEvents()
            End If

            ' TopNum is reused here as the worksheet row. Record RowFirst lands in row 5, so with
            ' RowFirst 11, record 60 goes to row 54.
            TopNum = 5 + CurrentRow - RowFirst
            For ColC = 0 To ChldForm.dtaGrid.ColumnCount - 1
                Try
                    ' Grid rows are zero-based, hence CurrentRow - 1. A cell whose Value is
                    ' Nothing throws on ToString, and the empty Catch leaves that Excel cell
                    ' blank.
                    xlSheet.Cells(TopNum, ColC + 1).value = _
                                        ChldForm.dtaGrid.Rows(CurrentRow - 1).Cells(ColC).Value.ToString
                Catch
                End Try
            Next
        Next

        ' After the For loop, CurrentRow is one past RowCount, so CurrentRow - 1 is the last
        ' record written, 60 in the example above.
        paStatusLabel.Text = "Exporting Database Data row " & _
                                        Format(CurrentRow - 1, "###,###,##0") & " of " & _
                                        Format(RowCount, "###,###,##0")
        Application.DoEvents()

        Cursor = Cursors.Default

        If xlApp Is Nothing Then
            msgBox.Box("No data rows", "No Data", msgBox.BtnOK, msgBox.IdInformation)
        Else
            'DO the formatting
            paStatusLabel.Text = "Formatting exported details"
            Application.DoEvents()
            Cursor = Cursors.WaitCursor
            Try
                With xlSheet
                    'Format the 1st few rows
                    .Range("A1:B3").Font.Bold = True
                    .Range("A1:B3").Font.Color = Blue
                    .Range("A1:B3").Font.Size = 16
                    'Format the 4th row column headings 
                    For ColC = 1 To ChldForm.dtaGrid.Columns.Count
                        .Cells(4, ColC).Interior.Color = Blue
                        .Cells(4, ColC).Font.Color = Yellow
                        .Cells(4, ColC).Font.Bold = True
                        .Cells(4, ColC).Borders(xlEdgeLeft).LineStyle = xlContinuous
                        .Cells(4, ColC).Borders(xlEdgeLeft).Color = Pearl
                        .Cells(4, ColC).Borders(xlEdgeRight).LineStyle = xlContinuous
                        .Cells(4, ColC).Borders(xlEdgeRight).Color = Pearl
                    Next
                    'Format the data rows with grid lines
                    .Range(.Cells(5, 1), .Cells(4 + RowCount - RowFirst + 1, ChldForm.dtaGrid.Columns.Count)) _
                                                            .Borders(xlEdgeLeft).LineStyle = xlContinuous
                    ' The data block runs from row 5 to row 4 + RowCount - RowFirst + 1, the last
                    ' row written: for records 11 to 60 that is 4 + 60 - 11 + 1 = 54. Its width is
                    ' the grid's column count.
                    .Range(.Cells(5, 1), .Cells(4 + RowCount - RowFirst + 1, ChldForm.dtaGrid.Columns.Count)) _
                                                            .Borders(xlEdgeLeft).Color = Grey

                    .Range(.Cells(5, 1), .Cells(4 + RowCount - RowFirst + 1, ChldForm.dtaGrid.Columns.Count)) _
                                                            .Borders(xlEdgeRight).LineStyle = xlContinuous
                    .Range(.Cells(5, 1), .Cells(4 + RowCount - RowFirst + 1, ChldForm.dtaGrid.Columns.Count)) _
                                                            .Borders(xlEdgeRight).Color = Grey
                    .Range(.Cells(5, 1), .Cells(4 + RowCount - RowFirst + 1, ChldForm.dtaGrid.Columns.Count)) _
                                                            .Borders(xlEdgeBottom).LineStyle = xlContinuous
                    .Range(.Cells(5, 1), .Cells(4 + RowCount - RowFirst + 1, ChldForm.dtaGrid.Columns.Count)) _
                                                            .Borders(xlEdgeBottom).Color = Grey
                    .Range(.Cells(5, 1), .Cells(4 + RowCount - RowFirst + 1, ChldForm.dtaGrid.Columns.Count)) _
                                                            .Borders(xlInsideVertical).LineStyle = xlContinuous
                    .Range(.Cells(5, 1), .Cells(4 + RowCount - RowFirst + 1, ChldForm.dtaGrid.Columns.Count)) _
                                                            .Borders(xlInsideVertical).Color = Grey
                    .Range(.Cells(5, 1), .Cells(4 + RowCount - RowFirst + 1, ChldForm.dtaGrid.Columns.Count)) _
                                                            .Borders(xlInsideHorizontal).LineStyle = xlContinuous

                    .Range(.Cells(5, 1), .Cells(4 + RowCount - RowFirst + 1, ChldForm.dtaGrid.Columns.Count)) _
                                                            .Borders(xlInsideHorizontal).Color = Grey
                    .Range(.Cells(5, 1), .Cells(4 + RowCount - RowFirst + 1, ChldForm.dtaGrid.Columns.Count)) _
                                                            .WrapText = False 'Excel has the habbit of doing Text wrapping ???????
                    ' Columns are autofitted only after all values and styles are in place, so the
                    ' widths fit the final content.
                    .Cells.EntireColumn.AutoFit()
                    ' Selecting A5 before FreezePanes fixes the panes above row 5, so the three
                    ' header rows and the headings stay in view while scrolling.
                    .Range("A5").Select()
                    .Application.ActiveWindow.FreezePanes = True

                    .Application.ActiveWindow.DisplayGridlines = False

                    .Range("A4").Select() 'start a the top
                End With

            Catch
                ' A formatting failure is reported but does not stop the export: the code goes on
                ' to save and show the workbook with the data already written.
                Cursor = Cursors.Default
                msgBox.Box("An unexpected error occurred" & vbNewLine _
                            & "Formatting the worksheet not completed", "Bad Formatting", msgBox.BtnOK, msgBox.IdInformation)
            End Try

            Cursor = Cursors.Default
            paStatusLabel.Text = "Waking up MS Excel"
            Application.DoEvents()

            'EXIT GRACEFULLY.
            If NewSheet Then
                ' Only a workbook created in the Catch above gets a file name, a fixed one under
                ' AppData; if SaveAs fails, a plain Save is tried instead. A workbook that was
                ' already open is saved in place, and its save errors are ignored.
                Try
                    ' The macro-enabled Open XML workbook format matches the .xlsm name.
                    xlWkBk.SaveAs(FileName:=AppData & "MELSAVIA DB Utility.xlsm", FileFormat:=xlOpenXMLWorkbookMacroEnabled, CreateBackup:=False)
                Catch
                    xlWkBk.Save()
                End Try
            Else
                Try
                    xlWkBk.Save()
                Catch
                End Try
            End If

            Try
                ' Failures while restoring Excel's window state are ignored, because the data is
                ' already in the workbook.
                xlApp.ScreenUpdating = True
                xlApp.ShowWindowsInTaskbar = True
                xlApp.Visible = True
            Catch
            End Try

            paStatusLabel.Text = "MS Excel Ready"
            Application.DoEvents()
        End If

        ' The reference is dropped before fIsAppRunning is called, so the next export attaches to
        ' Excel again.
        xlApp = Nothing
        Application.DoEvents()
        Call fIsAppRunning("Excel", True) 'Do I want to kill EXCEL?

        paStatusLabel.Text = "Database Data Export completed"
        Application.DoEvents()
        ' Busy is cleared last, after every status update and DoEvents pause, so no second export
        ' can start partway through this one.
        Busy = False

    End Sub

End Class
