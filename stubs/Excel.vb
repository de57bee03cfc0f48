' Stand-in for Microsoft Excel, a host program that cannot run here (there is no COM). Only what
' Form1's patternAdd and patternUpdate call, working on real .xlsx files through ClosedXML.
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlDirection
        xlDown = -4121
        xlToRight = -4161
    End Enum

    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks()

        ' There is no Excel process here to end: each workbook is closed by its own Close.
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        ' A new book has one empty sheet, as Excel gives it.
        Public Function Add() As Workbook
            Dim book As New XLWorkbook()
            book.AddWorksheet("Sheet1")
            Return New Workbook(book)
        End Function

        Public Function Open(fileName As String) As Workbook
            Return New Workbook(New XLWorkbook(fileName))
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly book As XLWorkbook

        Friend Sub New(book As XLWorkbook)
            Me.book = book
        End Sub

        Public ReadOnly Property Worksheets(index As Integer) As Worksheet
            Get
                Return New Worksheet(book.Worksheet(index))
            End Get
        End Property

        Public Sub SaveAs(fileName As String)
            book.SaveAs(fileName)
        End Sub

        Public Sub Save()
            book.Save()
        End Sub

        Public Sub Close()
            book.Dispose()
        End Sub
    End Class

    Public Class Worksheet
        Private ReadOnly sheet As IXLWorksheet

        Friend Sub New(sheet As IXLWorksheet)
            Me.sheet = sheet
        End Sub

        Public Property Name As String
            Get
                Return sheet.Name
            End Get
            Set(value As String)
                sheet.Name = value
            End Set
        End Property

        ' Read, a cell is a Range; assigned, its value is set (Nothing leaves it empty).
        Public Property Cells(row As Integer, column As Integer) As Object
            Get
                Return New Range(sheet.Cell(row, column).AsRange())
            End Get
            Set(value As Object)
                sheet.Cell(row, column).Value = XLCellValue.FromObject(value)
            End Set
        End Property

        ' Range("A1") or Range(cell, cell).
        Public ReadOnly Property Range(cell1 As Object, Optional cell2 As Object = Nothing) As Range
            Get
                Return New Range(sheet.Range(FirstCell(cell1), FirstCell(If(cell2, cell1))))
            End Get
        End Property

        Private Function FirstCell(cell As Object) As IXLCell
            If TypeOf cell Is Range Then Return CType(cell, Range).Cells.FirstCell()
            Return sheet.Cell(CStr(cell))
        End Function
    End Class

    Public Class Range
        Friend ReadOnly Cells As IXLRange

        Friend Sub New(cells As IXLRange)
            Me.Cells = cells
        End Sub

        Public ReadOnly Property Row As Integer
            Get
                Return Cells.RangeAddress.FirstAddress.RowNumber
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return Cells.RangeAddress.FirstAddress.ColumnNumber
            End Get
        End Property

        Public WriteOnly Property NumberFormat As String
            Set(value As String)
                Cells.Style.NumberFormat.Format = value
            End Set
        End Property

        Public Sub Clear()
            Cells.Clear(XLClearOptions.All)
        End Sub

        ' As Excel's Ctrl+arrow: inside a filled block, its last cell; else the next filled cell,
        ' or the sheet's edge.
        Public Function [End](direction As XlDirection) As Range
            Dim sheet As IXLWorksheet = Cells.Worksheet
            Dim down As Boolean = direction = XlDirection.xlDown
            Dim last As Integer = If(down, sheet.LastRowUsed()?.RowNumber(), sheet.LastColumnUsed()?.ColumnNumber()).GetValueOrDefault()
            Dim pos As Integer = If(down, Row, Column)
            Dim filled = Function(p As Integer) p <= last AndAlso Not If(down, sheet.Cell(p, Column), sheet.Cell(Row, p)).IsEmpty()
            If filled(pos) AndAlso filled(pos + 1) Then
                Do While filled(pos + 1)
                    pos += 1
                Loop
            Else
                Do
                    pos += 1
                Loop Until filled(pos) OrElse pos >= last
                If Not filled(pos) Then pos = If(down, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber)
            End If
            Return New Range(If(down, sheet.Cell(pos, Column), sheet.Cell(Row, pos)).AsRange())
        End Function
    End Class

End Namespace
