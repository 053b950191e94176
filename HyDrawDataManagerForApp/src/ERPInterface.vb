' Reads one worksheet of an .xlsx workbook with EPPlus and returns it as a DataTable shaped by a
' small SQL-like query. The constructor only records the path and sets ErrorInDataConnection when
' the file is missing. Each ReadExcel call opens the package anew and loads the whole sheet as
' text. It then drops rows whose key is not listed, and finally picks and renames the requested
' columns.
Imports System.Text.RegularExpressions
Imports OfficeOpenXml
''' <summary>
''' The ERP workbook (.xlsx), read by ReadExcel as Excel's data providers read a sheet:
''' "SELECT [Column] AS Name, ... FROM [Sheet$] WHERE [Column] IN ('A','B')" (or = 'A'), the first
''' row of the sheet naming its columns (a dot in a name read as '#').
''' </summary>
Public Class ERPInterface
    Implements IDisposable
    Private ExcelPath As String
    Public ErrorInDataConnection As Boolean

    Public Sub New(ByVal ExcelPath As String)
        ' Backslashes become the platform separator, so Windows-style paths also resolve
        ' elsewhere.
        Me.ExcelPath = ExcelPath.Replace("\"c, IO.Path.DirectorySeparatorChar)
        ErrorInDataConnection = Not IO.File.Exists(Me.ExcelPath)
    End Sub

    Public Function ReadExcel(ByVal SqlReadExcel As String) As DataTable
        ' A trailing $ on the sheet name is dropped. Both WHERE forms fill the same "values"
        ' group, and Singleline lets the query span lines.
        Dim oQuery As Match = Regex.Match(SqlReadExcel, "^\s*SELECT\s+(?<columns>.+?)\s+FROM\s+\[(?<sheet>[^\]]*?)\$?\](\s+WHERE\s+\[(?<key>[^\]]+)\]\s*(=\s*(?<values>'.*')|IN\s*\((?<values>.*)\)))?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Not oQuery.Success Then Throw New ArgumentException("Not a query of a sheet: " & SqlReadExcel)
        Dim oSheetTable As New DataTable
        Using oPackage As New ExcelPackage(New IO.FileInfo(ExcelPath))
            ' An unknown sheet name falls back to the first worksheet.
            Dim oSheet As ExcelWorksheet = If(oPackage.Workbook.Worksheets(oQuery.Groups("sheet").Value), oPackage.Workbook.Worksheets.First)
            ' An empty sheet yields a table with no columns or rows.
            If oSheet.Dimension Is Nothing Then Return oSheetTable
            For iColumn As Integer = 1 To oSheet.Dimension.End.Column
                ' Header names must be distinct after trimming and the dot-to-# change, or
                ' Columns.Add throws.
                oSheetTable.Columns.Add(If(oSheet.Cells(1, iColumn).Text, "").Trim.Replace(".", "#"), GetType(String))
            Next
            For iRow As Integer = 2 To oSheet.Dimension.End.Row
                oSheetTable.Rows.Add(Enumerable.Range(1, oSheetTable.Columns.Count).Select(Function(c) CObj(oSheet.Cells(iRow, c).Text)).ToArray)
            Next
        End Using
        If oQuery.Groups("key").Success Then
            ' Quoted values are pulled out and '' is unescaped, e.g. IN ('A','O''Brien') gives A
            ' and O'Brien.
            Dim Keys As List(Of String) = Regex.Matches(oQuery.Groups("values").Value, "'((?:[^']|'')*)'").Cast(Of Match).Select(Function(m) m.Groups(1).Value.Replace("''", "'")).ToList
            ' Select() takes a snapshot so rows can be removed during the loop. Matching is exact
            ' on the cell text, and the key must name an existing column.
            For Each oRow As DataRow In oSheetTable.Select().Where(Function(r) Not Keys.Contains(r(oQuery.Groups("key").Value).ToString))
                oSheetTable.Rows.Remove(oRow)
            Next
        End If
        If oQuery.Groups("columns").Value.Trim = "*" Then Return oSheetTable
        Dim oTable As New DataTable
        Dim Sources As New List(Of String)
        ' "[Part No] AS PartNo" reads the column "Part No" and names it PartNo; without AS the
        ' source name is kept.
        For Each oColumn As Match In Regex.Matches(oQuery.Groups("columns").Value, "\[(?<source>[^\]]+)\](\s+AS\s+(?<name>[^,\s]+))?", RegexOptions.IgnoreCase)
            Sources.Add(oColumn.Groups("source").Value)
            oTable.Columns.Add(If(oColumn.Groups("name").Success, oColumn.Groups("name").Value, oColumn.Groups("source").Value), GetType(String))
        Next
        For Each oRow As DataRow In oSheetTable.Rows
            oTable.Rows.Add(Sources.Select(Function(s) oRow(s)).ToArray)
        Next
        Return oTable
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
