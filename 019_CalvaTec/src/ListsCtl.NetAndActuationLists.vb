Imports HyDrawCAD2024_Utility.Settings

Partial Public Class ListsCtl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Fills the net-list grid and the controls around it from one format of the NetsList settings,
    ''' so that the grid and its controls edit that format. Widths and text size are shown in inches
    ''' unless oMetric is set, in which case millimetres are used. Grid rows are built in the order
    ''' of the format's Columns array, so a row index equals a column index, and the edit and move
    ''' handlers depend on that.
    ''' </summary>
    Private Sub PopulateNetsListSettingsValues(oNodeIndex As Integer)
        Dim oUnit As EnumUnitType
        If Not oMetric Then
            oUnit = EnumUnitType.INCH
        Else
            oUnit = EnumUnitType.MM
        End If
        ' oNodeIndex picks an element of the NetsList Format array. When the element there is
        ' Nothing, the grid and controls keep whatever they showed before.
        Dim oFormat As Formats = Me.ListSettings.Lists("NetsList").Format(oNodeIndex)
        If oFormat IsNot Nothing Then
            ' The format index is stored on the grid before any checkbox or radio button is set.
            ' Setting those controls fires their CheckedChanged handlers, which read this Tag to
            ' find the format to write to; storing it later would send their writes to the
            ' previously shown format.
            Me.NetListDataGridView.Tag = oNodeIndex
            Me.NetListGroup.Text = resManager.GetString("NetList") + " : " + oFormat.Name
            Dim oColumns() As Columns = oFormat.Columns
            ' The rows are cleared and rebuilt from the model. This is also how the move buttons
            ' refresh the grid after swapping two columns.
            Me.NetListDataGridView.Rows.Clear()
            ' When oprop is Nothing, no rows are built, so the grid stays empty while the other
            ' controls are still filled.
            If Not NewfSettings.oprop Is Nothing Then
                Dim oDisplayName As String
                For i As Integer = 0 To oColumns.Length - 1
                    oDisplayName = String.Empty
                    ' Columns with an empty internal name get no grid row. If such columns exist,
                    ' later row indexes no longer line up with Columns indexes.
                    If Not oColumns(i).InternalName = String.Empty Then
                        'Set Code
                        If Me.NetListDataGridView.Columns.Count = 0 Then
                            ' A grid column is added only when the grid has none. Its key and
                            ' header come from the first column that has an internal name; later
                            ' iterations add nothing.
                            Me.NetListDataGridView.Columns.Add(oColumns(i).InternalName.ToString, oColumns(i).Name)
                        End If
                        'Set Display Name
                        Dim oRowIndex As Integer = Me.NetListDataGridView.Rows.Add()
                        If Not oColumns(i).IsDesignProperty Then
                            Try
                                ' Ordinary columns look up their display name in oprop by
                                ' InternalName. If there is no matching row, the DisplayName is
                                ' DBNull, or Select throws, the display name stays empty.
                                Dim rowArray() As Data.DataRow = NewfSettings.oprop.Select("InternalName ='" + oColumns(i).InternalName + "'")
                                If rowArray.Length > 0 Then
                                    If Not IsDBNull(rowArray(0).Item("DisplayName")) Then
                                        oDisplayName = rowArray(0).Item("DisplayName")
                                    Else
                                        oDisplayName = String.Empty
                                    End If
                                Else
                                    oDisplayName = String.Empty
                                End If
                            Catch ex As Exception
                                oDisplayName = String.Empty
                            End Try
                        Else
                            ' Design-property columns get their display name from the component
                            ' data object rather than from oprop.
                            oDisplayName = CommonFunc.GetComponentDataObject().GetDesignPropertyDisplayName(oColumns(i).InternalName)
                        End If
                        ' Cell 0 always keeps the internal name in its Tag, which the selection
                        ' handler checks. The shown text falls back to the internal name when no
                        ' display name was found.
                        If oDisplayName = String.Empty Then
                            Me.NetListDataGridView.Rows(oRowIndex).Cells(0).Tag = oColumns(i).InternalName
                            Me.NetListDataGridView.Rows(oRowIndex).Cells(0).Value = oColumns(i).InternalName
                        Else
                            Me.NetListDataGridView.Rows(oRowIndex).Cells(0).Tag = oColumns(i).InternalName
                            Me.NetListDataGridView.Rows(oRowIndex).Cells(0).Value = oDisplayName
                        End If
                        'Set Titles
                        If oDisplayName = String.Empty Then
                            Me.NetListDataGridView.Rows(oRowIndex).Cells(1).Tag = oColumns(i).Name
                            Me.NetListDataGridView.Rows(oRowIndex).Cells(1).Value = oColumns(i).Name
                        Else
                            Me.NetListDataGridView.Rows(oRowIndex).Cells(1).Tag = oColumns(i).Name
                            Me.NetListDataGridView.Rows(oRowIndex).Cells(1).Value = oColumns(i).Name
                        End If
                        'Set Alignment
                        If Not resManager.GetString(oColumns(i).ColAlignment) = String.Empty Then
                            Me.NetListDataGridView.Rows(oRowIndex).Cells(2).Value = resManager.GetString(oColumns(i).ColAlignment)
                        Else
                            Me.NetListDataGridView.Rows(oRowIndex).Cells(2).Value = oColumns(i).ColAlignment
                        End If
                        'Set Width
                        Me.NetListDataGridView.Rows(oRowIndex).Cells(3).Value = oColumns(i).GetWidthinCurrentUnit(oUnit)
                        Me.NetListDataGridView.Rows(oRowIndex).Cells(3).Tag = Me.NetListDataGridView.Rows(oRowIndex).Cells(3).Value
                    End If
                Next i
            End If
            ' The selection handler is called directly so the move buttons match the rebuilt rows
            ' even if no SelectionChanged event fires.
            Me.NetListDataGridView_SelectionChanged(Nothing, Nothing)
            If oFormat.UpperCase Then
                Me.NetListChkUpperCase.Checked = True
            Else
                Me.NetListChkUpperCase.Checked = False
            End If
            ' Only the text size for the current unit is shown. The other unit's size is left
            ' alone here.
            If oUnit = EnumUnitType.INCH Then
                Me.NetListTextSize.Value = oFormat.TextSizeInch
            Else
                Me.NetListTextSize.Value = oFormat.TextSizeMM
            End If
            ' Heading is matched against three exact strings. Any other value leaves all three
            ' radio buttons as they were.
            If oFormat.Heading = "Above" Then
                Me.Net_RbtnHeaderUp.Tag = "Above"
                Me.Net_RbtnHeaderUp.Checked = True
                Me.Net_RbtnHeaderDown.Checked = False
                Me.Net_RbtnNoHeader.Checked = False
            ElseIf oFormat.Heading = "Below" Then
                Me.Net_RbtnHeaderDown.Tag = "Below"
                Me.Net_RbtnHeaderDown.Checked = True
                Me.Net_RbtnHeaderUp.Checked = False
                Me.Net_RbtnNoHeader.Checked = False
            ElseIf oFormat.Heading = "NoHeader" Then
                Me.Net_RbtnNoHeader.Tag = "NoHeader"
                Me.Net_RbtnNoHeader.Checked = True
                Me.Net_RbtnHeaderUp.Checked = False
                Me.Net_RbtnHeaderDown.Checked = False
            End If
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Net_RbtnNoHeader)
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Net_RbtnHeaderDown)
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Net_RbtnHeaderUp)
            ' Checking Descending unchecks Ascending, which fires the Ascending handler. That
            ' handler writes Ascending back to the same format, which is harmless because the grid
            ' Tag already points at it.
            If oFormat.Ascending = True Then
                Me.rBtnNetListAscending.Checked = True
            Else
                Me.rBtnNetListDescending.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the child nodes under the NetsList tree node, one per format, in Format array
    ''' order, so a child node's index equals its format index. The grid is emptied and stays empty
    ''' until a format is loaded into it.
    ''' </summary>
    Public Sub PopulateNetListTreeNodes()
        Me.TreeViewListsNode.Nodes("NetsList").Nodes.Clear()
        Me.NetListDataGridView.Rows.Clear()
        Me.NetListDataGridView.Enabled = True
        Dim oDefaultFormat As String = Me.ListSettings.Lists("NetsList").DefaultFormat
        Dim oFormat() As Formats = Me.ListSettings.Lists("NetsList").Format
        For i As Integer = 0 To oFormat.Length - 1
            ' The node key is the format name with its spaces removed, for example "Main Format"
            ' becomes "MainFormat". The node text keeps the original name.
            Me.TreeViewListsNode.Nodes("NetsList").Nodes.Add(oFormat(i).Name.Replace(" ", ""), oFormat(i).Name)
            ' The default format is matched by name, ignoring case. Every format whose name
            ' matches is checked; when none matches, no node is checked.
            If oDefaultFormat.ToUpperInvariant = oFormat(i).Name.ToUpperInvariant Then
                Me.TreeViewListsNode.Nodes("NetsList").Nodes.Item(i).Checked = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' A click on a data row, not the header row whose index is -1, puts the clicked cell straight
    ''' into edit mode and selects all of its text.
    ''' </summary>
    Private Sub NetListDataGridView_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles NetListDataGridView.CellMouseClick
        If e.RowIndex >= 0 Then
            Me.NetListDataGridView.BeginEdit(True)
        End If
    End Sub

    ''' <summary>
    ''' Writes one edited grid cell back to the format whose index is in the grid Tag. Cell Tags
    ''' hold the last committed value: it is used to spot real changes and to restore a rejected
    ''' width. Any exception is swallowed silently, so a failed write leaves no message.
    ''' </summary>
    Private Sub NetListDataGridView_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles NetListDataGridView.CellValueChanged
        Try
            If Not Me.NetListDataGridView.CurrentCell Is Nothing Then
                Dim oNodeIndex As Integer = Me.NetListDataGridView.Tag
                ' A width that is not numeric is rejected. For example, typing "abc" over 25
                ' brings back the 25 saved in the Tag, and the model is not touched. Restoring the
                ' value raises this event again, and that time the value passes the check.
                If e.ColumnIndex = 3 Then
                    If Not IsNumeric(Me.NetListDataGridView.Rows(e.RowIndex).Cells(3).Value) Then
                        MsgBox(resManager.GetString("WidthShouldBeNumeric"), MsgBoxStyle.OkOnly, msgCaption)
                        Me.NetListDataGridView.Rows(e.RowIndex).Cells(3).Value = Me.NetListDataGridView.Rows(e.RowIndex).Cells(3).Tag
                        Me.NetListDataGridView.ClearSelection()
                        Me.NetListDataGridView.BeginEdit(True)
                        Exit Sub
                    End If
                End If
                ' The change test compares the current cell's Tag and Value. Cells whose committed
                ' value already equals what is shown are skipped, so programmatic assignments
                ' during population do not write to the model.
                If Me.NetListDataGridView.CurrentCell.Tag <> Me.NetListDataGridView.CurrentCell.Value Then
                    Dim oUnit As EnumUnitType
                    If Not oMetric Then
                        oUnit = EnumUnitType.INCH
                    Else
                        oUnit = EnumUnitType.MM
                    End If
                    ' A blank title, including one that is only spaces, is not written. The grid
                    ' keeps showing the blank text while the model and the Tag keep the old title,
                    ' and the cell is reopened for editing.
                    If e.ColumnIndex = 1 Then
                        If String.IsNullOrEmpty(Trim(Me.NetListDataGridView.Rows(e.RowIndex).Cells(1).Value)) Then
                            MsgBox(resManager.GetString("DisplayNameShouldNotBeBlank"), MsgBoxStyle.OkOnly, msgCaption)
                            Me.NetListDataGridView.ClearSelection()
                            Me.NetListDataGridView.BeginEdit(True)
                        Else
                            ' The grid row index is used directly as the Columns index, which
                            ' relies on the row order set up when the grid is populated.
                            Me.ListSettings.Lists("NetsList").Format(oNodeIndex).Columns(e.RowIndex).Name = Me.NetListDataGridView.Rows(e.RowIndex).Cells(1).Value
                            Me.NetListDataGridView.Rows(e.RowIndex).Cells(1).Tag = Me.NetListDataGridView.Rows(e.RowIndex).Cells(1).Value
                        End If
                    ElseIf e.ColumnIndex = 2 Then
                        Dim GivenStr As String = Me.NetListDataGridView.Rows(e.RowIndex).Cells(2).Value
                        Dim oListAlignmnet As ListsCtl.ListAlignmnet = New ListsCtl.ListAlignmnet()
                        ' The shown text, which may be translated, is converted back to the
                        ' internal alignment key before it is stored.
                        Dim oAlignment As String = oListAlignmnet.GetAlignmentInternalName(GivenStr)
                        oListAlignmnet = Nothing
                        Me.ListSettings.Lists("NetsList").Format(oNodeIndex).Columns(e.RowIndex).ColAlignment = oAlignment
                        Me.NetListDataGridView.Rows(e.RowIndex).Cells(2).Tag = Me.NetListDataGridView.Rows(e.RowIndex).Cells(2).Value
                    ElseIf e.ColumnIndex = 3 Then
                        ' The width is stored in the unit currently shown. The Tag is updated
                        ' afterwards, so it matches the committed value for the next comparison or
                        ' restore.
                        Me.ListSettings.Lists("NetsList").Format(oNodeIndex).Columns(e.RowIndex).SetWidthInCurrentUnit(oUnit, Me.NetListDataGridView.Rows(e.RowIndex).Cells(3).Value)
                        Me.NetListDataGridView.Rows(e.RowIndex).Cells(3).Tag = Me.NetListDataGridView.Rows(e.RowIndex).Cells(3).Value
                    End If
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Enables the move buttons from the position of the first selected row. The NetName row is
    ''' pinned: it gets neither button.
    ''' </summary>
    Private Sub NetListDataGridView_SelectionChanged(sender As Object, e As EventArgs) Handles NetListDataGridView.SelectionChanged
        If Me.NetListDataGridView.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        ' Row 0 cannot move up. For example, with 5 rows, index 0 disables Move Up and index 4
        ' disables Move Down.
        If Me.NetListDataGridView.SelectedRows(0).Index > 0 Then
            Me.NetListMoveUpBtn.Enabled = True
        Else
            Me.NetListMoveUpBtn.Enabled = False
        End If
        If Me.NetListDataGridView.SelectedRows(0).Index < (Me.NetListDataGridView.RowCount - 1) And
            Me.NetListDataGridView.SelectedRows(0).Cells(0).Tag <> "NetName" Then
            Me.NetListMoveDownBtn.Enabled = True
        Else
            Me.NetListMoveDownBtn.Enabled = False
        End If
        If Me.NetListDataGridView.Rows(Me.NetListDataGridView.SelectedRows(0).Index).Cells(0).Tag = "NetName" Then
            Me.NetListMoveUpBtn.Enabled = False
            Me.NetListMoveDownBtn.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Swaps the selected column with the one above it in the model, rebuilds the grid, and
    ''' reselects the moved row. When nothing is selected, the current row is selected first so that
    ''' SelectedRows(0) exists.
    ''' </summary>
    Private Sub NetListMoveUpBtn_Click(sender As Object, e As EventArgs) Handles NetListMoveUpBtn.Click
        If Me.NetListDataGridView.SelectedRows.Count = 0 Then
            Me.NetListDataGridView.CurrentRow.Selected = True
        End If
        Dim oRowIndex As Integer = Me.NetListDataGridView.SelectedRows(0).Index
        If oRowIndex > 0 Then
            Dim oNodeIndex As Integer = CInt(Me.NetListDataGridView.Tag)
            ' The swap is done on the array returned by the format and then assigned back, so the
            ' format ends up holding the reordered array.
            Dim oColumns() As Columns = Me.ListSettings.Lists("NetsList").Format(oNodeIndex).Columns
            ' For example, when row 3 is selected, columns 2 and 3 trade places and row 2 is
            ' selected afterwards.
            Dim tmpColumn As Columns = oColumns(oRowIndex - 1)
            oColumns(oRowIndex - 1) = oColumns(oRowIndex)
            oColumns(oRowIndex) = tmpColumn
            Me.ListSettings.Lists("NetsList").Format(oNodeIndex).Columns = oColumns
            Me.PopulateNetsListSettingsValues(oNodeIndex)
            ' Rebuilding the grid can leave row 0 selected. It is deselected so that only the
            ' moved row is highlighted and the move buttons follow that row.
            Me.NetListDataGridView.Rows(0).Selected = False
            Me.NetListDataGridView.Rows(oRowIndex - 1).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Swaps the selected column with the one below it, rebuilds the grid, and reselects the moved
    ''' row. For example, selected row 1 becomes row 2.
    ''' </summary>
    Private Sub NetListMoveDownBtn_Click(sender As Object, e As EventArgs) Handles NetListMoveDownBtn.Click
        If Me.NetListDataGridView.SelectedRows.Count = 0 Then
            Me.NetListDataGridView.CurrentRow.Selected = True
        End If
        Dim oNodeIndex As Integer = CInt(Me.NetListDataGridView.Tag)
        Dim oRowIndex As Integer = Me.NetListDataGridView.SelectedRows(0).Index
        ' The last row has nothing below it, so nothing happens for it.
        If oRowIndex < (Me.NetListDataGridView.Rows.Count - 1) Then
            Dim oColumns() As Columns = Me.ListSettings.Lists("NetsList").Format(oNodeIndex).Columns
            Dim tmpColumn As Columns = oColumns(oRowIndex + 1)
            oColumns(oRowIndex + 1) = oColumns(oRowIndex)
            oColumns(oRowIndex) = tmpColumn
            Me.ListSettings.Lists("NetsList").Format(oNodeIndex).Columns = oColumns
            Me.PopulateNetsListSettingsValues(oNodeIndex)
            ' Rows 0 and 2 are cleared explicitly before the moved row is selected, so that
            ' selection is left on the moved row only.
            Me.NetListDataGridView.Rows(0).Selected = False
            If Me.NetListDataGridView.Rows.Count > 2 Then Me.NetListDataGridView.Rows(2).Selected = False
            Me.NetListDataGridView.Rows(oRowIndex + 1).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Writes the checkbox state straight to the format's UpperCase flag. This also runs when the
    ''' checkbox is set during population, rewriting the value just read.
    ''' </summary>
    Private Sub NetListChkUpperCase_CheckedChanged(sender As Object, e As EventArgs) Handles NetListChkUpperCase.CheckedChanged
        Dim oNodeIndex As Integer = CInt(Me.NetListDataGridView.Tag)
        If Me.NetListChkUpperCase.Checked Then
            Me.ListSettings.Lists("NetsList").Format(oNodeIndex).UpperCase = True
        Else
            Me.ListSettings.Lists("NetsList").Format(oNodeIndex).UpperCase = False
        End If
    End Sub

    ''' <summary>
    ''' The text-size value is written to the field for the unit currently shown, so switching units
    ''' edits the other field independently. Nothing is written while ListSettings is Nothing.
    ''' </summary>
    Private Sub NetListTextSize_ValueChanged(sender As Object, e As EventArgs) Handles NetListTextSize.ValueChanged
        Dim oNodeIndex As Integer = CInt(Me.NetListDataGridView.Tag)
        If Not Me.ListSettings Is Nothing Then
            If Not oMetric Then
                Me.ListSettings.Lists("NetsList").Format(oNodeIndex).TextSizeInch = Me.NetListTextSize.Value
            Else
                Me.ListSettings.Lists("NetsList").Format(oNodeIndex).TextSizeMM = Me.NetListTextSize.Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' This runs for both radio buttons' toggles, because checking Descending unchecks Ascending.
    ''' Ascending therefore always mirrors the Ascending button.
    ''' </summary>
    Private Sub rBtnNetListAscending_CheckedChanged(sender As Object, e As EventArgs) Handles rBtnNetListAscending.CheckedChanged
        Dim oNodeIndex As Integer = CInt(Me.NetListDataGridView.Tag)
        If Me.rBtnNetListAscending.Checked Then
            Me.ListSettings.Lists("NetsList").Format(oNodeIndex).Ascending = True
        Else
            Me.ListSettings.Lists("NetsList").Format(oNodeIndex).Ascending = False
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Me.rBtnNetListAscending)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Me.rBtnNetListDescending)
    End Sub

    ''' <summary>
    ''' Fills the actuation-chart grid and its controls from one ActuationList format, the same way
    ''' the net list is filled, with two differences. When no display name is found, cell 0 shows
    ''' the column Name rather than the internal name. The heading choice is also recorded on the
    ''' heading control's button Tag.
    ''' </summary>
    Private Sub PopulateActuationListSettingsValues(oNodeIndex As Integer)
        Dim oUnit As EnumUnitType
        If Not oMetric Then
            oUnit = EnumUnitType.INCH
        Else
            oUnit = EnumUnitType.MM
        End If
        Dim oFormat As Formats = Me.ListSettings.Lists("ActuationList").Format(oNodeIndex)
        If oFormat IsNot Nothing Then
            ' As with the net list, the format index is stored before the controls are set, so the
            ' handlers fired by setting them write to this format.
            Me.ActuationDataGridView.Tag = oNodeIndex
            Me.ActuationListGroup.Text = resManager.GetString("ActuationChart") + " : " + oFormat.Name
            Dim oColumns() As Columns = oFormat.Columns
            Me.ActuationDataGridView.Rows.Clear()
            If Not NewfSettings.oprop Is Nothing Then
                Dim oDisplayName As String
                For i As Integer = 0 To oColumns.Length - 1
                    oDisplayName = String.Empty
                    ' Columns without an internal name get no row, so later rows stop lining up
                    ' with their Columns indexes.
                    If Not oColumns(i).InternalName = String.Empty Then
                        'Set Code
                        If Me.ActuationDataGridView.Columns.Count = 0 Then
                            Me.ActuationDataGridView.Columns.Add(oColumns(i).InternalName.ToString, oColumns(i).Name)
                        End If
                        'Set Display Name
                        Dim oRowIndex As Integer = Me.ActuationDataGridView.Rows.Add()
                        If Not oColumns(i).IsDesignProperty Then
                            Try
                                ' The display name is looked up in oprop by quoted InternalName.
                                ' If no row matches, the value is DBNull, or the lookup throws,
                                ' the name stays empty and the fallbacks below are used.
                                Dim rowArray() As Data.DataRow = NewfSettings.oprop.Select("InternalName ='" + oColumns(i).InternalName + "'")
                                If rowArray.Length > 0 Then
                                    If Not IsDBNull(rowArray(0).Item("DisplayName")) Then
                                        oDisplayName = rowArray(0).Item("DisplayName")
                                    Else
                                        oDisplayName = String.Empty
                                    End If
                                Else
                                    oDisplayName = String.Empty
                                End If
                            Catch ex As Exception
                                oDisplayName = String.Empty
                            End Try
                        Else
                            oDisplayName = CommonFunc.GetComponentDataObject().GetDesignPropertyDisplayName(oColumns(i).InternalName)
                        End If
                        ' Cell 0's Tag keeps the internal name, which the selection handler checks
                        ' for SolenoidID. The shown text falls back to the column Name.
                        If oDisplayName = String.Empty Then
                            Me.ActuationDataGridView.Rows(oRowIndex).Cells(0).Tag = oColumns(i).InternalName
                            Me.ActuationDataGridView.Rows(oRowIndex).Cells(0).Value = oColumns(i).Name
                        Else
                            Me.ActuationDataGridView.Rows(oRowIndex).Cells(0).Tag = oColumns(i).InternalName
                            Me.ActuationDataGridView.Rows(oRowIndex).Cells(0).Value = oDisplayName
                        End If
                        'Set Titles
                        If oDisplayName = String.Empty Then
                            Me.ActuationDataGridView.Rows(oRowIndex).Cells(1).Tag = oColumns(i).Name
                            Me.ActuationDataGridView.Rows(oRowIndex).Cells(1).Value = oColumns(i).Name
                        Else
                            Me.ActuationDataGridView.Rows(oRowIndex).Cells(1).Tag = oColumns(i).Name
                            Me.ActuationDataGridView.Rows(oRowIndex).Cells(1).Value = oColumns(i).Name
                        End If
                        'Set Alignment
                        If Not resManager.GetString(oColumns(i).ColAlignment) = String.Empty Then
                            Me.ActuationDataGridView.Rows(oRowIndex).Cells(2).Value = resManager.GetString(oColumns(i).ColAlignment)
                        Else
                            Me.ActuationDataGridView.Rows(oRowIndex).Cells(2).Value = oColumns(i).ColAlignment
                        End If
                        'Set Width
                        Me.ActuationDataGridView.Rows(oRowIndex).Cells(3).Value = oColumns(i).GetWidthinCurrentUnit(oUnit)
                        Me.ActuationDataGridView.Rows(oRowIndex).Cells(3).Tag = Me.ActuationDataGridView.Rows(oRowIndex).Cells(3).Value
                    End If
                Next
            End If
            ' Move-button states are refreshed for the rebuilt rows.
            Me.ActuationDataGridView_SelectionChanged(Nothing, Nothing)
            If oFormat.UpperCase Then
                Me.ActuationListChkUpperCase.Checked = True
            Else
                Me.ActuationListChkUpperCase.Checked = False
            End If
            If oUnit = EnumUnitType.INCH Then
                Me.ActuationListTextSize.Value = oFormat.TextSizeInch
            Else
                Me.ActuationListTextSize.Value = oFormat.TextSizeMM
            End If
            ' The heading value is stored on BtnHeading of HeadingCtlActuation rather than on the
            ' radio buttons. A value other than the three known strings changes neither.
            If oFormat.Heading = "Above" Then
                Me.HeadingCtlActuation.BtnHeading.Tag = "Above"
                Me.Actuation_RbtnHeaderUp.Checked = True
                Me.Actuation_RbtnHeaderDown.Checked = False
                Me.Actuation_RbtnNoHeader.Checked = False
            ElseIf oFormat.Heading = "Below" Then
                Me.HeadingCtlActuation.BtnHeading.Tag = "Below"
                Me.Actuation_RbtnHeaderDown.Checked = True
                Me.Actuation_RbtnHeaderUp.Checked = False
                Me.Actuation_RbtnNoHeader.Checked = False
            ElseIf oFormat.Heading = "NoHeader" Then
                Me.HeadingCtlActuation.BtnHeading.Tag = "NoHeader"
                Me.Actuation_RbtnNoHeader.Checked = True
                Me.Actuation_RbtnHeaderUp.Checked = False
                Me.Actuation_RbtnHeaderDown.Checked = False
            End If
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Actuation_RbtnNoHeader)
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Actuation_RbtnHeaderDown)
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Actuation_RbtnHeaderUp)
            If oFormat.Ascending = True Then
                Me.rBtnActuationListAscending.Checked = True
            Else
                Me.rBtnActuationListDescending.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the ActuationList child nodes in Format array order, empties the grid until a
    ''' format is loaded, and checks every node whose name matches the default format, ignoring
    ''' case.
    ''' </summary>
    Public Sub PopulateActuationListTreeNodes()
        Me.TreeViewListsNode.Nodes("ActuationList").Nodes.Clear()
        Me.ActuationDataGridView.Rows.Clear()
        Me.ActuationDataGridView.Enabled = True
        Dim oDefaultFormat As String = Me.ListSettings.Lists("ActuationList").DefaultFormat
        Dim oFormat() As Formats = Me.ListSettings.Lists("ActuationList").Format
        For i As Integer = 0 To oFormat.Length - 1
            ' Node keys drop spaces from the format name, while the node text keeps them.
            Me.TreeViewListsNode.Nodes("ActuationList").Nodes.Add(oFormat(i).Name.Replace(" ", ""), oFormat(i).Name)
            If oDefaultFormat.ToUpperInvariant = oFormat(i).Name.ToUpperInvariant Then
                Me.TreeViewListsNode.Nodes("ActuationList").Nodes.Item(i).Checked = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' A click on a data row starts editing right away with the cell text selected. Header clicks
    ''' have row index -1 and are ignored.
    ''' </summary>
    Private Sub ActuationDataGridView_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles ActuationDataGridView.CellMouseClick
        If e.RowIndex >= 0 Then
            Me.ActuationDataGridView.BeginEdit(True)
        End If
    End Sub

    ''' <summary>
    ''' Writes an edited actuation-grid cell back to the format indexed by the grid Tag, with the
    ''' same rules as the net list. A non-numeric width is restored from the cell Tag, a blank title
    ''' is not stored, and any exception is swallowed.
    ''' </summary>
    Private Sub ActuationDataGridView_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles ActuationDataGridView.CellValueChanged
        Try
            If Not Me.ActuationDataGridView.CurrentCell Is Nothing Then
                Dim oNodeIndex As Integer = Me.ActuationDataGridView.Tag
                If e.ColumnIndex = 3 Then
                    If Not IsNumeric(Me.ActuationDataGridView.Rows(e.RowIndex).Cells(3).Value) Then
                        MsgBox(resManager.GetString("WidthShouldBeNumeric"), MsgBoxStyle.OkOnly, msgCaption)
                        Me.ActuationDataGridView.Rows(e.RowIndex).Cells(3).Value = Me.ActuationDataGridView.Rows(e.RowIndex).Cells(3).Tag
                        Me.ActuationDataGridView.ClearSelection()
                        Me.ActuationDataGridView.BeginEdit(True)
                        Exit Sub
                    End If
                End If
                ' Only cells whose value differs from their last committed Tag reach the model,
                ' which keeps population-time assignments from writing back.
                If Me.ActuationDataGridView.CurrentCell.Tag <> Me.ActuationDataGridView.CurrentCell.Value Then
                    Dim oUnit As EnumUnitType
                    If Not oMetric Then
                        oUnit = EnumUnitType.INCH
                    Else
                        oUnit = EnumUnitType.MM
                    End If
                    If e.ColumnIndex = 1 Then
                        ' Titles that are empty or only spaces are refused. The model and the Tag
                        ' keep the previous title.
                        If String.IsNullOrEmpty(Trim(Me.ActuationDataGridView.Rows(e.RowIndex).Cells(1).Value)) Then
                            MsgBox(resManager.GetString("DisplayNameShouldNotBeBlank"), MsgBoxStyle.OkOnly, msgCaption)
                            Me.ActuationDataGridView.ClearSelection()
                            Me.ActuationDataGridView.BeginEdit(True)
                        Else
                            Me.ListSettings.Lists("ActuationList").Format(oNodeIndex).Columns(e.RowIndex).Name = Me.ActuationDataGridView.Rows(e.RowIndex).Cells(1).Value
                            Me.ActuationDataGridView.Rows(e.RowIndex).Cells(1).Tag = Me.ActuationDataGridView.Rows(e.RowIndex).Cells(1).Value
                        End If
                    ElseIf e.ColumnIndex = 2 Then
                        Dim GivenStr As String = Me.ActuationDataGridView.Rows(e.RowIndex).Cells(2).Value
                        Dim oListAlignmnet As ListsCtl.ListAlignmnet = New ListsCtl.ListAlignmnet()
                        ' The shown alignment text is mapped back to its internal key, since the
                        ' grid may display a translated string.
                        Dim oAlignment As String = oListAlignmnet.GetAlignmentInternalName(GivenStr)
                        oListAlignmnet = Nothing
                        Me.ListSettings.Lists("ActuationList").Format(oNodeIndex).Columns(e.RowIndex).ColAlignment = oAlignment
                        Me.ActuationDataGridView.Rows(e.RowIndex).Cells(2).Tag = Me.ActuationDataGridView.Rows(e.RowIndex).Cells(2).Value
                    ElseIf e.ColumnIndex = 3 Then
                        ' The width is stored in the unit currently shown, and the row index is
                        ' used as the Columns index.
                        Me.ListSettings.Lists("ActuationList").Format(oNodeIndex).Columns(e.RowIndex).SetWidthInCurrentUnit(oUnit, Me.ActuationDataGridView.Rows(e.RowIndex).Cells(3).Value)
                        Me.ActuationDataGridView.Rows(e.RowIndex).Cells(3).Tag = Me.ActuationDataGridView.Rows(e.RowIndex).Cells(3).Value
                    End If
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Sets the actuation move buttons from the selected row. Move Up needs index 2 or more, so
    ''' rows 0 and 1 can never move up: for example, index 1 disables it and index 2 enables it. The
    ''' SolenoidID row cannot be moved at all.
    ''' </summary>
    Private Sub ActuationDataGridView_SelectionChanged(sender As Object, e As EventArgs) Handles ActuationDataGridView.SelectionChanged
        If Me.ActuationDataGridView.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        If Me.ActuationDataGridView.SelectedRows(0).Index > 1 Then
            Me.ActuationListMoveUpBtn.Enabled = True
        Else
            Me.ActuationListMoveUpBtn.Enabled = False
        End If
        If Me.ActuationDataGridView.SelectedRows(0).Index < (Me.ActuationDataGridView.RowCount - 1) And
            Me.ActuationDataGridView.SelectedRows(0).Cells(0).Tag <> "SolenoidID" Then
            Me.ActuationListMoveDownBtn.Enabled = True
        Else
            Me.ActuationListMoveDownBtn.Enabled = False
        End If
        ' The Tag is compared here too, as in the down-button test above.
        If Me.ActuationDataGridView.Rows(Me.ActuationDataGridView.SelectedRows(0).Index).Cells(0).Tag = "SolenoidID" Then
            Me.ActuationListMoveUpBtn.Enabled = False
            Me.ActuationListMoveDownBtn.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Swaps the selected actuation column with the one above it in the format's Columns array,
    ''' repopulates the grid, and selects the moved row. For example, row 4 becomes row 3.
    ''' </summary>
    Private Sub ActuationListMoveUpBtn_Click(sender As Object, e As EventArgs) Handles ActuationListMoveUpBtn.Click
        ' Selecting the current row makes sure SelectedRows(0) exists when the user has cleared
        ' the selection.
        If Me.ActuationDataGridView.SelectedRows.Count = 0 Then
            Me.ActuationDataGridView.CurrentRow.Selected = True
        End If
        Dim oRowIndex As Integer = Me.ActuationDataGridView.SelectedRows(0).Index
        If oRowIndex > 0 Then
            Dim oNodeIndex As Integer = CInt(Me.ActuationDataGridView.Tag)
            Dim oColumns() As Columns = Me.ListSettings.Lists("ActuationList").Format(oNodeIndex).Columns
            Dim tmpColumn As Columns = oColumns(oRowIndex - 1)
            oColumns(oRowIndex - 1) = oColumns(oRowIndex)
            oColumns(oRowIndex) = tmpColumn
            ' The reordered array is assigned back before repopulating, because the grid is
            ' rebuilt from the model.
            Me.ListSettings.Lists("ActuationList").Format(oNodeIndex).Columns = oColumns
            Me.PopulateActuationListSettingsValues(oNodeIndex)
            ' Row 0 may be selected after the rebuild, so it is deselected to leave only the moved
            ' row highlighted.
            Me.ActuationDataGridView.Rows(0).Selected = False
            Me.ActuationDataGridView.Rows(oRowIndex - 1).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Swaps the selected actuation column with the one below it and rebuilds the grid. The last
    ''' row cannot move down.
    ''' </summary>
    Private Sub ActuationListMoveDownBtn_Click(sender As Object, e As EventArgs) Handles ActuationListMoveDownBtn.Click
        If Me.ActuationDataGridView.SelectedRows.Count = 0 Then
            Me.ActuationDataGridView.CurrentRow.Selected = True
        End If
        Dim oNodeIndex As Integer = CInt(Me.ActuationDataGridView.Tag)
        Dim oRowIndex As Integer = Me.ActuationDataGridView.SelectedRows(0).Index
        If oRowIndex < (Me.ActuationDataGridView.Rows.Count - 1) Then
            Dim oColumns() As Columns = Me.ListSettings.Lists("ActuationList").Format(oNodeIndex).Columns
            Dim tmpColumn As Columns = oColumns(oRowIndex + 1)
            oColumns(oRowIndex + 1) = oColumns(oRowIndex)
            oColumns(oRowIndex) = tmpColumn
            Me.ListSettings.Lists("ActuationList").Format(oNodeIndex).Columns = oColumns
            Me.PopulateActuationListSettingsValues(oNodeIndex)
            ' Rows 0 and 2 are deselected before the moved row is selected, so the selection and
            ' button states follow the moved row.
            Me.ActuationDataGridView.Rows(0).Selected = False
            If Me.ActuationDataGridView.Rows.Count > 2 Then Me.ActuationDataGridView.Rows(2).Selected = False
            Me.ActuationDataGridView.Rows(oRowIndex + 1).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Writes the checkbox state to the UpperCase flag of the format in the grid Tag. This also
    ''' fires while the format is being loaded, which rewrites the same value.
    ''' </summary>
    Private Sub ActuationListChkUpperCase_CheckedChanged(sender As Object, e As EventArgs) Handles ActuationListChkUpperCase.CheckedChanged
        Dim oNodeIndex As Integer = CInt(Me.ActuationDataGridView.Tag)
        If Me.ActuationListChkUpperCase.Checked Then
            Me.ListSettings.Lists("ActuationList").Format(oNodeIndex).UpperCase = True
        Else
            Me.ListSettings.Lists("ActuationList").Format(oNodeIndex).UpperCase = False
        End If
    End Sub

End Class
