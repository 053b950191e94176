Imports HyDrawCADControls
Imports HyDrawCAD2024_Utility

Partial Public Class ListsCtl
    Inherits System.Windows.Forms.UserControl

#Region "Parts List"

    ''' <summary>
    ''' Fills and edits the parts list settings for one list format chosen in the tree. The format
    ''' index is stored in the grid's Tag, and every handler reads it back to reach
    ''' ListSettings.Lists("PartsList").Format(index). Grid edits, the add, delete and move buttons,
    ''' and the header-unit and upper-case options write straight into that Formats object. The
    ''' structural operations then call PopulatePartsListSettingsValues to rebuild the grid from the
    ''' changed Columns array. Each grid cell's Tag holds its last accepted value, so a real change
    ''' can be detected and a bad width reverted.
    ''' </summary>
    Private Sub PopulatePartsListSettingsValues(oNodeIndex As Integer)

        ' The unit system comes from oMetric once and is used for the text size and every width
        ' below; CellValueChanged and PartListAddNewBtn_Click derive it the same way.
        Dim OUnitType As Settings.EnumUnitType
        If oMetric = False Then
            OUnitType = Settings.EnumUnitType.Imperial
        Else
            OUnitType = Settings.EnumUnitType.Metric
        End If

        Dim oPartList As Formats = ListSettings.Lists("PartsList").Format(oNodeIndex)
        ' A missing format leaves the whole page as it was, because this exits before anything in
        ' the grid is cleared.
        If oPartList Is Nothing Then Exit Sub
        ' The index is stored before any control is set, because the CheckedChanged handlers fired
        ' by the radio buttons and check box below read it to pick the format they write to.
        PartListDataGridColumnView.Tag = oNodeIndex
        PartListGroup.Text = resManager.GetString("PartsList") & " : " & oPartList.Name

        Dim oColumns() As Columns = oPartList.Columns

        ' Rows are rebuilt from scratch on every call, so row i matches Columns(i) as long as
        ' every column has an internal name; the move, delete and cell-edit handlers rely on that
        ' mapping.
        PartListDataGridColumnView.Rows.Clear()

        'Code added on 27.04.2021 to set Display Name as Column Name as per the new
        'functionality provided in local Preferences dailog of Part List

        Dim ColumnDisplayName As String


        ' With no property table loaded, no rows are added at all, but the rest of the page is
        ' still filled.
        If Not NewfSettings.oprop Is Nothing Then
            For col As Integer = 0 To oColumns.Length - 1

                ColumnDisplayName = String.Empty

                ' Columns that are Nothing or have an empty internal name get no row.
                If (Not oColumns(col) Is Nothing) AndAlso (oColumns(col).InternalName <> String.Empty) Then

                    ' A grid column is added only when the grid has none yet.
                    If (PartListDataGridColumnView.Columns.Count = 0) Then
                        PartListDataGridColumnView.Columns.Add(oColumns(col).InternalName.ToString(), oColumns(col).Name)
                    End If

                    Dim rowIdx As Integer = PartListDataGridColumnView.Rows.Add()

                    'Code changed on 6.12.2022 to fetch data from internal propertyDataset as HyDraw data object recreation would be a costly process
                    'due to populating the properties MasterList and UserList for each and every component 
                    If oColumns(col).IsDesignProperty = False Then
                        ' Non-design properties take their display name from the property
                        ' DataTable row whose InternalName matches. No matching row, a DBNull
                        ' DisplayName or any exception from Select leaves the name empty, so the
                        ' internal name is shown instead.
                        Try
                            Dim SelExpression As String = String.Concat("InternalName ='", oColumns(col).InternalName, "'")
                            Dim RowColl As DataRow() = NewfSettings.oprop.Select(SelExpression)
                            If RowColl.Length > 0 Then
                                If Not IsDBNull(RowColl(0)("DisplayName")) Then
                                    ColumnDisplayName = CStr(RowColl(0)("DisplayName"))
                                Else
                                    ColumnDisplayName = String.Empty
                                End If
                            Else
                                ColumnDisplayName = String.Empty
                            End If
                        Catch
                            ColumnDisplayName = String.Empty
                            'Do NOthing as page would anyways be blank
                        End Try
                    Else
                        ' Design properties get their display name from the component data object
                        ' instead of the table.
                        ColumnDisplayName = CommonFunc.GetComponentDataObject().GetDesignPropertyDisplayName(oColumns(col).InternalName)
                    End If


                    'Code added on 27.04.2021 to set Display Name as Column Name as per the new
                    'functionality provided in local Preferences dailog of Part List


                    If ColumnDisplayName = String.Empty Then
                        ' Cell 0 always keeps the internal name in its Tag, which SelectionChanged
                        ' tests for ItemID and Quantity. Its Value is the display name when one
                        ' was found: InternalName "PartNo" with DisplayName "Part Number" shows
                        ' "Part Number".
                        PartListDataGridColumnView.Rows(rowIdx).Cells(0).Tag = oColumns(col).InternalName
                        PartListDataGridColumnView.Rows(rowIdx).Cells(0).Value = oColumns(col).InternalName
                    Else
                        PartListDataGridColumnView.Rows(rowIdx).Cells(0).Tag = oColumns(col).InternalName
                        PartListDataGridColumnView.Rows(rowIdx).Cells(0).Value = ColumnDisplayName
                    End If

                    If ColumnDisplayName = String.Empty Then
                        ' Cell 1 holds the editable column heading, Columns.Name; its Tag is the
                        ' last accepted heading, which CellValueChanged compares against.
                        PartListDataGridColumnView.Rows(rowIdx).Cells(1).Tag = oColumns(col).Name
                        PartListDataGridColumnView.Rows(rowIdx).Cells(1).Value = oColumns(col).Name
                    Else
                        PartListDataGridColumnView.Rows(rowIdx).Cells(1).Tag = oColumns(col).Name
                        PartListDataGridColumnView.Rows(rowIdx).Cells(1).Value = oColumns(col).Name
                    End If


                    ' The stored alignment is used as a resource key; its localized text is shown
                    ' when the resource exists, otherwise the raw stored value.
                    If Not resManager.GetString(oColumns(col).ColAlignment) = String.Empty Then
                        PartListDataGridColumnView.Rows(rowIdx).Cells(2).Value = resManager.GetString(oColumns(col).ColAlignment)
                    Else
                        PartListDataGridColumnView.Rows(rowIdx).Cells(2).Value = oColumns(col).ColAlignment
                    End If
                    ' The width is converted to the current unit, and the Tag keeps it so that a
                    ' non-numeric edit can be reverted to it.
                    PartListDataGridColumnView.Rows(rowIdx).Cells(3).Value = oColumns(col).GetWidthinCurrentUnit(OUnitType)
                    PartListDataGridColumnView.Rows(rowIdx).Cells(3).Tag = PartListDataGridColumnView.Rows(rowIdx).Cells(3).Value
                End If
            Next
        End If

        PartListAddNewBtn.Enabled = True


        ' Called directly with Nothing arguments to set the move and delete buttons for whatever
        ' row is selected after the rebuild; it returns early when no row is selected.
        PartListDataGridColumnView_SelectionChanged(Nothing, Nothing)

        If oPartList.HeaderUnit = True Then
            rBtnPartListHeaderUnit.Checked = True
        Else
            rBtnPartListPropertyUnit.Checked = True
        End If

        If oPartList.UpperCase = True Then
            PartListChkUpperCase.Checked = True
        Else
            PartListChkUpperCase.Checked = False
        End If

        ' Text size is stored separately per unit system, and only the one for the current system
        ' is shown.
        If OUnitType = Settings.EnumUnitType.Imperial Then
            PartListTextSize.Value = oPartList.TextSizeInch
        Else
            PartListTextSize.Value = oPartList.TextSizeMM
        End If

        ' Heading is matched against three literal values; any other value leaves the radio
        ' buttons and the heading button Tag unchanged.
        If oPartList.Heading = "Above" Then
            Part_RbtnHeaderUp.Checked = True
            Part_RbtnHeaderDown.Checked = False
            Part_RbtnNoHeader.Checked = False
            HeadingCtlPart.BtnHeading.Tag = "Above"
        ElseIf oPartList.Heading = "Below" Then
            Part_RbtnHeaderDown.Checked = True
            Part_RbtnHeaderUp.Checked = False
            Part_RbtnNoHeader.Checked = False
            HeadingCtlPart.BtnHeading.Tag = "Below"
        ElseIf oPartList.Heading = "NoHeader" Then
            Part_RbtnNoHeader.Checked = True
            Part_RbtnHeaderUp.Checked = False
            Part_RbtnHeaderDown.Checked = False
            HeadingCtlPart.BtnHeading.Tag = "NoHeader"
        End If

        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Part_RbtnHeaderUp)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Part_RbtnHeaderDown)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Part_RbtnNoHeader)

        If oPartList.Ascending = True Then
            rBtnPartListAscending.Checked = True
        Else
            rbtnPartListDescending.Checked = True
        End If

        ' The template text box shows the stored path, and its delete button is enabled only when a path is stored.
        If Not oPartList.TemplatePath = "" Then
            PartListExcelPathTxt.Text = oPartList.TemplatePath
            BtnDeletePath.Enabled = True
        Else
            PartListExcelPathTxt.Text = ""
            BtnDeletePath.Enabled = False
        End If

        PartListStartRowTxt.Text = oPartList.StartRow
        PartListStartColTxt.Text = oPartList.StartColumn

    End Sub

    ''' <summary>
    ''' Rebuilds the format nodes under the PartsList tree node. Nodes are cleared and added in
    ''' array order, so node ctr corresponds to Format(ctr), the index handed to
    ''' PopulatePartsListSettingsValues. Node keys drop spaces, so "My List" becomes "MyList". The
    ''' default format is found by a case-insensitive name match and shown checked.
    ''' </summary>
    Public Sub PopulatePartListTreeNodes()
        Me.TreeViewListsNode.Nodes("PartsList").Nodes.Clear()
        PartListDataGridColumnView.Rows.Clear()
        PartListDataGridColumnView.Enabled = True

        Dim DefaultPartslist = ListSettings.Lists("PartsList").DefaultFormat
        Dim Formats() = ListSettings.Lists("PartsList").Format
        For ctr As Integer = 0 To Formats.Length - 1
            TreeViewListsNode.Nodes("PartsList").Nodes.Add(Formats(ctr).Name.Replace(" ", ""), Formats(ctr).Name)
            If (DefaultPartslist.ToUpperInvariant = Formats(ctr).Name.ToUpperInvariant) Then
                TreeViewListsNode.Nodes("PartsList").Nodes(ctr).Checked = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' A click on any data row (the header row has RowIndex -1) puts the current cell straight into
    ''' edit mode with its text selected.
    ''' </summary>
    Private Sub PartListDataGridColumnView_CellMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles PartListDataGridColumnView.CellMouseClick
        If e.RowIndex >= 0 Then
            PartListDataGridColumnView.BeginEdit(True)
        End If
    End Sub

    ''' <summary>
    ''' Validates one cell edit and stores it into the selected format's column at the same row
    ''' index. For columns 1 to 3, the change is written only when the current cell's value differs
    ''' from its Tag, and the Tag is updated after a successful write. Column 0 is never written
    ''' back.
    ''' </summary>
    Private Sub PartListDataGridColumnView_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles PartListDataGridColumnView.CellValueChanged
        Try

            ' Exits when no cell is current, as when the grid has no rows.
            If PartListDataGridColumnView.CurrentCell Is Nothing Then Exit Sub

            ' This is the format index set by PopulatePartsListSettingsValues.
            Dim index As Integer = CInt(PartListDataGridColumnView.Tag)
            If (e.ColumnIndex = 3) Then
                ' A non-numeric width shows a message, puts the cell back to the width kept in its
                ' Tag and restarts editing before anything is stored.
                If (Not IsNumeric(PartListDataGridColumnView.Rows(e.RowIndex).Cells(3).Value)) Then
                    MsgBox(resManager.GetString("WidthShouldBeNumeric"), , msgCaption)
                    PartListDataGridColumnView.Rows(e.RowIndex).Cells(3).Value = PartListDataGridColumnView.Rows(e.RowIndex).Cells(3).Tag
                    PartListDataGridColumnView.ClearSelection()
                    PartListDataGridColumnView.BeginEdit(True)
                    Exit Sub
                End If
            End If


            If PartListDataGridColumnView.CurrentCell.Tag <> PartListDataGridColumnView.CurrentCell.Value Then
                Dim OUnitType As Settings.EnumUnitType
                If oMetric = False Then
                    OUnitType = Settings.EnumUnitType.Imperial
                Else
                    OUnitType = Settings.EnumUnitType.Metric
                End If

                If (e.ColumnIndex = 1) Then
                    ' A blank or whitespace-only heading is refused with a message and the cell is
                    ' reopened for editing; the stored Name stays unchanged.
                    If (String.IsNullOrEmpty(Trim(PartListDataGridColumnView.Rows(e.RowIndex).Cells(1).Value))) Then
                        MsgBox(resManager.GetString("DisplayNameShouldNotBeBlank"), , msgCaption)
                        PartListDataGridColumnView.ClearSelection()
                        PartListDataGridColumnView.BeginEdit(True)
                        Exit Sub
                    Else
                        Try
                            ListSettings.Lists("PartsList").Format(index).Columns(e.RowIndex).Name = PartListDataGridColumnView.Rows(e.RowIndex).Cells(1).Value
                            PartListDataGridColumnView.Rows(e.RowIndex).Cells(1).Tag = PartListDataGridColumnView.Rows(e.RowIndex).Cells(1).Value
                        Catch
                            'This try catch block is to prevent the error in debug window while switching between the localization
                        End Try
                    End If
                ElseIf (e.ColumnIndex = 2) Then
                    ' The grid shows localized alignment text, and ListAlignmnet maps it back to
                    ' the internal name that ColAlignment stores.
                    Dim alignmentName As String = PartListDataGridColumnView.Rows(e.RowIndex).Cells(2).Value
                    Dim lsAlign As New ListAlignmnet
                    Dim alignment As String = lsAlign.GetAlignmentInternalName(alignmentName)
                    lsAlign = Nothing
                    Try
                        ListSettings.Lists("PartsList").Format(index).Columns(e.RowIndex).ColAlignment = alignment
                        PartListDataGridColumnView.Rows(e.RowIndex).Cells(2).Tag = PartListDataGridColumnView.Rows(e.RowIndex).Cells(2).Value
                    Catch
                        'This try catch block is to prevent the error in debug window while switching between the localization
                    End Try
                ElseIf (e.ColumnIndex = 3) Then
                    Try
                        ' The typed number is passed to SetWidthInCurrentUnit together with the
                        ' current unit system, so it is read as inches or millimetres accordingly.
                        ListSettings.Lists("PartsList").Format(index).Columns(e.RowIndex).SetWidthInCurrentUnit(OUnitType, PartListDataGridColumnView.Rows(e.RowIndex).Cells(3).Value)
                        PartListDataGridColumnView.Rows(e.RowIndex).Cells(3).Tag = PartListDataGridColumnView.Rows(e.RowIndex).Cells(3).Value
                    Catch
                        'This try catch block is to prevent the error in debug window while switching between the localization
                    End Try
                End If

            End If
        Catch
            'This try catch block is to prevent errors like index being out of range in case a trial is being made by user to change width and color
        End Try
    End Sub

    ''' <summary>
    ''' Sets the move and delete buttons for the first selected row. Move up is enabled only from
    ''' row index 2 upward. Move down is enabled for rows before the last, and delete when more than
    ''' one row exists. A row whose Tag is ItemID can't be moved down or deleted.
    ''' </summary>
    Private Sub PartListDataGridColumnView_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PartListDataGridColumnView.SelectionChanged

        If PartListDataGridColumnView.SelectedRows.Count = 0 Then Exit Sub
        If PartListDataGridColumnView.SelectedRows(0).Index > 1 Then
            PartListMoveUpBtn.Enabled = True
        Else
            PartListMoveUpBtn.Enabled = False
        End If

        If (PartListDataGridColumnView.SelectedRows(0).Index < (PartListDataGridColumnView.RowCount - 1)) And (PartListDataGridColumnView.SelectedRows(0).Cells(0).Tag <> "ItemID") Then
            PartListMoveDownBtn.Enabled = True
        Else
            PartListMoveDownBtn.Enabled = False
        End If

        If (PartListDataGridColumnView.RowCount > 1) And (PartListDataGridColumnView.SelectedRows(0).Cells(0).Tag <> "ItemID") Then
            PartListDeleteColumnBtn.Enabled = True
        Else
            PartListDeleteColumnBtn.Enabled = False
        End If

        ' This runs after the general delete rule, so a Quantity row stays deletable even when it
        ' is the only row.
        If (PartListDataGridColumnView.Rows(PartListDataGridColumnView.SelectedRows(0).Index).Cells(0).Tag = "Quantity") Then
            PartListDeleteColumnBtn.Enabled = True
        End If

        ' Checked last so it overrides every rule above. Like the earlier tests, it reads the Tag
        ' holding the internal name.
        If (PartListDataGridColumnView.Rows(PartListDataGridColumnView.SelectedRows(0).Index).Cells(0).Tag = "ItemID") Then

            PartListMoveUpBtn.Enabled = False
            PartListMoveDownBtn.Enabled = False
            PartListDeleteColumnBtn.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Opens the column selection dialog and rebuilds the format's Columns array from what was
    ''' checked. ItemID stays first, and existing columns keep their order and settings while still
    ''' checked. Newly checked properties and design properties are appended after them, then
    ''' Quantity when requested and the format had none. The grid is then repopulated from the new
    ''' array.
    ''' </summary>
    Private Sub PartListAddNewBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PartListAddNewBtn.Click
        ' Text size is read from the spin box text and used to estimate a new column's width from
        ' the length of its heading.
        Dim TextSize As Double = PartListTextSize.Text.ToString.Trim
        Dim OUnitType As Settings.EnumUnitType
        Dim DefColMaxWidth As Double
        ' The default width cap is 2.5 inch or 63.5 mm, which are the same length.
        If oMetric = False Then
            OUnitType = Settings.EnumUnitType.Imperial
            DefColMaxWidth = 2.5
        Else
            OUnitType = Settings.EnumUnitType.Metric
            DefColMaxWidth = 63.5
        End If

        Dim oPartList As Formats
        Dim PartsIndex As Integer = 0
        PartsIndex = CInt(PartListDataGridColumnView.Tag)
        oPartList = ListSettings.Lists("PartsList").Format(PartsIndex)

        Dim oColumns() As Columns = oPartList.Columns
        ' The dialog class gets its own ResManager through a shared setter before an instance is
        ' built with the current columns.
        Dim resManagerLLCls As VestLocalization.ResManager = New VestLocalization.ResManager
        DSelectPartColumns.SetResourceManager(resManagerLLCls)
        Dim DlgSelpartCol As New DSelectPartColumns(oColumns)
        DlgSelpartCol.Text = resManager.GetString("SelectPartsListColumns")
        If DlgSelpartCol.ShowDialog(Me) = DialogResult.OK Then
            Dim col As Columns


            ' CheckedListBox1 lists ordinary properties and chkListDesignProps lists design
            ' properties. Each checked item is read late-bound, with item(1) as the internal name
            ' and item(2) as the label.
            Dim ChkList As CheckedListBox.CheckedItemCollection = DlgSelpartCol.CheckedListBox1.CheckedItems
            Dim QuantityexistcheckBox As Integer = If(DlgSelpartCol.ChkQuantity.Checked, 1, 0)
            ' VB array bounds are upper bounds, so this allocates one slot more than the checked
            ' total. Three properties, two design properties and Quantity give NewColumn(6), which
            ' is seven slots. Unused slots stay Nothing and are trimmed at the end.
            Dim NewColumn(ChkList.Count + DlgSelpartCol.chkListDesignProps.CheckedItems.Count + QuantityexistcheckBox) As Columns
            col = Nothing
            Dim newColPos As Integer = 0
            Dim QuantityExists As Boolean = False
            ' The first pass keeps existing columns in their current order. ItemID is written to
            ' slot 0, and Quantity is kept only while the Quantity box is checked, never by the
            ' property lists. Every other column survives only if ItemIsChecked finds it in the
            ' list for its kind.
            For PosI As Integer = 0 To oColumns.Length - 1
                If oColumns(PosI).InternalName.ToLowerInvariant = "itemid" Then
                    'If this loop reached means column "itemid" is present in HyDraw DB. It implies that whatever is the order of
                    '"itemid" column in HyDraw, always keep it first column in Parts List
                    col = New Columns
                    col = oColumns(PosI)
                    For shiftPos As Integer = newColPos To 1 Step -1
                        NewColumn(shiftPos) = NewColumn(shiftPos - 1)
                    Next
                    NewColumn(0) = col
                    newColPos += 1
                    Continue For
                Else
                    If Not QuantityExists Then
                        If (DlgSelpartCol.ChkQuantity.Checked) Then
                            col = New Columns
                            If oColumns(PosI).InternalName.ToLowerInvariant = "quantity" Then
                                col = oColumns(PosI)
                                NewColumn(newColPos) = col
                                newColPos += 1
                                QuantityExists = True
                            End If
                        End If
                        If oColumns(PosI).InternalName.ToLowerInvariant = "quantity" Then
                            Continue For
                        End If
                    End If

                End If
                If oColumns(PosI).IsDesignProperty Then
                    If ItemIsChecked(oColumns(PosI), DlgSelpartCol.chkListDesignProps.CheckedItems) Then
                        NewColumn(newColPos) = oColumns(PosI)
                        newColPos += 1
                    End If
                Else
                    If ItemIsChecked(oColumns(PosI), ChkList) Then
                        NewColumn(newColPos) = oColumns(PosI)
                        newColPos += 1
                    End If
                End If
            Next

            ' The second pass appends checked ordinary properties that aren't already in
            ' NewColumn. The query runs against NewColumn again at each Count, so columns appended
            ' in this loop are seen too. One non-design match, or two matches, means the property
            ' is already there and it is skipped.
            For Each itm In ChkList
                'If selection is not item id then add selected column to NewColumn array

                Dim MatchingColumns As IEnumerable(Of Columns) = From Column In NewColumn
                                                                 Where If(Column IsNot Nothing, Column.InternalName.ToLowerInvariant, String.Empty) = itm.item(1).ToString.ToLowerInvariant
                If MatchingColumns IsNot Nothing Then
                    If MatchingColumns.Count = 1 AndAlso Not MatchingColumns.Last.IsDesignProperty Then
                        Continue For
                    End If
                    If MatchingColumns.Count = 2 Then
                        Continue For
                    End If
                End If
                ' For a new column, each old column with the same internal name supplies name,
                ' alignment and width. Any other old column sets the dialog label, left alignment
                ' and a width of label length × text size, capped at DefColMaxWidth. For example,
                ' "Material" at text size 0.125 inch gives 8 × 0.125 = 1.0, while a 25-character
                ' label gives 3.125, capped to 2.5.
                col = New Columns
                col.InternalName = itm.item(1).ToString
                For pos As Integer = 0 To oColumns.Length - 1
                    If col.InternalName = oColumns(pos).InternalName Then
                        'DO NOT SET Column Name AND Column External Name
                        col.ColAlignment = oColumns(pos).ColAlignment
                        col.Name = oColumns(pos).Name
                        col.SetWidthInCurrentUnit(OUnitType, oColumns(pos).GetWidthinCurrentUnit(OUnitType))
                        Exit For
                    Else
                        col.Name = itm.item(2).ToString
                        col.ColAlignment = "Left"
                        If col.Name.Length * TextSize > DefColMaxWidth Then
                            col.SetWidthInCurrentUnit(OUnitType, DefColMaxWidth)
                        Else
                            col.SetWidthInCurrentUnit(OUnitType, col.Name.Length * TextSize)
                        End If
                    End If
                Next
                NewColumn(newColPos) = col
                newColPos += 1
            Next

            'If Select design properties checkbox items is same as list of design properties
            'Then add all selected properties to NewColumn array
            ChkList = DlgSelpartCol.chkListDesignProps.CheckedItems

            ' The third pass does the same for checked design properties: it skips one already
            ' present as a design column and marks new ones IsDesignProperty. Their width is
            ' always recomputed from the name, so a 10-character name at 3.5 mm gives 35 mm, under
            ' the 63.5 mm cap.
            For Each itm In ChkList
                Dim MatchingDesignColumns As IEnumerable(Of Columns) = From Column In NewColumn
                                                                       Where If(Column IsNot Nothing, Column.InternalName.ToLowerInvariant, String.Empty) = itm.item(1).ToString.ToLowerInvariant
                If MatchingDesignColumns IsNot Nothing Then
                    If MatchingDesignColumns.Count = 1 AndAlso MatchingDesignColumns.Last.IsDesignProperty Then
                        Continue For
                    End If
                    If MatchingDesignColumns.Count = 2 Then
                        Continue For
                    End If
                End If
                col = New Columns
                col.InternalName = itm.item(1).ToString
                col.IsDesignProperty = True
                For pos As Integer = 0 To oColumns.Length - 1
                    If col.InternalName = oColumns(pos).InternalName Then
                        'DO NOT SET Column Name AND Column External Name
                        col.ColAlignment = oColumns(pos).ColAlignment
                        col.Name = oColumns(pos).Name
                        Exit For
                    Else
                        col.Name = itm.item(2).ToString
                        col.ColAlignment = "Left"
                    End If
                Next
                If col.Name.Length * TextSize > DefColMaxWidth Then
                    col.SetWidthInCurrentUnit(OUnitType, DefColMaxWidth)
                Else
                    col.SetWidthInCurrentUnit(OUnitType, col.Name.Length * TextSize)
                End If
                NewColumn(newColPos) = col
                newColPos += 1
            Next

            'Code Added on 30.04.2021 to Check the existance of QUANTITY Column 
            If (DlgSelpartCol.ChkQuantity.Checked) Then

                ' Quantity is appended only when the format had no quantity column at all, since
                ' an existing one was carried over in the first pass. It takes the localized
                ' Quantity heading and the same width rule, and fills the next free slot.
                Dim IntColQuantity As IEnumerable(Of Columns) = (From itm As Columns In oColumns
                                                                 Where itm.InternalName.ToLowerInvariant.Equals("quantity")
                                                                 Select itm)

                If IntColQuantity.Count = 0 Then
                    col = New Columns
                    col.Name = resManager.GetString("Quantity")
                    col.InternalName = "Quantity"
                    col.ColAlignment = "Left"
                    If col.Name.Length * TextSize > DefColMaxWidth Then
                        col.SetWidthInCurrentUnit(OUnitType, DefColMaxWidth)
                    Else
                        col.SetWidthInCurrentUnit(OUnitType, col.Name.Length * TextSize)
                    End If

                    NewColumn(newColPos) = col
                End If

            End If

            ' Walking back from the end, each Nothing slot cuts the array just before it, so seven
            ' slots with five filled shrink to five. When slot 0 is also Nothing, ReDim Preserve
            ' to bound -1 leaves an empty array and the loop stops.
            For ctr As Integer = NewColumn.Length - 1 To 0 Step -1
                If NewColumn(ctr) Is Nothing Then
                    ReDim Preserve NewColumn(ctr - 1)
                    If ctr = 0 Then Exit For
                End If
            Next
            ' The new array replaces the format's Columns outright, and rebuilding the grid from
            ' it refreshes both the rows and the button states.
            ListSettings.Lists("PartsList").Format(PartsIndex).Columns = NewColumn
            PopulatePartsListSettingsValues(PartsIndex)
        End If
        DlgSelpartCol.Dispose()
        resManagerLLCls = Nothing
    End Sub

    ''' <summary>
    ''' Finds checked entries whose item(1) text equals the internal name of the column
    ''' ItemToCheck, ignoring case. It returns True when the first match's item(2) is not Nothing.
    ''' Indexing the query calls ElementAtOrDefault, so no match gives Nothing and False.
    ''' </summary>
    Private Function ItemIsChecked(ItemToCheck As Object, ChkCollecn As CheckedListBox.CheckedItemCollection) As Boolean
        Dim ReturnValue = (From itm As Object In ChkCollecn
                           Where String.Equals(itm.item(1).ToString, CType(ItemToCheck, Columns).InternalName, StringComparison.OrdinalIgnoreCase)
                           Select itm.item(2))
        Return If(ReturnValue(0) IsNot Nothing, True, False)
    End Function

    ''' <summary>
    ''' Removes the selected row's column by shifting later entries left one place and dropping the
    ''' last slot. With four columns, deleting index 1 moves 2 and 3 down to 1 and 2 and leaves
    ''' three; deleting the last index needs no shift. The grid is then rebuilt and the same row
    ''' index reselected if it still exists. With one row left, the grid is disabled.
    ''' </summary>
    Private Sub PartListDeleteColumnBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PartListDeleteColumnBtn.Click
        If PartListDataGridColumnView.RowCount = 0 Then Exit Sub
        ' With no row selected, the current row is selected so the delete acts on it.
        If PartListDataGridColumnView.SelectedRows.Count = 0 Then PartListDataGridColumnView.CurrentRow.Selected = True
        Dim oPartList As Formats
        'Modified on 15-Dec-16 to handle scenario where the user wants to select items before deleting
        Dim PartsIndex As Integer = 0
        PartsIndex = CInt(PartListDataGridColumnView.Tag)
        oPartList = ListSettings.Lists("PartsList").Format(PartsIndex)

        Dim CurRowIndex As Integer = PartListDataGridColumnView.SelectedRows(0).Index
        Dim col1() As Columns = oPartList.Columns
        If CurRowIndex < col1.Length - 1 Then
            Dim FirstItm As Columns = col1(CurRowIndex)

            For I As Integer = CurRowIndex + 1 To (col1.Length - 1)
                col1(I - 1) = col1(I)
            Next I
        End If
        ReDim Preserve col1(col1.Length - 2)
        ListSettings.Lists("PartsList").Format(PartsIndex).Columns = col1

        PopulatePartsListSettingsValues(PartsIndex)
        If CurRowIndex < PartListDataGridColumnView.RowCount Then
            PartListDataGridColumnView.Rows(0).Selected = False
            PartListDataGridColumnView.Rows(CurRowIndex).Selected = True
        End If

        If PartListDataGridColumnView.RowCount = 1 Then
            PartListDataGridColumnView.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Swaps the selected column with the one above it in the format's array and rebuilds the grid.
    ''' It then deselects row 0 and selects the moved row at its new index. Row 0 is left where it
    ''' is.
    ''' </summary>
    Private Sub PartListMoveUpBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PartListMoveUpBtn.Click
        ' With no row selected, the current row is selected so the move acts on it.
        If PartListDataGridColumnView.SelectedRows.Count = 0 Then PartListDataGridColumnView.CurrentRow.Selected = True
        Dim oPartList As Formats
        Dim CurRowIndex As Integer = PartListDataGridColumnView.SelectedRows(0).Index
        If CurRowIndex > 0 Then
            Dim PartsIndex As Integer = 0
            PartsIndex = CInt(PartListDataGridColumnView.Tag)
            oPartList = ListSettings.Lists("PartsList").Format(PartsIndex)
            Dim col1() As Columns = oPartList.Columns
            Dim col2 As Columns = col1(CurRowIndex - 1)
            col1(CurRowIndex - 1) = col1(CurRowIndex)
            col1(CurRowIndex) = col2
            ListSettings.Lists("PartsList").Format(PartsIndex).Columns = col1
            PopulatePartsListSettingsValues(PartsIndex)
            PartListDataGridColumnView.Rows(0).Selected = False
            PartListDataGridColumnView.Rows(CurRowIndex - 1).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Swaps the selected column with the one below it; the last row is left where it is. After the
    ''' rebuild, the moved row is selected at CurRowIndex + 1, and rows 0 and 2 (when it exists)
    ''' are deselected first.
    ''' </summary>
    Private Sub PartListMoveDownBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PartListMoveDownBtn.Click
        If PartListDataGridColumnView.SelectedRows.Count = 0 Then PartListDataGridColumnView.CurrentRow.Selected = True
        Dim oPartList As Formats
        Dim PartsIndex As Integer = 0
        'Modified on 15-Dec-16 to handle scenario where the user wants to select items before moving
        PartsIndex = CInt(PartListDataGridColumnView.Tag)
        Dim CurRowIndex As Integer = PartListDataGridColumnView.SelectedRows(0).Index
        If CurRowIndex < PartListDataGridColumnView.Rows.Count - 1 Then
            oPartList = ListSettings.Lists("PartsList").Format(PartsIndex)
            Dim col1() As Columns = oPartList.Columns
            Dim col2 As Columns = col1(CurRowIndex + 1)
            col1(CurRowIndex + 1) = col1(CurRowIndex)
            col1(CurRowIndex) = col2
            ListSettings.Lists("PartsList").Format(PartsIndex).Columns = col1
            PopulatePartsListSettingsValues(PartsIndex)
            PartListDataGridColumnView.Rows(0).Selected = False
            If PartListDataGridColumnView.Rows.Count > 2 Then PartListDataGridColumnView.Rows(2).Selected = False
            PartListDataGridColumnView.Rows(CurRowIndex + 1).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick an Excel template (.xlt, .xltx or .xltm). On OK, only the path text box
    ''' and its delete button change; this handler doesn't set the format's TemplatePath.
    ''' </summary>
    Private Sub PartListBrowseBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PartListBrowseBtn.Click

        OpenFileDialog1.Title = resManager.GetString("SelectPartlistTemplate")
        OpenFileDialog1.FileName = resManager.GetString("HydrawPartslistTemplate")
        OpenFileDialog1.Filter = "Excel Template (*.xlt;*.xltx;*.xltm)|*.xlt;*.xltx;*.xltm"
        Dim result As DialogResult = OpenFileDialog1.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            PartListExcelPathTxt.Text = OpenFileDialog1.FileName
            BtnDeletePath.Enabled = True
        End If


    End Sub

    ''' <summary>
    ''' Writes the header-unit choice straight into the format at the grid's Tag index. It also runs
    ''' when populating changes these buttons, which is why that method sets the Tag first.
    ''' </summary>
    Private Sub rBtnPartListHeaderUnit_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rBtnPartListHeaderUnit.CheckedChanged
        Dim index As Integer = CInt(PartListDataGridColumnView.Tag)
        If rBtnPartListHeaderUnit.Checked Then
            Me.ListSettings.Lists("PartsList").Format(index).HeaderUnit = True
        Else
            Me.ListSettings.Lists("PartsList").Format(index).HeaderUnit = False
        End If
    End Sub

    ''' <summary>
    ''' The same pattern for upper case: the check box state is copied to the selected format's
    ''' UpperCase, also when populating changes it.
    ''' </summary>
    Private Sub PartListChkUpperCase_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PartListChkUpperCase.CheckedChanged
        Dim index As Integer = CInt(PartListDataGridColumnView.Tag)
        If PartListChkUpperCase.Checked Then
            Me.ListSettings.Lists("PartsList").Format(index).UpperCase = True
        Else
            Me.ListSettings.Lists("PartsList").Format(index).UpperCase = False
        End If
    End Sub

#End Region

End Class
