Imports System.ComponentModel
Imports System.Windows.Forms
Imports HyDrawCAD2024_Utility

Partial Public Class ListsCtl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Rebuilds the format nodes under ConnectorList &gt; PipeAndTubeList from the stored formats
    ''' and empties the column grid, so no format is shown until one is picked again.
    ''' </summary>
    Private Sub PopulatePipe_TubeListTreeNodes()
        ' Clearing first keeps each node's index equal to its format's index in the Format array,
        ' which the check on the default node below depends on.
        TreeViewListsNode.Nodes("ConnectorList").Nodes("PipeAndTubeList").Nodes.Clear()
        Pipe_TubeDataGridColumnView.Rows.Clear()
        Pipe_TubeDataGridColumnView.Enabled = True
        Dim defaultFormat As String
        defaultFormat = ListSettings.Lists("PipeAndTubeList").DefaultFormat
        Dim oFormats() As Formats
        oFormats = ListSettings.Lists("PipeAndTubeList").Format
        For i As Integer = 0 To oFormats.Length - 1
            ' The node key is the format name with spaces removed, and the node text is the full
            ' name; "Standard List" gets the key "StandardList".
            TreeViewListsNode.Nodes("ConnectorList").Nodes("PipeAndTubeList").Nodes.Add(oFormats(i).Name.Replace(" ", ""), oFormats(i).Name)
            ' The default format is matched without regard to case, and its node is the one
            ' checked.
            If defaultFormat.ToUpperInvariant = oFormats(i).Name.ToUpperInvariant Then
                TreeViewListsNode.Nodes("ConnectorList").Nodes("PipeAndTubeList").Nodes(i).Checked = True
            End If
        Next
    End Sub

    Private Sub Pipe_TubeDataGridColumnView_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles Pipe_TubeDataGridColumnView.CellMouseClick
        ' RowIndex is -1 on the header row, so header clicks are ignored; a click on a data cell
        ' opens the editor at once with its text selected.
        If e.RowIndex >= 0 Then
            Pipe_TubeDataGridColumnView.BeginEdit(True)
        End If
    End Sub

    ''' <summary>
    ''' Writes one edited cell back to the column at the same index in the current format's Columns
    ''' array, so grid rows must stay in the same order as that array. Each cell's Tag holds its
    ''' last committed value and is used both to detect a real change and as the value to restore.
    ''' </summary>
    Private Sub Pipe_TubeDataGridColumnView_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles Pipe_TubeDataGridColumnView.CellValueChanged
        Dim oCurrentFormat As Integer
        Try
            ' When the grid has no current cell, the change is ignored.
            If Pipe_TubeDataGridColumnView.CurrentCell Is Nothing Then
                Return
            End If
            ' The grid's Tag holds the index of the format being edited, and every settings write
            ' below goes to that format.
            oCurrentFormat = Pipe_TubeDataGridColumnView.Tag
            ' The width column is checked before anything else. For example, typing "abc" over a
            ' stored 2.5 puts 2.5 back from the Tag, and the method stops without writing
            ' anything.
            If e.ColumnIndex = 3 Then
                Dim oCellVal As Object
                oCellVal = Pipe_TubeDataGridColumnView.Rows(e.RowIndex).Cells(3).Value
                If IsNumeric(oCellVal) = False Then
                    MsgBox(resManager.GetString("WidthShouldBeNumeric"), , msgCaption)
                    Pipe_TubeDataGridColumnView.Rows(e.RowIndex).Cells(3).Value = Pipe_TubeDataGridColumnView.Rows(e.RowIndex).Cells(3).Tag
                    Pipe_TubeDataGridColumnView.ClearSelection()
                    Pipe_TubeDataGridColumnView.BeginEdit(True)
                    Exit Sub
                End If
            End If
            ' Values equal to the Tag are not written, so restoring a cell from its Tag causes no
            ' further update.
            If Pipe_TubeDataGridColumnView.CurrentCell.Tag <> Pipe_TubeDataGridColumnView.CurrentCell.Value Then
                ' Widths are entered and stored in the unit system the panel shows, inches when
                ' oMetric is False and millimetres otherwise.
                Dim oMFUnits As Settings.EnumUnitType
                If oMetric = False Then
                    oMFUnits = Settings.EnumUnitType.English
                Else
                    oMFUnits = Settings.EnumUnitType.Metric
                End If
                If e.ColumnIndex = 1 Then
                    ' A blank or all-space heading is refused; the Tag and the stored name keep
                    ' the previous heading.
                    If String.IsNullOrEmpty(Trim(Pipe_TubeDataGridColumnView.Rows(e.RowIndex).Cells(1).Value)) Then
                        MsgBox(resManager.GetString("DisplayNameShouldNotBeBlank"), , msgCaption)
                        Pipe_TubeDataGridColumnView.ClearSelection()
                        Pipe_TubeDataGridColumnView.BeginEdit(True)
                    Else
                        Try
                            ' The Tag is updated only after the stored name is set, so if that
                            ' write throws, the Tag still holds the last committed heading.
                            ListSettings.Lists("PipeAndTubeList").Format(oCurrentFormat).Columns(e.RowIndex).Name = Pipe_TubeDataGridColumnView.Rows(e.RowIndex).Cells(1).Value
                            Pipe_TubeDataGridColumnView.Rows(e.RowIndex).Cells(1).Tag = Pipe_TubeDataGridColumnView.Rows(e.RowIndex).Cells(1).Value
                        Catch
                        End Try
                    End If
                ElseIf e.ColumnIndex = 2 Then
                    Dim oAlign As String
                    oAlign = Pipe_TubeDataGridColumnView.Rows(e.RowIndex).Cells(2).Value
                    Dim oListAlignmnet As New ListAlignmnet
                    Dim oColAlign As String
                    ' The grid shows the alignment as display text; GetAlignmentInternalName turns
                    ' it into the internal value that is stored in ColAlignment.
                    oColAlign = oListAlignmnet.GetAlignmentInternalName(oAlign)
                    oListAlignmnet = Nothing
                    Try
                        ListSettings.Lists("PipeAndTubeList").Format(oCurrentFormat).Columns(e.RowIndex).ColAlignment = oColAlign
                        Pipe_TubeDataGridColumnView.Rows(e.RowIndex).Cells(2).Tag = Pipe_TubeDataGridColumnView.Rows(e.RowIndex).Cells(2).Value
                    Catch
                    End Try
                ElseIf e.ColumnIndex = 3 Then
                    Try
                        ' The width is stored through SetWidthInCurrentUnit with the panel's unit,
                        ' so a metric entry of 63.5 is saved as millimetres and not as inches.
                        ListSettings.Lists("PipeAndTubeList").Format(oCurrentFormat).Columns(e.RowIndex).SetWidthInCurrentUnit(oMFUnits, Pipe_TubeDataGridColumnView.Rows(e.RowIndex).Cells(3).Value)
                        Pipe_TubeDataGridColumnView.Rows(e.RowIndex).Cells(3).Tag = Pipe_TubeDataGridColumnView.Rows(e.RowIndex).Cells(3).Value
                    Catch
                    End Try
                End If
            End If
        Catch
        End Try
    End Sub

    Private Sub Pipe_TubeDataGridColumnView_SelectionChanged(sender As Object, e As EventArgs) Handles Pipe_TubeDataGridColumnView.SelectionChanged
        If Pipe_TubeDataGridColumnView.SelectedRows.Count = 0 Then Exit Sub
        Dim oFirstSelectedRowIndex As Integer
        oFirstSelectedRowIndex = Pipe_TubeDataGridColumnView.SelectedRows(0).Index
        ' Cell 0's Tag holds the column's internal name. Rows without one leave the buttons as
        ' they are.
        If Pipe_TubeDataGridColumnView.Rows(oFirstSelectedRowIndex).Cells(0).Tag Is Nothing Then Exit Sub
        Dim oCurrentColName As String
        Dim oPrevColName As String
        Dim oNextColName As String
        ' Names are compared in upper case, so "LineID", "From" and "To" match whatever case they
        ' are stored in.
        oCurrentColName = Pipe_TubeDataGridColumnView.Rows(oFirstSelectedRowIndex).Cells(0).Tag.ToString.ToUpperInvariant
        oPrevColName = ""
        oNextColName = ""
        ' A neighbour that does not exist stays an empty string and so never matches a fixed
        ' column name.
        If oFirstSelectedRowIndex >= 1 Then oPrevColName = Pipe_TubeDataGridColumnView.Rows(oFirstSelectedRowIndex - 1).Cells(0).Tag.ToString.ToUpperInvariant
        If oFirstSelectedRowIndex < Pipe_TubeDataGridColumnView.Rows.Count - 1 Then oNextColName = Pipe_TubeDataGridColumnView.Rows(oFirstSelectedRowIndex + 1).Cells(0).Tag.ToString.ToUpperInvariant

        ' LineID, From and To are fixed columns that can't be moved or deleted. LineID stays
        ' first, and From and To stay at the end.
        If oCurrentColName = "LINEID" Or oCurrentColName = "TO" Or oCurrentColName = "FROM" Then
            Pipe_TubeMoveUpBtn.Enabled = False
            Pipe_TubeMoveDownBtn.Enabled = False
            Pipe_TubeDeleteColumnBtn.Enabled = False
        Else
            Pipe_TubeDeleteColumnBtn.Enabled = True
            ' The row just below LineID can't move up, since that would swap it with LineID.
            If oPrevColName = "LINEID" Then
                Pipe_TubeMoveUpBtn.Enabled = False
            Else
                Pipe_TubeMoveUpBtn.Enabled = True
            End If
            ' The row just above From or To can't move down into the fixed trailing columns.
            If oNextColName = "FROM" Or oNextColName = "TO" Then
                Pipe_TubeMoveDownBtn.Enabled = False
            Else
                Pipe_TubeMoveDownBtn.Enabled = True
            End If
        End If
        ' These edge checks run last and override the results above: the first row can never move
        ' up and the last row can never move down.
        If oFirstSelectedRowIndex = 0 Then
            Pipe_TubeMoveUpBtn.Enabled = False
        End If
        If oFirstSelectedRowIndex = Pipe_TubeDataGridColumnView.Rows.Count - 1 Then
            Pipe_TubeMoveDownBtn.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Opens the column picker for the current format and rebuilds its Columns array in this order:
    ''' LineID, the kept checked columns in their old order, newly checked port columns, newly
    ''' checked design properties, then From and To. Unchecked columns are dropped.
    ''' </summary>
    Private Sub Pipe_TubeAddNewBtn_Click(sender As Object, e As EventArgs) Handles Pipe_TubeAddNewBtn.Click

        ' The text size is read from PartListTextSize as a Double and is used only to estimate the
        ' widths of new columns.
        Dim oTextSize As Double
        oTextSize = PartListTextSize.Text.ToString.Trim
        Dim oMFUnits As Settings.EnumUnitType
        Dim oColWidth As Double
        ' The width limit for a new column is 2.5 in English units or 63.5 in metric, which is the
        ' same length because 2.5 × 25.4 = 63.5.
        If oMetric = False Then
            oMFUnits = Settings.EnumUnitType.English
            oColWidth = 2.5
        Else
            oMFUnits = Settings.EnumUnitType.Metric
            oColWidth = 63.5

        End If
        Dim oFormatIndex As Integer
        oFormatIndex = 0

        oFormatIndex = Pipe_TubeDataGridColumnView.Tag
        Dim oColumns() As Columns
        oColumns = ListSettings.Lists("PipeAndTubeList").Format(oFormatIndex).Columns
        ' The picker gets the format's current columns and the list key "PipeAndTubeList".
        Dim oDSelectPortColumns As New DSelectPortColumns(oColumns, "PipeAndTubeList")
        oDSelectPortColumns.Text = resManager.GetString("SelectPipeAndTubeListColumns")

        ' Nothing changes unless the dialog returns OK.
        If oDSelectPortColumns.ShowDialog(Me) = DialogResult.OK Then
            Dim oCheckedPortColumnItems As CheckedListBox.CheckedItemCollection
            oCheckedPortColumnItems = oDSelectPortColumns.CheckedListBox1.CheckedItems

            Dim oColumn() As Columns
            ' ReDim takes an upper bound, so the array has room for every checked item plus three
            ' more slots, for LineID, From and To. With 3 port items and 1 design property
            ' checked, ReDim(6) gives 7 slots.
            ReDim oColumn(oCheckedPortColumnItems.Count + oDSelectPortColumns.chkListDesignProps.CheckedItems.Count + 2)

            Dim oCurrentColumn As Columns = Nothing
            Dim oColumnIndex As Integer = 0
            Dim oAddLineIDColumnFirst As Boolean = False
            ' First pass over the existing columns: LineID always goes to slot 0 and the others
            ' are kept only if still checked, so their relative order is kept.
            For index = 0 To oColumns.Length - 1
                ' The match on "LineID" is case-sensitive, unlike the check in SelectionChanged.
                If oColumns(index).InternalName = "LineID" Then
                    oCurrentColumn = New Columns
                    oCurrentColumn = oColumns(index)
                    For shiftPos As Integer = oColumnIndex To 1 Step -1
                        oColumn(shiftPos) = oColumn(shiftPos - 1)
                    Next
                    oColumn(0) = oCurrentColumn
                    oColumnIndex += 1
                ElseIf oColumns(index).IsDesignProperty Then
                    If ItemIsChecked(oColumns(index), oDSelectPortColumns.chkListDesignProps.CheckedItems) Then
                        oColumn(oColumnIndex) = oColumns(index)
                        oColumnIndex += 1
                    End If
                Else
                    If ItemIsChecked(oColumns(index), oCheckedPortColumnItems) Then
                        oColumn(oColumnIndex) = oColumns(index)
                        oColumnIndex += 1
                    End If
                End If
            Next
            ' Each checked port item's internal name is item(1) and its default heading is
            ' item(2). Items already placed by the first pass are skipped.
            For Each item In oCheckedPortColumnItems
                Dim oColnList As IEnumerable(Of Columns) = Nothing
                oColnList = From c In oColumn
                                 Where c.InternalName = item.item(1).ToString
                                 Select c
                ' An item is skipped if exactly one placed column has its name and that column is
                ' not a design property, or if two placed columns have its name.
                If Not oColnList Is Nothing Then
                    If oColnList.Count = 1 AndAlso oColnList.Last.IsDesignProperty = False Then
                        Continue For
                    ElseIf oColnList.Count = 2 Then
                        Continue For
                    End If
                End If
                ' New port column: it uses the stored heading, alignment and width of a same-named
                ' existing column, otherwise the item's heading with left alignment.
                oCurrentColumn = New Columns()
                oCurrentColumn.InternalName = item.item(1).ToString
                For index1 As Integer = 0 To oColumns.Length - 1
                    If oCurrentColumn.InternalName = oColumns(index1).InternalName Then
                        oCurrentColumn.ColAlignment = oColumns(index1).ColAlignment
                        oCurrentColumn.Name = oColumns(index1).Name
                        oCurrentColumn.SetWidthInCurrentUnit(oMFUnits, oColumns(index1).GetWidthinCurrentUnit(oMFUnits))
                        Exit For
                    Else
                        oCurrentColumn.Name = item.item(2).ToString
                        oCurrentColumn.ColAlignment = "Left"
                        ' An estimated width is name length × text size, capped at the limit. With
                        ' a size of 0.125, "Material" (8 characters) gives 1.0, while a
                        ' 24-character heading gives 3.0, which is cut to 2.5.
                        If oCurrentColumn.Name.Length * oTextSize > oColWidth Then
                            oCurrentColumn.SetWidthInCurrentUnit(oMFUnits, oColWidth)
                        Else
                            oCurrentColumn.SetWidthInCurrentUnit(oMFUnits, oCurrentColumn.Name.Length * oTextSize)
                        End If
                    End If
                Next
                oColumn(oColumnIndex) = oCurrentColumn
                oColumnIndex += 1
            Next
            ' The same variable now holds the checked design properties for the second pass.
            oCheckedPortColumnItems = oDSelectPortColumns.chkListDesignProps.CheckedItems

            For Each item In oCheckedPortColumnItems
                Dim oColnList As IEnumerable(Of Columns) = Nothing
                oColnList = From c In oColumn
                                 Where c.InternalName = item.item(1).ToString
                                 Select c
                If Not oColnList Is Nothing Then
                    ' This pass mirrors the port pass, but here a single placed match is skipped
                    ' when it is a design property.
                    If oColnList.Count = 1 AndAlso oColnList.Last.IsDesignProperty = True Then
                        Continue For
                    ElseIf oColnList.Count = 2 Then
                        Continue For
                    End If
                End If
                oCurrentColumn = New Columns()
                oCurrentColumn.InternalName = item.item(1).ToString
                ' New entries here are flagged as design properties, so the first pass will check
                ' them against the design list next time.
                oCurrentColumn.IsDesignProperty = True
                For index1 As Integer = 0 To oColumns.Length - 1
                    If oCurrentColumn.InternalName = oColumns(index1).InternalName Then
                        oCurrentColumn.ColAlignment = oColumns(index1).ColAlignment
                        oCurrentColumn.Name = oColumns(index1).Name
                    Else
                        oCurrentColumn.Name = item.item(2).ToString
                        oCurrentColumn.ColAlignment = "Left"
                    End If
                    ' Unlike port columns, design columns always get the estimated width, even
                    ' when an existing column with the same name matches.
                    If oCurrentColumn.Name.Length * oTextSize > oColWidth Then
                        oCurrentColumn.SetWidthInCurrentUnit(oMFUnits, oColWidth)
                    Else
                        oCurrentColumn.SetWidthInCurrentUnit(oMFUnits, oCurrentColumn.Name.Length * oTextSize)
                    End If
                    If oCurrentColumn.InternalName = oColumns(index1).InternalName Then Exit For
                Next
                oColumn(oColumnIndex) = oCurrentColumn
                oColumnIndex += 1
            Next
            ' From and To are added last, in the order they appear in the existing array.
            For index = 0 To oColumns.Length - 1
                oCurrentColumn = New Columns
                oCurrentColumn = oColumns(index)
                If oColumns(index).InternalName = "From" Then
                    oColumn(oColumnIndex) = oCurrentColumn
                    oColumnIndex += 1
                ElseIf oColumns(index).InternalName = "To" Then
                    oColumn(oColumnIndex) = oCurrentColumn
                    oColumnIndex += 1
                End If
            Next

            ' Walks down from the end and shortens the array at each empty slot, so slots left
            ' unfilled are removed before the array is saved.
            For i As Integer = oColumn.Length - 1 To 0 Step -1
                If oColumn(i) Is Nothing Then
                    ReDim Preserve oColumn(i - 1)
                    If i = 0 Then Exit For
                End If
            Next
            ' The new array replaces the format's columns, and the grid is rebuilt from it.
            ListSettings.Lists("PipeAndTubeList").Format(oFormatIndex).Columns = oColumn
            PopulatePipe_TubeListSettingsValues(oFormatIndex)
        End If
        oDSelectPortColumns.Dispose()

    End Sub

    Private Sub Pipe_TubeDeleteColumnBtn_Click(sender As Object, e As EventArgs) Handles Pipe_TubeDeleteColumnBtn.Click
        ' With no rows there is nothing to delete. With no selection, the current row is selected
        ' so that its index can be read.
        If Pipe_TubeDataGridColumnView.RowCount = 0 Then Exit Sub
        If Pipe_TubeDataGridColumnView.SelectedRows.Count = 0 Then Pipe_TubeDataGridColumnView.CurrentRow.Selected = True
        Dim oFormatIndex As Integer
        oFormatIndex = Pipe_TubeDataGridColumnView.Tag
        Dim oSelectedRowIndex As Integer
        oSelectedRowIndex = Pipe_TubeDataGridColumnView.SelectedRows(0).Index

        Dim oColumns() As Columns
        oColumns = ListSettings.Lists("PipeAndTubeList").Format(oFormatIndex).Columns
        ' Later entries move one place left over the deleted one. For example, deleting index 1 of
        ' 5 moves entries 2–4 to 1–3.
        If oSelectedRowIndex < (oColumns.Length - 1) Then
            Dim HoldOverlappingItem As Columns = oColumns(oSelectedRowIndex)
            For index = oSelectedRowIndex + 1 To oColumns.Length - 1
                oColumns(index - 1) = oColumns(index)
            Next
        End If

        ' The last slot, now a copy, is removed, so the array ends up one shorter.
        ReDim Preserve oColumns(oColumns.Length - 2)
        ListSettings.Lists("PipeAndTubeList").Format(oFormatIndex).Columns = oColumns
        PopulatePipe_TubeListSettingsValues(oFormatIndex)
        ' After the rebuild, the same row index is selected again; it now holds the column that
        ' followed the deleted one. Row 0 is deselected first.
        If oSelectedRowIndex < Pipe_TubeDataGridColumnView.RowCount Then
            Pipe_TubeDataGridColumnView.Rows(0).Selected = False
            Pipe_TubeDataGridColumnView.Rows(oSelectedRowIndex).Selected = True
        End If
        ' The grid is disabled when only one row is left.
        If Pipe_TubeDataGridColumnView.RowCount = 1 Then
            Pipe_TubeDataGridColumnView.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Swaps the selected column with the one above it in the stored array, rebuilds the grid and
    ''' selects the moved row. The button states from SelectionChanged keep LineID, From and To in
    ''' place.
    ''' </summary>
    Private Sub Pipe_TubeMoveUpBtn_Click(sender As Object, e As EventArgs) Handles Pipe_TubeMoveUpBtn.Click
        If Pipe_TubeDataGridColumnView.SelectedRows.Count = 0 Then Pipe_TubeDataGridColumnView.CurrentRow.Selected = True
        Dim oSelectedRowIndex As Integer
        oSelectedRowIndex = Pipe_TubeDataGridColumnView.SelectedRows(0).Index
        ' Row 0 has nothing above it, so the method returns.
        If oSelectedRowIndex <= 0 Then Exit Sub
        Dim oFormatIndex As Integer
        oFormatIndex = Pipe_TubeDataGridColumnView.Tag
        Dim oColumns() As Columns
        oColumns = ListSettings.Lists("PipeAndTubeList").Format(oFormatIndex).Columns
        Dim HoldColumn As Columns
        HoldColumn = oColumns(oSelectedRowIndex - 1)
        oColumns(oSelectedRowIndex - 1) = oColumns(oSelectedRowIndex)
        oColumns(oSelectedRowIndex) = HoldColumn
        ' The swapped array is assigned back before the rebuild, because the grid is refilled from
        ' the stored format.
        ListSettings.Lists("PipeAndTubeList").Format(oFormatIndex).Columns = oColumns
        PopulatePipe_TubeListSettingsValues(oFormatIndex)
        ' Row 0 is deselected and the moved row selected, which in turn refreshes the button
        ' states.
        Pipe_TubeDataGridColumnView.Rows(0).Selected = False
        Pipe_TubeDataGridColumnView.Rows(oSelectedRowIndex - 1).Selected = True
    End Sub

    ''' <summary>
    ''' Swaps the selected column with the one below it in the stored array, rebuilds the grid and
    ''' selects the moved row.
    ''' </summary>
    Private Sub Pipe_TubeMoveDownBtn_Click(sender As Object, e As EventArgs) Handles Pipe_TubeMoveDownBtn.Click
        If Pipe_TubeDataGridColumnView.SelectedRows.Count = 0 Then Pipe_TubeDataGridColumnView.CurrentRow.Selected = True
        Dim oFormatIndex As Integer = Pipe_TubeDataGridColumnView.Tag
        Dim oSelectedRowIndex As Integer
        oSelectedRowIndex = Pipe_TubeDataGridColumnView.SelectedRows(0).Index
        ' The last row has nothing below it, so the method returns.
        If oSelectedRowIndex >= Pipe_TubeDataGridColumnView.Rows.Count - 1 Then Exit Sub
        Dim oColumns() As Columns
        oColumns = ListSettings.Lists("PipeAndTubeList").Format(oFormatIndex).Columns
        Dim HoldColumn As Columns
        HoldColumn = oColumns(oSelectedRowIndex + 1)
        oColumns(oSelectedRowIndex + 1) = oColumns(oSelectedRowIndex)
        oColumns(oSelectedRowIndex) = HoldColumn
        ListSettings.Lists("PipeAndTubeList").Format(oFormatIndex).Columns = oColumns
        PopulatePipe_TubeListSettingsValues(oFormatIndex)
        Pipe_TubeDataGridColumnView.Rows(0).Selected = False
        Pipe_TubeDataGridColumnView.Rows(2).Selected = False
        Pipe_TubeDataGridColumnView.Rows(oSelectedRowIndex + 1).Selected = True
    End Sub

    ''' <summary>
    ''' The False branch runs when another button in the group is checked, so this single handler
    ''' stores the header-unit choice for the current format.
    ''' </summary>
    Private Sub rBtnPipe_TubeHeaderUnit_CheckedChanged(sender As Object, e As EventArgs) Handles rBtnPipe_TubeHeaderUnit.CheckedChanged
        Dim oCurrentFormat As Integer
        oCurrentFormat = Pipe_TubeDataGridColumnView.Tag
        If rBtnPipe_TubeHeaderUnit.Checked = True Then
            ListSettings.Lists("PipeAndTubeList").Format(oCurrentFormat).HeaderUnit = True
        Else
            ListSettings.Lists("PipeAndTubeList").Format(oCurrentFormat).HeaderUnit = False
        End If
    End Sub

    Private Sub Pipe_TubeChkUpperCase_CheckedChanged(sender As Object, e As EventArgs) Handles Pipe_TubeChkUpperCase.CheckedChanged
        Dim oCurrentFormat As Integer
        oCurrentFormat = Pipe_TubeDataGridColumnView.Tag
        If Pipe_TubeChkUpperCase.Checked = True Then
            ListSettings.Lists("PipeAndTubeList").Format(oCurrentFormat).UpperCase = True
        Else
            ListSettings.Lists("PipeAndTubeList").Format(oCurrentFormat).UpperCase = False
        End If
    End Sub

    ''' <summary>
    ''' The text size is stored separately for inches and millimetres, and only the value for the
    ''' unit system shown is changed.
    ''' </summary>
    Private Sub Pipe_TubeTextSize_ValueChanged(sender As Object, e As EventArgs) Handles Pipe_TubeTextSize.ValueChanged
        Dim oCurrentFormat As Integer
        oCurrentFormat = Pipe_TubeDataGridColumnView.Tag
        ' When the settings are not loaded, a value change writes nothing.
        If ListSettings Is Nothing Then Return
        If oMetric = False Then
            ListSettings.Lists("PipeAndTubeList").Format(oCurrentFormat).TextSizeInch = Pipe_TubeTextSize.Value
        Else
            ListSettings.Lists("PipeAndTubeList").Format(oCurrentFormat).TextSizeMM = Pipe_TubeTextSize.Value
        End If
    End Sub

    ''' <summary>
    ''' Unchecking Ascending stores False, which means descending order for the current format.
    ''' </summary>
    Private Sub rBtnPipe_TubeAscending_CheckedChanged(sender As Object, e As EventArgs) Handles rBtnPipe_TubeAscending.CheckedChanged
        Dim oCurrentFormat As Integer
        oCurrentFormat = Pipe_TubeDataGridColumnView.Tag
        If rBtnPipe_TubeAscending.Checked = True Then
            ListSettings.Lists("PipeAndTubeList").Format(oCurrentFormat).Ascending = True
        Else
            ListSettings.Lists("PipeAndTubeList").Format(oCurrentFormat).Ascending = False
        End If
        ' Both sort buttons are restyled after every change, because checking one of them unchecks
        ' the other.
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(rBtnPipe_TubeAscending)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(rbtnPipe_TubeDescending)
    End Sub

    ''' <summary>
    ''' Fills the hose connector grid and its option controls from one stored format and records
    ''' that format's index in the grid's Tag, where the edit handlers read it. Assigning to the
    ''' option controls raises their CheckedChanged and ValueChanged handlers.
    ''' </summary>
    Private Sub PopulateHoseConnectorListSettingsValues(oNodeIndex As Integer)
        Dim oFormat As Formats
        Dim oMFUnits As Settings.EnumUnitType
        If oMetric = False Then
            oMFUnits = Settings.EnumUnitType.English
        Else
            oMFUnits = Settings.EnumUnitType.Metric
        End If
        ' A Nothing entry leaves every control as it was.
        oFormat = ListSettings.Lists("HoseConnectorList").Format(oNodeIndex)
        If Not oFormat Is Nothing Then
            HoseConnectorDataGridColumnView.Tag = oNodeIndex
            HoseConnectorListGroup.Text = resManager.GetString("Hose") & " : " & oFormat.Name
            ' Each column becomes one row: cell 0 shows the property's display name and its Tag
            ' holds the internal name, cell 1 holds the heading, cell 2 the alignment and cell 3
            ' the width.
            Dim oCheckBoxItem As Columns() = oFormat.Columns
            HoseConnectorDataGridColumnView.Rows.Clear()
            ' Rows are added only when the property table NewfSettings.oprop is loaded; otherwise
            ' the grid stays empty.
            If NewfSettings.oprop IsNot Nothing Then
                Dim oColumnName As String
                For index = 0 To oCheckBoxItem.Length - 1
                    oColumnName = String.Empty
                    ' Columns without an internal name get no row.
                    If oCheckBoxItem(index).InternalName <> String.Empty Then
                        ' A grid column is created from the first entry only when the grid has
                        ' none.
                        If HoseConnectorDataGridColumnView.Columns.Count = 0 Then
                            HoseConnectorDataGridColumnView.Columns.Add(oCheckBoxItem(index).InternalName.ToString, oCheckBoxItem(index).Name)
                        End If
                        Dim oColIndex As Integer
                        oColIndex = HoseConnectorDataGridColumnView.Rows.Add
                        If oCheckBoxItem(index).IsDesignProperty = False Then
                            Try
                                ' For port properties, the display name is looked up by
                                ' InternalName in the property table. A missing row, a DBNull
                                ' value or a filter that cannot be evaluated all leave the name
                                ' empty.
                                Dim oDRA As Data.DataRow()
                                oDRA = NewfSettings.oprop.Select("InternalName ='" & oCheckBoxItem(index).InternalName & "'")
                                If oDRA.Length > 0 Then
                                    If Not IsDBNull(oDRA(0)("DisplayName")) Then
                                        oColumnName = oDRA(0)("DisplayName")
                                    Else
                                        oColumnName = String.Empty
                                    End If
                                Else
                                    oColumnName = String.Empty
                                End If
                            Catch
                                oColumnName = String.Empty
                            End Try
                        Else
                            ' Design property names come from the component data object.
                            oColumnName = CommonFunc.GetComponentDataObject.GetDesignPropertyDisplayName(oCheckBoxItem(index).InternalName)
                        End If
                        ' When no display name is found, the internal name is shown instead.
                        If oColumnName = String.Empty Then
                            HoseConnectorDataGridColumnView.Rows(oColIndex).Cells(0).Tag = oCheckBoxItem(index).InternalName
                            HoseConnectorDataGridColumnView.Rows(oColIndex).Cells(0).Value = oCheckBoxItem(index).InternalName
                        Else
                            HoseConnectorDataGridColumnView.Rows(oColIndex).Cells(0).Tag = oCheckBoxItem(index).InternalName
                            HoseConnectorDataGridColumnView.Rows(oColIndex).Cells(0).Value = oColumnName
                        End If
                        ' The heading is stored in both Value and Tag, so the Tag holds the
                        ' committed value that edits are compared against.
                        If oColumnName = String.Empty Then
                            HoseConnectorDataGridColumnView.Rows(oColIndex).Cells(1).Tag = oCheckBoxItem(index).Name
                            HoseConnectorDataGridColumnView.Rows(oColIndex).Cells(1).Value = oCheckBoxItem(index).Name
                        Else
                            HoseConnectorDataGridColumnView.Rows(oColIndex).Cells(1).Tag = oCheckBoxItem(index).Name
                            HoseConnectorDataGridColumnView.Rows(oColIndex).Cells(1).Value = oCheckBoxItem(index).Name
                        End If
                        ' The alignment is shown as localized resource text when the resource has
                        ' a non-empty entry for it, otherwise as the stored value.
                        If resManager.GetString(oCheckBoxItem(index).ColAlignment) <> String.Empty Then
                            HoseConnectorDataGridColumnView.Rows(oColIndex).Cells(2).Value = resManager.GetString(oCheckBoxItem(index).ColAlignment)
                        Else
                            HoseConnectorDataGridColumnView.Rows(oColIndex).Cells(2).Value = oCheckBoxItem(index).ColAlignment
                        End If

                        ' The width is shown in the current unit and copied to the Tag, so the
                        ' width check can restore it.
                        HoseConnectorDataGridColumnView.Rows(oColIndex).Cells(3).Value = oCheckBoxItem(index).GetWidthinCurrentUnit(oMFUnits)
                        HoseConnectorDataGridColumnView.Rows(oColIndex).Cells(3).Tag = HoseConnectorDataGridColumnView.Rows(oColIndex).Cells(3).Value
                    End If
                Next
            End If
            HoseConnectorAddNewBtn.Enabled = True
            ' The handler is called directly to refresh the Add, Move and Delete button states for
            ' the new rows.
            HoseConnectorDataGridColumnView_SelectionChanged(Nothing, Nothing)
            ' Checking one radio button in the group unchecks its partner, so only the True side
            ' is set.
            If oFormat.HeaderUnit = True Then
                rBtnHoseConnectorHeaderUnit.Checked = True
            Else
                rBtnHoseConnectorPropertyUnit.Checked = True
            End If
            If oFormat.UpperCase = True Then
                HoseConnectorChkUpperCase.Checked = True
            Else
                HoseConnectorChkUpperCase.Checked = False
            End If
            If oMFUnits = Settings.EnumUnitType.English Then
                ' The size control shows the inch or millimetre value, to match the unit system.
                HoseConnectorTextSize.Value = oFormat.TextSizeInch
            Else
                HoseConnectorTextSize.Value = oFormat.TextSizeMM
            End If
            ' The heading position is also copied to the heading button's Tag. A value other than
            ' "Above", "Below" or "NoHeader" leaves the buttons as they were.
            If oFormat.Heading = "Above" Then
                HeadingCtlHoseConnector.BtnHeading.Tag = "Above"
                HoseConn_RbtnHeaderUp.Checked = True
                HoseConn_RbtnHeaderDown.Checked = False
                HoseConn_RbtnNoHeader.Checked = False
            ElseIf oFormat.Heading = "Below" Then
                HeadingCtlHoseConnector.BtnHeading.Tag = "Below"
                HoseConn_RbtnHeaderDown.Checked = True
                HoseConn_RbtnHeaderUp.Checked = False
                HoseConn_RbtnNoHeader.Checked = False
            ElseIf oFormat.Heading = "NoHeader" Then
                HeadingCtlHoseConnector.BtnHeading.Tag = "NoHeader"
                HoseConn_RbtnNoHeader.Checked = True
                HoseConn_RbtnHeaderUp.Checked = False
                HoseConn_RbtnHeaderDown.Checked = False
            End If
            ' After the checked states are set, all three heading buttons are restyled.
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(HoseConn_RbtnNoHeader)
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(HoseConn_RbtnHeaderUp)
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(HoseConn_RbtnHeaderDown)

            If oFormat.Ascending = True Then
                rBtnHoseConnectorAscending.Checked = True
            Else
                rbtnHoseConnectorDescending.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the format nodes under ConnectorList &gt; HoseConnectorList and empties the hose
    ''' grid, in the same way as the pipe and tube tree.
    ''' </summary>
    Private Sub PopulateHoseConnectorListTreeNodes()
        TreeViewListsNode.Nodes("ConnectorList").Nodes("HoseConnectorList").Nodes.Clear()
        HoseConnectorDataGridColumnView.Rows.Clear()
        HoseConnectorDataGridColumnView.Enabled = True
        Dim defaultFormat As String
        defaultFormat = ListSettings.Lists("HoseConnectorList").DefaultFormat
        Dim oFormats() As Formats
        oFormats = ListSettings.Lists("HoseConnectorList").Format
        For i As Integer = 0 To oFormats.Length - 1
            TreeViewListsNode.Nodes("ConnectorList").Nodes("HoseConnectorList").Nodes.Add(oFormats(i).Name.Replace(" ", ""), oFormats(i).Name)
            ' The default format's node is checked using a match without regard to case; the index
            ' i matches because the node list was cleared first.
            If defaultFormat.ToUpperInvariant = oFormats(i).Name.ToUpperInvariant Then
                TreeViewListsNode.Nodes("ConnectorList").Nodes("HoseConnectorList").Nodes(i).Checked = True
            End If
        Next
    End Sub


End Class
