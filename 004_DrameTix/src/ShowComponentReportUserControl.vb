Imports HyDrawCAD.CommonFunction
''' <summary>
''' Holds the grid, title and "no items" label in step: callers set IssuesFound, then IsSubSection,
''' add rows through PopulateGrid, and finally call SetPreferredHeight so the control's height
''' matches what is shown.
''' </summary>
Public Class ShowComponentReportUserControl
    ''' <summary>
    ''' Decides whether the grid or the "no items" label is visible, and which height branch
    ''' SetPreferredHeight takes.
    ''' </summary>
    Private _IssuesFound As Boolean = False

    ''' <summary>
    ''' Only stored and returned through NoOfPort; no code in this class reads it.
    ''' </summary>
    Private _NoOfPort As Integer

    ''' <summary>
    ''' Affects the title colour only when IssuesFound is already True at the moment it is set.
    ''' </summary>
    Private _IsSubSection As Boolean = False

    Public Property ControlHeaderText() As String
        Set(ByVal Value As String)
            lblTitle.Text = Value
        End Set

        Get
            Return lblTitle.Text
        End Get
    End Property
    Public Property NoOfPort() As Integer
        Set(ByVal Value As Integer)
            _NoOfPort = Value
        End Set
        Get
            Return _NoOfPort
        End Get
    End Property

    ''' <summary>
    ''' Appends one row in call order with a space before every value. Rows are never regrouped
    ''' here, so callers must add them in an order where repeats sit next to each other for the
    ''' blanking and border merging to work. A Nothing argument becomes " ", which
    ''' IsTheSameCellValue treats as blank and never merges.
    ''' </summary>
    Public Sub PopulateGrid(ByVal Coll1Value As String, ByVal Coll2Value As String, ByVal Coll3Value As String, ByVal Coll4Value As String, ByVal Coll5Value As String, ByVal Coll6Value As String, ByVal Coll7Value As String, ByVal Coll8Value As String, ByVal Coll9Value As String)

        ' Adding to Grid.
        Dim i As Integer = ShowReportDatagrid.Rows.Add()
        ShowReportDatagrid.Rows(i).Cells(0).Value = " " + Coll1Value
        ShowReportDatagrid.Rows(i).Cells(1).Value = " " + Coll2Value
        ShowReportDatagrid.Rows(i).Cells(2).Value = " " + Coll3Value
        ShowReportDatagrid.Rows(i).Cells(3).Value = " " + Coll4Value
        ShowReportDatagrid.Rows(i).Cells(4).Value = " " + Coll5Value
        ShowReportDatagrid.Rows(i).Cells(5).Value = " " + Coll6Value
        ShowReportDatagrid.Rows(i).Cells(6).Value = " " + Coll7Value
        ShowReportDatagrid.Rows(i).Cells(7).Value = " " + Coll8Value
        ShowReportDatagrid.Rows(i).Cells(8).Value = " " + Coll9Value


    End Sub
    ''' <summary>
    ''' No type is declared, so the row count comes back as Object. Because users cannot add rows,
    ''' this equals the number of PopulateGrid calls.
    ''' </summary>
    Public ReadOnly Property GridCount()
        Get
            Return ShowReportDatagrid.RowCount
        End Get


    End Property
    ''' <summary>
    ''' Depends on IssuesFound, the rows and ColumnHeaderVisible, so call it last. Example: grid Top
    ''' 23 and PreferredSize.Height 100 with headers shown gives 23 + 100 - 16 + 0 = 107; with
    ''' headers hidden it gives 108.
    ''' </summary>
    Public Sub SetPreferredHeight()
        If IssuesFound Then
            If ShowReportDatagrid.RowCount < 1 Then
                Me.Height = 25  'Issue found but not populated.
            Else
                Me.Height = ShowReportDatagrid.Top + ShowReportDatagrid.PreferredSize.Height - (16) + IIf(ColumnHeaderVisible = True, 0, 1)
            End If

        Else
            Me.Height = 43 'No issue found.
        End If
    End Sub
    Public Property ColumnHeaderVisible() As Boolean
        Set(ByVal Value As Boolean)
            ShowReportDatagrid.ColumnHeadersVisible = Value
        End Set


        Get
            Return ShowReportDatagrid.ColumnHeadersVisible
        End Get
    End Property

    ''' <summary>
    ''' Every set turns the title back to navy, so set IsSubSection after this or its black title is
    ''' lost.
    ''' </summary>
    Public Property IssuesFound() As Boolean
        Set(ByVal Value As Boolean)
            _IssuesFound = Value
            ShowReportDatagrid.Visible = _IssuesFound
            lblnoissuesfound.Visible = Not _IssuesFound
            lblTitle.ForeColor = Color.Navy
        End Set
        Get
            Return _IssuesFound
        End Get

    End Property

    ''' <summary>
    ''' While IssuesFound is False the value is stored but the title colour does not change.
    ''' </summary>
    Public Property IsSubSection() As Boolean
        Set(ByVal Value As Boolean)
            _IsSubSection = Value
            If _IssuesFound = True Then

                If _IsSubSection = True Then
                    lblTitle.ForeColor = Color.Black
                Else
                    lblTitle.ForeColor = Color.Navy
                End If
            End If
        End Set
        Get
            Return _IsSubSection
        End Get

    End Property

    ''' <summary>
    ''' Supplies the order for column 0 only; other columns use the grid's default comparison. All
    ''' columns are NotSortable, so this runs only when code calls the grid's Sort. Each pair is
    ''' tested both ways, and a pair where neither wins sorts as equal.
    ''' </summary>
    Private Sub ShowReportDatagrid_SortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles ShowReportDatagrid.SortCompare
        If e.Column.Index = 0 Then
            If IsGreaterInPosition(e.CellValue1.ToString, e.CellValue2.ToString) Then
                e.SortResult = 1
            ElseIf IsGreaterInPosition(e.CellValue2.ToString, e.CellValue1.ToString) Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Returns True when the first argument sorts after the second. FirstStrOfSecStr and
    ''' SecondStrOfSecStr hold the parts of StringToComapre. Example: "Pump10" against "Pump9"
    ''' splits into "PUMP"/10 and "PUMP"/9; the text parts match and 10 &gt; 9, so the result is
    ''' True and Pump9 sorts before Pump10.
    ''' </summary>
    Public Function IsGreaterInPosition(ByVal StringToComapre As String, ByVal StringComapreWith As String) As Boolean
        Dim SecondString, FirstString As String
        Dim FirstStrOfSecStr, SecondStrOfSecStr As String
        SecondString = String.Empty
        FirstString = String.Empty
        FirstStrOfSecStr = String.Empty
        SecondStrOfSecStr = String.Empty
        IsGreaterInPosition = False

        SplitToTextAndNumberPart(StringToComapre, FirstStrOfSecStr, SecondStrOfSecStr)
        SplitToTextAndNumberPart(StringComapreWith, FirstString, SecondString)

        ' Both names begin with a number: compare the numbers first, then the rest of the text,
        ' ignoring case.
        If IsNumeric(FirstStrOfSecStr) And IsNumeric(FirstString) Then
            If CDbl(FirstStrOfSecStr) > CDbl(FirstString) Then
                IsGreaterInPosition = True
            ElseIf CDbl(FirstStrOfSecStr) < CDbl(FirstString) Then
                IsGreaterInPosition = False
            ElseIf CDbl(FirstStrOfSecStr) = CDbl(FirstString) Then
                If UCase(SecondStrOfSecStr) > UCase(SecondString) Then
                    IsGreaterInPosition = True
                Else
                    IsGreaterInPosition = False
                End If

            End If


        ElseIf IsNumeric(FirstStrOfSecStr) = False And IsNumeric(FirstString) = False Then
            If UCase(FirstStrOfSecStr) > UCase(FirstString) Then
                IsGreaterInPosition = True
            ElseIf UCase(FirstStrOfSecStr) < UCase(FirstString) Then
                IsGreaterInPosition = False
            ElseIf UCase(FirstStrOfSecStr) = UCase(FirstString) Then
                If IsNumeric(SecondStrOfSecStr) And IsNumeric(SecondString) Then
                    If Math.Abs(CDbl(SecondStrOfSecStr)) > Math.Abs(CDbl(SecondString)) Then
                        IsGreaterInPosition = True
                    Else
                        IsGreaterInPosition = False
                    End If
                Else
                    If UCase(SecondStrOfSecStr) > UCase(SecondString) Then
                        IsGreaterInPosition = True
                    Else
                        IsGreaterInPosition = False
                    End If
                End If
            End If

        Else
            If UCase(StringToComapre) > UCase(StringComapreWith) Then
                IsGreaterInPosition = True
            Else
                IsGreaterInPosition = False
            End If

        End If


    End Function
    ''' <summary>
    ''' Only input that contains "/" or passes IsNumeric reaches EvaluateToDouble; anything else
    ''' returns 0. A Nothing input throws at Contains.
    ''' </summary>
    Public Function TempCDouble(ByVal input As String) As Double
        If input.Contains("/") Or IsNumeric(input) = True Then
            Return PublicFunctions.EvaluateToDouble(input)
        End If
        Return 0

    End Function
    ''' <summary>
    ''' Trims the input. A fully numeric string goes entirely into FirstPart; an empty or digit-free
    ''' string goes entirely into FirstPart with SecondPart empty.
    ''' </summary>
    Public Sub SplitToTextAndNumberPart(ByVal TextToSplit As String, ByRef FirstPart As String, ByRef SecondPart As String)
        Dim i As Integer
        FirstPart = ""
        SecondPart = ""
        TextToSplit = Trim(TextToSplit)
        Dim strLength As Integer
        strLength = Len(TextToSplit)
        If IsNumeric(TextToSplit) Then
            FirstPart = TextToSplit

        Else

            If IsNumeric(Microsoft.VisualBasic.Left(TextToSplit, 1)) Then
                ' The loop runs to the end without stopping, so the longest numeric prefix wins.
                ' Example: "12AB" gives "12" and "AB".
                For i = 1 To strLength
                    If IsNumeric(Microsoft.VisualBasic.Left(TextToSplit, i)) Then
                        FirstPart = Microsoft.VisualBasic.Left(TextToSplit, i)
                        SecondPart = Microsoft.VisualBasic.Right(TextToSplit, strLength - i)
                    End If
                Next

            ElseIf IsNumeric(Microsoft.VisualBasic.Right(TextToSplit, 1)) Then
                ' Same idea from the right. Example: "PV12" tests "2", "12" and then "V12",
                ' leaving FirstPart "PV" and SecondPart "12".
                For i = 1 To strLength
                    If IsNumeric(Microsoft.VisualBasic.Right(TextToSplit, i)) Then
                        SecondPart = Microsoft.VisualBasic.Right(TextToSplit, i)
                        FirstPart = Microsoft.VisualBasic.Left(TextToSplit, strLength - i)

                    End If
                Next
            Else
                FirstPart = TextToSplit
            End If
        End If
    End Sub

    ''' <summary>
    ''' Column 4 keeps the default borders. Every other cell, header included, loses its bottom
    ''' border, and each cell's top border is what separates it from the row above.
    ''' </summary>
    Private Sub ShowReportDatagrid_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles ShowReportDatagrid.CellPainting
        If e.ColumnIndex = 4 Then
            Return
        End If
        e.AdvancedBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
        ' Header cells (row -1) and the first row have no row above to compare with.
        If e.RowIndex < 1 OrElse e.ColumnIndex < 0 Then
            Return
        End If
        If IsTheSameCellValue(e.ColumnIndex, e.RowIndex) Then
            ' Dropping the top border makes equal vertical neighbours look like one merged cell.
            e.AdvancedBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None

        Else
            e.AdvancedBorderStyle.Top = ShowReportDatagrid.AdvancedCellBorderStyle.Top

        End If


    End Sub

    ''' <summary>
    ''' Blanks only the displayed text; the cell values are unchanged, so three equal rows in a row
    ''' blank both the second and the third. Row 0 and columns 3, 4 and 8 always show their text.
    ''' </summary>
    Private Sub ShowReportDatagrid_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles ShowReportDatagrid.CellFormatting

        If e.RowIndex < 1 Or e.ColumnIndex < 0 Or e.ColumnIndex = 3 Or e.ColumnIndex = 4 Or e.ColumnIndex = 8 Then
            Exit Sub
        End If
        If IsTheSameCellValue(e.ColumnIndex, e.RowIndex) = True Then
            e.Value = ""
            e.FormattingApplied = True
        End If
    End Sub
    ''' <summary>
    ''' Compares a cell with the one directly above it, so row must be at least 1. The comparison is
    ''' exact and case-sensitive, and a blank value never counts as a repeat.
    ''' </summary>
    Private Function IsTheSameCellValue(ByVal column As Integer, ByVal row As Integer) As Boolean
        Dim cell1 As DataGridViewCell = ShowReportDatagrid(column, row)
        Dim cell2 As DataGridViewCell = ShowReportDatagrid(column, row - 1)
        If cell1.Value Is Nothing OrElse cell2.Value Is Nothing Then
            Return False
        End If
        If cell1.Value.ToString.Trim = "" Then
            Return False
        End If

        If cell1.Value.ToString() = cell2.Value.ToString() Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
