Imports System.Collections.Generic
Imports System.Data
Imports HyDrawCAD2024_Utility
Imports VestLocalization
Partial Public Class ListsCtl
    Inherits System.Windows.Forms.UserControl

#Region "Parts List"

    ''' <summary>
    ''' Only the text size for the current unit system is changed, so the inch and MM sizes of a
    ''' format are kept apart.
    ''' </summary>
    Private Sub PartListTextSize_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PartListTextSize.ValueChanged

        Dim iNodeIndex As Integer = CType(PartListDataGridColumnView.Tag, Integer)

        ' The ListSettings check lets the event fire before any settings are loaded, for example
        ' while the control is set up, without failing.
        If ListSettings IsNot Nothing Then
            If Not oMetric Then
                ListSettings.Lists("PartsList").Format(iNodeIndex).TextSizeInch = PartListTextSize.Value
            Else
                ListSettings.Lists("PartsList").Format(iNodeIndex).TextSizeMM = PartListTextSize.Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' This also runs when the Descending button is checked, because checking it unchecks this one,
    ''' so a single handler keeps Ascending in step for both buttons.
    ''' </summary>
    Private Sub rBtnPartListAscending_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rBtnPartListAscending.CheckedChanged
        Dim iNodeIndex As Integer = CType(PartListDataGridColumnView.Tag, Integer)
        If rBtnPartListAscending.Checked = True Then
            ListSettings.Lists("PartsList").Format(iNodeIndex).Ascending = True
        Else
            ListSettings.Lists("PartsList").Format(iNodeIndex).Ascending = False
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(rBtnPartListAscending)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(rbtnPartListDescending)
    End Sub


    Private Sub PartListExcelPathTxt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PartListExcelPathTxt.TextChanged
        Dim iNodeIndex As Integer = CType(PartListDataGridColumnView.Tag, Integer)
        ' The text is stored as typed; nothing here checks that the path exists.
        ListSettings.Lists("PartsList").Format(iNodeIndex).TemplatePath = PartListExcelPathTxt.Text
    End Sub

    Private Sub PartListStartColTxt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PartListStartColTxt.TextChanged
        Dim iNodeIndex As Integer = CType(PartListDataGridColumnView.Tag, Integer)
        ListSettings.Lists("PartsList").Format(iNodeIndex).StartColumn = PartListStartColTxt.Text
    End Sub

    Private Sub PartListStartRowTxt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PartListStartRowTxt.TextChanged
        Dim iNodeIndex As Integer = CType(PartListDataGridColumnView.Tag, Integer)
        ListSettings.Lists("PartsList").Format(iNodeIndex).StartRow = PartListStartRowTxt.Text

    End Sub

#End Region

#Region " PortsList "

    ''' <summary>
    ''' Rebuilds the format nodes under the "PortsList" tree node. Each node's key is the format
    ''' name with spaces removed and its text is the full name; only the node whose name matches
    ''' DefaultFormat, ignoring case, is checked.
    ''' </summary>
    Public Sub PopulatePortListTreeNodes()
        ' The node list is cleared first so that Nodes(i) below refers to the node just added for
        ' arrFormat(i).
        TreeViewListsNode.Nodes("PortsList").Nodes.Clear()
        PortListDataGridView.Rows.Clear()
        PortListDataGridView.Enabled = True
        Dim sDefaultFormat As String = ListSettings.Lists("PortsList").DefaultFormat
        Dim arrFormat As Formats() = ListSettings.Lists("PortsList").Format
        For i As Integer = 0 To arrFormat.Length - 1
            TreeViewListsNode.Nodes("PortsList").Nodes.Add((arrFormat(i).Name).Replace(" ", ""), arrFormat(i).Name)
            If sDefaultFormat.ToUpperInvariant = arrFormat(i).Name.ToUpperInvariant Then
                TreeViewListsNode.Nodes("PortsList").Nodes(i).Checked = True
            Else
                TreeViewListsNode.Nodes("PortsList").Nodes(i).Checked = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads one ports list format into the grid and the option controls. The Tag is set before the
    ''' controls are changed, so the CheckedChanged and ValueChanged handlers that fire write into
    ''' this same format. Edits later use the grid row number as the index into Columns, so rows
    ''' match columns only while every column has an internal name.
    ''' </summary>
    Private Sub PopulatePortsListSettingsValues(ByVal oNodeIndex As Integer)
        Dim oColumns As Columns()
        Dim oFormat As Formats
        Dim uType As Settings.EnumUnitType
        If Not oMetric Then
            uType = Settings.EnumUnitType.Inch
        Else
            uType = Settings.EnumUnitType.MM
        End If
        oFormat = ListSettings.Lists("PortsList").Format(oNodeIndex)
        If oFormat IsNot Nothing Then
            ' This must come before the radio buttons, check box and text size below are set,
            ' because their handlers read this Tag.
            PortListDataGridView.Tag = oNodeIndex
            PortListGroup.Text = resManager.GetString("PortsList") & " : " & oFormat.Name
            oColumns = oFormat.Columns
            PortListDataGridView.Rows.Clear()
            Dim sAttributeValue As String
            ' When NewfSettings.oprop is Nothing no rows are added, so the grid stays empty.
            If NewfSettings.oprop IsNot Nothing Then
                For iRow As Integer = 0 To oColumns.Length - 1
                    sAttributeValue = System.String.Empty
                    If oColumns(iRow).InternalName <> String.Empty Then
                        ' A grid column is added only when the grid has none.
                        If PortListDataGridView.Columns.Count = 0 Then
                            PortListDataGridView.Columns.Add(oColumns(iRow).InternalName.ToString(), oColumns(iRow).Name)
                        End If
                        Dim newRow As Integer = PortListDataGridView.Rows.Add()
                        If oColumns(iRow).IsDesignProperty = False Then
                            ' A first display name comes from the component data. The DataTable
                            ' lookup below replaces it, and any failure or a missing or null
                            ' DisplayName gives an empty string.
                            sAttributeValue = CommonFunc.GetComponentDataObject().GetPropertyDisplayname(oColumns(iRow).InternalName)
                            Try
                                ' Single quotes are doubled for DataTable.Select filter syntax.
                                ' For example, an internal name O'Ring becomes the filter
                                ' InternalName ='O''Ring'.
                                Dim clmrow() As DataRow = NewfSettings.oprop.Select("InternalName ='" & oColumns(iRow).InternalName.Replace("'", "''") & "'")
                                If clmrow.Length > 0 Then
                                    If Not IsDBNull(clmrow(0)("DisplayName")) Then
                                        sAttributeValue = CStr(clmrow(0)("DisplayName"))
                                    Else
                                        sAttributeValue = System.String.Empty
                                    End If
                                Else
                                    sAttributeValue = System.String.Empty
                                End If
                            Catch
                                sAttributeValue = System.String.Empty
                            End Try
                        Else
                            sAttributeValue = CommonFunc.GetComponentDataObject().GetDesignPropertyDisplayName(oColumns(iRow).InternalName)
                        End If
                        ' When no display name is found, the internal name is shown instead. The
                        ' cell Tag is always the internal name, and the button logic checks it.
                        If sAttributeValue = System.String.Empty Then
                            PortListDataGridView.Rows(newRow).Cells(0).Tag = oColumns(iRow).InternalName
                            PortListDataGridView.Rows(newRow).Cells(0).Value = oColumns(iRow).InternalName
                        Else
                            PortListDataGridView.Rows(newRow).Cells(0).Tag = oColumns(iRow).InternalName
                            PortListDataGridView.Rows(newRow).Cells(0).Value = sAttributeValue
                        End If
                        If sAttributeValue = System.String.Empty Then
                            PortListDataGridView.Rows(newRow).Cells(1).Tag = oColumns(iRow).Name
                            PortListDataGridView.Rows(newRow).Cells(1).Value = oColumns(iRow).Name
                        Else
                            PortListDataGridView.Rows(newRow).Cells(1).Tag = oColumns(iRow).Name
                            PortListDataGridView.Rows(newRow).Cells(1).Value = oColumns(iRow).Name
                        End If
                        ' The alignment is stored by internal name; the resource lookup shows its
                        ' localized form, and GetAlignmentInternalName maps it back when it is
                        ' edited.
                        If resManager.GetString(oColumns(iRow).ColAlignment) <> String.Empty Then
                            PortListDataGridView.Rows(newRow).Cells(2).Value = resManager.GetString(oColumns(iRow).ColAlignment)
                        Else
                            PortListDataGridView.Rows(newRow).Cells(2).Value = oColumns(iRow).ColAlignment
                        End If


                        PortListDataGridView.Rows(newRow).Cells(3).Value = oColumns(iRow).GetWidthinCurrentUnit(uType)
                        ' The width is saved as the Tag so that a non-numeric edit can be put back
                        ' to this value.
                        PortListDataGridView.Rows(newRow).Cells(3).Tag = PortListDataGridView.Rows(newRow).Cells(3).Value
                    End If
                Next

            End If
            PortListAddNewBtn.Enabled = True
            ' Called directly to set the Move, Delete and Add buttons for the rows just loaded.
            PortListDataGridView_SelectionChanged(Nothing, Nothing)
            If oFormat.HeaderUnit = True Then
                rBtnPortListHeaderUnit.Checked = True
            Else
                rBtnPortListPropertyUnit.Checked = True
            End If
            If oFormat.UpperCase = True Then
                PortListChkUpperCase.Checked = True
            Else
                PortListChkUpperCase.Checked = False
            End If

            If uType = Settings.EnumUnitType.Inch Then
                ' Setting NumericUpDown.Value outside its Minimum and Maximum throws an
                ' ArgumentOutOfRangeException.
                PortListTextSize.Value = oFormat.TextSizeInch
            Else
                PortListTextSize.Value = oFormat.TextSizeMM
            End If
            ' Any Heading value other than "Above", "Below" or "NoHeader" leaves the three radio
            ' buttons and the heading button Tag as they were.
            If oFormat.Heading = "Above" Then
                Port_RbtnHeaderUp.Checked = True
                Port_RbtnHeaderDown.Checked = False
                Port_RbtnNoHeader.Checked = False
                Me.HeadingCtlPart.BtnHeading.Tag = "Above"
            ElseIf oFormat.Heading = "Below" Then
                Port_RbtnHeaderDown.Checked = True
                Port_RbtnHeaderUp.Checked = False
                Port_RbtnNoHeader.Checked = False
                Me.HeadingCtlPart.BtnHeading.Tag = "Below"
            ElseIf oFormat.Heading = "NoHeader" Then
                Port_RbtnNoHeader.Checked = True
                Port_RbtnHeaderUp.Checked = False
                Port_RbtnHeaderDown.Checked = False
                Me.HeadingCtlPart.BtnHeading.Tag = "NoHeader"
            End If
            Call CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Port_RbtnNoHeader)
            Call CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Port_RbtnHeaderUp)
            Call CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Port_RbtnHeaderDown)
            If oFormat.Ascending = True Then
                rBtnPortListAscending.Checked = True
            Else
                rBtnPortListDescending.Checked = True
            End If
        End If
    End Sub

    Private Sub PortListDataGridView_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles PortListDataGridView.CellMouseClick
        ' Clicks on the column header (row -1) are ignored; on a data cell the editor opens with
        ' its text selected.
        If e.RowIndex >= 0 Then
            PortListDataGridView.BeginEdit(True)
        End If
    End Sub

    ''' <summary>
    ''' Writes a grid edit back into the Columns entry at the same row. Cell 0 edits are never
    ''' saved, and any exception is swallowed.
    ''' </summary>
    Private Sub PortListDataGridView_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles PortListDataGridView.CellValueChanged
        Try
            If PortListDataGridView.CurrentCell Is Nothing Then Exit Sub
            Dim nodeindex As Integer = CType(PortListDataGridView.Tag, Integer)
            Dim unit As Settings.EnumUnitType
            If e.ColumnIndex = 3 Then
                ' A non-numeric width puts the cell back to its Tag. That raises this event again,
                ' but the restored value is numeric and equals the Tag, so nothing is written.
                If Not IsNumeric(PortListDataGridView.Rows(e.RowIndex).Cells(3).Value) Then
                    MsgBox(resManager.GetString("WidthShouldBeNumeric"), MsgBoxStyle.OkOnly, msgCaption)
                    PortListDataGridView.Rows(e.RowIndex).Cells(3).Value = PortListDataGridView.Rows(e.RowIndex).Cells(3).Tag
                    PortListDataGridView.ClearSelection()
                    PortListDataGridView.BeginEdit(True)
                    Exit Sub
                End If
            End If
            ' The Tag holds the last accepted value, so an edit that ends on the same text does
            ' not write anything.
            If PortListDataGridView.CurrentCell.Tag <> PortListDataGridView.CurrentCell.Value Then
                If Not oMetric Then
                    unit = Settings.EnumUnitType.Inch
                Else
                    unit = Settings.EnumUnitType.MM
                End If
                If e.ColumnIndex = 1 Then
                    ' A blank heading is refused. The model and the Tag keep the old name while
                    ' the editor reopens.
                    If String.IsNullOrEmpty(Trim(CType(PortListDataGridView.Rows(e.RowIndex).Cells(1).Value, String))) Then
                        MsgBox(resManager.GetString("DisplayNameShouldNotBeBlank"), MsgBoxStyle.OkOnly, msgCaption)
                        PortListDataGridView.ClearSelection()
                        PortListDataGridView.BeginEdit(True)
                    Else
                        ListSettings.Lists("PortsList").Format(nodeindex).Columns(e.RowIndex).Name = CType(PortListDataGridView.Rows(e.RowIndex).Cells(1).Value, String)
                        PortListDataGridView.Rows(e.RowIndex).Cells(1).Tag = PortListDataGridView.Rows(e.RowIndex).Cells(1).Value
                    End If
                ElseIf e.ColumnIndex = 2 Then
                    ' The grid shows localized alignment text, so it is turned back into its
                    ' internal name before it is stored.
                    Dim sAlignment As String = CType(PortListDataGridView.Rows(e.RowIndex).Cells(2).Value, String)
                    Dim oList As New ListAlignmnet
                    Dim sAlignmnt As String = oList.GetAlignmentInternalName(sAlignment)
                    oList = Nothing

                    ListSettings.Lists("PortsList").Format(nodeindex).Columns(e.RowIndex).ColAlignment = sAlignmnt
                    PortListDataGridView.Rows(e.RowIndex).Cells(2).Tag = PortListDataGridView.Rows(e.RowIndex).Cells(2).Value
                ElseIf e.ColumnIndex = 3 Then
                    ' For example, typing 1.5 while in metric stores a width of 1.5 through the MM
                    ' unit, and GetWidthinCurrentUnit(MM) later reads it back.
                    ListSettings.Lists("PortsList").Format(nodeindex).Columns(e.RowIndex). _
                            SetWidthInCurrentUnit(unit, CType(PortListDataGridView.Rows(e.RowIndex).Cells(3).Value, Double))
                    PortListDataGridView.Rows(e.RowIndex).Cells(3).Tag = PortListDataGridView.Rows(e.RowIndex).Cells(3).Value
                End If
            End If
        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Sets the Move Up, Move Down and Delete buttons for the first selected row.
    ''' </summary>
    Private Sub PortListDataGridView_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PortListDataGridView.SelectionChanged
        If PortListDataGridView.SelectedRows.Count = 0 Then Exit Sub
        ' Rows at index 0 and 1 never get Move Up enabled.
        If PortListDataGridView.SelectedRows(0).Index > 1 Then
            PortListMoveUpBtn.Enabled = True
        Else
            PortListMoveUpBtn.Enabled = False
        End If
        If PortListDataGridView.SelectedRows(0).Index < PortListDataGridView.RowCount - 1 And
           PortListDataGridView.SelectedRows(0).Cells(0).Tag <> "ItemID" Then
            PortListMoveDownBtn.Enabled = True
        Else
            PortListMoveDownBtn.Enabled = False
        End If
        If PortListDataGridView.RowCount > 1 And PortListDataGridView.SelectedRows(0).Cells(0).Tag <> "ItemID" Then
            PortListDeleteColumnBtn.Enabled = True
        Else
            PortListDeleteColumnBtn.Enabled = False
        End If

        ' A "Quantity" row can always be deleted, even when the rules above turned Delete off.
        If PortListDataGridView.Rows(PortListDataGridView.SelectedRows(0).Index).Cells(0).Tag = "Quantity" Then
            PortListDeleteColumnBtn.Enabled = True
        End If


        ' This test uses the internal name in the Tag, as the tests above do, and disables all three
        ' buttons.
        If PortListDataGridView.Rows(PortListDataGridView.SelectedRows(0).Index).Cells(0).Tag = "ItemID" Then

            PortListMoveUpBtn.Enabled = False
            PortListMoveDownBtn.Enabled = False
            PortListDeleteColumnBtn.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Opens DSelectPortColumns and rebuilds the Columns array from what is checked. Existing
    ''' columns that are still checked keep their order and settings, and newly checked items are
    ''' added after them with default settings.
    ''' </summary>
    Private Sub PortListAddNewBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PortListAddNewBtn.Click
        ' The text size is used as a width per character. For example, a text size of 0.125 and an
        ' 8 character name give a width of 1.0.
        Dim multiplier As Double = PortListTextSize.Text.ToString().Trim()
        Dim unit As Settings.EnumUnitType
        Dim maxLen As Double
        If Not oMetric Then
            unit = Settings.EnumUnitType.Inch
            ' The cap is the same length in both unit systems: 2.5 × 25.4 = 63.5.
            maxLen = 2.5
        Else
            unit = Settings.EnumUnitType.MM
            maxLen = 63.5
        End If
        Dim oColumns As Columns()
        Dim nodeindex As Integer = CType(PortListDataGridView.Tag, Integer)
        oColumns = ListSettings.Lists("PortsList").Format(nodeindex).Columns
        Dim dlgporttype As New DSelectPortColumns(oColumns, "PortList")
        If dlgporttype.ShowDialog(Me) = DialogResult.OK Then
            Dim chkItems As CheckedListBox.CheckedItemCollection = dlgporttype.CheckedListBox1.CheckedItems

            ' The upper bound is the total checked count, so there is one more slot than checked
            ' items: slot 0 is kept for ItemID. Slots left unused are trimmed at the end.
            Dim chkTotalItems(chkItems.Count + dlgporttype.chkListDesignProps.CheckedItems.Count) As Columns
            Dim arrColumns As Columns = Nothing
            Dim index As Integer = 0
            For iIndex As Integer = 0 To oColumns.Length - 1
                ' An existing ItemID column is always copied into slot 0, whether or not it is
                ' checked.
                If oColumns(iIndex).InternalName = "ItemID" Then
                    arrColumns = New Columns
                    arrColumns = oColumns(iIndex)
                    For shiftPos As Integer = index To 1 Step -1
                        chkTotalItems(shiftPos) = chkTotalItems(shiftPos - 1)
                    Next
                    chkTotalItems(0) = arrColumns
                    index += 1
                Else
                    ' ItemIsChecked is given the design property list or the property list
                    ' depending on the column's kind, so a column is matched only against its own
                    ' list.
                    If oColumns(iIndex).IsDesignProperty Then
                        If ItemIsChecked(oColumns(iIndex), dlgporttype.chkListDesignProps.CheckedItems) = True Then
                            chkTotalItems(index) = oColumns(iIndex)
                            index += 1
                        End If
                    Else
                        If ItemIsChecked(oColumns(iIndex), chkItems) = True Then
                            chkTotalItems(index) = oColumns(iIndex)
                            index += 1
                        End If
                    End If
                End If
            Next
            For Each item As Object In chkItems
                ' item(1) of a checked item is used as the internal name and item(2) as the
                ' default heading.
                Dim matchedCols As IEnumerable(Of Columns) = chkTotalItems.Where(Function(xx) xx IsNot Nothing AndAlso xx.InternalName = item.item(1).ToString())
                If Not (matchedCols Is Nothing) Then
                    ' A checked property is skipped when it is already kept as a non-design
                    ' column, or when both a design and a non-design column share its internal
                    ' name.
                    If matchedCols.Count = 1 AndAlso matchedCols.Last.IsDesignProperty = False Then
                        Continue For
                    ElseIf matchedCols.Count = 2 Then
                        Continue For
                    End If

                End If
                arrColumns = New Columns
                arrColumns.InternalName = item.item(1).ToString()
                For j As Integer = 0 To oColumns.Length - 1
                    If arrColumns.InternalName = oColumns(j).InternalName Then
                        arrColumns.ColAlignment = oColumns(j).ColAlignment
                        arrColumns.Name = oColumns(j).Name
                        arrColumns.SetWidthInCurrentUnit(unit, oColumns(j).GetWidthinCurrentUnit(unit))
                        Exit For
                    Else
                        arrColumns.Name = item.item(2).ToString()
                        arrColumns.ColAlignment = "Left"
                        ' The estimated width is the name length times the text size, capped at
                        ' maxLen. For example, 30 characters × 0.125 = 3.75 inch, which is capped
                        ' to 2.5.
                        If arrColumns.Name.Length * multiplier > maxLen Then
                            arrColumns.SetWidthInCurrentUnit(unit, maxLen)
                        Else
                            arrColumns.SetWidthInCurrentUnit(unit, arrColumns.Name.Length * multiplier)
                        End If

                    End If

                Next

                chkTotalItems(index) = arrColumns
                index += 1
            Next
            chkItems = dlgporttype.chkListDesignProps.CheckedItems
            For Each item As Object In chkItems
                Dim matchedDesignCols As IEnumerable(Of Columns) = chkTotalItems.Where(Function(xx) xx IsNot Nothing AndAlso xx.InternalName = item.item(1).ToString())
                If Not (matchedDesignCols Is Nothing) Then
                    ' Same skip rule as above, but it keeps an existing design property column.
                    If matchedDesignCols.Count = 1 AndAlso matchedDesignCols.Last.IsDesignProperty = True Then
                        Continue For
                    ElseIf matchedDesignCols.Count = 2 Then
                        Continue For
                    End If

                End If
                arrColumns = New Columns
                arrColumns.InternalName = item.item(1).ToString()
                arrColumns.IsDesignProperty = True
                For j As Integer = 0 To oColumns.Length - 1
                    If arrColumns.InternalName = oColumns(j).InternalName Then
                        arrColumns.ColAlignment = oColumns(j).ColAlignment
                        arrColumns.Name = oColumns(j).Name
                        Exit For
                    Else
                        arrColumns.Name = item.item(2).ToString()
                        arrColumns.ColAlignment = "Left"

                    End If

                Next
                ' Design property columns always get the estimated width, even when alignment and
                ' name were copied from an existing column.
                If arrColumns.Name.Length * multiplier > maxLen Then
                    arrColumns.SetWidthInCurrentUnit(unit, maxLen)
                Else
                    arrColumns.SetWidthInCurrentUnit(unit, arrColumns.Name.Length * multiplier)
                End If
                chkTotalItems(index) = arrColumns
                index += 1
            Next
            Dim len As Integer = chkTotalItems.Length
            ' Walks from the end, and each empty slot it meets cuts the array just before it. For
            ' example, with 5 slots and the last 2 empty, the array ends with 3 entries; if slot 0
            ' is empty it becomes an empty array.
            For iIndex As Integer = len - 1 To 0 Step -1
                If chkTotalItems(iIndex) Is Nothing Then
                    ReDim Preserve chkTotalItems(iIndex - 1)
                    If iIndex = 0 Then Exit For
                End If
            Next iIndex

            ListSettings.Lists("PortsList").Format(nodeindex).Columns = chkTotalItems
            ' Redraws the grid from the new array, because the grid rows come only from Columns.
            PopulatePortsListSettingsValues(nodeindex)
        End If
        dlgporttype.Dispose()

    End Sub

    Private Sub PortListDeleteColumnBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PortListDeleteColumnBtn.Click
        ' A row is selected for the current row when nothing is selected, so the delete acts on
        ' the row the user is on.
        If PortListDataGridView.RowCount = 0 Then Exit Sub
        If PortListDataGridView.SelectedRows.Count = 0 Then PortListDataGridView.CurrentRow.Selected = True
        Dim nodeindex As Integer = CType(PortListDataGridView.Tag, Integer)
        Dim iRow As Integer = PortListDataGridView.SelectedRows(0).Index
        Dim oColumns As Columns() = ListSettings.Lists("PortsList").Format(nodeindex).Columns
        ' Moves every later column one place left, then drops the last slot. For example, columns
        ' [A,B,C,D] with B deleted become [A,C,D,D] and then [A,C,D].
        If iRow < oColumns.Length - 1 Then
            Dim iColm As Integer
            Dim oColumn As Columns = oColumns(iRow)
            For iColm = iRow + 1 To oColumns.Length - 1
                oColumns(iColm - 1) = oColumns(iColm)
            Next
        End If

        ' With a single column this ReDim to -1 leaves an empty array.
        ReDim Preserve oColumns(oColumns.Length - 2)
        ListSettings.Lists("PortsList").Format(nodeindex).Columns = oColumns
        PopulatePortsListSettingsValues(nodeindex)
        ' The same row index is selected again, which now holds the column that followed the
        ' deleted one. Row 0 is deselected first after the grid is rebuilt.
        If iRow < PortListDataGridView.RowCount Then
            PortListDataGridView.Rows(0).Selected = False
            PortListDataGridView.Rows(iRow).Selected = True
        End If
        ' The grid is disabled once one row is left; PopulatePortListTreeNodes enables it again.
        If PortListDataGridView.RowCount = 1 Then
            PortListDataGridView.Enabled = False
        End If
    End Sub

    Private Sub PortListMoveUpBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PortListMoveUpBtn.Click
        If PortListDataGridView.SelectedRows.Count = 0 Then PortListDataGridView.CurrentRow.Selected = True
        Dim iRow As Integer = PortListDataGridView.SelectedRows(0).Index
        ' Swaps the selected column with the one above it in the model, then rebuilds the grid and
        ' selects the moved column at its new index.
        If iRow > 0 Then
            Dim nodeindex As Integer = CType(PortListDataGridView.Tag, Integer)
            Dim oColumns As Columns() = ListSettings.Lists("PortsList").Format(nodeindex).Columns
            'Swap All the properties of the selected column and the previous column
            Dim sAlignment As Columns = oColumns(iRow - 1)
            oColumns(iRow - 1) = oColumns(iRow)
            oColumns(iRow) = sAlignment
            ListSettings.Lists("PortsList").Format(nodeindex).Columns = oColumns
            PopulatePortsListSettingsValues(nodeindex)
            PortListDataGridView.Rows(0).Selected = False
            PortListDataGridView.Rows(iRow - 1).Selected = True
        End If
    End Sub

    Private Sub PortListMoveDownBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PortListMoveDownBtn.Click
        If PortListDataGridView.SelectedRows.Count = 0 Then PortListDataGridView.CurrentRow.Selected = True
        Dim nodeindex As Integer = CType(PortListDataGridView.Tag, Integer)
        Dim iRow As Integer = PortListDataGridView.SelectedRows(0).Index
        ' Swaps the selected column with the one below it, rebuilds the grid and selects the moved
        ' column at iRow + 1.
        If iRow < PortListDataGridView.Rows.Count - 1 Then
            Dim oColumns As Columns() = ListSettings.Lists("PortsList").Format(nodeindex).Columns
            Dim sAlignment As Columns = oColumns(iRow + 1)
            oColumns(iRow + 1) = oColumns(iRow)
            oColumns(iRow) = sAlignment
            ListSettings.Lists("PortsList").Format(nodeindex).Columns = oColumns
            PopulatePortsListSettingsValues(nodeindex)
            PortListDataGridView.Rows(0).Selected = False
            If PortListDataGridView.RowCount > 2 Then PortListDataGridView.Rows(2).Selected = False
            PortListDataGridView.Rows(iRow + 1).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Property Unit and Header Unit are a radio pair, so this handler runs when either is checked
    ''' and keeps HeaderUnit in step with both.
    ''' </summary>
    Private Sub rBtnPortListHeaderUnit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rBtnPortListHeaderUnit.CheckedChanged
        Dim iNodeIndex As Integer = CType(PortListDataGridView.Tag, Integer)
        If rBtnPortListHeaderUnit.Checked = True Then
            ListSettings.Lists("PortsList").Format(iNodeIndex).HeaderUnit = True
        Else
            ListSettings.Lists("PortsList").Format(iNodeIndex).HeaderUnit = False
        End If


    End Sub

    ''' <summary>
    ''' Sets the format's UpperCase flag to match the check box.
    ''' </summary>
    Private Sub PortListChkUpperCase_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PortListChkUpperCase.CheckedChanged
        Dim iNodeIndex As Integer = CType(PortListDataGridView.Tag, Integer)
        If PortListChkUpperCase.Checked = True Then
            ListSettings.Lists("PortsList").Format(iNodeIndex).UpperCase = True
        Else
            ListSettings.Lists("PortsList").Format(iNodeIndex).UpperCase = False
        End If

    End Sub

    ''' <summary>
    ''' Like the parts list text size, only the value for the current unit is stored. The
    ''' ListSettings check allows the event to fire before settings are loaded.
    ''' </summary>
    Private Sub PortListTextSize_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PortListTextSize.ValueChanged
        Dim iNodeIndex As Integer = CType(PortListDataGridView.Tag, Integer)
        If ListSettings IsNot Nothing Then
            If Not oMetric Then
                ListSettings.Lists("PortsList").Format(iNodeIndex).TextSizeInch = PortListTextSize.Value
            Else
                ListSettings.Lists("PortsList").Format(iNodeIndex).TextSizeMM = PortListTextSize.Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' It also runs when Descending is checked, because the radio pair unchecks this one; both
    ''' buttons are then restyled by CommonFunc.
    ''' </summary>
    Private Sub rBtnPortListAscending_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rBtnPortListAscending.CheckedChanged
        Dim iNodeIndex As Integer = CType(PortListDataGridView.Tag, Integer)
        If rBtnPortListAscending.Checked = True Then
            ListSettings.Lists("PortsList").Format(iNodeIndex).Ascending = True
        Else
            ListSettings.Lists("PortsList").Format(iNodeIndex).Ascending = False
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(rBtnPortListAscending)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(rBtnPortListDescending)
    End Sub


#End Region

End Class
