Imports VestLocalization
Imports System.Windows.Forms
Imports HyDrawCAD2024_Utility.Settings
Imports System.Data
Imports HyDrawCAD2024_Utility
Partial Public Class ListsCtl
    Inherits System.Windows.Forms.UserControl

#Region "Declare Variables"


#End Region

#Region "Actuation List"
    ''' <summary>
    ''' Stores the new size in the actuation format whose index is kept in
    ''' ActuationDataGridView.Tag; when that Tag is Nothing, CInt gives 0, so the first format is
    ''' changed.
    ''' </summary>
    Private Sub ActuationListTextSize_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActuationListTextSize.ValueChanged
        Dim oNodeIndex As Integer = CInt(ActuationDataGridView.Tag)
        If Not ListSettings Is Nothing Then
            ' Only the size for the current unit is written; the size for the other unit keeps its
            ' old value.
            If Not oMetric Then
                ListSettings.Lists("ActuationList").Format(oNodeIndex).TextSizeInch = Convert.ToDouble(ActuationListTextSize.Value)
            Else
                ListSettings.Lists("ActuationList").Format(oNodeIndex).TextSizeMM = Convert.ToDouble(ActuationListTextSize.Value)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Radio buttons in the same container uncheck each other, so this handler runs for both the
    ''' old and the new choice; either way Ascending ends up matching the Ascending button.
    ''' </summary>
    Private Sub rBtnActuationListAscending_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rBtnActuationListAscending.CheckedChanged
        Dim oNodeIndex As Integer = CInt(ActuationDataGridView.Tag)
        If rBtnActuationListAscending.Checked Then
            ListSettings.Lists("ActuationList").Format(oNodeIndex).Ascending = True
        Else
            ListSettings.Lists("ActuationList").Format(oNodeIndex).Ascending = False
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(rBtnActuationListAscending)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(rBtnActuationListDescending)

    End Sub
#End Region

#Region "Design Note"
    ''' <summary>
    ''' Rebuilds the design-note grid and options from the format at oNodeIndex. The CheckedChanged
    ''' and ValueChanged handlers raised while the controls are filled write the same values back
    ''' into that format.
    ''' </summary>
    Private Sub PopulateDesignsListSettingsValues(ByVal oNodeIndex As Integer)
        Dim oUnit As EnumUnitType
        If Not oMetric Then
            oUnit = EnumUnitType.Inch
        Else
            oUnit = EnumUnitType.Metric
        End If
        Dim oFormat = ListSettings.Lists("DesignNote").Format(oNodeIndex)
        If Not oFormat Is Nothing Then
            ' The format index must be stored before the controls are set, because the handlers
            ' they raise read this Tag to find the format to write to.
            DesignListDataGridView.Tag = oNodeIndex
            DesignListGroup.Text = resManager.GetString("DesignNote") + " : " + oFormat.Name
            Dim oColumns = oFormat.Columns
            ' Row order must match the format's Columns array: the edit and move handlers use the
            ' row index directly as the index into Columns.
            DesignListDataGridView.Rows.Clear()

            ' Without the property table no rows are built, but the text size, case, heading and
            ' sort controls are still filled below.
            If Not NewfSettings.oprop Is Nothing Then
                Dim DispName As String
                For x = 0 To oColumns.Length - 1
                    DispName = String.Empty
                    ' Columns with an empty InternalName get a plain row in the Else branch, so
                    ' rows still match Columns.
                    If Not oColumns(x).InternalName = String.Empty Then

                        ' The later code writes to cells 1 to 3, so the grid must already have at
                        ' least four columns; this adds one only when it has none.
                        If DesignListDataGridView.Columns.Count = 0 Then
                            DesignListDataGridView.Columns.Add(oColumns(x).InternalName.ToString, oColumns(x).Name)
                        End If
                        Dim oRIdx As Integer = DesignListDataGridView.Rows.Add()
                        If Not oColumns(x).IsDesignProperty Then

                            Try

                                ' The filter is built by joining strings; a name with a single
                                ' quote makes the expression invalid, and the Catch then leaves
                                ' the display name empty.
                                Dim iRows() As DataRow = NewfSettings.oprop.Select("InternalName ='" + oColumns(x).InternalName + "'")


                                If iRows.Length > 0 Then

                                    If Not IsDBNull(iRows(0).Item("DisplayName")) Then
                                        DispName = CType(iRows(0).Item("DisplayName"), String)
                                    Else
                                        DispName = String.Empty
                                    End If

                                Else
                                    DispName = String.Empty
                                End If

                            Catch ex As Exception
                                DispName = String.Empty
                            End Try
                        Else
                            DispName = CommonFunc.GetComponentDataObject().GetDesignPropertyDisplayName(oColumns(x).InternalName)
                        End If
                        ' Cell 0 shows the display name, or the column's own Name when none was
                        ' found, and its Tag always keeps the InternalName, which the selection
                        ' handler checks.
                        If DispName = String.Empty Then
                            DesignListDataGridView.Rows(oRIdx).Cells(0).Tag = oColumns(x).InternalName
                            DesignListDataGridView.Rows(oRIdx).Cells(0).Value = oColumns(x).Name
                        Else
                            DesignListDataGridView.Rows(oRIdx).Cells(0).Tag = oColumns(x).InternalName
                            DesignListDataGridView.Rows(oRIdx).Cells(0).Value = DispName
                        End If
                        ' Both branches do the same thing: cell 1 always shows the editable Name,
                        ' and its Tag keeps the last saved value so that changes can be detected.
                        If DispName = String.Empty Then
                            DesignListDataGridView.Rows(oRIdx).Cells(1).Tag = oColumns(x).Name
                            DesignListDataGridView.Rows(oRIdx).Cells(1).Value = oColumns(x).Name
                        Else
                            DesignListDataGridView.Rows(oRIdx).Cells(1).Tag = oColumns(x).Name
                            DesignListDataGridView.Rows(oRIdx).Cells(1).Value = oColumns(x).Name
                        End If


                        ' An alignment with no localized text is shown by its stored internal
                        ' name; the edit handler turns the shown text back into the internal name.
                        If Not resManager.GetString(oColumns(x).ColAlignment) = String.Empty Then
                            DesignListDataGridView.Rows(oRIdx).Cells(2).Value = resManager.GetString(oColumns(x).ColAlignment)
                        Else
                            DesignListDataGridView.Rows(oRIdx).Cells(2).Value = oColumns(x).ColAlignment
                        End If
                        DesignListDataGridView.Rows(oRIdx).Cells(3).Value = oColumns(x).GetWidthinCurrentUnit(oUnit)
                        ' Keeps the last accepted width, so the edit handler can restore it when
                        ' the user types something that is not a number.
                        DesignListDataGridView.Rows(oRIdx).Cells(3).Tag = DesignListDataGridView.Rows(oRIdx).Cells(3).Value
                    Else
                        Dim oEmptyIdx As Integer = DesignListDataGridView.Rows.Add()
                        DesignListDataGridView.Rows(oEmptyIdx).Cells(0).Value = oColumns(x).Name
                        DesignListDataGridView.Rows(oEmptyIdx).Cells(1).Tag = oColumns(x).Name
                        DesignListDataGridView.Rows(oEmptyIdx).Cells(1).Value = oColumns(x).Name
                    End If
                Next
            End If
            ' Called directly so that the move-up and move-down buttons match the rows just
            ' rebuilt.
            DesignListDataGridView_SelectionChanged(Nothing, Nothing)
            If oFormat.UpperCase Then
                DesignNoteChkUpperCase.Checked = True
            Else
                DesignNoteChkUpperCase.Checked = False
            End If
            ' A NumericUpDown throws when Value is outside its Minimum and Maximum, so the stored
            ' size must fit the control's range.
            If oUnit = EnumUnitType.Metric Then
                DesignNoteTextSize.Value = CDec(oFormat.TextSizeMM)
            Else
                DesignNoteTextSize.Value = CDec(oFormat.TextSizeInch)
            End If

            ' Any Heading other than these three leaves the radio buttons and the button Tag as
            ' they were for the format shown before.
            If oFormat.Heading = "Above" Then
                HeadingCtlDesign.BtnHeading.Tag = "Above"
                Design_RbtnHeaderUp.Checked = True
                Design_RbtnHeaderDown.Checked = False
                Design_RbtnNoHeader.Checked = False

            ElseIf oFormat.Heading = "Below" Then
                HeadingCtlDesign.BtnHeading.Tag = "Below"
                Design_RbtnHeaderDown.Checked = True
                Design_RbtnHeaderUp.Checked = False
                Design_RbtnNoHeader.Checked = False

            ElseIf oFormat.Heading = "NoHeader" Then
                HeadingCtlDesign.BtnHeading.Tag = "NoHeader"
                Design_RbtnNoHeader.Checked = True
                Design_RbtnHeaderUp.Checked = False
                Design_RbtnHeaderDown.Checked = False
            End If
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Design_RbtnNoHeader)
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Design_RbtnHeaderUp)
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11(Design_RbtnHeaderDown)
            ' Only one button is set; the group unchecks the other, and its CheckedChanged handler
            ' stores the same Ascending value again.
            If oFormat.Ascending Then
                rBtnDesignNoteAscending.Checked = True
            Else
                rBtnDesignNoteDescending.Checked = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Lists the design-note formats as child nodes in array order, so a node's Index is the format
    ''' index that AfterSelect passes on.
    ''' </summary>
    Public Sub PopulateDesignNoteTreeNodes()
        TreeViewListsNode.Nodes("DesignNote").Nodes.Clear()
        DesignListDataGridView.Rows.Clear()
        DesignListDataGridView.Enabled = True
        Dim oDefaultFormatName As String = ListSettings.Lists("DesignNote").DefaultFormat
        Dim oFormat = ListSettings.Lists("DesignNote").Format
        For x = 0 To oFormat.Length - 1
            ' The node key is the format name with spaces removed; the text keeps the full name.
            TreeViewListsNode.Nodes("DesignNote").Nodes.Add(oFormat(x).Name.Replace(" ", ""), oFormat(x).Name)
            ' The default format is matched ignoring case and is marked by checking its node;
            ' DefaultFormat must not be Nothing or ToUpperInvariant throws.
            If oDefaultFormatName.ToUpperInvariant = oFormat(x).Name.ToUpperInvariant Then
                TreeViewListsNode.Nodes("DesignNote").Nodes(x).Checked = True
            End If
        Next
    End Sub

    Private Sub DesignListDataGridView_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DesignListDataGridView.CellMouseClick
        ' RowIndex is -1 for the header row, which is never put into edit mode.
        If e.RowIndex >= 0 Then
            DesignListDataGridView.BeginEdit(True)
        End If
    End Sub
    ''' <summary>
    ''' Checks the edited cell and saves it into the matching column of the current format. Any
    ''' exception is ignored, so a failure leaves the settings as they were at that point.
    ''' </summary>
    Private Sub DesignListDataGridView_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DesignListDataGridView.CellValueChanged
        Try
            If Not DesignListDataGridView.CurrentCell Is Nothing Then

                Dim oNodeIndex As Integer = CInt(DesignListDataGridView.Tag)
                If e.ColumnIndex = 3 Then
                    ' Restoring the Tag raises this event again; the old value is numeric and
                    ' equals its Tag, so that second pass saves nothing.
                    If Not IsNumeric(DesignListDataGridView.Rows(e.RowIndex).Cells(3).Value) Then
                        MsgBox(resManager.GetString("WidthShouldBeNumeric"), MsgBoxStyle.OkOnly, msgCaption)
                        DesignListDataGridView.Rows(e.RowIndex).Cells(3).Value = DesignListDataGridView.Rows(e.RowIndex).Cells(3).Tag
                        DesignListDataGridView.ClearSelection()
                        DesignListDataGridView.BeginEdit(True)
                        Exit Sub
                    End If
                End If
                ' Only a value that differs from the last accepted one, kept in the cell Tag, is
                ' written to the settings.
                If DesignListDataGridView.CurrentCell.Tag <> DesignListDataGridView.CurrentCell.Value Then
                    Dim oUnit As EnumUnitType
                    If Not oMetric Then
                        oUnit = EnumUnitType.Inch
                    Else
                        oUnit = EnumUnitType.Metric
                    End If
                    If e.ColumnIndex = 1 Then
                        ' A blank name is not saved, and the cell Tag still holds the previous
                        ' name.
                        If String.IsNullOrEmpty(Trim(DesignListDataGridView.Rows(e.RowIndex).Cells(1).Value)) Then
                            MsgBox(resManager.GetString("DisplayNameShouldNotBeBlank"), MsgBoxStyle.OkOnly, msgCaption)
                            DesignListDataGridView.ClearSelection()
                            DesignListDataGridView.BeginEdit(True)
                        Else
                            ListSettings.Lists("DesignNote").Format(oNodeIndex).Columns(e.RowIndex).Name = CStr(DesignListDataGridView.Rows(e.RowIndex).Cells(1).Value)
                            DesignListDataGridView.Rows(e.RowIndex).Cells(1).Tag = DesignListDataGridView.Rows(e.RowIndex).Cells(1).Value
                        End If
                    ElseIf e.ColumnIndex = 2 Then
                        ''Read the ColumnAlignment Internal name based on the value selected and save it to the file
                        Dim oAlignment As String = CStr(DesignListDataGridView.Rows(e.RowIndex).Cells(2).Value)
                        Dim ListAlignment As New ListAlignmnet
                        ' Turns the localized alignment text shown in the cell back into the
                        ' internal name that is stored in the settings.
                        Dim ColAlignmentInternal As String = CStr(ListAlignment.GetAlignmentInternalName(oAlignment))
                        ListAlignment = Nothing
                        ListSettings.Lists("DesignNote").Format(oNodeIndex).Columns(e.RowIndex).ColAlignment = ColAlignmentInternal
                        DesignListDataGridView.Rows(e.RowIndex).Cells(2).Tag = DesignListDataGridView.Rows(e.RowIndex).Cells(2).Value

                    ElseIf e.ColumnIndex = 3 Then
                        ' The width is given in the current unit, and SetWidthInCurrentUnit stores
                        ' it for that unit.
                        ListSettings.Lists("DesignNote").Format(oNodeIndex).Columns(e.RowIndex).SetWidthInCurrentUnit(oUnit, CDbl((DesignListDataGridView.Rows(e.RowIndex).Cells(3).Value)))
                        DesignListDataGridView.Rows(e.RowIndex).Cells(3).Tag = DesignListDataGridView.Rows(e.RowIndex).Cells(3).Value
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' With five rows, for example, row 0 or 1 disables move-up and row 4 disables move-down; a row
    ''' showing ItemID cannot move in either direction.
    ''' </summary>
    Private Sub DesignListDataGridView_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DesignListDataGridView.SelectionChanged
        If DesignListDataGridView.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        If DesignListDataGridView.SelectedRows(0).Index > 1 Then
            DesignNoteMoveUpBtn.Enabled = True
        Else
            DesignNoteMoveUpBtn.Enabled = False
        End If
        ' Cell 0 shows the display name but its Tag holds the InternalName, so this test and the
        ' one below check the Tag.
        If DesignListDataGridView.SelectedRows(0).Index < DesignListDataGridView.RowCount - 1 And DesignListDataGridView.SelectedRows(0).Cells(0).Tag <> "ItemID" Then
            DesignNoteMoveDownBtn.Enabled = True
        Else
            DesignNoteMoveDownBtn.Enabled = False
        End If

        If DesignListDataGridView.Rows(DesignListDataGridView.SelectedRows(0).Index).Cells(0).Tag = "ItemID" Then
            DesignNoteMoveUpBtn.Enabled = False
            DesignNoteMoveDownBtn.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Swaps the selected column with the one above it in the settings array, then rebuilds the
    ''' grid. For example, with index 3, columns 2 and 3 trade places and row 2 is selected.
    ''' </summary>
    Private Sub DesignNoteMoveUpBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DesignNoteMoveUpBtn.Click
        If DesignListDataGridView.SelectedRows.Count = 0 Then
            ' If no row is selected, the current row is selected first so that SelectedRows(0)
            ' exists.
            DesignListDataGridView.CurrentRow.Selected = True
        End If
        Dim index As Integer = DesignListDataGridView.SelectedRows(0).Index
        If index > 0 Then
            Dim oNodeIndex As Integer = CInt(DesignListDataGridView.Tag)
            Dim oCols() As Columns = ListSettings.Lists("DesignNote").Format(oNodeIndex).Columns
            Dim oSelCol As Columns = oCols(index - 1)
            oCols(index - 1) = oCols(index)
            oCols(index) = oSelCol
            ListSettings.Lists("DesignNote").Format(oNodeIndex).Columns = oCols
            PopulateDesignsListSettingsValues(oNodeIndex)
            ' Rebuilding the grid leaves row 0 selected, so it is cleared before the moved row is
            ' selected.
            DesignListDataGridView.Rows(0).Selected = False
            DesignListDataGridView.Rows(index - 1).Selected = True
        End If
    End Sub
    ''' <summary>
    ''' Same as move-up but swaps with the next column. With index 1, for example, columns 1 and 2
    ''' trade places and row 2 stays selected.
    ''' </summary>
    Private Sub DesignNoteMoveDownBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DesignNoteMoveDownBtn.Click
        If DesignListDataGridView.SelectedRows.Count = 0 Then
            DesignListDataGridView.CurrentRow.Selected = True
        End If
        Dim oNodeIndex As Integer = CInt(DesignListDataGridView.Tag)
        Dim index As Integer = DesignListDataGridView.SelectedRows(0).Index
        If index < DesignListDataGridView.Rows.Count - 1 Then
            Dim oCols() As Columns = ListSettings.Lists("DesignNote").Format(oNodeIndex).Columns
            Dim oSelCol As Columns = oCols(index + 1)
            oCols(index + 1) = oCols(index)
            oCols(index) = oSelCol
            ListSettings.Lists("DesignNote").Format(oNodeIndex).Columns = oCols
            PopulateDesignsListSettingsValues(oNodeIndex)
            DesignListDataGridView.Rows(0).Selected = False
            If DesignListDataGridView.Rows.Count > 2 Then DesignListDataGridView.Rows(2).Selected = False
            DesignListDataGridView.Rows(index + 1).Selected = True
        End If
    End Sub
    ''' <summary>
    ''' Writes the check state into the format whose index is stored in DesignListDataGridView.Tag.
    ''' </summary>
    Private Sub DesignNoteChkUpperCase_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DesignNoteChkUpperCase.CheckedChanged
        Dim oNodeIndex As Integer = CInt(DesignListDataGridView.Tag)
        If DesignNoteChkUpperCase.Checked Then
            ListSettings.Lists("DesignNote").Format(oNodeIndex).UpperCase = True
        Else
            ListSettings.Lists("DesignNote").Format(oNodeIndex).UpperCase = False
        End If
    End Sub
    ''' <summary>
    ''' Like the actuation size handler, this writes only the size for the current unit.
    ''' </summary>
    Private Sub DesignNoteTextSize_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DesignNoteTextSize.ValueChanged
        Dim oNodeIndex As Integer = CInt(DesignListDataGridView.Tag)
        If Not ListSettings Is Nothing Then
            If Not oMetric Then
                ListSettings.Lists("DesignNote").Format(oNodeIndex).TextSizeInch = Convert.ToDouble(DesignNoteTextSize.Value)
            Else
                ListSettings.Lists("DesignNote").Format(oNodeIndex).TextSizeMM = Convert.ToDouble(DesignNoteTextSize.Value)
            End If
        End If
    End Sub
    Private Sub rBtnDesignNoteAscending_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rBtnDesignNoteAscending.CheckedChanged
        Dim oNodeIndex As Integer = CInt(DesignListDataGridView.Tag)
        If rBtnDesignNoteAscending.Checked Then
            ListSettings.Lists("DesignNote").Format(oNodeIndex).Ascending = True
        Else
            ListSettings.Lists("DesignNote").Format(oNodeIndex).Ascending = False
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(rBtnDesignNoteAscending)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11(rBtnDesignNoteDescending)
    End Sub
#End Region

    ''' <summary>
    ''' Sets the add, modify and delete buttons and the TxtFormat Tag from the node that was chosen,
    ''' then fills the editor for the format if a format node was chosen.
    ''' </summary>
    Private Sub TreeViewListsNode_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewListsNode.AfterSelect
        If e.Node.Name <> "ConnectorList" Then
            TxtFormat.Enabled = True
            ' These names are the list roots; choosing one allows only adding a format, and the
            ' Tag keeps just the list name.
            If e.Node.Name = "PartsList" Or e.Node.Name = "PortsList" Or e.Node.Name = "HoseAssemblyList" Or e.Node.Name = "NetsList" Or e.Node.Name = "ActuationList" Or e.Node.Name = "DesignNote" Or e.Node.Name = "PipeAndTubeList" Or e.Node.Name = "HoseConnectorList" Then
                ButtAddFormat.Enabled = True
                ButtModifyFormat.Enabled = False
                BtnDeleteFormat.Enabled = False
                TxtFormat.Text = ""
                lblFormattext.Text = ""
                TxtFormat.Tag = e.Node.Name
            ElseIf e.Node.Parent.Nodes.Count = 1 Then
                ButtModifyFormat.Enabled = True
                ButtAddFormat.Enabled = False
                BtnDeleteFormat.Enabled = False
                lblFormattext.Text = e.Node.Text
                TxtFormat.Text = e.Node.Text
                ' The Tag becomes "format;list", for example "Standard;DesignNote", which the add
                ' click splits to find the list.
                TxtFormat.Tag = e.Node.Name + ";" + e.Node.Parent.Name
            Else
                ButtModifyFormat.Enabled = True
                ButtAddFormat.Enabled = False
                BtnDeleteFormat.Enabled = True
                lblFormattext.Text = e.Node.Text
                TxtFormat.Text = e.Node.Text
                TxtFormat.Tag = e.Node.Name + ";" + e.Node.Parent.Name
            End If
        Else
            TxtFormat.Enabled = False
            ButtModifyFormat.Enabled = False
            ButtAddFormat.Enabled = False
            BtnDeleteFormat.Enabled = False
            TxtFormat.Text = ""
            TxtFormat.Tag = e.Node.Name
        End If

        ' A child node's Index is its format's index in that list, because the tree nodes are
        ' added in array order.
        If e.Node.Parent IsNot Nothing Then
            If e.Node.Parent.Name = "PartsList" Then
                PopulatePartsListSettingsValues(e.Node.Index)
            ElseIf e.Node.Parent.Name = "PortsList" Then
                PopulatePortsListSettingsValues(e.Node.Index)
            ElseIf e.Node.Parent.Name = "HoseAssemblyList" Then
                PopulateHoseAssemblyListSettingsValues(e.Node.Index)
            ElseIf e.Node.Parent.Name = "NetsList" Then
                PopulateNetsListSettingsValues(e.Node.Index)
            ElseIf e.Node.Parent.Name = "ActuationList" Then
                PopulateActuationListSettingsValues(e.Node.Index)
            ElseIf e.Node.Parent.Name = "DesignNote" Then
                PopulateDesignsListSettingsValues(e.Node.Index)
            ElseIf e.Node.Parent.Name = "PipeAndTubeList" Then
                PopulatePipe_TubeListSettingsValues(e.Node.Index)
            ElseIf e.Node.Parent.Name = "HoseConnectorList" Then
                PopulateHoseConnectorListSettingsValues(e.Node.Index)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a format with the entered name to the list of the selected node, or to the parent list
    ''' when a format node is selected.
    ''' </summary>
    Private Sub ButtAddFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtAddFormat.Click
        msgCaption = resManager.GetString("HyDrawOptions")
        If TxtFormat.Text.Trim = String.Empty Then
            MsgBox(resManager.GetString("EnterFormatName"), MsgBoxStyle.OkOnly, msgCaption)
            Exit Sub
        End If
        Dim oListName As String = CType(TxtFormat.Tag, String)
        ' The Tag is Nothing until a node has been selected, so a list must be chosen first.
        If oListName Is Nothing Then
            MsgBox(resManager.GetString("SelectAList"), MsgBoxStyle.OkOnly, msgCaption)
            Exit Sub
        End If

        ' A "format;list" Tag is reduced to its list part; for example, "Standard;DesignNote"
        ' becomes "DesignNote".
        If oListName.Contains(";") Then
            Dim oList(2) As String
            oList = oListName.Split(";"c)
            oListName = oList(1)
        End If
        AddNewFormat(oListName, TxtFormat.Text.Trim)
    End Sub

End Class
