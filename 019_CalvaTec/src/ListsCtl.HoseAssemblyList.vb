Imports HyDrawCAD2024_Utility
Imports VestLocalization
Partial Public Class ListsCtl

    Inherits UserControl

#Region "HoseAssembly List Methods"
    ''' <summary>
    ''' Fills the grid and the option controls from one format; the add, delete and move handlers
    ''' write the model first and then call this to rebuild, so the grid keeps no state of its own
    ''' beyond the cell Tags.
    ''' </summary>
    Private Sub PopulateHoseAssemblyListSettingsValues(ByVal oNodeIndex As Integer)

        Dim dispName As String
        Dim oUnit As Settings.EnumUnitType

        ' The unit is worked out again from oMetric on each fill, so shown widths and text size
        ' follow the current unit system.
        If Not oMetric Then
            oUnit = Settings.EnumUnitType.Inches
        Else
            oUnit = Settings.EnumUnitType.MM
        End If

        Dim oFormatSetting As Formats
        oFormatSetting = Me.ListSettings.Lists("HoseAssemblyList").Format(oNodeIndex)

        If Not oFormatSetting Is Nothing Then
            ' Tag is set before any check box or radio button below is changed, because their
            ' CheckedChanged handlers read it to find the format to write back to.
            HoseAssemblyListDataGridView.Tag = oNodeIndex
            HoseAssemblyListGroup.Text = resManager.GetString("HoseAssemblyList") & " : " & oFormatSetting.Name
            Dim oCol() As Columns = oFormatSetting.Columns
            ' Rows are cleared but grid columns are kept; a grid column is added below only when
            ' the grid has none at all.
            HoseAssemblyListDataGridView.Rows.Clear()

            ' With no property table loaded the grid stays empty, but the option controls below
            ' are still filled.
            If Not NewfSettings.oprop Is Nothing Then
                For i As Integer = 0 To oCol.Length - 1
                    dispName = String.Empty
                    ' Columns that are Nothing or have no internal name are skipped and get no
                    ' grid row.
                    If Not oCol(i) Is Nothing AndAlso oCol(i).InternalName <> String.Empty Then
                        If HoseAssemblyListDataGridView.Columns.Count = 0 Then
                            HoseAssemblyListDataGridView.Columns.Add(oCol(i).InternalName.ToString(), oCol(i).Name)
                        End If


                        Dim oRowIndex As Integer
                        oRowIndex = HoseAssemblyListDataGridView.Rows.Add()

                        If Not oCol(i).IsDesignProperty Then
                            Try
                                Dim drOPropCol() As DataRow
                                ' Single quotes in the internal name are doubled so the DataTable
                                ' filter stays a valid string literal, e.g. O'Ring gives the
                                ' filter InternalName ='O''Ring'.
                                drOPropCol = NewfSettings.oprop.Select("InternalName ='" & oCol(i).InternalName.Replace("'", "''") & "'")
                                If drOPropCol.Length > 0 Then
                                    If Not IsDBNull(drOPropCol(0)("DisplayName")) Then
                                        dispName = CStr(drOPropCol(0)("DisplayName"))
                                    Else
                                        dispName = String.Empty
                                    End If
                                Else
                                    dispName = String.Empty
                                End If
                            Catch
                                dispName = String.Empty
                            End Try
                        Else
                            ' Design properties take their display name from the component data
                            ' object rather than from the property table.
                            dispName = CommonFunc.GetComponentDataObject().GetDesignPropertyDisplayName(oCol(i).InternalName)
                        End If

                        ' Cell 0 shows the display name when one was found and the internal name
                        ' otherwise, while its Tag always keeps the internal name; the selection
                        ' handler tests that Tag for HoseID and Quantity.
                        If dispName = String.Empty Then
                            HoseAssemblyListDataGridView.Rows(oRowIndex).Cells(0).Tag = oCol(i).InternalName
                            HoseAssemblyListDataGridView.Rows(oRowIndex).Cells(0).Value = oCol(i).InternalName
                        Else
                            HoseAssemblyListDataGridView.Rows(oRowIndex).Cells(0).Tag = oCol(i).InternalName
                            HoseAssemblyListDataGridView.Rows(oRowIndex).Cells(0).Value = dispName
                        End If
                        If dispName = String.Empty Then
                            HoseAssemblyListDataGridView.Rows(oRowIndex).Cells(1).Tag = oCol(i).Name
                            HoseAssemblyListDataGridView.Rows(oRowIndex).Cells(1).Value = oCol(i).Name
                        Else
                            HoseAssemblyListDataGridView.Rows(oRowIndex).Cells(1).Tag = oCol(i).Name
                            HoseAssemblyListDataGridView.Rows(oRowIndex).Cells(1).Value = oCol(i).Name
                        End If

                        ' Alignment is stored as an internal key; the localized text is shown when
                        ' the resource has one, otherwise the raw key, and CellValueChanged maps
                        ' the shown text back through ListAlignmnet.
                        If resManager.GetString(oCol(i).ColAlignment) <> String.Empty Then
                            HoseAssemblyListDataGridView.Rows(oRowIndex).Cells(2).Value = resManager.GetString(oCol(i).ColAlignment)
                        Else
                            HoseAssemblyListDataGridView.Rows(oRowIndex).Cells(2).Value = oCol(i).ColAlignment
                        End If

                        ' Width is converted to the current unit for display and copied to the
                        ' Tag, so a non-numeric edit can be reverted to it.
                        HoseAssemblyListDataGridView.Rows(oRowIndex).Cells(3).Value = oCol(i).GetWidthinCurrentUnit(oUnit)
                        HoseAssemblyListDataGridView.Rows(oRowIndex).Cells(3).Tag = HoseAssemblyListDataGridView.Rows(oRowIndex).Cells(3).Value

                    End If

                Next
            End If

            HoseAssemblyListAddNewBtn.Enabled = True
            ' Called directly to refresh the move and delete buttons for the rebuilt rows; it
            ' returns at once if no row is selected.
            HoseAssemblyListDataGridView_SelectionChanged(Nothing, Nothing)

            ' Setting Checked fires the matching CheckedChanged handlers, which write the same
            ' value back into the format at the index just stored in the Tag.
            If oFormatSetting.HeaderUnit Then
                rBtnHoseAssemblyListHeaderUnit.Checked = True
            Else
                rBtnHoseAssemblyListPropertyUnit.Checked = True
            End If

            If oFormatSetting.UpperCase Then
                HoseAssemblyListChkUpperCase.Checked = True
            Else
                HoseAssemblyListChkUpperCase.Checked = False
            End If

            ' Only the text size of the current unit system is shown; the other stored size is
            ' left untouched.
            If oUnit = Settings.EnumUnitType.Inches Then
                HoseAssemblyListTextSize.Value = CDec(oFormatSetting.TextSizeInch)
            Else
                HoseAssemblyListTextSize.Value = CDec(oFormatSetting.TextSizeMM)
            End If


            ' BtnHeading.Tag mirrors the stored heading; a value other than Above, Below or
            ' NoHeader leaves the Tag and the radio buttons as they were.
            If oFormatSetting.Heading = "Above" Then
                HeadingCtlHose.BtnHeading.Tag = "Above"
                HoseAssembly_RbtnHeaderUp.Checked = True
                HoseAssembly_RbtnHeaderDown.Checked = False
                HoseAssembly_RbtnNoHeader.Checked = False
            ElseIf oFormatSetting.Heading = "Below" Then
                HeadingCtlHose.BtnHeading.Tag = "Below"
                HoseAssembly_RbtnHeaderDown.Checked = True
                HoseAssembly_RbtnHeaderUp.Checked = False
                HoseAssembly_RbtnNoHeader.Checked = False
            ElseIf oFormatSetting.Heading = "NoHeader" Then
                HeadingCtlHose.BtnHeading.Tag = "NoHeader"
                HoseAssembly_RbtnNoHeader.Checked = True
                HoseAssembly_RbtnHeaderUp.Checked = False
                HoseAssembly_RbtnHeaderDown.Checked = False
            End If

            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(HoseAssembly_RbtnNoHeader)
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(HoseAssembly_RbtnHeaderUp)
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(HoseAssembly_RbtnHeaderDown)

            If oFormatSetting.Ascending Then
                rBtnHoseAssemblyListAscending.Checked = True
            Else
                rBtnHoseAssemblyListDescending.Checked = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds one child node per format under the HoseAssemblyList node, in array order, so a
    ''' node's index equals the format index used by PopulateHoseAssemblyListSettingsValues.
    ''' </summary>
    Public Sub PopulateHoseAssemblyListTreeNodes()
        TreeViewListsNode.Nodes("HoseAssemblyList").Nodes.Clear()
        HoseAssemblyListDataGridView.Rows.Clear()
        HoseAssemblyListDataGridView.Enabled = True

        Dim dispFormatName As String
        Dim oFormat() As Formats

        dispFormatName = Me.ListSettings.Lists("HoseAssemblyList").DefaultFormat
        oFormat = Me.ListSettings.Lists("HoseAssemblyList").Format

        For oindex As Integer = 0 To oFormat.Length - 1
            ' The node key is the format name with spaces removed, e.g. Short List gives the key
            ' ShortList, while the node text keeps the full name.
            Me.TreeViewListsNode.Nodes("HoseAssemblyList").Nodes.Add(oFormat(oindex).Name.Replace(" ", ""), oFormat(oindex).Name)
            ' The default format is matched without regard to case and marked by checking its
            ' node.
            If dispFormatName.ToUpperInvariant = oFormat(oindex).Name.ToUpperInvariant Then
                TreeViewListsNode.Nodes("HoseAssemblyList").Nodes(oindex).Checked = True
            End If
        Next

    End Sub
    Private Sub HoseAssemblyListDataGridView_CellMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles HoseAssemblyListDataGridView.CellMouseClick
        ' Header clicks arrive with a row index of -1 and are ignored; a click on a data cell
        ' starts editing at once.
        If e.RowIndex < 0 Then Return
        HoseAssemblyListDataGridView.BeginEdit(True)
    End Sub

    ''' <summary>
    ''' Writes one edited cell back into the format, using the row index as the index into its
    ''' Columns array; only cells 1 to 3 are ever written.
    ''' </summary>
    Private Sub HoseAssemblyListDataGridView_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles HoseAssemblyListDataGridView.CellValueChanged
        Try

            ' Value changes raised while there is no current cell, as during a rebuild, are
            ' ignored.
            If HoseAssemblyListDataGridView.CurrentCell Is Nothing Then Return
            Dim selForamtIndex As Integer
            selForamtIndex = CInt(HoseAssemblyListDataGridView.Tag)

            If e.ColumnIndex = 3 Then
                ' Width must be numeric; otherwise the previous value kept in the cell Tag is put
                ' back and editing restarts without touching the model.
                If Not IsNumeric(HoseAssemblyListDataGridView.Rows(e.RowIndex).Cells(3).Value) Then
                    MsgBox(resManager.GetString("WidthShouldBeNumeric"), , msgCaption)
                    HoseAssemblyListDataGridView.Rows(e.RowIndex).Cells(3).Value = HoseAssemblyListDataGridView.Rows(e.RowIndex).Cells(3).Tag
                    HoseAssemblyListDataGridView.ClearSelection()
                    HoseAssemblyListDataGridView.BeginEdit(True)
                    Exit Sub
                End If
            End If


            ' Nothing is written unless the current cell's value differs from its Tag, the last
            ' accepted value.
            If HoseAssemblyListDataGridView.CurrentCell.Tag <> HoseAssemblyListDataGridView.CurrentCell.Value Then
                Dim oUnit As Settings.EnumUnitType
                If Not oMetric Then
                    oUnit = Settings.EnumUnitType.Inches
                Else
                    oUnit = Settings.EnumUnitType.MM
                End If
                If e.ColumnIndex = 1 Then
                    ' A blank or whitespace-only caption is refused and editing restarts, so the
                    ' model keeps its old caption.
                    If String.IsNullOrEmpty(Trim(CStr(HoseAssemblyListDataGridView.Rows(e.RowIndex).Cells(1).Value))) Then
                        MsgBox(resManager.GetString("DisplayNameShouldNotBeBlank"), , msgCaption)
                        HoseAssemblyListDataGridView.ClearSelection()
                        HoseAssemblyListDataGridView.BeginEdit(True)
                    Else
                        Me.ListSettings.Lists("HoseAssemblyList").Format(selForamtIndex).Columns(e.RowIndex).Name = CStr(HoseAssemblyListDataGridView.Rows(e.RowIndex).Cells(1).Value)
                        HoseAssemblyListDataGridView.Rows(e.RowIndex).Cells(1).Tag = HoseAssemblyListDataGridView.Rows(e.RowIndex).Cells(1).Value
                    End If
                ElseIf e.ColumnIndex = 2 Then
                    Dim oColAlign As String
                    oColAlign = CStr(HoseAssemblyListDataGridView.Rows(e.RowIndex).Cells(2).Value)
                    ' The localized alignment text shown in the cell is turned back into its
                    ' internal key before it is stored.
                    Dim oColAlign1 As New ListAlignmnet
                    Dim oColAlign2 As String
                    oColAlign2 = oColAlign1.GetAlignmentInternalName(oColAlign)
                    oColAlign1 = Nothing
                    Me.ListSettings.Lists("HoseAssemblyList").Format(selForamtIndex).Columns(e.RowIndex).ColAlignment = oColAlign2
                    HoseAssemblyListDataGridView.Rows(e.RowIndex).Cells(2).Tag = HoseAssemblyListDataGridView.Rows(e.RowIndex).Cells(2).Value
                ElseIf e.ColumnIndex = 3 Then
                    ' Width is stored through SetWidthInCurrentUnit with the current unit, the
                    ' reverse of the conversion used when the row was filled.
                    Me.ListSettings.Lists("HoseAssemblyList").Format(selForamtIndex).Columns(e.RowIndex).SetWidthInCurrentUnit(oUnit, CDbl(HoseAssemblyListDataGridView.Rows(e.RowIndex).Cells(3).Value))
                    HoseAssemblyListDataGridView.Rows(e.RowIndex).Cells(3).Tag = HoseAssemblyListDataGridView.Rows(e.RowIndex).Cells(3).Value
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, , msgCaption)
            HoseAssemblyListDataGridView.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = HoseAssemblyListDataGridView.Rows(e.RowIndex).Cells(e.ColumnIndex).Tag
        End Try
    End Sub

    ''' <summary>
    ''' Sets move up, move down and delete for the selected row; later checks override earlier ones.
    ''' </summary>
    Private Sub HoseAssemblyListDataGridView_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles HoseAssemblyListDataGridView.SelectionChanged
        If HoseAssemblyListDataGridView.SelectedRows.Count = 0 Then Exit Sub

        ' Move up is offered only from the third row down, so no row can be moved into the first
        ' place.
        If HoseAssemblyListDataGridView.SelectedRows(0).Index > 1 Then
            HoseAssemblyListMoveUpBtn.Enabled = True
        Else
            HoseAssemblyListMoveUpBtn.Enabled = False
        End If

        ' Move down needs a row below, and the row whose cell 0 Tag is HoseID never moves down.
        If HoseAssemblyListDataGridView.SelectedRows(0).Index < HoseAssemblyListDataGridView.RowCount - 1 And HoseAssemblyListDataGridView.SelectedRows(0).Cells(0).Tag <> "HoseID" Then
            HoseAssemblyListMoveDownBtn.Enabled = True
        Else
            HoseAssemblyListMoveDownBtn.Enabled = False
        End If

        ' Delete needs at least two rows and is refused for the HoseID row, so this path never
        ' removes the last column.
        If HoseAssemblyListDataGridView.RowCount > 1 And HoseAssemblyListDataGridView.SelectedRows(0).Cells(0).Tag <> "HoseID" Then
            HoseAssemblyListDeleteColumnBtn.Enabled = True
        Else
            HoseAssemblyListDeleteColumnBtn.Enabled = False
        End If
        'Add a delete button for Qty property
        If HoseAssemblyListDataGridView.Rows(HoseAssemblyListDataGridView.SelectedRows(0).Index).Cells(0).Tag = "Quantity" Then
            HoseAssemblyListDeleteColumnBtn.Enabled = True
        End If

        ' This last check tests the Tag of cell 0, as the ones above do, and turns all three
        ' buttons off for that row.
        If HoseAssemblyListDataGridView.Rows(HoseAssemblyListDataGridView.SelectedRows(0).Index).Cells(0).Tag = "HoseID" Then
            HoseAssemblyListMoveUpBtn.Enabled = False
            HoseAssemblyListMoveDownBtn.Enabled = False
            HoseAssemblyListDeleteColumnBtn.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Opens the column picker, builds a new Columns array from the old columns still wanted, the
    ''' newly checked parts and design properties and an optional Quantity column, then stores it
    ''' and rebuilds the grid.
    ''' </summary>
    Private Sub HoseAssemblyListAddNewBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HoseAssemblyListAddNewBtn.Click
        Dim itemFrmt As String
        Dim txtSizeDbl As Double
        Dim oUnit As Settings.EnumUnitType
        Dim tempcolwidth As Double

        ' Text size is parsed from the control's text and used as the width per character for new
        ' columns.
        txtSizeDbl = CDbl(HoseAssemblyListTextSize.Text.ToString().Trim())
        If Not oMetric Then
            oUnit = Settings.EnumUnitType.Inches
            tempcolwidth = 2.5
        Else
            oUnit = Settings.EnumUnitType.MM
            ' Width cap for new columns: 2.5 in, or the same length in millimetres.
            tempcolwidth = 63.5
        End If

        Dim ocol() As Columns
        Dim selFormatIndex As Integer
        selFormatIndex = CInt(HoseAssemblyListDataGridView.Tag)
        ocol = Me.ListSettings.Lists("HoseAssemblyList").Format(selFormatIndex).Columns

        'Added for Localization
        Dim pLocalizationFolder As ResManager
        pLocalizationFolder = New ResManager
        ' The dialog's resource manager is set before the dialog is constructed.
        DSelectPartColumns.SetResourceManager(pLocalizationFolder)
        ' The dialog is built from the current columns; CheckedListBox1 holds part properties,
        ' chkListDesignProps design properties and ChkQuantity the Quantity choice.
        Dim sCol As New DSelectPartColumns(ocol)
        sCol.Text = resManager.GetString("SelectHoseAssemblyListColumns")
        If sCol.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim objSelParts As Object
            objSelParts = sCol.CheckedListBox1.CheckedItems

            Dim QtyCount As Integer
            QtyCount = 0
            If sCol.ChkQuantity.Checked Then
                QtyCount = 1
            End If

            'Includes Quantity in ccol
            Dim ccol(objSelParts.Count + sCol.chkListDesignProps.CheckedItems.Count + QtyCount) As Columns
            Dim ocollist As Columns = Nothing
            ' ctr is the next free slot in ccol, which was sized from an upper bound, e.g. 3
            ' parts, 1 design property and Quantity give bound 5 and six slots; slots not filled
            ' stay Nothing until trimmed at the end.
            Dim ctr As Integer = 0

            ' isQtyFound ends the Quantity handling below once the first Quantity column has been
            ' kept.
            Dim isQtyFound As Boolean = False
            For iCount As Integer = 0 To ocol.Length - 1

                ' The HoseID column is always kept and always put in slot 0, whatever its old
                ' position.
                If ocol(iCount).InternalName.ToLowerInvariant = "hoseid" Then
                    ocollist = New Columns
                    ocollist = ocol(iCount)
                    For shiftPos As Integer = ctr To 1 Step -1
                        ccol(shiftPos) = ccol(shiftPos - 1)
                    Next
                    ccol(0) = ocollist
                    ctr += 1
                Else
                    ' Until a Quantity column is kept, an old Quantity column is carried over only
                    ' when ChkQuantity is checked, and it never reaches the checked-item tests
                    ' below.
                    If Not isQtyFound Then
                        If sCol.ChkQuantity.Checked Then
                            ocollist = New Columns
                            If ocol(iCount).InternalName.ToLowerInvariant = "quantity" Then
                                ocollist = ocol(iCount)
                                ccol(ctr) = ocollist
                                ctr += 1
                                isQtyFound = True
                            End If
                        End If
                        If ocol(iCount).InternalName.ToLowerInvariant = "quantity" Then
                            Continue For
                        End If
                    End If


                    ' Any other old column survives only if it is still checked in the list that
                    ' matches its kind.
                    If ocol(iCount).IsDesignProperty Then
                        If ItemIsChecked(ocol(iCount), sCol.chkListDesignProps.CheckedItems) Then
                            ccol(ctr) = ocol(iCount)
                            ctr += 1
                        End If
                    Else
                        If ItemIsChecked(ocol(iCount), objSelParts) Then
                            ccol(ctr) = ocol(iCount)
                            ctr += 1
                        End If
                    End If
                End If

            Next

            Dim pRow As Object
            ' Each checked part is appended unless ccol already holds it as a single non-design
            ' column or holds it twice.
            For Each pRow In objSelParts
                Dim pobjcol() As Columns = ccol
                Dim pcol As IEnumerable(Of Columns) = (From itm As Columns In pobjcol Where Not itm Is Nothing AndAlso itm.InternalName.ToLowerInvariant.Equals(pRow.item(1).ToString.ToLowerInvariant))
                If Not pcol Is Nothing Then
                    If pcol.Count = 1 AndAlso pcol.Last.IsDesignProperty = False Then
                        Continue For
                    ElseIf pcol.Count = 2 Then
                        Continue For
                    End If
                End If

                ocollist = New Columns
                ' In a checked entry, item(1) is the internal name and item(2) the caption.
                ocollist.InternalName = pRow.item(1).ToString
                For pnameIndex As Integer = 0 To ocol.Length - 1
                    If ocollist.InternalName = ocol(pnameIndex).InternalName Then
                        ocollist.ColAlignment = ocol(pnameIndex).ColAlignment
                        ocollist.Name = ocol(pnameIndex).Name
                        ocollist.SetWidthInCurrentUnit(oUnit, ocol(pnameIndex).GetWidthinCurrentUnit(oUnit))
                        Exit For
                    Else
                        ocollist.Name = pRow.item(2).ToString

                        ocollist.ColAlignment = "Left"

                        ' New width is caption length times text size, capped at tempcolwidth;
                        ' e.g. 6 letters at size 0.125 give 0.75 in, while 30 letters give 3.75
                        ' and are capped to 2.5.
                        If ocollist.Name.Length * txtSizeDbl > tempcolwidth Then
                            ocollist.SetWidthInCurrentUnit(oUnit, tempcolwidth)
                        Else
                            ocollist.SetWidthInCurrentUnit(oUnit, ocollist.Name.Length * txtSizeDbl)
                        End If

                    End If
                Next
                ccol(ctr) = ocollist
                ctr += 1
            Next


            '--Enables the Add Design Property option for Teflon Hose Assembly also----
            objSelParts = sCol.chkListDesignProps.CheckedItems
            ' Checked design properties are appended the same way, flagged IsDesignProperty, and
            ' skipped when already present as a single design column or twice.
            For Each pRow In objSelParts
                Dim pobjcol() As Columns = ccol
                Dim pcol As IEnumerable(Of Columns) = (From itmd As Columns In pobjcol Where Not itmd Is Nothing AndAlso itmd.InternalName.ToLowerInvariant.Equals(pRow.item(1).ToString.ToLowerInvariant))
                If Not pcol Is Nothing Then
                    If pcol.Count = 1 AndAlso pcol.Last.IsDesignProperty = True Then
                        Continue For
                    ElseIf pcol.Count = 2 Then
                        Continue For
                    End If
                End If

                ocollist = New Columns
                ocollist.InternalName = pRow.item(1).ToString
                ocollist.IsDesignProperty = True

                For pnameIndex As Integer = 0 To ocol.Length - 1
                    If ocollist.InternalName = ocol(pnameIndex).InternalName Then
                        ocollist.ColAlignment = ocol(pnameIndex).ColAlignment
                        ocollist.Name = ocol(pnameIndex).Name
                    Else
                        ocollist.Name = pRow.item(2).ToString
                        ocollist.ColAlignment = "Left"
                    End If
                    If ocollist.Name.Length * txtSizeDbl > tempcolwidth Then
                        ocollist.SetWidthInCurrentUnit(oUnit, tempcolwidth)
                    Else
                        ocollist.SetWidthInCurrentUnit(oUnit, ocollist.Name.Length * txtSizeDbl)
                    End If
                    If ocollist.InternalName = ocol(pnameIndex).InternalName Then Exit For
                Next

                ccol(ctr) = ocollist
                ctr += 1

            Next
            '----- To Add "Quantity" column during ADD NEW option for Hose Assembly List Settings

            If sCol.ChkQuantity.Checked Then
                ' Quantity becomes a new column only when it is checked and the old columns had
                ' none; an existing one was already carried over above.
                Dim pcollst As IEnumerable(Of Columns) = (From itm As Columns In ocol Where itm.InternalName.ToLowerInvariant.Equals("quantity") Select itm)
                If Not pcollst Is Nothing AndAlso pcollst.Count = 0 Then
                    ocollist = New Columns

                    ocollist.Name = resManager.GetString("Quantity")

                    ' The internal name is fixed as Quantity, the value the selection handler
                    ' tests in the cell 0 Tag.
                    ocollist.InternalName = "Quantity"
                    ocollist.ColAlignment = "Left"

                    If ocollist.Name.Length * txtSizeDbl > tempcolwidth Then
                        ocollist.SetWidthInCurrentUnit(oUnit, tempcolwidth)
                    Else
                        ocollist.SetWidthInCurrentUnit(oUnit, ocollist.Name.Length * txtSizeDbl)
                    End If
                    ' ctr is not advanced after this final slot.
                    ccol(ctr) = ocollist
                End If
            End If

            ' Walks down from the end and shrinks ccol whenever a slot is Nothing, dropping the
            ' empty slots left by the oversized allocation.
            For i As Integer = ccol.Length - 1 To 0 Step -1
                If ccol(i) Is Nothing Then
                    ReDim Preserve ccol(i - 1)
                End If
            Next
            ' The new array replaces the format's columns before the grid is rebuilt from it.
            Me.ListSettings.Lists("HoseAssemblyList").Format(selFormatIndex).Columns = ccol
            PopulateHoseAssemblyListSettingsValues(selFormatIndex)
        End If
        sCol.Dispose()
    End Sub

    ''' <summary>
    ''' Removes the selected column from the format by shifting later entries left one place and
    ''' cutting the last slot.
    ''' </summary>
    Private Sub HoseAssemblyListDeleteColumnBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HoseAssemblyListDeleteColumnBtn.Click
        If HoseAssemblyListDataGridView.RowCount = 0 Then Exit Sub
        If HoseAssemblyListDataGridView.SelectedRows.Count = 0 Then
            ' With no row selected, the current row is selected so there is a row to act on.
            HoseAssemblyListDataGridView.CurrentRow.Selected = True
        End If

        Dim selFormatIndex As Integer
        Dim selRowIndex As Integer

        selFormatIndex = CInt(HoseAssemblyListDataGridView.Tag)
        selRowIndex = HoseAssemblyListDataGridView.SelectedRows(0).Index
        Dim ocol() As Columns
        ocol = Me.ListSettings.Lists("HoseAssemblyList").Format(selFormatIndex).Columns
        If selRowIndex < ocol.Length - 1 Then
            Dim tmpbuilding As Columns
            tmpbuilding = ocol(selRowIndex)
            ' E.g. with four columns and row 1 selected, the array goes from A B C D to A C D D,
            ' and the ReDim below leaves A C D.
            For i As Integer = selRowIndex + 1 To ocol.Length - 1
                ocol(i - 1) = ocol(i)
            Next
        End If
        ' Deleting the last row needs no shift; the ReDim alone drops it.
        ReDim Preserve ocol(ocol.Length - 2)
        Me.ListSettings.Lists("HoseAssemblyList").Format(selFormatIndex).Columns = ocol
        PopulateHoseAssemblyListSettingsValues(selFormatIndex)
        ' After the rebuild the same index is reselected, now holding the column that followed the
        ' deleted one, with row 0 unselected first.
        If selRowIndex < HoseAssemblyListDataGridView.RowCount Then
            HoseAssemblyListDataGridView.Rows(0).Selected = False
            HoseAssemblyListDataGridView.Rows(selRowIndex).Selected = True
        End If
        ' A grid left with one column is disabled; PopulateHoseAssemblyListTreeNodes enables it
        ' again.
        If HoseAssemblyListDataGridView.RowCount = 1 Then
            HoseAssemblyListDataGridView.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Swaps the selected column with the one above it in the model, rebuilds the grid, then
    ''' unselects row 0 and selects the moved row at its new index.
    ''' </summary>
    Private Sub HoseAssemblyListMoveUpBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HoseAssemblyListMoveUpBtn.Click
        If HoseAssemblyListDataGridView.SelectedRows.Count = 0 Then
            HoseAssemblyListDataGridView.CurrentRow.Selected = True
        End If
        Dim selSelRow As Integer
        selSelRow = HoseAssemblyListDataGridView.SelectedRows(0).Index
        If selSelRow > 0 Then
            Dim ocol() As Columns
            Dim tempocol As Columns
            Dim selFormatIndex As Integer
            selFormatIndex = CInt(HoseAssemblyListDataGridView.Tag)
            ocol = Me.ListSettings.Lists("HoseAssemblyList").Format(selFormatIndex).Columns
            tempocol = ocol(selSelRow - 1)
            ocol(selSelRow - 1) = ocol(selSelRow)
            ocol(selSelRow) = tempocol
            Me.ListSettings.Lists("HoseAssemblyList").Format(selFormatIndex).Columns = ocol
            PopulateHoseAssemblyListSettingsValues(selFormatIndex)
            HoseAssemblyListDataGridView.Rows(0).Selected = False
            HoseAssemblyListDataGridView.Rows(selSelRow - 1).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Swaps the selected column with the one below it in the model, rebuilds the grid and selects
    ''' the moved row one place lower.
    ''' </summary>
    Private Sub HoseAssemblyListMoveDownBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HoseAssemblyListMoveDownBtn.Click
        If HoseAssemblyListDataGridView.SelectedRows.Count = 0 Then
            HoseAssemblyListDataGridView.CurrentRow.Selected = True
        End If

        Dim selFormatIndex As Integer
        Dim selRowIndex As Integer
        selFormatIndex = CInt(HoseAssemblyListDataGridView.Tag)
        selRowIndex = HoseAssemblyListDataGridView.SelectedRows(0).Index

        ' The last row cannot move down.
        If selRowIndex < HoseAssemblyListDataGridView.Rows.Count - 1 Then
            Dim ocol() As Columns
            Dim tempocol As Columns
            ocol = Me.ListSettings.Lists("HoseAssemblyList").Format(selFormatIndex).Columns
            tempocol = ocol(selRowIndex + 1)
            ocol(selRowIndex + 1) = ocol(selRowIndex)
            ocol(selRowIndex) = tempocol
            Me.ListSettings.Lists("HoseAssemblyList").Format(selFormatIndex).Columns = ocol
            PopulateHoseAssemblyListSettingsValues(selFormatIndex)
            HoseAssemblyListDataGridView.Rows(0).Selected = False
            HoseAssemblyListDataGridView.Rows(2).Selected = False
            HoseAssemblyListDataGridView.Rows(selRowIndex + 1).Selected = True
        End If
    End Sub


    ''' <summary>
    ''' Only this radio button is handled; choosing rBtnHoseAssemblyListPropertyUnit reaches the
    ''' model as this one becoming unchecked.
    ''' </summary>
    Private Sub rBtnHoseAssemblyListHeaderUnit_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rBtnHoseAssemblyListHeaderUnit.CheckedChanged
        Dim selFormatIndex As Integer
        selFormatIndex = CInt(HoseAssemblyListDataGridView.Tag)
        If rBtnHoseAssemblyListHeaderUnit.Checked = True Then
            Me.ListSettings.Lists("HoseAssemblyList").Format(selFormatIndex).HeaderUnit = True
        Else
            Me.ListSettings.Lists("HoseAssemblyList").Format(selFormatIndex).HeaderUnit = False
        End If
    End Sub

    ''' <summary>
    ''' Copies the upper case state into the format whose index is in the grid's Tag.
    ''' </summary>
    Private Sub HoseAssemblyListChkUpperCase_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles HoseAssemblyListChkUpperCase.CheckedChanged
        Dim selFormatIndex As Integer
        selFormatIndex = CInt(HoseAssemblyListDataGridView.Tag)
        If HoseAssemblyListChkUpperCase.Checked = True Then
            Me.ListSettings.Lists("HoseAssemblyList").Format(selFormatIndex).UpperCase = True
        Else
            Me.ListSettings.Lists("HoseAssemblyList").Format(selFormatIndex).UpperCase = False
        End If
    End Sub

    ''' <summary>
    ''' Text size goes into TextSizeInch or TextSizeMM according to oMetric.
    ''' </summary>
    Private Sub HoseAssemblyListTextSize_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles HoseAssemblyListTextSize.ValueChanged
        Dim selFormatIndex As Integer
        selFormatIndex = CInt(HoseAssemblyListDataGridView.Tag)
        ' ListSettings can be Nothing when the value changes before settings are loaded, and then
        ' nothing is written.
        If Not Me.ListSettings Is Nothing Then
            If Not oMetric Then
                Me.ListSettings.Lists("HoseAssemblyList").Format(selFormatIndex).TextSizeInch = Convert.ToDouble(HoseAssemblyListTextSize.Value)
            Else
                Me.ListSettings.Lists("HoseAssemblyList").Format(selFormatIndex).TextSizeMM = Convert.ToDouble(HoseAssemblyListTextSize.Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only Ascending is handled; choosing Descending reaches the model as Ascending becoming
    ''' False.
    ''' </summary>
    Private Sub rBtnHoseAssemblyListAscending_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rBtnHoseAssemblyListAscending.CheckedChanged
        Dim selFormatIndex As Integer
        selFormatIndex = CInt(HoseAssemblyListDataGridView.Tag)
        If rBtnHoseAssemblyListAscending.Checked = True Then
            Me.ListSettings.Lists("HoseAssemblyList").Format(selFormatIndex).Ascending = True
        Else
            Me.ListSettings.Lists("HoseAssemblyList").Format(selFormatIndex).Ascending = False
        End If
        ' Both sort radio buttons are restyled after every change, as the header radio buttons are
        ' after a fill.
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(rBtnHoseAssemblyListAscending)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(rBtnHoseAssemblyListDescending)

    End Sub


#End Region

End Class
