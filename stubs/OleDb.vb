' Stand-in for OLE DB with the Microsoft ACE provider, which Mono does not have (its
' System.Data.OleDb throws NotImplementedException). Form1 reaches it through its unchanged
' "OleDb." names. It reads the sheet of the .xlsx file named in the connection string's Data
' Source with ClosedXML; with HDR=YES the first row gives the column names, and every cell is
' the text that Excel shows.
Imports System.Data
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports ClosedXML.Excel

Namespace OleDb

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As Guid = New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public Class OleDbConnection
        Implements IDisposable

        Public Property ConnectionString As String

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Sub Open()
            Using OpenWorkbook()
            End Using
        End Sub

        Friend Function OpenWorkbook() As XLWorkbook
            Dim builder As New DbConnectionStringBuilder()
            builder.ConnectionString = ConnectionString
            Return New XLWorkbook(CStr(builder("Data Source")).Trim())
        End Function

        ' Only the sheet list is served: one TABLE_NAME row "<sheet>$" per worksheet.
        Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
            Dim tbl As New DataTable()
            tbl.Columns.Add("TABLE_NAME")
            Using book = OpenWorkbook()
                For Each sheet In book.Worksheets
                    tbl.Rows.Add(sheet.Name & "$")
                Next
            End Using
            Return tbl
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public Property Connection As OleDbConnection
        Public Property CommandText As String

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand

        ' Serves "SELECT * FROM [name$]" only.
        Public Function Fill(tbl As DataTable) As Integer
            Dim sheetName As String = Regex.Match(SelectCommand.CommandText, "\[(.*)\$\]").Groups(1).Value
            Using book = SelectCommand.Connection.OpenWorkbook()
                Dim sheet As IXLWorksheet = Nothing
                If Not book.TryGetWorksheet(sheetName, sheet) Then
                    Throw New InvalidOperationException("'" & sheetName & "$' is not a valid name.")
                End If
                Dim lastRow As Integer = If(sheet.LastRowUsed()?.RowNumber(), 0)
                Dim lastCol As Integer = If(sheet.LastColumnUsed()?.ColumnNumber(), 0)
                For c As Integer = 1 To lastCol
                    Dim name As String = sheet.Cell(1, c).GetFormattedString()
                    tbl.Columns.Add(If(name = "", "F" & c, name))
                Next
                For r As Integer = 2 To lastRow
                    Dim row As DataRow = tbl.NewRow()
                    For c As Integer = 1 To lastCol
                        row(c - 1) = sheet.Cell(r, c).GetFormattedString()
                    Next
                    tbl.Rows.Add(row)
                Next
                Return tbl.Rows.Count
            End Using
        End Function
    End Class

End Namespace
