' Copies the schema list of the active MDI child document into an Excel worksheet through
' late-bound COM automation, then styles, saves and shows the workbook. One pass attaches to a
' running Excel or starts one, settles on a sheet, names it after the document, writes a title
' block, headers in row 4 and one row per list item from row 5, then formats. The busyExporting
' flag and the xlApp field carry state across calls. Status text with DoEvents keeps the window
' live, and opening or closing any MDI child during the row loop abandons the export.
Imports System
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing

Partial Public Class fParent
    Inherits System.Windows.Forms.Form

#Region " Schema to Excel file "

    Private Sub ExportSchema()
        Dim i As Integer
        Dim k As Integer
        Dim j As Integer

        Dim thisDoc As fDoc = ActiveMdiChild
        ' Snapshot of the child-window count; the row loop compares it to MdiChildren.Count to
        ' notice a window opened or closed while DoEvents ran.
        Dim formCount As Integer = MdiChildren.Count
        Dim xlBooks As Object = Nothing
        Dim xlBook As Object = Nothing
        Dim xlSheets As Object
        Dim xlSheet As Object
        ' Set to True only when the Catch below starts a new Excel instance, and later chooses
        ' SaveAs over a plain Save.
        Dim AppWasOff As Boolean = False

        ' busyExporting blocks re-entry while DoEvents lets the UI run. Every exit below must reset
        ' it, or later exports are refused.
        If busyExporting Then
            Exit Sub
        End If
        busyExporting = True
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        With paStatusLabel
            .Text = "Preparing MS Excel"
            Application.DoEvents()
        End With

        ' Every exit past the busy check sets xlApp to Nothing, so this block normally runs on
        ' each export.
        If xlApp Is Nothing Then
            Try
                ' GetObject with no path attaches to an Excel that is already running; if none
                ' runs it throws and the Catch starts a fresh instance.
                xlApp = GetObject(, "Excel.Application")
                xlApp.Visible = True

                xlBooks = xlApp.Workbooks
                If xlBooks.Count < 1 Then
                    xlBook = xlBooks.Add
                Else
                    xlBook = xlBooks.Item(1)
                End If
                xlSheets = xlBook.Worksheets

                ' Count is read again after each delete, so default "Sheet*" sheets are removed
                ' while more than one remains; at the last sheet the Try is left, reusing a
                ' default sheet or adding a new one otherwise.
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
                ' Reached only when the loop ends with several sheets still present, so a new
                ' sheet is added for the export.
                xlSheet = xlSheets.Add
            Catch ex As Exception
                xlSheet = Nothing
                xlSheets = Nothing
                xlBook = Nothing
                xlApp = Nothing
                xlApp = CreateObject("Excel.Application")
                xlApp.Visible = True
                xlBooks = xlApp.Workbooks
                xlBook = xlBooks.Add
                xlSheets = xlBook.Worksheets

                ' Same pruning in the fresh workbook, but the loop stops at the last sheet and the
                ' first sheet is used.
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
                AppWasOff = True
            End Try
        End If
        Application.DoEvents()

        ' The sheet written to is whatever Excel has active; Worksheets.Add makes the added sheet
        ' active, so this normally matches the choice above.
        xlSheet = xlBook.ActiveSheet
        Try
            ' Excel limits sheet names to 31 characters, so 24 characters plus " schema" (7) fits
            ' exactly. A duplicate or invalid name throws, and the handler releases every
            ' reference and clears busyExporting before leaving.
            xlSheet.Name = Strings.Left(thisDoc.Text, 24) & " schema"
        Catch ex As Exception
            msgBox.Box("I cannot add the worksheet '" & thisDoc.Text & " schema'" & vbNewLine & "(It may exist already)", _
                       "Bad Name", msgBox.BtnOK, msgBox.IdInformation)
            xlSheet = Nothing
            xlSheets = Nothing
            xlBook = Nothing
            xlBooks = Nothing
            xlApp = Nothing
            busyExporting = False
            Exit Sub
        End Try

        ' Title block: A1/B1 hold the database name from the tree node "ndDB", A2/B2 the document
        ' title, e.g. "Customers" on a sheet named "Customers schema".
        With xlSheet
            .Range("A1") = "Database"
            .Range("B1") = DBView.Nodes("ndDB").Text
            .Range("A2") = "Schema for"
            .Range("B2") = thisDoc.Text
        End With
        With paStatusLabel
            .Text = "Exporting Schema Data"
            Application.DoEvents()
        End With

        ' List column j lands in Excel column j + 1 because Cells is 1-based; a failing header
        ' cell is skipped silently.
        For j = 0 To thisDoc.SchemaTableList.Columns.Count - 1
            Try
                xlSheet.Cells(4, j + 1).value = thisDoc.SchemaTableList.Columns(j).Text.ToString()
            Catch
            End Try
        Next j
        Me.Cursor = Cursors.WaitCursor
        For i = 0 To thisDoc.SchemaTableList.Items.Count - 1
            ' The export is abandoned here with no formatting or saving, and Excel is asked to
            ' quit.
            If Not formCount = MdiChildren.Count Then
                Try
                    xlApp.Quit()
                Catch
                End Try
                xlApp = Nothing
                With paStatusLabel
                    .Text = "Export Database Shema terminated"
                    Application.DoEvents()
                End With
                busyExporting = False
                Exit Sub
            End If
            ' Item i goes to row 5 + i, so item 0 is row 5 and item 2 row 7, leaving row 3 blank
            ' between title and headers.
            k = 5 + i
            For j = 0 To thisDoc.SchemaTableList.Columns.Count - 1
                Try
                    ' An item with fewer sub-items than columns throws here; the empty Catch
                    ' leaves that cell blank and moves on.
                    xlSheet.Cells(k, j + 1).value = thisDoc.SchemaTableList.Items(i).SubItems(j).Text.ToString()
                    With paStatusLabel
                        ' Formatted with group separators, e.g. item 1234 of 5000 shows "row 1,234
                        ' of 5,000"; the text refreshes for every cell.
                        .Text = "Exporting Database Data row " & Format(i + 1, "###,###,##0") & " of " & _
                            Format(thisDoc.SchemaTableList.Items.Count, "###,###,##0")
                        Application.DoEvents()
                    End With
                Catch
                End Try
            Next j
        Next i
        Me.Cursor = Cursors.Default
        If xlApp Is Nothing Then
            msgBox.Box("No Time Sheets found that match your selection", "No Data", _
                        msgBox.BtnOK, msgBox.IdInformation)
        Else
            With paStatusLabel
                .Text = "Formatting exported details"
                Application.DoEvents()
            End With
            Me.Cursor = Cursors.WaitCursor
            Try
                With xlSheet
                    ' Title cells are bold blue 16-point; each header cell gets a blue fill,
                    ' yellow bold text and Pearl left and right edges.
                    .Range("A1:B2").Font.Bold = True
                    .Range("A1:B2").Font.Color = Blue
                    .Range("A1:B2").Font.Size = 16

                    For j = 1 To thisDoc.SchemaTableList.Columns.Count
                        .Cells(4, j).Interior.Color = Blue
                        .Cells(4, j).Font.Color = Yellow
                        .Cells(4, j).Font.Bold = True
                        .Cells(4, j).Borders(xlEdgeLeft).LineStyle = xlContinuous
                        .Cells(4, j).Borders(xlEdgeLeft).Color = Pearl
                        .Cells(4, j).Borders(xlEdgeRight).LineStyle = xlContinuous
                        .Cells(4, j).Borders(xlEdgeRight).Color = Pearl
                    Next
                    ' The data range runs from row 5 to row 4 + item count across all columns,
                    ' e.g. 10 items and 6 columns give A5:F14; with no items the end row is 4, so
                    ' the range becomes rows 4 to 5.
                    .Range(.Cells(5, 1), .Cells(5 + thisDoc.SchemaTableList.Items.Count - 1, thisDoc.SchemaTableList.Columns.Count)).Borders(xlEdgeLeft).LineStyle = xlContinuous
                    .Range(.Cells(5, 1), .Cells(5 + thisDoc.SchemaTableList.Items.Count - 1, thisDoc.SchemaTableList.Columns.Count)).Borders(xlEdgeLeft).Color = Grey
                    .Range(.Cells(5, 1), .Cells(5 + thisDoc.SchemaTableList.Items.Count - 1, thisDoc.SchemaTableList.Columns.Count)).Borders(xlEdgeRight).LineStyle = xlContinuous
                    .Range(.Cells(5, 1), .Cells(5 + thisDoc.SchemaTableList.Items.Count - 1, thisDoc.SchemaTableList.Columns.Count)).Borders(xlEdgeRight).Color = Grey
                    .Range(.Cells(5, 1), .Cells(5 + thisDoc.SchemaTableList.Items.Count - 1, thisDoc.SchemaTableList.Columns.Count)).Borders(xlEdgeBottom).LineStyle = xlContinuous
                    .Range(.Cells(5, 1), .Cells(5 + thisDoc.SchemaTableList.Items.Count - 1, thisDoc.SchemaTableList.Columns.Count)).Borders(xlEdgeBottom).Color = Grey
                    .Range(.Cells(5, 1), .Cells(5 + thisDoc.SchemaTableList.Items.Count - 1, thisDoc.SchemaTableList.Columns.Count)).Borders(xlInsideVertical).LineStyle = xlContinuous
                    .Range(.Cells(5, 1), .Cells(5 + thisDoc.SchemaTableList.Items.Count - 1, thisDoc.SchemaTableList.Columns.Count)).Borders(xlInsideVertical).Color = Grey
                    .Range(.Cells(5, 1), .Cells(5 + thisDoc.SchemaTableList.Items.Count - 1, thisDoc.SchemaTableList.Columns.Count)).Borders(xlInsideHorizontal).LineStyle = xlContinuous
                    .Range(.Cells(5, 1), .Cells(5 + thisDoc.SchemaTableList.Items.Count - 1, thisDoc.SchemaTableList.Columns.Count)).Borders(xlInsideHorizontal).Color = Grey
                    ' Wrapping is turned off before AutoFit so each column widens to its longest
                    ' single-line value.
                    .Range(.Cells(1, 1), .Cells(5 + thisDoc.SchemaTableList.Items.Count - 1, thisDoc.SchemaTableList.Columns.Count)).WrapText = False
                    .Cells.EntireColumn.AutoFit()

                    ' Freezing panes with A5 selected keeps rows 1 to 4 in view while scrolling;
                    ' A3 is selected afterwards so the cursor rests in the blank row.
                    .Range("A5").Select()
                    .Application.ActiveWindow.FreezePanes = True
                    .Application.ActiveWindow.DisplayGridlines = False
                    .Range("A3").Select()
                End With
            Catch
                ' Data already written stays in place; only the styling is left incomplete.
                Me.Cursor = Cursors.Default
                msgBox.Box("An expected error occurred" & vbNewLine & _
                           "Formatting the worksheet not completed", "Bad Formatting", _
                           msgBox.BtnOK, msgBox.IdInformation)
            End Try

            Me.Cursor = Cursors.Default
            paStatusLabel.Text = "Waking up MS Excel"
            ' Only a workbook this run created is saved under AppData, in the macro-enabled format
            ' matching the .xlsm name. If SaveAs fails, a plain Save is tried.
            If AppWasOff Then
                Try
                    ' AppData is joined to the file name directly, so it must already end with a
                    ' path separator.
                    xlBook.SaveAs(FileName:=AppData & "MELSAVIA DB Utility.xlsm", FileFormat:=xlOpenXMLWorkbookMacroEnabled, CreateBackup:=False)
                Catch
                    xlBook.Save()
                End Try
            Else
                Try
                    ' A failing Save on a workbook that was already open is ignored and the export
                    ' continues.
                    xlBook.Save()
                Catch
                End Try
            End If
            Try
                ' Makes sure the Excel window is drawn, visible and listed in the taskbar before
                ' control returns to the user.
                xlApp.ScreenUpdating = True
                xlApp.ShowWindowsInTaskbar = True
                xlApp.Visible = True
            Catch
            End Try
            With paStatusLabel
                .Text = "MS Excel Ready"
                Application.DoEvents()
            End With
        End If

        'Tidy up
        xlApp = Nothing
        ' Clearing xlApp only drops this form's reference; Excel stays open with the exported
        ' sheet.
        Application.DoEvents()

        fIsAppRunning("Excel", True)
        With paStatusLabel
            .Text = "Database Data Export completed"
            Application.DoEvents()
        End With
        ' Reached after both the formatted export and the "No Data" message, so both leave the
        ' flag cleared.
        busyExporting = False

    End Sub

#End Region

End Class
