' Stand-in for MS Excel (a host program that can't be had here) for the program's late-bound
' exports: only the members they call. The cells keep their values; formatting is taken and
' dropped. SaveAs writes each sheet's name and its cells, row by row with tabs between, as plain
' text to the file named. CreateObject("Excel.Application") makes it through its ProgId.
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

<ProgId("Excel.Application")>
Public Class Application
    Public Property Visible As Boolean
    Public Property ScreenUpdating As Boolean = True
    Public Property ShowWindowsInTaskbar As Boolean = True
    Public ReadOnly Property Workbooks As New Workbooks
    Public ReadOnly Property ActiveWindow As New Window

    ''' <summary>
    ''' Here Quit only empties Workbooks, unlike Excel, where it closes the application itself.
    ''' </summary>
    Public Sub Quit()
        Workbooks.Clear()
    End Sub
End Class

Public Class Window
    Public Property FreezePanes As Boolean
    Public Property DisplayGridlines As Boolean = True
End Class

Public Class Workbooks
    Inherits List(Of Workbook)

    Public Shadows Function Add() As Workbook
        Dim book As New Workbook
        book.Worksheets.Add()
        MyBase.Add(book)
        Return book
    End Function

    Public Shadows Function Item(Index As Integer) As Workbook
        Return Me(Index - 1)
    End Function
End Class

Public Class Workbook
    Private sFileName As String = ""
    Public ReadOnly Property Worksheets As New Worksheets(Me)
    Public Property ActiveSheet As Worksheet

    Public Sub SaveAs(FileName As String, Optional FileFormat As Integer = 0, Optional CreateBackup As Boolean = False)
        Dim text As New StringBuilder
        For Each sheet As Worksheet In Worksheets
            text.AppendLine(sheet.Name)
            For r As Integer = 1 To sheet.LastRow
                Dim cells(sheet.LastColumn - 1) As String
                For c As Integer = 1 To sheet.LastColumn
                    cells(c - 1) = Convert.ToString(sheet.Cell(r, c))
                Next
                text.AppendLine(String.Join(vbTab, cells))
            Next
        Next
        File.WriteAllText(FileName, text.ToString())
        sFileName = FileName
    End Sub

    Public Sub Save()
        If sFileName.Length > 0 Then SaveAs(sFileName)
    End Sub
End Class

Public Class Worksheets
    Inherits List(Of Worksheet)
    Private ReadOnly book As Workbook
    Private iMade As Integer

    Friend Sub New(book As Workbook)
        Me.book = book
    End Sub

    ''' <summary>
    ''' A new sheet goes before the active one and becomes the active sheet.
    ''' </summary>
    Public Shadows Function Add() As Worksheet
        iMade += 1
        Dim sheet As New Worksheet(book, "Sheet" & iMade)
        Insert(If(book.ActiveSheet Is Nothing, Count, IndexOf(book.ActiveSheet)), sheet)
        book.ActiveSheet = sheet
        Return sheet
    End Function

    Public Shadows Function Item(Index As Integer) As Worksheet
        Return Me(Index - 1)
    End Function
End Class

Public Class Worksheet
    Private ReadOnly book As Workbook
    Private ReadOnly values As New Dictionary(Of Long, Object)
    Friend LastRow, LastColumn As Integer
    Public Property Name As String

    Friend Sub New(book As Workbook, name As String)
        Me.book = book
        Me.Name = name
    End Sub

    ''' <summary>
    ''' Each read gives a new Application in this stub, unlike Excel, where a sheet's Application is
    ''' the running instance.
    ''' </summary>
    Public ReadOnly Property Application As New Application

    Friend Property Cell(row As Integer, column As Integer) As Object
        Get
            Dim value As Object = Nothing
            values.TryGetValue(CLng(row) * 20000 + column, value)
            Return value
        End Get
        Set(value As Object)
            values(CLng(row) * 20000 + column) = value
            LastRow = Math.Max(LastRow, row)
            LastColumn = Math.Max(LastColumn, column)
        End Set
    End Property

    Public Sub Delete()
        book.Worksheets.Remove(Me)
        If book.ActiveSheet Is Me Then book.ActiveSheet = If(book.Worksheets.Count > 0, book.Worksheets(0), Nothing)
    End Sub

    ''' <summary>
    ''' Cell1 is an address ("A1" or "A1:B3") or a cell, Cell2 the far corner; setting it sets the value.
    ''' </summary>
    Public Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Object
        Get
            Dim first As Range = If(TypeOf Cell1 Is Range, DirectCast(Cell1, Range), Address(CStr(Cell1)))
            Dim last As Range = If(Cell2 Is Nothing, first, If(TypeOf Cell2 Is Range, DirectCast(Cell2, Range), Address(CStr(Cell2))))
            Return New Range(Me, first.Row1, first.Column1, last.Row2, last.Column2)
        End Get
        Set(value As Object)
            DirectCast(Range(Cell1, Cell2), Range).Value = value
        End Set
    End Property

    Public ReadOnly Property Cells(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As Range
        Get
            ' With no arguments this gives only the used block from A1, unlike Excel's Cells,
            ' which covers the whole sheet.
            If RowIndex Is Nothing Then Return New Range(Me, 1, 1, Math.Max(LastRow, 1), Math.Max(LastColumn, 1))
            Return New Range(Me, CInt(RowIndex), CInt(ColumnIndex), CInt(RowIndex), CInt(ColumnIndex))
        End Get
    End Property

    Private Function Address(text As String) As Range
        Dim corners() As String = text.ToUpper().Split(":"c)
        Dim a As Integer() = CellAt(corners(0))
        Dim b As Integer() = CellAt(corners(corners.Length - 1))
        Return New Range(Me, a(0), a(1), b(0), b(1))
    End Function

    Private Shared Function CellAt(text As String) As Integer()
        Dim column As Integer = 0
        Dim i As Integer = 0
        While Char.IsLetter(text(i))
            column = column * 26 + AscW(text(i)) - 64
            i += 1
        End While
        Return {CInt(text.Substring(i)), column}
    End Function
End Class

Public Class Range
    Private ReadOnly sheet As Worksheet
    Friend ReadOnly Row1, Column1, Row2, Column2 As Integer
    Public ReadOnly Property Font As New Font
    Public ReadOnly Property Interior As New Interior
    Public Property WrapText As Boolean

    Friend Sub New(sheet As Worksheet, row1 As Integer, column1 As Integer, row2 As Integer, column2 As Integer)
        Me.sheet = sheet
        Me.Row1 = Math.Min(row1, row2)
        Me.Column1 = Math.Min(column1, column2)
        Me.Row2 = Math.Max(row1, row2)
        Me.Column2 = Math.Max(column1, column2)
    End Sub

    Public Property Value As Object
        Get
            ' Reading a multi-cell range gives only its top-left value here, whereas Excel returns
            ' a two-dimensional array.
            Return sheet.Cell(Row1, Column1)
        End Get
        Set(value As Object)
            For r As Integer = Row1 To Row2
                For c As Integer = Column1 To Column2
                    sheet.Cell(r, c) = value
                Next
            Next
        End Set
    End Property

    Public ReadOnly Property Borders(Index As Object) As Border
        Get
            Return New Border
        End Get
    End Property

    ''' <summary>
    ''' Returns the range itself, not its whole columns as Excel does.
    ''' </summary>
    Public ReadOnly Property EntireColumn As Range
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Does nothing here, while Excel fits the widths or heights to the contents.
    ''' </summary>
    Public Sub AutoFit()
    End Sub

    Public Sub [Select]()
    End Sub
End Class

Public Class Font
    Public Property Bold As Boolean
    Public Property Color As Integer
    Public Property Size As Single = 11
End Class

Public Class Interior
    Public Property Color As Integer
End Class

Public Class Border
    Public Property LineStyle As Integer
    Public Property Color As Integer
End Class
