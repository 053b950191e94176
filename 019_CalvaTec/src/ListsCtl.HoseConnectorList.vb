Imports System.Linq
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD2024_Utility.HydConst
Imports HyDrawCAD2024_Utility.GlobalDirectory
Imports System.Resources
Imports Vst.Library
Imports Vst.Library.PipeSpecLib
Imports System.Windows.Forms.DataGridViewColumn
Imports HyStructures
Imports HyDrawCAD2024.HyStruct2

Partial Public Class ListsCtl
	Inherits System.Windows.Forms.UserControl

	''' <summary>
	''' Edits the hose connector list's columns and options, and the heading position of the parts,
	''' ports, pipe and tube, hose connector and hose assembly lists, by writing straight into
	''' ListSettings.Lists(name).Format(index), with each index read from the Tag of that list's
	''' grid. Grid rows map one to one onto the Columns array of that format, and each editable
	''' cell's Tag holds its last accepted value, which edits compare against and restore on bad
	''' input. The add, delete and move handlers rebuild or rearrange that array, assign it back,
	''' call PopulateHoseConnectorListSettingsValues and then set the selection, and the selection
	''' decides which move and delete buttons are enabled. LineID, From and To rows are kept out of
	''' reordering and deletion, and a click on any data row starts editing at once.
	''' </summary>
	Private Sub HoseConnectorDataGridColumnView_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles HoseConnectorDataGridColumnView.CellMouseClick
		' Header clicks arrive with RowIndex -1, so only clicks on data rows open the editor.
		If e.RowIndex >= 0 Then
			HoseConnectorDataGridColumnView.BeginEdit(True)
		End If
	End Sub

	''' <summary>
	''' Column 1 holds the display name, column 2 the alignment and column 3 the width, and the row
	''' index is also the index into the format's Columns array. Any exception while storing is
	''' swallowed, so the cell's Tag keeps its old value.
	''' </summary>
	Private Sub HoseConnectorDataGridColumnView_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles HoseConnectorDataGridColumnView.CellValueChanged
		Try
			If HoseConnectorDataGridColumnView.CurrentCell Is Nothing Then Exit Sub
			Dim JustListIndex As Integer = HoseConnectorDataGridColumnView.Tag
			' The width check runs before the change check. Example: typing "abc" over a width of
			' 2.5 shows the message and writes 2.5 back from the Tag, which raises this event
			' again; this time the value is numeric and equals the Tag, so nothing is stored.
			If e.ColumnIndex = "3" Then
				If Not IsNumeric(HoseConnectorDataGridColumnView.Rows(e.RowIndex).Cells(3).Value) Then
					MsgBox(resManager.GetString("WidthShouldBeNumeric"), MsgBoxStyle.OkOnly, msgCaption)
					HoseConnectorDataGridColumnView.Rows(e.RowIndex).Cells(3).Value = HoseConnectorDataGridColumnView.Rows(e.RowIndex).Cells(3).Tag
					HoseConnectorDataGridColumnView.ClearSelection()
					HoseConnectorDataGridColumnView.BeginEdit(True)
					Exit Sub
				End If
			End If
			' Settings are written only when the value differs from the last accepted one kept in
			' the Tag.
			If HoseConnectorDataGridColumnView.CurrentCell.Tag <> HoseConnectorDataGridColumnView.CurrentCell.Value Then
				' 1 when oMetric is False and 0 otherwise, the same mapping the add handler uses
				' with its non-metric and metric default widths.
				Dim UnitType As Settings.EnumUnitType = IIf(oMetric = False, 1, 0)
				If e.ColumnIndex = "1" Then ' Display Name

					' A blank or whitespace-only name is rejected without touching settings or the
					' Tag, and the editor reopens so the user can retype it.
					If String.IsNullOrEmpty(Trim(HoseConnectorDataGridColumnView.Rows(e.RowIndex).Cells(1).Value)) Then
						MsgBox(resManager.GetString("DisplayNameShouldNotBeBlank"), MsgBoxStyle.OkOnly, msgCaption)
						HoseConnectorDataGridColumnView.ClearSelection()
						HoseConnectorDataGridColumnView.BeginEdit(True)
					Else
						Try
							ListSettings.Lists("HoseConnectorList").Format(JustListIndex).Columns(e.RowIndex).Name = CStr(HoseConnectorDataGridColumnView.Rows(e.RowIndex).Cells(1).Value)
							' The Tag is advanced only after the store succeeds, so a failed store
							' is retried on the next differing edit.
							HoseConnectorDataGridColumnView.Rows(e.RowIndex).Cells(1).Tag = HoseConnectorDataGridColumnView.Rows(e.RowIndex).Cells(1).Value
						Catch
						End Try
					End If

				ElseIf e.ColumnIndex = "2" Then
					Dim fAlignment As String = HoseConnectorDataGridColumnView.Rows(e.RowIndex).Cells(2).Value
					Dim listAlignmnet As New ListAlignmnet
					' The grid keeps the displayed alignment text, while settings receive the
					' internal name returned by GetAlignmentInternalName.
					Dim InternalVal As String = listAlignmnet.GetAlignmentInternalName(fAlignment)
					listAlignmnet = Nothing
					Try
						ListSettings.Lists("HoseConnectorList").Format(JustListIndex).Columns(e.RowIndex).ColAlignment = InternalVal
						HoseConnectorDataGridColumnView.Rows(e.RowIndex).Cells(2).Tag = HoseConnectorDataGridColumnView.Rows(e.RowIndex).Cells(2).Value
					Catch
					End Try
				ElseIf e.ColumnIndex = "3" Then

					Try
						' The width is stored together with the unit type, so the typed number is
						' read in the drawing's current unit system.
						ListSettings.Lists("HoseConnectorList").Format(JustListIndex).Columns(e.RowIndex).SetWidthInCurrentUnit(UnitType, HoseConnectorDataGridColumnView.Rows(e.RowIndex).Cells(3).Value)
						HoseConnectorDataGridColumnView.Rows(e.RowIndex).Cells(3).Tag = HoseConnectorDataGridColumnView.Rows(e.RowIndex).Cells(3).Value
					Catch
					End Try
				End If
			End If
		Catch
		End Try
	End Sub

    ''' <summary>
    ''' Sets the move and delete buttons from the selected row's cell 0 Tag and those of its
    ''' neighbours. Example with rows LineID, Size, Desc, From, To: selecting Size disables Move Up
    ''' because LineID is above it, selecting Desc disables Move Down because From is below it, and
    ''' selecting From disables all three buttons.
    ''' </summary>
    Private Sub HoseConnectorDataGridColumnView_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HoseConnectorDataGridColumnView.SelectionChanged
        If HoseConnectorDataGridColumnView.SelectedRows.Count = 0 Then Exit Sub

        Dim iRow As Integer = HoseConnectorDataGridColumnView.SelectedRows(0).Index

        ' A row without a Tag in cell 0 leaves the buttons as they were.
        If HoseConnectorDataGridColumnView.Rows(iRow).Cells(0).Tag Is Nothing Then Exit Sub
        Dim sTagCode As String = HoseConnectorDataGridColumnView.Rows(iRow).Cells(0).Tag.ToString.ToUpperInvariant
        Dim sTagCodePrev As String = ""
        Dim sTagCodeNext As String = ""
        If iRow >= 1 Then sTagCodePrev = HoseConnectorDataGridColumnView.Rows(iRow - 1).Cells(0).Tag.ToString.ToUpperInvariant
        If iRow < HoseConnectorDataGridColumnView.Rows.Count - 1 Then
            sTagCodeNext = HoseConnectorDataGridColumnView.Rows(iRow + 1).Cells(0).Tag.ToString.ToUpperInvariant
        End If
        ' LineID, From and To rows can be neither moved nor deleted.
        If sTagCode = "LINEID" Or sTagCode = "TO" Or sTagCode = "FROM" Then
            HoseConnectorMoveUpBtn.Enabled = False
            HoseConnectorMoveDownBtn.Enabled = False
            HoseConnectorDeleteColumnBtn.Enabled = False
        Else
            HoseConnectorDeleteColumnBtn.Enabled = True
            ' No column can move above LineID.
            If sTagCodePrev = "LINEID" Then
                HoseConnectorMoveUpBtn.Enabled = False
            Else
                HoseConnectorMoveUpBtn.Enabled = True
            End If

            ' No column can move below From or To, so those stay at the end.
            If sTagCodeNext = "FROM" Or sTagCodeNext = "TO" Then
                HoseConnectorMoveDownBtn.Enabled = False
            Else
                HoseConnectorMoveDownBtn.Enabled = True
            End If
        End If
        ' The first and last rows always have the move button toward the edge disabled, whatever
        ' their codes.
        If iRow = 0 Then HoseConnectorMoveUpBtn.Enabled = False
        If iRow = HoseConnectorDataGridColumnView.Rows.Count - 1 Then HoseConnectorMoveDownBtn.Enabled = False
    End Sub

#Region "HoseConnector"
    ''' <summary>
    ''' Rebuilds the Columns array from the selection dialog in a fixed order: LineID first, then
    ''' existing columns that are still checked in their original order, then newly checked standard
    ''' columns, then newly checked design properties, then From and To. If the dialog is not
    ''' confirmed with OK, nothing changes.
    ''' </summary>
    Private Sub HoseConnectorAddNewBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HoseConnectorAddNewBtn.Click
        ' The parts list text size is used as the width of one character when estimating default
        ' column widths.
        Dim PartListTxtSize As Double = CDbl(PartListTextSize.Text.ToString.Trim)
        Dim UnitType As Settings.EnumUnitType
        Dim DefaultColumnWidth As Double
        ' The two default widths are the same physical size: 2.5 × 25.4 = 63.5.
        If oMetric = False Then
            UnitType = Settings.EnumUnitType.kImperial
            DefaultColumnWidth = 2.5
        Else
            UnitType = Settings.EnumUnitType.kMetric
            DefaultColumnWidth = 63.5
        End If

        Dim JustListIndex As Integer = 0
        JustListIndex = HoseConnectorDataGridColumnView.Tag
        Dim amFcstColumns() As Columns = ListSettings.Lists("HoseConnectorList").Format(JustListIndex).Columns
        Dim DSelectPortColumnsForm = New DSelectPortColumns(amFcstColumns, "HoseConnectorList")
        DSelectPortColumnsForm.Text = resManager.GetString("SelectHoseConnectorListColumns")
        If DSelectPortColumnsForm.ShowDialog(Me) = DialogResult.OK Then

            Dim checkedItems As Windows.Forms.CheckedListBox.CheckedItemCollection = DSelectPortColumnsForm.CheckedListBox1.CheckedItems
            ' A VB array bound is the upper index, so this array has checked + design + 3 slots,
            ' leaving room for LineID, From and To. Example: 4 checked standard and 1 checked
            ' design item give 8 slots, and unused slots are trimmed later.
            Dim newColumns(checkedItems.Count + DSelectPortColumnsForm.chkListDesignProps.CheckedItems.Count + 2) As Columns
            Dim col As Columns = Nothing
            Dim count As Integer = 0
            Dim newColAdded As Boolean = False
            ' The first pass keeps existing column objects, with their names, alignments and
            ' widths, for every column still checked in its own list: design properties are
            ' checked against chkListDesignProps and all others against CheckedListBox1.
            For i As Integer = 0 To amFcstColumns.Length - 1
                ' LineID is always kept and placed in slot 0.
                If amFcstColumns(i).InternalName = "LineID" Then
                    col = New Columns
                    col = amFcstColumns(i)
                    For shiftPos As Integer = count To 1 Step -1
                        newColumns(shiftPos) = newColumns(shiftPos - 1)
                    Next
                    newColumns(0) = col
                    count += 1
                Else
                    If amFcstColumns(i).IsDesignProperty Then
                        If ItemIsChecked(amFcstColumns(i), DSelectPortColumnsForm.chkListDesignProps.CheckedItems) Then
                            newColumns(count) = (amFcstColumns(i))
                            count += 1
                        End If
                    Else
                        If ItemIsChecked(amFcstColumns(i), checkedItems) Then
                            newColumns(count) = (amFcstColumns(i))
                            count += 1
                        End If
                    End If
                End If
            Next

            ' The second pass adds checked standard columns not already present; item.Item(1) is
            ' matched as the internal name and item.Item(2) is used as the display name.
            For Each item In checkedItems
                Dim colList = newColumns.Where(Function(x) x IsNot Nothing AndAlso x.InternalName = item.Item(1).ToString())
                If colList IsNot Nothing Then
                    'New column will be added only when column with same name is not present in newColumn array 
                    If colList.Count = 1 AndAlso colList.Last.IsDesignProperty = False Then
                        Continue For
                    ElseIf colList.Count = 2 Then
                        Continue For
                    End If
                End If

                col = New Columns
                col.InternalName = item.Item(1).ToString
                For iCol = 0 To amFcstColumns.Length - 1
                    ' A column whose internal name matches an existing one takes over its
                    ' alignment, name and width in the current unit.
                    If col.InternalName = amFcstColumns(iCol).InternalName Then
                        col.ColAlignment = amFcstColumns(iCol).ColAlignment
                        col.Name = amFcstColumns(iCol).Name
                        col.SetWidthInCurrentUnit(UnitType, amFcstColumns(iCol).GetWidthinCurrentUnit(UnitType))
                        Exit For
                    Else
                        col.Name = item.Item(2).ToString
                        col.ColAlignment = "Left"
                        ' Default width is name length × text size, capped at the default. Example
                        ' with text size 0.125: "Description" gives 11 × 0.125 = 1.375, while a
                        ' 25-character name gives 3.125, which is capped to 2.5.
                        If col.Name.Length * PartListTxtSize > DefaultColumnWidth Then
                            col.SetWidthInCurrentUnit(UnitType, DefaultColumnWidth)
                        Else
                            col.SetWidthInCurrentUnit(UnitType, col.Name.Length * PartListTxtSize)
                        End If
                    End If
                Next

                newColumns(count) = (col)
                count += 1
            Next

            ' The third pass does the same for checked design properties, skipping those already
            ' present as design columns.
            checkedItems = DSelectPortColumnsForm.chkListDesignProps.CheckedItems
            For Each item In checkedItems
                Dim colList = newColumns.Where(Function(x) x IsNot Nothing AndAlso x.InternalName = item.Item(1).ToString())
                If colList IsNot Nothing Then
                    'New column will be added only when column with same name is not present in newColumn array 
                    If colList.Count = 1 AndAlso colList.Last.IsDesignProperty Then
                        Continue For
                    ElseIf colList.Count = 2 Then
                        Continue For
                    End If
                End If

                col = New Columns
                col.InternalName = item.Item(1).ToString
                ' Marking the column as a design property lets a standard and a design column
                ' share one internal name.
                col.IsDesignProperty = True
                For iCol = 0 To amFcstColumns.Length - 1
                    If col.InternalName = amFcstColumns(iCol).InternalName Then
                        col.ColAlignment = amFcstColumns(iCol).ColAlignment
                        col.Name = amFcstColumns(iCol).Name
                        Exit For
                    Else
                        col.Name = item.Item(2).ToString
                        col.ColAlignment = "Left"
                    End If
                Next
                ' Design columns always get the name-length width, capped as above, even when an
                ' existing column matched.
                If col.Name.Length * PartListTxtSize > DefaultColumnWidth Then
                    col.SetWidthInCurrentUnit(UnitType, DefaultColumnWidth)
                Else
                    col.SetWidthInCurrentUnit(UnitType, col.Name.Length * PartListTxtSize)
                End If

                newColumns(count) = (col)
                count += 1
            Next

            ' From and To are appended last in their existing order, which keeps them below every
            ' other column.
            For iCol = 0 To amFcstColumns.Length - 1
                col = New Columns
                col = amFcstColumns(iCol)
                If amFcstColumns(iCol).InternalName = "From" Then
                    newColumns(count) = col
                    count += 1
                ElseIf amFcstColumns(iCol).InternalName = "To" Then
                    newColumns(count) = col
                    count += 1
                End If
            Next

            ' Trims unused trailing slots from the end. Example: 8 slots with 6 filled have slots
            ' 7 and 6 empty, so the upper bound shrinks to 6 and then 5, leaving 6 columns. An
            ' empty slot 0 shrinks the array to zero length and ends the loop.
            For iCol = newColumns.Length - 1 To 0 Step -1
                If newColumns(iCol) Is Nothing Then
                    ReDim Preserve newColumns(iCol - 1)
                    If iCol = 0 Then Exit For
                End If
            Next
            ' The new array replaces the format's columns, and the refresh runs with the same
            ' index.
            ListSettings.Lists("HoseConnectorList").Format(JustListIndex).Columns = newColumns
            PopulateHoseConnectorListSettingsValues(JustListIndex)
        End If
        DSelectPortColumnsForm.Dispose()
    End Sub

    ''' <summary>
    ''' Removes the selected row's column from the format. With no selection the current row is
    ''' used, and with no rows nothing happens.
    ''' </summary>
    Private Sub HoseConnectorDeleteColumnBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HoseConnectorDeleteColumnBtn.Click
        If HoseConnectorDataGridColumnView.RowCount = 0 Then Exit Sub
        If HoseConnectorDataGridColumnView.SelectedRows.Count = 0 Then
            HoseConnectorDataGridColumnView.CurrentRow.Selected = True
        End If
        Dim JustListIndex As Integer = HoseConnectorDataGridColumnView.Tag
        Dim rowIndex As Integer = HoseConnectorDataGridColumnView.SelectedRows(0).Index
        Dim amFcstColumns() As Columns = ListSettings.Lists("HoseConnectorList").Format(JustListIndex).Columns
        ' Columns after the deleted one shift down by one, and the last slot is then cut off.
        ' Example: deleting index 1 of 5 moves indices 2 to 4 into 1 to 3 and leaves 4 columns.
        ' Deleting the last row needs no shift because the cut removes it.
        If rowIndex < amFcstColumns.Length - 1 Then
            Dim tempColumn As Columns = amFcstColumns(rowIndex)
            For i As Integer = rowIndex + 1 To amFcstColumns.Length - 1
                amFcstColumns(i - 1) = amFcstColumns(i)
            Next
        End If
        ReDim Preserve amFcstColumns(amFcstColumns.Length - 2)
        ListSettings.Lists("HoseConnectorList").Format(JustListIndex).Columns = amFcstColumns
        PopulateHoseConnectorListSettingsValues(JustListIndex)

        ' Row 0 is deselected, then the row at the old index, which now holds the following
        ' column, is selected if it still exists.
        If rowIndex < HoseConnectorDataGridColumnView.RowCount Then
            HoseConnectorDataGridColumnView.Rows(0).Selected = False
            HoseConnectorDataGridColumnView.Rows(rowIndex).Selected = True
        End If

        ' Once a single row is left, the grid is disabled.
        If HoseConnectorDataGridColumnView.RowCount = 1 Then
            HoseConnectorDataGridColumnView.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Swaps the selected column with the one above it in the format's array, refreshes, and moves
    ''' the selection to follow it. Row 0 cannot move up.
    ''' </summary>
    Private Sub HoseConnectorMoveUpBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HoseConnectorMoveUpBtn.Click
        If HoseConnectorDataGridColumnView.SelectedRows.Count = 0 Then HoseConnectorDataGridColumnView.CurrentRow.Selected = True
        Dim rowIndex As Integer = HoseConnectorDataGridColumnView.SelectedRows(0).Index
        If rowIndex <= 0 Then Exit Sub
        Dim jPartIndex As Integer = HoseConnectorDataGridColumnView.Tag
        Dim amFcstColumns() As Columns = ListSettings.Lists("HoseConnectorList").Format(jPartIndex).Columns

        Dim tempColumn As Columns = amFcstColumns(rowIndex - 1)
        amFcstColumns(rowIndex - 1) = amFcstColumns(rowIndex)
        amFcstColumns(rowIndex) = tempColumn

        ListSettings.Lists("HoseConnectorList").Format(jPartIndex).Columns = amFcstColumns
        PopulateHoseConnectorListSettingsValues(jPartIndex)

        ' Row 0 is deselected before the moved row is selected, so only the moved row stays
        ' selected.
        HoseConnectorDataGridColumnView.Rows(0).Selected = False
        HoseConnectorDataGridColumnView.Rows(rowIndex - 1).Selected = True
    End Sub

    ''' <summary>
    ''' Swaps the selected column with the one below it, refreshes, and selects its new position.
    ''' The last row cannot move down.
    ''' </summary>
    Private Sub HoseConnectorMoveDownBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HoseConnectorMoveDownBtn.Click
        If HoseConnectorDataGridColumnView.SelectedRows.Count = 0 Then HoseConnectorDataGridColumnView.CurrentRow.Selected = True
        Dim jPartIndex As Integer = HoseConnectorDataGridColumnView.Tag
        Dim rowIndex As Integer = HoseConnectorDataGridColumnView.SelectedRows(0).Index
        If rowIndex >= HoseConnectorDataGridColumnView.Rows.Count - 1 Then Exit Sub

        Dim amFcstColumns() As Columns = ListSettings.Lists("HoseConnectorList").Format(jPartIndex).Columns
        Dim tempColumn As Columns = amFcstColumns(rowIndex + 1)
        amFcstColumns(rowIndex + 1) = amFcstColumns(rowIndex)
        amFcstColumns(rowIndex) = tempColumn
        ListSettings.Lists("HoseConnectorList").Format(jPartIndex).Columns = amFcstColumns
        PopulateHoseConnectorListSettingsValues(jPartIndex)

        ' Rows 0 and 2 are deselected before the moved row is selected.
        HoseConnectorDataGridColumnView.Rows(0).Selected = False
        HoseConnectorDataGridColumnView.Rows(2).Selected = False
        HoseConnectorDataGridColumnView.Rows(rowIndex + 1).Selected = True
    End Sub
    ''' <summary>
    ''' Stores the header-unit option for the format indexed by the grid's Tag, and clears it when
    ''' the button is unchecked.
    ''' </summary>
    Private Sub rBtnHoseConnectorHeaderUnit_CheckedChanged(sender As Object, e As EventArgs) Handles rBtnHoseConnectorHeaderUnit.CheckedChanged
        Dim iPartIndex As Integer = HoseConnectorDataGridColumnView.Tag
        If rBtnHoseConnectorHeaderUnit.Checked = True Then
            ListSettings.Lists("HoseConnectorList").Format(iPartIndex).HeaderUnit = True
        Else
            ListSettings.Lists("HoseConnectorList").Format(iPartIndex).HeaderUnit = False
        End If
    End Sub
    ''' <summary>
    ''' Stores the upper-case option for the same format.
    ''' </summary>
    Private Sub HoseConnectorChkUpperCase_CheckedChanged(sender As Object, e As EventArgs) Handles HoseConnectorChkUpperCase.CheckedChanged
        Dim iPartIndex As Integer = HoseConnectorDataGridColumnView.Tag
        If HoseConnectorChkUpperCase.Checked = True Then
            ListSettings.Lists("HoseConnectorList").Format(iPartIndex).UpperCase = True
        Else
            ListSettings.Lists("HoseConnectorList").Format(iPartIndex).UpperCase = False
        End If
    End Sub
    ''' <summary>
    ''' Only the size field of the active unit system is written: TextSizeInch when oMetric is False
    ''' and TextSizeMM otherwise. The other size is left as it was.
    ''' </summary>
    Private Sub HoseConnectorTextSize_ValueChanged(sender As Object, e As EventArgs) Handles HoseConnectorTextSize.ValueChanged
        Dim iPartIndex As Integer = HoseConnectorDataGridColumnView.Tag
        ' With no settings loaded, the value change has no effect.
        If ListSettings IsNot Nothing Then
            If oMetric = False Then
                ListSettings.Lists("HoseConnectorList").Format(iPartIndex).TextSizeInch = Convert.ToDouble(HoseConnectorTextSize.Value)
            Else
                ListSettings.Lists("HoseConnectorList").Format(iPartIndex).TextSizeMM = Convert.ToDouble(HoseConnectorTextSize.Value)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Only the ascending button is handled, so Ascending becomes False whenever that button is
    ''' unchecked.
    ''' </summary>
    Private Sub rBtnHoseConnectorAscending_CheckedChanged(sender As Object, e As EventArgs) Handles rBtnHoseConnectorAscending.CheckedChanged
        Dim iPartIndex As Integer = HoseConnectorDataGridColumnView.Tag
        If rBtnHoseConnectorAscending.Checked = True Then
            ListSettings.Lists("HoseConnectorList").Format(iPartIndex).Ascending = True
        Else
            ListSettings.Lists("HoseConnectorList").Format(iPartIndex).Ascending = False
        End If
        ' Both sort buttons are restyled because a change in one can change the checked state of
        ' the other.
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(rBtnHoseConnectorAscending)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(rbtnHoseConnectorDescending)
    End Sub
    Private Sub HoseConnectorDataGridColumnView_SizeChanged(sender As Object, e As EventArgs) Handles HoseConnectorDataGridColumnView.SizeChanged

    End Sub

    Private Sub GroupLine11_Load(sender As Object, e As EventArgs) Handles GroupLine11.Load

    End Sub

    Private Sub Label12_Click(sender As Object, e As EventArgs) Handles Label12.Click

    End Sub

    Private Sub Label13_Click(sender As Object, e As EventArgs) Handles Label13.Click

    End Sub

#End Region

#Region "Heading"
    ''' <summary>
    ''' Each list has three heading buttons, Above, Below and NoHeader. Only the button that becomes
    ''' checked writes its value, both to its heading control's BtnHeading.Tag and to
    ''' Format(index).Heading for the list whose grid Tag gives the index.
    ''' </summary>
    Private Sub RbtnHeaderUp_CheckedChanged(sender As Object, e As EventArgs) Handles Part_RbtnHeaderUp.CheckedChanged
        Dim JustListIndex As Integer = PartListDataGridColumnView.Tag
        If Part_RbtnHeaderUp.Checked Then
            HeadingCtlPart.BtnHeading.Tag = "Above"
            ListSettings.Lists("PartsList").Format(JustListIndex).Heading = "Above"
        End If
        ' Restyling runs on both checking and unchecking, so the button that loses the check is
        ' redrawn too.
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Part_RbtnHeaderUp)

    End Sub

    Private Sub Part_RbtnHeaderDown_CheckedChanged(sender As Object, e As EventArgs) Handles Part_RbtnHeaderDown.CheckedChanged
        Dim JustListIndex As Integer = PartListDataGridColumnView.Tag
        If Part_RbtnHeaderDown.Checked Then
            HeadingCtlPart.BtnHeading.Tag = "Below"
            ListSettings.Lists("PartsList").Format(JustListIndex).Heading = "Below"
        End If

        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Part_RbtnHeaderDown)
    End Sub

    Private Sub Part_RbtnNoHeader_CheckedChanged(sender As Object, e As EventArgs) Handles Part_RbtnNoHeader.CheckedChanged
        Dim JustListIndex As Integer = PartListDataGridColumnView.Tag
        If Part_RbtnNoHeader.Checked Then
            HeadingCtlPart.BtnHeading.Tag = "NoHeader"
            ListSettings.Lists("PartsList").Format(JustListIndex).Heading = "NoHeader"
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Part_RbtnNoHeader)

    End Sub
    ''' <summary>
    ''' The ports list takes its format index from PortListDataGridView and writes the same three
    ''' heading values.
    ''' </summary>
    Private Sub Port_RbtnHeaderUp_CheckedChanged(sender As Object, e As EventArgs) Handles Port_RbtnHeaderUp.CheckedChanged
        Dim JustListIndex As Integer = PortListDataGridView.Tag
        If Port_RbtnHeaderUp.Checked Then
            HeadingCtlPort.BtnHeading.Tag = "Above"
            ListSettings.Lists("PortsList").Format(JustListIndex).Heading = "Above"
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Port_RbtnHeaderUp)
    End Sub

    Private Sub Port_RbtnHeaderDown_CheckedChanged(sender As Object, e As EventArgs) Handles Port_RbtnHeaderDown.CheckedChanged
        Dim JustListIndex As Integer = PortListDataGridView.Tag
        If Port_RbtnHeaderDown.Checked Then
            HeadingCtlPort.BtnHeading.Tag = "Below"
            ListSettings.Lists("PortsList").Format(JustListIndex).Heading = "Below"
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Port_RbtnHeaderDown)
    End Sub

    Private Sub Port_RbtnNoHeader_CheckedChanged(sender As Object, e As EventArgs) Handles Port_RbtnNoHeader.CheckedChanged
        Dim JustListIndex As Integer = PortListDataGridView.Tag
        If Port_RbtnNoHeader.Checked Then
            HeadingCtlPort.BtnHeading.Tag = "NoHeader"
            ListSettings.Lists("PortsList").Format(JustListIndex).Heading = "NoHeader"
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Port_RbtnNoHeader)
    End Sub
    ''' <summary>
    ''' The pipe and tube list takes its index from Pipe_TubeDataGridColumnView.
    ''' </summary>
    Private Sub Pipe_RbtnHeaderUp_CheckedChanged(sender As Object, e As EventArgs) Handles Pipe_RbtnHeaderUp.CheckedChanged
        Dim JustListIndex As Integer = Pipe_TubeDataGridColumnView.Tag
        If Pipe_RbtnHeaderUp.Checked Then
            HeadingCtlPipe_Tube.BtnHeading.Tag = "Above"
            ListSettings.Lists("PipeAndTubeList").Format(JustListIndex).Heading = "Above"
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Pipe_RbtnHeaderUp)

    End Sub

    Private Sub Pipe_RbtnHeaderDown_CheckedChanged(sender As Object, e As EventArgs) Handles Pipe_RbtnHeaderDown.CheckedChanged
        Dim JustListIndex As Integer = Pipe_TubeDataGridColumnView.Tag
        If Pipe_RbtnHeaderDown.Checked Then
            HeadingCtlPipe_Tube.BtnHeading.Tag = "Below"
            ListSettings.Lists("PipeAndTubeList").Format(JustListIndex).Heading = "Below"
        End If

        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Pipe_RbtnHeaderDown)
    End Sub

    Private Sub Pipe_RbtnNoHeader_CheckedChanged(sender As Object, e As EventArgs) Handles Pipe_RbtnNoHeader.CheckedChanged
        Dim JustListIndex As Integer = Pipe_TubeDataGridColumnView.Tag
        If Pipe_RbtnNoHeader.Checked Then
            HeadingCtlPipe_Tube.BtnHeading.Tag = "NoHeader"
            ListSettings.Lists("PipeAndTubeList").Format(JustListIndex).Heading = "NoHeader"
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Pipe_RbtnNoHeader)

    End Sub
    ''' <summary>
    ''' The hose connector list uses the same grid Tag index as the column handlers above, so
    ''' heading and columns change one format.
    ''' </summary>
    Private Sub Hose_RbtnHeaderUp_CheckedChanged(sender As Object, e As EventArgs) Handles HoseConn_RbtnHeaderUp.CheckedChanged
        Dim JustListIndex As Integer = HoseConnectorDataGridColumnView.Tag
        If HoseConn_RbtnHeaderUp.Checked Then
            HeadingCtlHoseConnector.BtnHeading.Tag = "Above"
            ListSettings.Lists("HoseConnectorList").Format(JustListIndex).Heading = "Above"
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(HoseConn_RbtnHeaderUp)

    End Sub

    Private Sub Hose_RbtnHeaderDown_CheckedChanged(sender As Object, e As EventArgs) Handles HoseConn_RbtnHeaderDown.CheckedChanged
        Dim JustListIndex As Integer = HoseConnectorDataGridColumnView.Tag
        If HoseConn_RbtnHeaderDown.Checked Then
            HeadingCtlHoseConnector.BtnHeading.Tag = "Below"
            ListSettings.Lists("HoseConnectorList").Format(JustListIndex).Heading = "Below"
        End If

        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(HoseConn_RbtnHeaderDown)
    End Sub

    Private Sub Hose_RbtnNoHeader_CheckedChanged(sender As Object, e As EventArgs) Handles HoseConn_RbtnNoHeader.CheckedChanged
        Dim JustListIndex As Integer = HoseConnectorDataGridColumnView.Tag
        If HoseConn_RbtnNoHeader.Checked Then
            HeadingCtlHoseConnector.BtnHeading.Tag = "NoHeader"
            ListSettings.Lists("HoseConnectorList").Format(JustListIndex).Heading = "NoHeader"
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(HoseConn_RbtnNoHeader)

    End Sub
    ''' <summary>
    ''' The hose assembly list takes its index from HoseAssemblyListDataGridView and sets
    ''' HeadingCtlHose.
    ''' </summary>
    Private Sub HoseAssembly_RbtnHeaderUp_CheckedChanged(sender As Object, e As EventArgs) Handles HoseAssembly_RbtnHeaderUp.CheckedChanged
        Dim JustListIndex As Integer = HoseAssemblyListDataGridView.Tag
        If HoseAssembly_RbtnHeaderUp.Checked Then
            HeadingCtlHose.BtnHeading.Tag = "Above"
            ListSettings.Lists("HoseAssemblyList").Format(JustListIndex).Heading = "Above"
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(HoseAssembly_RbtnHeaderUp)
    End Sub

    Private Sub HoseAssembly_RbtnHeaderDown_CheckedChanged(sender As Object, e As EventArgs) Handles HoseAssembly_RbtnHeaderDown.CheckedChanged
        Dim JustListIndex As Integer = HoseAssemblyListDataGridView.Tag
        If HoseAssembly_RbtnHeaderDown.Checked Then
            HeadingCtlHose.BtnHeading.Tag = "Below"
            ListSettings.Lists("HoseAssemblyList").Format(JustListIndex).Heading = "Below"
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(HoseAssembly_RbtnHeaderDown)
    End Sub

    Private Sub HoseAssembly_RbtnNoHeader_CheckedChanged(sender As Object, e As EventArgs) Handles HoseAssembly_RbtnNoHeader.CheckedChanged
        Dim JustListIndex As Integer = HoseAssemblyListDataGridView.Tag
        If HoseAssembly_RbtnNoHeader.Checked Then
            HeadingCtlHose.BtnHeading.Tag = "NoHeader"
            ListSettings.Lists("HoseAssemblyList").Format(JustListIndex).Heading = "NoHeader"
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(HoseAssembly_RbtnNoHeader)
    End Sub
#End Region
End Class
