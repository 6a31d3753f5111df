Imports ADODB

''' <summary>
''' Child window that shows a table's rows, numbers each row in its header and warns once about
''' values it cannot show. On closing it drops the matching table from the scratch Access file.
''' </summary>
Public Class fData

    ''' <summary>
    ''' Set once the missing-data message has been shown, so each window shows it at most once.
    ''' </summary>
    Private Posted As Boolean

    Private Sub fData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' DB window

        Me.Top = fParent.DBView.Top
        Me.Left = fParent.DBView.Left + fParent.DBView.Width
        fParent.PrintToolStripMenuItem.Enabled = True
        Posted = False

    End Sub

    Private Sub fData_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move

        fParent.fParent_Resize(sender, e)

    End Sub

    'this catches errors when trying to fill the grid
    Private Sub dtaGrid_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dtaGrid.DataError

        ' DataError is raised for every cell that fails, so without this guard one message box
        ' would appear per bad cell.
        If Posted = True Then
            Exit Sub
        End If

        msgBox.Box("Sorry, I am unable to display all of the data" & vbCrLf & "Missing data is identified with a red 'X'", "Missing Data", msgBox.BtnOK, msgBox.IdExclamation)
        Posted = True

    End Sub

    Private Sub dtaGrid_RowPostPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles dtaGrid.RowPostPaint

        Dim x As Single = 150 ' initialize width of rectangle

        ' Places the number inside the row header, 15 pixels in from the row's left edge.
        x = e.RowBounds.Location.X + 15 ' set x as a little less than collumn

        Dim y As Single = 150 ' initialize y value

        y = e.RowBounds.Location.Y + 4 ' set y as a little less (controls elevation of row number)

        Const w As Single = 40 ' column width

        Const h As Single = 50 ' row height

        Dim myRulesRectangle As New RectangleF(x, y, w, h) 'initialize rectangle size

        Dim sf As New StringFormat() ' initialize new string
        sf.Alignment = StringAlignment.Far ' right justify

        Using myBrush As New SolidBrush(dtaGrid.RowHeadersDefaultCellStyle.ForeColor)

            ' RowIndex is zero-based, so row 0 is drawn as "1". Numbers are right-aligned in the
            ' 40-wide rectangle, so their last digit sits 55 pixels from the row's left edge.
            e.Graphics.DrawString((e.RowIndex + 1).ToString(), dtaGrid.DefaultCellStyle.Font, myBrush, myRulesRectangle, sf)

        End Using
        sf.Dispose()

        ' Header width of 60 covers the rectangle's right edge at 55.
        dtaGrid.RowHeadersWidth = 60 ' set with so we can see the entire number

    End Sub

    Private Sub fData_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' A value outside 1 to 3 sends the Shown handler to horizontal tiling.
        LastTile = -1

    End Sub

    Private Sub fData_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' We are closing a table.  If we opened it with Access (via a link error) we do not want the file
        ' back up internal security file to be deleted

        Dim sEntry As String = Me.Text ' the entry we are closing
        Dim cn As New ADODB.Connection
        Dim rs As New ADODB.Recordset

        ' Compared case-insensitively, so "dbo.Orders" becomes "Orders" to match the table name in
        ' the scratch file.
        If "DBO." = Strings.Left(UCase(sEntry), 4) Then
            sEntry = Strings.Right(sEntry, Len(sEntry) - 4)
        End If

        If System.IO.File.Exists("C:\Temp\MELSAVIA ODBC Data.accdb") Then  ' if the file exists then something went wrong and needs to be deleted

            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                                     "Data Source=C:\Temp\MELSAVIA ODBC Data.accdb;"
            Try
                cn.Open()
                Application.DoEvents()

                ' Field 2 of the tables schema is TABLE_NAME. The match ignores case.
                rs = cn.OpenSchema(ADODB.SchemaEnum.adSchemaTables)
                Do Until rs.EOF = True
                    If UCase(sEntry) = UCase(rs.Fields(2).Value) Then ' this one made it, with the prefix
                        ' When the keep option is checked, the table stays in the scratch file.
                        If Not fParent.KeepODBCdbToolStripMenuItem.Checked Then
                            ' Doubling "]" keeps a name containing that character inside one
                            ' bracketed identifier.
                            cn.Execute("DROP TABLE [" & Replace(sEntry, "]", "]]") & "] ") ' drop it
                            Application.DoEvents()
                        End If
                        rs.Close()
                        cn.Close()
                        Exit Sub
                    End If
                    rs.MoveNext()
                Loop
                rs.Close()
                cn.Close()
            Catch
                ' Errors are swallowed so closing never fails.
                If cn.State = ObjectStateEnum.adStateOpen Then
                    cn.Close()
                End If

            End Try
        End If

    End Sub

    'this will be invoked form the parent to restore the windows if needed after the window 
    'has been restored or sized larger
    Sub fData_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' Re-applies the last arrangement. -1 or any unknown value tiles horizontally.
        Select Case LastTile
            Case 1
                fParent.TileHorizontallyToolStripMenuItem_Click(sender, e)
            Case 2
                fParent.TileVerticallyToolStripMenuItem_Click(sender, e)
            Case 3
                fParent.CascadeToolStripMenuItem_Click(sender, e)
            Case Else
                fParent.TileHorizontallyToolStripMenuItem_Click(sender, e)
        End Select

    End Sub

    Private Sub fData_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        Dispose()
        Application.DoEvents()
        ' Lets the parent re-arrange the windows that remain.
        fParent.tileTimer.Enabled = True

    End Sub
End Class
