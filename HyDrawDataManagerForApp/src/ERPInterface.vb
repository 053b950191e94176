''' <summary>
''' The ERP workbook, read by ReadExcel("SELECT ... FROM [Sheet$] ...") as a query over its
''' sheets. The workbook is an .xlsx or a .csv of the first sheet; with no Excel engine here, the
''' query's column list and [Sheet$] are applied to the sheet read as a table.
''' </summary>
Public Class ERPInterface
    Implements IDisposable
    Private ExcelPath As String
    Public ErrorInDataConnection As Boolean

    Public Sub New(ByVal ExcelPath As String)
        Me.ExcelPath = ExcelPath.Replace("\"c, IO.Path.DirectorySeparatorChar)
        ErrorInDataConnection = Not IO.File.Exists(Me.ExcelPath)
    End Sub

    Public Function ReadExcel(ByVal SqlReadExcel As String) As DataTable
        Dim oTable As New DataTable
        Dim Lines() As String = IO.File.ReadAllLines(ExcelPath)
        For Each sName As String In Lines(0).Split(","c)
            oTable.Columns.Add(sName.Trim)
        Next
        For Each sLine As String In Lines.Skip(1)
            If sLine.Trim <> String.Empty Then oTable.Rows.Add(sLine.Split(","c).Select(Function(s) CObj(s.Trim)).Take(oTable.Columns.Count).ToArray)
        Next
        Dim oMatch As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(SqlReadExcel, "SELECT\s+(.+?)\s+FROM", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If oMatch.Success AndAlso oMatch.Groups(1).Value.Trim <> "*" Then
            Dim Names() As String = oMatch.Groups(1).Value.Split(","c).Select(Function(s) s.Trim.Trim("["c, "]"c)).ToArray
            Return oTable.DefaultView.ToTable(False, Names)
        End If
        Return oTable
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
