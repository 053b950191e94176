''' <summary>
''' A column header cell with a drop-down button that filters the grid's BindingSource by one value
''' of the column; the filters of all such columns of the grid are combined.
''' </summary>
Public Class DataGridViewAutoFilterColumnHeaderCell
    Inherits DataGridViewColumnHeaderCell
    Private Const ButtonWidth As Integer = 16
    Private Const AllText As String = "(All)"
    ''' <summary>The value the column is filtered by; Nothing when it is not filtered.</summary>
    Private FilterValue As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal oldHeaderCell As DataGridViewColumnHeaderCell)
        ContextMenuStrip = oldHeaderCell.ContextMenuStrip
        Tag = oldHeaderCell.Tag
        ToolTipText = oldHeaderCell.ToolTipText
        Value = oldHeaderCell.Value
        If oldHeaderCell.HasStyle Then Style = oldHeaderCell.Style
    End Sub

    Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer, dataGridViewElementState As DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, dataGridViewElementState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
        If cellBounds.Width > ButtonWidth * 2 Then
            ControlPaint.DrawComboButton(graphics, New Rectangle(cellBounds.Right - ButtonWidth - 2, cellBounds.Top + (cellBounds.Height - ButtonWidth) \ 2, ButtonWidth, ButtonWidth), ButtonState.Normal)
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(e As DataGridViewCellMouseEventArgs)
        If e.X >= Size.Width - ButtonWidth - 2 Then ShowDropDownList() Else MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>Lists "(All)" and the column's values; the one picked becomes the column's filter.</summary>
    Public Sub ShowDropDownList()
        Dim oGrid As DataGridView = DataGridView
        Dim oView As DataView = ViewOf(oGrid)
        If oView Is Nothing OrElse OwningColumn Is Nothing OrElse Not oView.Table.Columns.Contains(OwningColumn.DataPropertyName) Then Return
        Dim oList As New ListBox With {.BorderStyle = BorderStyle.None, .IntegralHeight = False}
        oList.Items.Add(AllText)
        oList.Items.AddRange(oView.Table.Rows.Cast(Of DataRow).Select(Function(r) r(OwningColumn.DataPropertyName).ToString).Distinct.OrderBy(Function(s) s).ToArray)
        Dim oDropDown As New ToolStripDropDown With {.Padding = Padding.Empty}
        oDropDown.Items.Add(New ToolStripControlHost(oList) With {.AutoSize = False, .Size = New Size(Math.Max(OwningColumn.Width, 100), Math.Min(200, oList.Items.Count * oList.ItemHeight + 4))})
        AddHandler oList.Click, Sub()
                                    FilterValue = If(oList.SelectedIndex <= 0, Nothing, CStr(oList.SelectedItem))
                                    ApplyFilter(oGrid)
                                    oDropDown.Close()
                                End Sub
        Dim oBounds As Rectangle = oGrid.GetCellDisplayRectangle(ColumnIndex, -1, False)
        oDropDown.Show(oGrid, oBounds.Left, oBounds.Bottom)
    End Sub

    Private Shared Function ViewOf(ByVal oGrid As DataGridView) As DataView
        Dim oSource = TryCast(oGrid?.DataSource, BindingSource)
        Return TryCast(oSource?.List, DataView)
    End Function

    Private Shared Function Cells(ByVal oGrid As DataGridView) As IEnumerable(Of DataGridViewAutoFilterColumnHeaderCell)
        Return oGrid.Columns.Cast(Of DataGridViewColumn).Select(Function(c) TryCast(c.HeaderCell, DataGridViewAutoFilterColumnHeaderCell)).Where(Function(h) h IsNot Nothing)
    End Function

    ''' <summary>Sets the grid's BindingSource filter from the filters of all its auto-filter columns.</summary>
    Private Shared Sub ApplyFilter(ByVal oGrid As DataGridView)
        Dim Filter As String = String.Join(" AND ", Cells(oGrid).Where(Function(h) h.FilterValue IsNot Nothing).Select(Function(h) String.Format("Convert([{0}], 'System.String') = '{1}'", h.OwningColumn.DataPropertyName.Replace("]", "\]"), h.FilterValue.Replace("'", "''"))))
        CType(oGrid.DataSource, BindingSource).Filter = If(Filter = String.Empty, Nothing, Filter)
    End Sub

    ''' <summary>"n of m records found" while a filter is set on the grid's rows, else an empty string.</summary>
    Public Shared Function GetFilterStatus(ByVal oGrid As DataGridView) As String
        Dim oView As DataView = ViewOf(oGrid)
        If oView Is Nothing OrElse String.IsNullOrEmpty(oView.RowFilter) Then Return String.Empty
        Return String.Format("{0} of {1} records found", oView.Count, oView.Table.Rows.Count)
    End Function

    ''' <summary>Clears the filters of every column of the grid, and its sort when RemoveSort is set.</summary>
    Public Shared Sub RemoveFilter(ByVal oGrid As DataGridView, ByVal RemoveSort As Boolean)
        If ViewOf(oGrid) Is Nothing Then Return
        For Each oCell In Cells(oGrid)
            oCell.FilterValue = Nothing
        Next
        ApplyFilter(oGrid)
        If RemoveSort Then CType(oGrid.DataSource, BindingSource).RemoveSort()
    End Sub
End Class
