''' <summary>
''' Partial class finished by the designer file: callers add rows one at a time with PopulateGrid,
''' set IssuesFound (and optionally IsSubSection and ColumnHeaderVisible), then call
''' SetPreferredHeight so the control's height fits what is shown.
''' </summary>
Public Class ShowReportUserControl
    ''' <summary>
    ''' Read by both the IssuesFound and IsSubSection setters, so the title colour stays consistent
    ''' whichever of the two is set last.
    ''' </summary>
    Private _IssuesFound As Boolean = False
    Private _IsSubSection As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Passes straight through to the title label, which the designer seeds with the text "2".
    ''' </summary>
    Public Property ControlHeaderText() As String
        Get
            Return lblTitle.Text
        End Get
        Set(ByVal value As String)
            lblTitle.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Adds one row per call and prefixes every value with a space; a Nothing argument becomes a
    ''' lone space, because &amp; treats Nothing as an empty string.
    ''' </summary>
    Public Sub PopulateGrid(ByVal Coll1Value As String, ByVal Coll2Value As String, ByVal Coll3Value As String, _
                                            ByVal Coll4Value As String, ByVal Coll5Value As String, ByVal Coll6Value As String, _
                                            ByVal Coll7Value As String, ByVal Coll8Value As String)
        Dim row As Integer

        ' Rows.Add returns the index of the new row; user row adding is off, so this is also the
        ' last row.
        row = ShowReportDatagrid.Rows.Add()

        ShowReportDatagrid.Rows(row).Cells(0).Value = " " & Coll1Value
        ShowReportDatagrid.Rows(row).Cells(1).Value = " " & Coll2Value
        ShowReportDatagrid.Rows(row).Cells(2).Value = " " & Coll3Value
        ShowReportDatagrid.Rows(row).Cells(3).Value = " " & Coll4Value
        ShowReportDatagrid.Rows(row).Cells(4).Value = " " & Coll5Value
        ShowReportDatagrid.Rows(row).Cells(5).Value = " " & Coll6Value
        ShowReportDatagrid.Rows(row).Cells(6).Value = " " & Coll7Value
        ShowReportDatagrid.Rows(row).Cells(7).Value = " " & Coll8Value

        ' Lets column 0 sort by header click, using the comparison in
        ' ShowReportDatagrid_SortCompare; columns 2 to 8 keep the NotSortable mode from the
        ' designer.
        ShowReportDatagrid.Columns(0).SortMode = DataGridViewColumnSortMode.Automatic

    End Sub

    ''' <summary>
    ''' Because users cannot add rows, RowCount equals the number of PopulateGrid calls.
    ''' </summary>
    Public ReadOnly Property GridCount()
        Get
            GridCount = ShowReportDatagrid.RowCount
        End Get
    End Property

    ''' <summary>
    ''' Call after rows are added and IssuesFound is set, since the height depends on both.
    ''' </summary>
    Public Sub SetPreferredHeight()
        If IssuesFound Then
            If ShowReportDatagrid.RowCount < 1 Then
                ' 23 matches the title panel's height, so only the title strip stays visible.
                Me.Height = 23
            Else
                ' The grid's Top is 23, below the docked title panel; for example, a PreferredSize
                ' height of 100 with headers shown gives 23 + 100 - 16 + 0 = 107, and hidden
                ' headers add 1 for 108.
                Me.Height = ShowReportDatagrid.Top + ShowReportDatagrid.PreferredSize.Height - 16 + IIf(Me.ColumnHeaderVisible = True, 0, 1)
            End If
        Else
            Me.Height = 43
        End If
    End Sub

    Public Property ColumnHeaderVisible As Boolean
        Get
            Return ShowReportDatagrid.ColumnHeadersVisible
        End Get
        Set(ByVal value As Boolean)
            ShowReportDatagrid.ColumnHeadersVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Shows exactly one of the grid and the "No Items Found" label, then picks the title colour:
    ''' Gray when nothing was found, otherwise Black for a sub-section or Navy for a top-level
    ''' section.
    ''' </summary>
    Public Property IssuesFound() As Boolean
        Get
            Return _IssuesFound
        End Get
        Set(ByVal value As Boolean)
            _IssuesFound = value

            ShowReportDatagrid.Visible = _IssuesFound
            lblnoissuesfound.Visible = Not _IssuesFound

            If _IssuesFound Then
                If _IsSubSection Then
                    lblTitle.ForeColor = System.Drawing.Color.Black
                Else
                    lblTitle.ForeColor = System.Drawing.Color.Navy
                End If
            Else
                lblTitle.ForeColor = System.Drawing.Color.Gray
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only recolours the title when issues are found, so a section with none keeps its Gray title.
    ''' </summary>
    Public Property IsSubSection() As Boolean
        Get
            Return _IsSubSection
        End Get
        Set(ByVal value As Boolean)
            _IsSubSection = value

            If _IssuesFound Then
                If _IsSubSection Then
                    lblTitle.ForeColor = System.Drawing.Color.Black
                Else
                    lblTitle.ForeColor = System.Drawing.Color.Navy
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only column 0 is handled here; the result is 1 or -1 when one value ranks above the other in
    ''' either direction, and 0 when neither does.
    ''' </summary>
    Private Sub ShowReportDatagrid_SortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles ShowReportDatagrid.SortCompare
        If e.Column.Index = 0 Then

            If IsGreaterInPosition(e.CellValue1.ToString(), e.CellValue2.ToString()) = True Then
                e.SortResult = 1
            ElseIf IsGreaterInPosition(e.CellValue2.ToString(), e.CellValue1.ToString()) = True Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If

            ' Mark the SortCompare event as handled.
            e.Handled = True

        End If
    End Sub

    ''' <summary>
    ''' Splits both strings into a leading part and a trailing part. When both leading parts are
    ''' numbers, it compares them numerically and breaks ties on the trailing text. When both are
    ''' text, it compares them case-insensitively and breaks ties by the absolute value of the
    ''' trailing numbers. A mixed pair falls back to comparing the whole strings. For example, "A10"
    ''' against "A9" gives "A"/"10" and "A"/"9"; the text ties and 10 &gt; 9, so A9 sorts first.
    ''' </summary>
    Public Function IsGreaterInPosition(ByVal StringToComapre As String, ByVal StringComapreWith As String) As Boolean
        Dim StringTextPart1, StringNumPart1 As String
        Dim StringTextPart2, StringNumPart2 As String
        StringTextPart1 = String.Empty
        StringNumPart1 = String.Empty
        StringTextPart2 = String.Empty
        StringNumPart2 = String.Empty
        IsGreaterInPosition = False

        SplitToTextAndNumberPart(StringToComapre, StringTextPart1, StringNumPart1)
        SplitToTextAndNumberPart(StringComapreWith, StringTextPart2, StringNumPart2)

        If IsNumeric(StringTextPart1) And IsNumeric(StringTextPart2) Then
            If CDbl(StringTextPart1) > CDbl(StringTextPart2) Then
                IsGreaterInPosition = True
            ElseIf CDbl(StringTextPart1) < CDbl(StringTextPart2) Then
                IsGreaterInPosition = False
            ElseIf CDbl(StringTextPart1) = CDbl(StringTextPart2) Then
                ' In the numeric branch, "12B" against "12a" ties on 12, then "B" > "A", so the
                ' result is True.
                If UCase(StringNumPart1) > UCase(StringNumPart2) Then
                    IsGreaterInPosition = True
                Else
                    IsGreaterInPosition = False
                End If
            End If
        ElseIf Not IsNumeric(StringTextPart1) And Not IsNumeric(StringTextPart2) Then
            If UCase(StringTextPart1) > UCase(StringTextPart2) Then
                IsGreaterInPosition = True
            ElseIf UCase(StringTextPart1) < UCase(StringTextPart2) Then
                IsGreaterInPosition = False
            ElseIf UCase(StringTextPart1) = UCase(StringTextPart2) Then
                If IsNumeric(StringNumPart1) And IsNumeric(StringNumPart2) Then
                    If Math.Abs(CDbl(StringNumPart1)) > Math.Abs(CDbl(StringNumPart2)) Then
                        IsGreaterInPosition = True
                    Else
                        IsGreaterInPosition = False
                    End If
                Else
                    If UCase(StringNumPart1) > UCase(StringNumPart2) Then
                        IsGreaterInPosition = True
                    Else
                        IsGreaterInPosition = False
                    End If
                End If
            End If
        Else
            ' Mixed case, such as "5X" against "X5": the whole strings are compared in upper case,
            ' leading spaces included.
            If UCase(StringToComapre) > UCase(StringComapreWith) Then
                IsGreaterInPosition = True
            Else
                IsGreaterInPosition = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Evaluates input that contains "/" or is numeric through PublicFunctions.EvaluateToDouble;
    ''' any other input returns 0.
    ''' </summary>
    Function TempCDouble(ByVal input As String) As Double
        If input.Contains("/") Or IsNumeric(input) Then
            Return PublicFunctions.EvaluateToDouble(input)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Trims first, so the space PopulateGrid adds does not affect the split; empty input yields
    ''' two empty parts.
    ''' </summary>
    Public Sub SplitToTextAndNumberPart(ByVal TextToSplit As String, ByRef FirstPart As String, ByRef SecondPart As String)
        Dim TextToSplitLen As Integer
        Dim Cntr As Integer
        FirstPart = "" : SecondPart = ""
        TextToSplit = Trim(TextToSplit)
        TextToSplitLen = Len(TextToSplit)
        If IsNumeric(TextToSplit) = True Then
            FirstPart = TextToSplit
        ElseIf IsNumeric(Microsoft.VisualBasic.Left(TextToSplit, 1)) = True Then
            For Cntr = 1 To TextToSplitLen
                If IsNumeric(Microsoft.VisualBasic.Left(TextToSplit, Cntr)) = True Then
                    FirstPart = Microsoft.VisualBasic.Left(TextToSplit, Cntr)
                    SecondPart = Microsoft.VisualBasic.Right(TextToSplit, TextToSplitLen - Cntr)
                End If
            Next
        ElseIf IsNumeric(Microsoft.VisualBasic.Right(TextToSplit, 1)) = True Then
            For Cntr = 1 To TextToSplitLen
                If IsNumeric(Microsoft.VisualBasic.Right(TextToSplit, Cntr)) = True Then
                    SecondPart = Microsoft.VisualBasic.Right(TextToSplit, Cntr)
                    FirstPart = Microsoft.VisualBasic.Left(TextToSplit, TextToSplitLen - Cntr)
                End If
            Next
        Else
            ' Neither end is numeric, so the whole text becomes the text part and the number part
            ' stays empty.
            FirstPart = TextToSplit
        End If
    End Sub
    ''' <summary>
    ''' Custom painting applies only to column 0 in row 0 and every third row, and only when the Tag
    ''' of the row above (row 0's own Tag for the first row) is True; in all other cases default
    ''' painting runs.
    ''' </summary>
    Private Sub ShowReportDatagrid_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles ShowReportDatagrid.CellPainting
        If e.ColumnIndex = 0 And (e.RowIndex = 0 Or e.RowIndex Mod 3 = 0) Then
            If e.RowIndex > 0 Then
                If Not ShowReportDatagrid.Rows(e.RowIndex - 1).Tag Then
                    Exit Sub
                End If
            Else
                If Not ShowReportDatagrid.Rows(0).Tag Then
                    Exit Sub
                End If
            End If
            Using gridLineBrush As Brush = New SolidBrush(ShowReportDatagrid.GridColor)
                Using backColorBrush As Brush = New SolidBrush(e.CellStyle.BackColor)
                    Using gridLinePen As Pen = New Pen(gridLineBrush)
                        ' Paint the background.
                        e.Graphics.FillRectangle(backColorBrush, e.CellBounds)
                        ' Draw the bottom cell border.
                        e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left,
                         e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                        ' Paint the contents.
                        If Not e.Value Is Nothing Then
                            ' Text is compared with its leading space, so " P1" under " P1" is
                            ' left blank, while " P1" under " p1" is drawn; the background and
                            ' bottom border are still painted.
                            If e.RowIndex > 0 AndAlso
                                ShowReportDatagrid.Rows(e.RowIndex - 1).Cells(e.ColumnIndex).Value.ToString() =
                                    e.Value.ToString() Then
                                ' Same value as the row above: leave the cell blank.
                            Else
                                ' Always drawn in black, 2 pixels in from the left and 5 down,
                                ' whatever the cell's selection colours.
                                e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font,
                                 Brushes.Black, e.CellBounds.X + 2, e.CellBounds.Y + 5, StringFormat.GenericDefault)
                            End If
                        End If
                        ' Prevent Windows Forms from doing the rest of the painting. 
                        e.Handled = True
                    End Using
                End Using
            End Using
        End If
    End Sub

End Class
