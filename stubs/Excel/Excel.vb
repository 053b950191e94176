' Stand-in for Excel's automation object (Microsoft.Office.Interop.Excel, ProgId "Excel.Application"),
' holding only the members the project calls. No Excel runs here: a workbook is an Office Open XML
' package (.xlsx, .xlsm) read and written through EPPlus. The 97-2003 binary format (xlExcel8) can
' be neither read nor written, so saving in it fails, as a save to a locked file does. The stand-in
' shows no window and asks nothing, whatever Visible and DisplayAlerts say.
Imports OfficeOpenXml

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlFileFormat
        xlOpenXMLWorkbook = 51
        xlOpenXMLWorkbookMacroEnabled = 52
        xlExcel8 = 56
    End Enum

    ''' <summary>The Excel instance: made by CreateObject("Excel.Application") or New.</summary>
    <Global.System.Runtime.InteropServices.ProgId("Excel.Application")>
    Public Class Application
        Public Property Visible As Boolean
        Public Property DisplayAlerts As Boolean = True
        Public ReadOnly Property Workbooks As New Workbooks

        ''' <summary>The workbook opened or added last that is still open; Nothing when none is.</summary>
        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return Workbooks.Last
            End Get
        End Property

        ''' <summary>Closes every workbook without saving it.</summary>
        Public Sub Quit()
            Workbooks.Close()
        End Sub
    End Class

    Public Class Workbooks
        Private ReadOnly oOpenBooks As New List(Of Workbook)

        Friend ReadOnly Property Last As Workbook
            Get
                Return oOpenBooks.LastOrDefault()
            End Get
        End Property

        ''' <summary>A new workbook holding one empty sheet, Sheet1.</summary>
        Public Function Add() As Workbook
            Dim oBook As New Workbook(Me, New ExcelPackage())
            oBook.Sheets.Add()
            oOpenBooks.Add(oBook)
            Return oBook
        End Function

        Public Function Open(ByVal Filename As String) As Workbook
            Dim oFile As New IO.FileInfo(Filename)
            If Not oFile.Exists Then Throw New IO.FileNotFoundException("'" & Filename & "' could not be found.", Filename)
            Dim oBook As New Workbook(Me, New ExcelPackage(oFile))
            oOpenBooks.Add(oBook)
            Return oBook
        End Function

        ''' <summary>Closes every open workbook without saving it.</summary>
        Public Sub Close()
            For Each oBook As Workbook In oOpenBooks.ToList()
                oBook.Close()
            Next
        End Sub

        Friend Sub Remove(ByVal oBook As Workbook)
            oOpenBooks.Remove(oBook)
        End Sub
    End Class

    Public Class Workbook
        Private ReadOnly oBooks As Workbooks
        Friend ReadOnly Package As ExcelPackage

        Friend Sub New(ByVal oBooks As Workbooks, ByVal oPackage As ExcelPackage)
            Me.oBooks = oBooks
            Package = oPackage
            Sheets = New Sheets(Me)
        End Sub

        Public ReadOnly Property Sheets As Sheets

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property

        ''' <summary>The password needed to open the workbook; workbooks are opened without one.</summary>
        Public Property Password As String = String.Empty

        ''' <summary>Closes the workbook without saving it.</summary>
        Public Sub Close()
            Package.Dispose()
            oBooks.Remove(Me)
        End Sub

        Friend Sub SaveAs(ByVal Filename As String, ByVal FileFormat As Object)
            Select Case CType(If(FileFormat, XlFileFormat.xlOpenXMLWorkbook), XlFileFormat)
                Case XlFileFormat.xlOpenXMLWorkbook
                Case XlFileFormat.xlOpenXMLWorkbookMacroEnabled
                    ' A macro-enabled workbook is one with a VBA project part, here an empty one.
                    If Package.Workbook.VbaProject Is Nothing Then Package.Workbook.CreateVBAProject()
                Case Else
                    Throw New NotSupportedException("Only the Excel Workbook (.xlsx) and Excel Macro-Enabled Workbook (.xlsm) formats can be written here.")
            End Select
            Package.SaveAs(New IO.FileInfo(Filename))
        End Sub
    End Class

    ''' <summary>The sheets of a workbook, indexed from 1 or by name.</summary>
    Public Class Sheets
        Private ReadOnly oBook As Workbook

        Friend Sub New(ByVal oBook As Workbook)
            Me.oBook = oBook
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return oBook.Package.Workbook.Worksheets.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                Dim oSheet As ExcelWorksheet
                If TypeOf Index Is String Then
                    oSheet = oBook.Package.Workbook.Worksheets(CStr(Index))
                ElseIf CInt(Index) >= 1 AndAlso CInt(Index) <= Count Then
                    oSheet = oBook.Package.Workbook.Worksheets(CInt(Index))
                Else
                    oSheet = Nothing
                End If
                If oSheet Is Nothing Then Throw New ArgumentException("Subscript out of range: no sheet " & CStr(Index) & ".")
                Return New Worksheet(oBook, oSheet)
            End Get
        End Property

        ''' <summary>Adds an empty sheet named SheetN, N the first number no sheet's name takes.</summary>
        Public Function Add() As Worksheet
            Dim iNumber As Integer = 1
            While oBook.Package.Workbook.Worksheets("Sheet" & iNumber) IsNot Nothing
                iNumber += 1
            End While
            Return New Worksheet(oBook, oBook.Package.Workbook.Worksheets.Add("Sheet" & iNumber))
        End Function
    End Class

    Public Class Worksheet
        Private ReadOnly oBook As Workbook
        Private ReadOnly oSheet As ExcelWorksheet

        Friend Sub New(ByVal oBook As Workbook, ByVal oSheet As ExcelWorksheet)
            Me.oBook = oBook
            Me.oSheet = oSheet
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return oSheet.Name
            End Get
        End Property

        ''' <summary>Every cell of the sheet, indexed as (row, column) from 1.</summary>
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(oSheet, 1, 1, ExcelPackage.MaxRows, ExcelPackage.MaxColumns)
            End Get
        End Property

        ''' <summary>The cells of an A1-style address such as "A1:Z1000" or "A:Z".</summary>
        Public ReadOnly Property Range(ByVal Cell1 As String) As Range
            Get
                Dim oAddress As New ExcelAddress(Cell1)
                Return New Range(oSheet, oAddress.Start.Row, oAddress.Start.Column, oAddress.End.Row, oAddress.End.Column)
            End Get
        End Property

        ''' <summary>The rectangle from the first to the last cell that holds a value or format; A1 on an empty sheet.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Dim oDimension As ExcelAddressBase = oSheet.Dimension
                If oDimension Is Nothing Then Return New Range(oSheet, 1, 1, 1, 1)
                Return New Range(oSheet, oDimension.Start.Row, oDimension.Start.Column, oDimension.End.Row, oDimension.End.Column)
            End Get
        End Property

        ''' <summary>Saves the sheet's workbook under Filename, in the given XlFileFormat (xlsx when none).</summary>
        Public Sub SaveAs(ByVal Filename As String, Optional ByVal FileFormat As Object = Nothing)
            oBook.SaveAs(Filename, FileFormat)
        End Sub
    End Class

    ''' <summary>
    ''' A rectangle of cells. Taken from Rows (or EntireRow) it is indexed and counted by rows, from
    ''' Columns by columns, otherwise by cells.
    ''' </summary>
    Public Class Range
        Friend Enum Items
            Cells
            Rows
            Columns
        End Enum

        Private ReadOnly oSheet As ExcelWorksheet
        Private ReadOnly iRow, iColumn, iLastRow, iLastColumn As Integer
        Private ReadOnly eItems As Items

        Friend Sub New(ByVal oSheet As ExcelWorksheet, ByVal iRow As Integer, ByVal iColumn As Integer, ByVal iLastRow As Integer, ByVal iLastColumn As Integer, Optional ByVal eItems As Items = Items.Cells)
            Me.oSheet = oSheet
            Me.iRow = iRow
            Me.iColumn = iColumn
            Me.iLastRow = iLastRow
            Me.iLastColumn = iLastColumn
            Me.eItems = eItems
        End Sub

        Private ReadOnly Property Cells1 As ExcelRange
            Get
                Return oSheet.Cells(iRow, iColumn, iLastRow, iLastColumn)
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return iColumn
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(oSheet, iRow, iColumn, iLastRow, iLastColumn)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(oSheet, iRow, iColumn, iLastRow, iLastColumn, Items.Rows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(oSheet, iRow, iColumn, iLastRow, iLastColumn, Items.Columns)
            End Get
        End Property

        ''' <summary>The whole sheet rows this range lies in, indexed by rows.</summary>
        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(oSheet, iRow, 1, iLastRow, ExcelPackage.MaxColumns, Items.Rows)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Select Case eItems
                    Case Items.Rows : Return iLastRow - iRow + 1
                    Case Items.Columns : Return iLastColumn - iColumn + 1
                    Case Else : Return (iLastRow - iRow + 1) * (iLastColumn - iColumn + 1)
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Item(row, column): the cell at that place in the range, counted from 1. Item(n): the n-th
        ''' row, column or cell (left to right, then down). Setting it sets that cell's value.
        ''' </summary>
        Default Public Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Object
            Get
                Return ItemRange(CInt(RowIndex), ColumnIndex)
            End Get
            Set(ByVal value As Object)
                ItemRange(CInt(RowIndex), ColumnIndex).Value = value
            End Set
        End Property

        Private Function ItemRange(ByVal iIndex As Integer, ByVal ColumnIndex As Object) As Range
            Dim iWidth As Integer = iLastColumn - iColumn + 1
            If ColumnIndex IsNot Nothing Then Return Cell(iRow + iIndex - 1, iColumn + CInt(ColumnIndex) - 1)
            Select Case eItems
                Case Items.Rows : Return New Range(oSheet, iRow + iIndex - 1, iColumn, iRow + iIndex - 1, iLastColumn)
                Case Items.Columns : Return New Range(oSheet, iRow, iColumn + iIndex - 1, iLastRow, iColumn + iIndex - 1)
                Case Else : Return Cell(iRow + (iIndex - 1) \ iWidth, iColumn + (iIndex - 1) Mod iWidth)
            End Select
        End Function

        Private Function Cell(ByVal iCellRow As Integer, ByVal iCellColumn As Integer) As Range
            Return New Range(oSheet, iCellRow, iCellColumn, iCellRow, iCellColumn)
        End Function

        ''' <summary>
        ''' One cell's value; for several cells a (row, column) array indexed from 1, Nothing for an
        ''' empty cell. Setting it gives every cell of the range that value.
        ''' </summary>
        Public Property Value As Object
            Get
                If iRow = iLastRow AndAlso iColumn = iLastColumn Then Return oSheet.Cells(iRow, iColumn).Value
                Dim oValues As Array = Array.CreateInstance(GetType(Object), New Integer() {iLastRow - iRow + 1, iLastColumn - iColumn + 1}, New Integer() {1, 1})
                For iCellRow As Integer = iRow To iLastRow
                    For iCellColumn As Integer = iColumn To iLastColumn
                        oValues.SetValue(oSheet.Cells(iCellRow, iCellColumn).Value, iCellRow - iRow + 1, iCellColumn - iColumn + 1)
                    Next
                Next
                Return oValues
            End Get
            Set(ByVal value As Object)
                Cells1.Value = value
            End Set
        End Property

        ''' <summary>The number format code, e.g. "@" for text.</summary>
        Public Property NumberFormat As Object
            Get
                Return Cells1.Style.Numberformat.Format
            End Get
            Set(ByVal value As Object)
                Cells1.Style.Numberformat.Format = CStr(value)
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Cells1.Style.Font)
            End Get
        End Property

        ''' <summary>Clears the values and formats of the cells.</summary>
        Public Sub Clear()
            Cells1.Clear()
        End Sub

        ''' <summary>Fits the width of each column of the range to the widest text in the range.</summary>
        Public Sub AutoFit()
            Cells1.AutoFitColumns()
        End Sub
    End Class

    Public Class Font
        Private ReadOnly oFont As Style.ExcelFont

        Friend Sub New(ByVal oFont As Style.ExcelFont)
            Me.oFont = oFont
        End Sub

        ''' <summary>"Regular", "Bold", "Italic" or "Bold Italic".</summary>
        Public Property FontStyle As Object
            Get
                Return If(oFont.Bold, If(oFont.Italic, "Bold Italic", "Bold"), If(oFont.Italic, "Italic", "Regular"))
            End Get
            Set(ByVal value As Object)
                oFont.Bold = CStr(value).Contains("Bold")
                oFont.Italic = CStr(value).Contains("Italic")
            End Set
        End Property

        ''' <summary>The size in points.</summary>
        Public Property Size As Object
            Get
                Return oFont.Size
            End Get
            Set(ByVal value As Object)
                oFont.Size = CSng(value)
            End Set
        End Property
    End Class

End Namespace
