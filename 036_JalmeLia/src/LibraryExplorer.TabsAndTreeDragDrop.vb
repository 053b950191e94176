Imports System.ComponentModel
Imports HyDrawCAD2024_Utility
Imports VestLocalization
Imports System.Data.OleDb
Imports System.Windows.Forms.ListViewItem
Imports HyDrawControls
Imports VESTDataGridViewAutoFilter
Imports EnumEngUnitType = HyDrawSystem.Utilities.EnumUnitType
Imports TalvaBex
Imports SearchAndNavigator
Imports Autodesk.AutoCAD.ApplicationServices

Partial Public Class LibraryExplorer
    Inherits UserControl

    ''' <summary>
    ''' Toggles between the linked-symbol view and the base-model search results. BtnBack.Tag
    ''' records which view the button returns from; "Symbol" means the linked-symbol pane is open
    ''' and the model side must be shown again.
    ''' </summary>
    Private Sub BtnBack_Click(sender As Object, e As EventArgs) Handles BtnBack.Click
        HyDrawSymbolListView.ShowLinkedContextMenu = True
        If BtnBack.Tag = "Symbol" Then
            SplitContainerSearch.Panel1Collapsed = False
            SplitContainerLinkedSymbol.Panel2Collapsed = True
            ' Flips the tag, so the next press takes the other branch and restores or closes the
            ' search results.
            BtnBack.Tag = "Model"
            PanelAvlSymbols.Visible = True
            ' Moves the shared bottom panel back under the model side. A Windows Forms control has
            ' a single parent, so adding it here detaches it from the linked-symbol pane.
            SplitContainerLinkedSymbol.Panel1.Controls.Add(PanelReplaceSymbolBottm)
            SplitContainerLinkedSymbol.Panel2.Controls.Remove(PanelReplaceSymbolBottm)
            Dim isloadFamilyName As Boolean = True
            ' Reruns the base model grid's click handling with isloadFamilyName set to True.
            DGVBaseModels_MouseClick1(isloadFamilyName)
            LinkedSymbolTableClick = False
            LblAvlSymbolColapse.ImageIndex = 0

            ' Edit controls in search stay hidden when IsOpenINBE reports true. Otherwise they
            ' show only while BtnEditMode is hidden, which BtnEditMode_CheckedChanged does while
            ' edit mode is checked.
            If PublicModule.IsOpenINBE() Then
                PanelEditControlsInSearch.Visible = False
            Else
                If Not BtnEditMode.Visible Then
                    PanelEditControlsInSearch.Visible = True
                    ShowHideEditButtonsComponent()
                Else
                    PanelEditControlsInSearch.Visible = False
                End If
            End If

        Else
            ' With no stored family rows there is nothing to return to, so the search result pane
            ' is closed and both grids are unbound.
            If ModelFamilyTable Is Nothing OrElse ModelFamilyTable.Rows.Count = 0 Then
                CloseSearchResult()
                DGVBaseModels.DataSource = Nothing
                DGVLinkedSymbol.DataSource = Nothing
                LblHelp.Text = resManager.GetString("SpecifySearchCriteriaAndClickSearch")
                If PublicModule.IsOpenINBE() Then
                    PanelEditControls.Visible = False
                Else
                    If Not BtnEditMode.Visible Then
                        PanelEditControls.Visible = True
                        ShowHideEditButtonsComponent()
                    Else
                        PanelEditControls.Visible = False
                    End If
                End If
            Else
                ' A copy is kept in BaseSearchDataTable, while the grid's BindingSource wraps the
                ' original table object.
                BaseSearchDataTable = ModelFamilyTable.Copy()
                Dim soResults As New BindingSource(ModelFamilyTable, Nothing)
                DGVBaseModels.DataSource = soResults

                Dim oSettings As Settings = CUtility.ReadData(oActiveDocument)
                Dim ModelUnit As EnumEngUnitType = oSettings.DrawingUnit

                Dim objCommonFunction As New ComponentData()
                ' Every column gets an auto-filter header and a minimum width of 80. Its header
                ' text comes from GetPropertyDisplayname for the drawing unit read from the active
                ' document's settings.
                For Each col As DataGridViewColumn In DGVBaseModels.Columns
                    col.HeaderCell = New DataGridViewAutoFilterColumnHeaderCell(col.HeaderCell)
                    col.HeaderText = objCommonFunction.GetPropertyDisplayname(col.Name, ModelUnit)
                    col.MinimumWidth = 80
                Next

                ' A trailing ComponentTypeId column is skipped when picking the column that fills
                ' the spare width. For columns Name, Size, ComponentTypeId, Size fills; without
                ' ComponentTypeId, the last column fills.
                If DGVBaseModels.Columns(DGVBaseModels.Columns.Count - 1).Name = "ComponentTypeId" Then

                    DGVBaseModels.Columns(DGVBaseModels.Columns.Count - 2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                Else
                    DGVBaseModels.Columns(DGVBaseModels.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                End If

                DGVBaseModels.Columns(0).Tag = "Base Model"
                ' PanelSearchResult.Tag holds the row index to reselect. The current cell is then
                ' moved to that row's first cell, so the grid's current row matches the selection.
                DGVBaseModels.Rows(PanelSearchResult.Tag).Selected = True
                DGVBaseModels.CurrentCell = DGVBaseModels.SelectedRows(0).Cells(0)

                ' ModelFamilyTable is replaced by an empty table, so a later Back press with no
                ' new results takes the branch that closes the search pane. The grid keeps the old
                ' table through its BindingSource.
                ModelFamilyTable = New DataTable()
                SetButtonState()
            End If
            SplitContainerInsertComponent.BorderStyle = BorderStyle.FixedSingle
        End If

    End Sub
    ''' <summary>
    ''' Not wired to an event here. PerformClick raises the button's Click, which
    ''' BtnShowLinkedModel_Click1 handles.
    ''' </summary>
    Private Sub BtnShowLinkedModel_Click(sender As Object, e As EventArgs)
        BtnShowLinkedModel.PerformClick()
    End Sub
    ''' <summary>
    ''' Collapses the component edit panel, then sets edit availability by source. The local
    ''' database enables the edit mode button unless IsOpenINBE is true; MC disables it and turns
    ''' list editing off.
    ''' </summary>
    Private Sub PictureBox2_Click(sender As Object, e As EventArgs) Handles PictureBox2.Click
        ExpandedEditModeComponent(False, True)
        ' And evaluates both operands, so IsOpenINBE is called even when the local database option
        ' is unchecked.
        If RbtLocalDB.Checked And Not PublicModule.IsOpenINBE() Then
            BtnEditMode.Enabled = True
            If PanelEditControls.Visible = True Then
                ExpandedEditModeComponent(True, False)
                ExpandedEditPort(True)
                ExpandedEditModeSubsystem(True, False)
                HyDrawSymbolListView.ShowLinkedContextMenu = True
                HyDrawSymbolListView.IsEditEnabled = True
            End If
        ElseIf RbtMC.Checked Then
            BtnEditMode.Enabled = False
            If PanelEditControls.Visible = True Then
                ExpandedEditModeComponent(False, False)
                ExpandedEditPort(False)
                ExpandedEditModeSubsystem(False, False)
                HyDrawSymbolListView.ShowLinkedContextMenu = True
            End If
            HyDrawSymbolListView.IsEditEnabled = False
        End If
        SplitContainerInsertComponent.BorderStyle = BorderStyle.FixedSingle
    End Sub
    ''' <summary>
    ''' Refuses any tab change while SelectedIndex reads 3 or 4.
    ''' </summary>
    Private Sub TabControl1_Selecting(sender As Object, e As TabControlCancelEventArgs) Handles TabControl1.Selecting
        If TabControl1.SelectedIndex = 3 Then
            e.Cancel = True
        ElseIf TabControl1.SelectedIndex = 4 Then
            e.Cancel = True

        End If
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        ' On the port tab, unless PictureBoxExpand is visible, the splitter leaves a DPI-scaled
        ' strip of 160 below it at scaling above 1, or 167 at exactly 1. With a factor below 1
        ' neither branch moves it. The resulting height is remembered in splitContainerPortHeight.
        If TabControl1.SelectedIndex = 1 Then
            If PictureBoxExpand.Visible = False Then
                If GetScalingFactor() > 1 Then
                    SplitContainerPort.SplitterDistance = SplitContainerPort.Height - CUtility.ChangeDimValueAccordingToDPI(160, Me)

                ElseIf GetScalingFactor() = 1 Then
                    SplitContainerPort.SplitterDistance = SplitContainerPort.Height - CUtility.ChangeDimValueAccordingToDPI(167, Me)

                End If
                splitContainerPortHeight = SplitContainerPort.Height
            Else
                ' Putting the splitter at the full height pushes the lower panel out of view.
                SplitContainerPort.SplitterDistance = SplitContainerPort.Height
            End If
        ElseIf TabControl1.SelectedIndex = 0 Then

            ' IsOpen is true when a visible MC option is selected, or when OEM is selected and
            ' CheckLinkedSymOpen(1) reports true. Any open case closes the edit panels and
            ' disables the edit mode button.
            Dim IsOpen As Boolean
            If RbtMC.Checked AndAlso RbtMC.Visible = True Then
                IsOpen = True
            ElseIf RbtOEM.Checked Then
                Dim index As Integer = 1
                IsOpen = CheckLinkedSymOpen(index)
            Else
                IsOpen = False
            End If
            If IsOpen Then
                If PanelEditControls.Visible Then
                    ExpandedEditModeComponent(False, False)
                    ExpandedEditPort(False)
                    ExpandedEditModeSubsystem(False, False)
                End If
                BtnEditMode.Enabled = False
            End If

            ' Runs after the block above. When nothing is open, IsOpenINBE is false and a visible
            ' MC option is unchecked, the button ends enabled.
            If Not IsOpen AndAlso Not PublicModule.IsOpenINBE() And (Not RbtMC.Checked AndAlso RbtMC.Visible) Then
                If Me.PanelEditControls.Visible Then
                    ExpandedEditModeComponent(True, False)
                    ExpandedEditPort(True)
                    ExpandedEditModeSubsystem(True, False)


                End If
                BtnEditMode.Enabled = True
            End If


        ElseIf TabControl1.SelectedIndex = 2 Then

        End If
    End Sub
    ''' <summary>
    ''' Returns horizontal screen DPI over 96; for example, 144 DPI gives 1.5. At 96 DPI the result
    ''' is exactly 1, which the splitter code compares against.
    ''' </summary>
    Private Function GetScalingFactor() As Single

        ' Create a graphics object.
        Dim g As Graphics = Me.CreateGraphics

        ' Get the DPI of the screen.
        Dim dpiX As Single = g.DpiX

        ' Calculate the scaling factor.
        Dim scalingFactorX As Single = dpiX / 96.0F

        ' Dispose of the graphics object.
        g.Dispose()

        ' Return the scaling factor.
        Return scalingFactorX
    End Function
    ''' <summary>
    ''' The button hides itself while checked. Other handlers read BtnEditMode.Visible being False
    ''' as edit mode being on.
    ''' </summary>
    Private Sub BtnEditMode_CheckedChanged(sender As Object, e As EventArgs) Handles BtnEditMode.CheckedChanged
        If BtnEditMode.Checked Then
            BtnEditMode.Visible = False
        Else
            BtnEditMode.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Whenever Enabled changes, forces it back to False in two cases, and closes any visible edit
    ''' panels. The cases are: the MC panel is collapsed with MC checked, or the OEM panel is
    ''' collapsed with OEM checked. Setting False when it is already False raises no further
    ''' EnabledChanged.
    ''' </summary>
    Private Sub BtnEditMode_EnabledChanged(sender As Object, e As EventArgs) Handles BtnEditMode.EnabledChanged
        If SplitContainerMain.Panel1Collapsed = True And RbtMC.Checked And SplitContainerMain.Panel1.Visible Then
            BtnEditMode.Enabled = False
            If PanelEditControls.Visible = True Then
                ExpandedEditModeComponent(False, False)
                ExpandedEditPort(False)
                ExpandedEditModeSubsystem(False, False)
            End If
        ElseIf SplitContainerMain.Panel2Collapsed = True And RbtOEM.Checked And SplitContainerMain.Panel2.Visible Then
            BtnEditMode.Enabled = False
            If PanelEditControls.Visible = True Then
                ExpandedEditModeComponent(False, False)
                ExpandedEditPort(False)
                ExpandedEditModeSubsystem(False, False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Editing is turned on only when the button is not Checked at this point and
    ''' CheckDataWritePermission(False) passes. Otherwise all edit panels and list editing are
    ''' turned off.
    ''' </summary>
    Private Sub BtnEditMode_Click(sender As Object, e As EventArgs) Handles BtnEditMode.Click
        Dim EditControlsEnabled As Boolean = False
        If Not BtnEditMode.Checked Then
            Dim _objUtility As New CUtility
            If _objUtility.CheckDataWritePermission(False) Then
                EditControlsEnabled = True
            End If
        End If
        ExpandedEditModeComponent(EditControlsEnabled, False)
        ExpandedEditPort(EditControlsEnabled)
        ExpandedEditModeSubsystem(EditControlsEnabled, False)
        HyDrawSymbolListView.IsEditEnabled = EditControlsEnabled
        HyDrawSymbolListView.ShowLinkedContextMenu = True
        ' With the insert panel collapsed and the linked-symbol pane open, the linked context menu
        ' is hidden.
        If Me.SplitContainerInsertComponent.Panel1Collapsed = True Then
            If Me.SplitContainerLinkedSymbol.Panel2Collapsed = False Then
                HyDrawSymbolListView.ShowLinkedContextMenu = False
            End If
        End If

        ' Uses the same splitter placement as the port tab, so the port panel keeps that height
        ' after the edit panels change.
        If GetScalingFactor() > 1 Then
            SplitContainerPort.SplitterDistance = SplitContainerPort.Height - CUtility.ChangeDimValueAccordingToDPI(160, Me)
        ElseIf GetScalingFactor() = 1 Then
            SplitContainerPort.SplitterDistance = SplitContainerPort.Height - CUtility.ChangeDimValueAccordingToDPI(167, Me)
        End If
    End Sub
    ''' <summary>
    ''' After expanding the search label, OEM libraries always lose editing. Other sources regain it
    ''' unless IsOpenINBE is true, and only edit panels that are already visible are reopened.
    ''' </summary>
    Private Sub LblSerachColapse_Click_1(sender As Object, e As EventArgs) Handles LblSerachColapse.Click
        ExpandedLabelSearch()
        If RbtOEM.Checked = True Then
            BtnEditMode.Enabled = False
            If PanelEditControls.Visible Then
                ExpandedEditModeComponent(False, False)
                ExpandedEditPort(False)
                ExpandedEditModeSubsystem(False, False)
            End If
            HyDrawSymbolListView.IsEditEnabled = False
            HyDrawSymbolListView.ShowLinkedContextMenu = True
        ElseIf Not PublicModule.IsOpenINBE() Then
            BtnEditMode.Enabled = True
            If PanelEditControls.Visible = True Then
                ExpandedEditModeComponent(True, False)
                ExpandedEditPort(True)
                ExpandedEditModeSubsystem(True, False)
                HyDrawSymbolListView.IsEditEnabled = True
                HyDrawSymbolListView.ShowLinkedContextMenu = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Raises ShowLinkedSymbolClicked before resizing, so listeners run first. Any layout exception
    ''' is swallowed.
    ''' </summary>
    Private Sub BtnShowLinkedModel_Click1(sender As Object, e As EventArgs) Handles BtnShowLinkedModel.Click
        RaiseEvent ShowLinkedSymbolClicked()
        Try

            SplitContainerLinkedSymbol.SplitterDistance = CUtility.ChangeDimValueAccordingToDPI(250, Me)
            ' Fill is applied only when the grid has at least two columns.
            If DGVLinkedSymbol.Columns.Count - 1 > 0 Then
                DGVLinkedSymbol.Columns(DGVLinkedSymbol.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Moves the selected node one place down among its siblings. The stored order is swapped first
    ''' via ChangeNodeOrder, then the tree is changed to match.
    ''' </summary>
    Private Sub tsmMoveDown_Click(sender As Object, e As EventArgs) Handles tsbMoveDown.Click, MoveDownToolStripMenuItem.Click

        If TreeViewComponent.SelectedNode IsNot Nothing Then
            Dim dbPath As String = PublicModule.GetDataBasePathByLibraryName(SelectedLibraryName)
            Dim NextNode As TreeNode = TreeViewComponent.SelectedNode.NextNode
            If NextNode IsNot Nothing Then
                ' Node tags are converted to integer folder IDs here.
                Dim CurrentNodeTagId As Integer = TreeViewComponent.SelectedNode.Tag
                Dim NextNodeTagId As Integer = NextNode.Tag
                libMenuData = GetMenuData()
                libMenuData.ChangeNodeOrder(CurrentNodeTagId, NextNodeTagId)
                ' The node is kept in a variable because removing it from the tree can change
                ' SelectedNode.
                Dim selectedNode As TreeNode = TreeViewComponent.SelectedNode
                ' After removal, NextNode takes the old index, so inserting at NextNode.Index + 1
                ' puts the node after it. Siblings A, B, C with A selected become B, A, C.
                TreeViewComponent.SelectedNode.Remove()
                If NextNode.Parent Is Nothing Then
                    TreeViewComponent.Nodes.Insert(NextNode.Index + 1, selectedNode)
                Else
                    NextNode.Parent.Nodes.Insert(NextNode.Index + 1, selectedNode)
                End If
                TreeViewComponent.SelectedNode = selectedNode
                ' Refreshes the move buttons for the node's new position.
                SetMoveUpMoveDownButtonState(Nothing)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Mirror of move down, using the previous sibling and the same order swap.
    ''' </summary>
    Private Sub tsmMoveUp_Click(sender As Object, e As EventArgs) Handles tsbMoveUp.Click, MoveUpToolStripMenuItem.Click
        If TreeViewComponent.SelectedNode IsNot Nothing Then
            Dim dbPath As String = PublicModule.GetDataBasePathByLibraryName(SelectedLibraryName)
            Dim PreviousNode As TreeNode = TreeViewComponent.SelectedNode.PrevNode
            If PreviousNode IsNot Nothing Then
                Dim CurrentNodeTagId As Integer = TreeViewComponent.SelectedNode.Tag
                Dim PreviousNodeTagId As Integer = PreviousNode.Tag
                libMenuData = GetMenuData()
                libMenuData.ChangeNodeOrder(CurrentNodeTagId, PreviousNodeTagId)
                Dim selectedNode As TreeNode = TreeViewComponent.SelectedNode
                ' Removing the selected node leaves PreviousNode's index unchanged, so inserting
                ' at that index puts the node before it. Siblings A, B, C with C selected become
                ' A, C, B.
                TreeViewComponent.SelectedNode.Remove()
                If PreviousNode.Parent Is Nothing Then
                    TreeViewComponent.Nodes.Insert(PreviousNode.Index, selectedNode)
                Else
                    PreviousNode.Parent.Nodes.Insert(PreviousNode.Index, selectedNode)
                End If
                TreeViewComponent.SelectedNode = selectedNode
                SetMoveUpMoveDownButtonState(Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fires on MouseDown rather than Click, and delegates to the subsystem list's Add Symbol menu
    ''' item.
    ''' </summary>
    Private Sub Btn_AddSymbol_Click(sender As Object, e As EventArgs) Handles Btn_AddSymbol.MouseDown
        ListViewSusSystem.AddSymbolToolStripMenuItem.PerformClick()
    End Sub

    ''' <summary>
    ''' Closes the subsystem edit view. The help text depends on whether the subsystem library
    ''' navigator is shown, and the navigator's search bar is restored only in that case.
    ''' </summary>
    Private Sub PictureBoxCloseSubsystem_Click(sender As Object, e As EventArgs) Handles PictureBoxCloseSubsystem.Click
        SplitContainerSubSystemMain.FixedPanel = FixedPanel.Panel1
        If Not SplitContainerSubSysLibrary.Panel1Collapsed Then
            LblHelp.Text = resManager.GetString("NavigateThroughSubSystemLibrary")
        Else
            LblHelp.Text = InsertStatusMsg
        End If
        ExpandedEditModeSubsystem(False, True)
        If SplitContainerSubSysLibrary.Panel1Collapsed = False Then
            SearchAndNavigatorSubsystem.ShowSearchBar()
        End If
    End Sub
    ''' <summary>
    ''' Switches the subsystem area to the search layout. The bottom results are hidden, the main
    ''' panel is kept with its lower panel fixed a DPI-scaled 30 above the bottom, and the library
    ''' navigator is shown.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        SplitContainerSubsysMainBottom.Panel1Collapsed = False
        SplitContainerSubsysMainBottom.Panel2Collapsed = True
        SplitContainerSubSystemMain.Panel2Collapsed = True
        SplitContainerSubSystemMain.Panel1Collapsed = False
        SplitContainerSubSystemMain.FixedPanel = FixedPanel.Panel2
        SplitContainerSubSystemMain.SplitterDistance = SplitContainerSubSystemMain.Height - CUtility.ChangeDimValueAccordingToDPI(30, Me)
        SplitContainerSubSysLibrary.Panel1Collapsed = False
        SplitContainerSubSysLibrary.Panel2Collapsed = True
        LblHelp.Text = resManager.GetString("SpecifySearchCriteriaAndClickSearch")

        ' Subsystem edit controls appear only when edit mode is on, shown by BtnEditMode being
        ' hidden, and IsOpenINBE is false. Or evaluates both calls.
        If BtnEditMode.Visible = True Or PublicModule.IsOpenINBE() Then
            PanelEditControlSubsystem.Visible = False
        Else
            PanelEditControlSubsystem.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Resets to the search layout first, then closes the edit view, so the help text set by
    ''' Button1_Click is replaced by the close handler's text.
    ''' </summary>
    Private Sub PicCloseSubSysResult_Click(sender As Object, e As EventArgs) Handles PicCloseSubSysResult.Click
        Button1_Click(sender, e)
        PictureBoxCloseSubsystem_Click(sender, e)
    End Sub
#Region "TreeView Drag & Drop"
    ''' <summary>
    ''' Drops apply only to the local database. A ListViewItem moves a symbol into the target
    ''' folder, and a TreeNode moves a folder under the target. MC drops do nothing, and any
    ''' exception is swallowed.
    ''' </summary>
    Private Sub TreeViewComponent_DragDrop(sender As Object, e As DragEventArgs) Handles TreeViewComponent.DragDrop

        Dim objSymbollib As SymbolLibraryData = Nothing
        Try

            If RbtLocalDB.Checked Then
                Dim DatasourceName As String = String.Empty
                Dim DatabaseName As String = String.Empty
                ' GetData returns Nothing when the drag carries another type, which is how the
                ' symbol and folder cases are told apart.
                Dim obj As ListViewItem = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)


                Dim itemnode As TreeNode
                Dim draggedNode As TreeNode = CType(e.Data.GetData(GetType(TreeNode)), TreeNode)
                Dim pt As Point = Nothing
                pt.X = e.X
                pt.Y = e.Y
                ' DragEventArgs coordinates are screen based, so they are converted to tree client
                ' coordinates before finding the target node. A drop outside any node leaves
                ' itemnode Nothing, and the exception on the next line ends the handler through
                ' the catch.
                itemnode = Me.TreeViewComponent.GetNodeAt(Me.TreeViewComponent.PointToClient(pt))

                Dim SelectedParentFolderTag As String = itemnode.Tag
                Dim newParentFolder As String = String.Empty
                ' Resolves the local database name that SymbolLibraryData opens.
                GetDatabaseNamebyLibraryName(SelectedLibraryName, DatasourceName, DatabaseName)
                objSymbollib = New SymbolLibraryData(DatabaseName)
                If obj IsNot Nothing Then
                    ' Dropping onto the folder already shown is ignored. Otherwise the symbol is
                    ' reassigned by its file name without path or extension, then removed from the
                    ' visible list.
                    If TreeViewComponent.SelectedNode.Tag <> itemnode.Tag Then
                        Dim FilNm As String = oUtility.GetFileName(CType(obj.Tag, String))
                        FilNm = oUtility.GetFileNameWithOutExt(FilNm)
                        objSymbollib.UpdateSymbolFolder(FilNm, SelectedParentFolderTag)
                        LSviewMenuSymbol.ListViewExplorer.Items.Remove(obj)
                    End If
                ElseIf draggedNode IsNot Nothing Then
                    ' Tags are compared as strings, so dropping a folder on itself does nothing.
                    If CStr(SelectedParentFolderTag) <> draggedNode.Tag Then
                        If MsgBox(resManager.GetString("AreYouSureYouWantToMoveThe") & " " & draggedNode.Text & " " _
                       & resManager.GetString("Folder"), MsgBoxStyle.YesNo, MsgCaption) = MsgBoxResult.Yes Then

                            ' Root targets accept the folder directly. The tree is changed before
                            ' ChangeParentFolder stores the new parent.
                            If itemnode.Parent Is Nothing Then

                                draggedNode.Remove()
                                itemnode.Nodes.Add(draggedNode)
                                objSymbollib.ChangeParentFolder(SelectedParentFolderTag, draggedNode.Tag)
                            Else
                                ' Refuses a drop onto any folder inside the dragged folder's
                                ' subtree.
                                If Not IsNodeInSubtree(itemnode, draggedNode) Then
                                    draggedNode.Remove()
                                    itemnode.Nodes.Add(draggedNode)
                                    objSymbollib.ChangeParentFolder(SelectedParentFolderTag, draggedNode.Tag)
                                Else
                                    MsgBox(resManager.GetString("ParentFolderCanNotMoveToItsOwnChildFolder"), MsgBoxStyle.Information, MsgCaption)
                                    objSymbollib.Dispose()
                                    objSymbollib = Nothing
                                    ' Clears the drop highlight before returning.
                                    DragSelectedNode.ImageIndex = 0
                                    Return
                                End If
                            End If
                        End If
                    End If
                End If
                ' Disposes the library data and clears the highlight left by DragOver.
                objSymbollib.Dispose()
                objSymbollib = Nothing
                DragSelectedNode.ImageIndex = 0
            ElseIf RbtMC.Checked Then

            End If
        Catch ex As Exception
            If objSymbollib IsNot Nothing Then
                objSymbollib.Dispose()
                objSymbollib = Nothing
            End If
        End Try
    End Sub
    Private Sub TreeViewComponent_DragEnter(sender As Object, e As DragEventArgs) Handles TreeViewComponent.DragEnter
        ' Every drag over the tree is accepted as a move; the drop handler decides what actually
        ' happens.
        e.Effect = DragDropEffects.Move
    End Sub
    Private Sub TreeViewComponent_DragLeave(sender As Object, e As EventArgs) Handles TreeViewComponent.DragLeave
        ' Restores the normal image when the drag leaves without a drop.
        If DragSelectedNode IsNot Nothing Then
            DragSelectedNode.ImageIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' Tracks the node under the cursor in DragSelectedNode and swaps its image to index 2 as drop
    ''' feedback. The previous node is restored to index 0 first.
    ''' </summary>
    Private Sub TreeViewComponent_DragOver(sender As Object, e As DragEventArgs) Handles TreeViewComponent.DragOver
        Dim pt As Point
        pt.X = e.X
        pt.Y = e.Y
        If DragSelectedNode IsNot Nothing Then
            DragSelectedNode.ImageIndex = 0 ' Change back the color of the previous selected node  
        End If
        DragSelectedNode = Me.TreeViewComponent.GetNodeAt(Me.TreeViewComponent.PointToClient(pt))

        If DragSelectedNode IsNot Nothing Then
            DragSelectedNode.ImageIndex = 2 ' Change the color of the selected node.     
        End If
    End Sub
    Private Sub TreeViewComponent_ItemDrag(sender As Object, e As ItemDragEventArgs) Handles TreeViewComponent.ItemDrag
        ' Starts a move drag with the TreeNode itself as the data, which the DragDrop handler
        ' reads back as its folder case.
        TreeViewComponent.DoDragDrop(e.Item, DragDropEffects.Move)

    End Sub
    Private Shared Function IsNodeInSubtree(node As TreeNode, root As TreeNode) As Boolean
        Dim current As TreeNode = node
        While current IsNot Nothing
            If current Is root Then Return True
            current = current.Parent
        End While
        Return False
    End Function
#End Region
#Region "Component Element"
    ''' <summary>
    ''' Fetches GIF image data for the given node IDs from the online OEM service, for the library
    ''' selected in ComLibrary. Each list is cached under the key "library text^node id", such as
    ''' "Valves^42". Entries use a sliding five-hour expiry with NotRemovable priority, so memory
    ''' pressure does not evict them, though expiry still does. An empty list makes no call.
    ''' </summary>
    Private Sub StoreImageDataInCache(nodes As List(Of Integer))
        If nodes.Count > 0 Then
            ' All three OEM lookups use the index of ComLibrary's text in its item list.
            Dim retVal As Dictionary(Of Integer, BindingList(Of TalvaBex.HyDrawDataService.ImageData)) = hydrawOEMServices.FetchGIFImagesOEM(OEMLibList.GetOEMDatabaseName(ComLibrary.Items.IndexOf(ComLibrary.Text)), OEMLibList.GetOEMSymbolData(ComLibrary.Items.IndexOf(ComLibrary.Text)), OEMLibList.GetOEMSymbolLibrary(ComLibrary.Items.IndexOf(ComLibrary.Text)), nodes.ToArray(), OEMApplicationID)

            For Each kvp0 As KeyValuePair(Of Integer, BindingList(Of TalvaBex.HyDrawDataService.ImageData)) In retVal
                Dim cacheKey As String = String.Concat(ComLibrary.Text, "^", kvp0.Key.ToString())

                Dim imageDta = kvp0.Value
                Dim policy As New System.Runtime.Caching.CacheItemPolicy()
                policy.SlidingExpiration = TimeSpan.FromHours(5)
                policy.Priority = System.Runtime.Caching.CacheItemPriority.NotRemovable
                Cache.Add(cacheKey, imageDta, policy)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Handles left clicks only. A single click within a DPI-scaled 13 pixels of a parent node's
    ''' left edge toggles it; other clicks on leaf nodes load that folder's symbols.
    ''' </summary>
    Private Sub TreeView1_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles TreeViewComponent.NodeMouseClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Bounds is the node label's rectangle, so this zone is the label's leftmost strip.
            If e.Location.X > e.Node.Bounds.X And e.Location.X < e.Node.Bounds.X + CUtility.ChangeDimValueAccordingToDPI(13, Me) Then
                If e.Node.Nodes.Count > 0 And e.Clicks = 1 Then
                    e.Node.TreeView.SelectedNode = e.Node
                    If e.Node.IsExpanded Then
                        e.Node.Collapse()
                    Else
                        e.Node.Expand()
                        ' Expanding in MC mode collects child leaf nodes whose tag is not itself a
                        ' cache key, and passes their IDs for image fetching.
                        If RbtMC.Checked Then
                            Dim nodelst As String = String.Empty
                            Dim nodes As List(Of Integer) = New List(Of Integer)
                            For Each obj In e.Node.Nodes
                                Dim nde As TreeNode = CType(obj, TreeNode)
                                If nde.Nodes.Count = 0 And Not Cache.Contains(CType(nde.Tag, String)) Then
                                    nodes.Add(CType(nde.Tag, Integer))
                                End If
                            Next
                            StoreImageDataInCache(nodes)
                        End If

                    End If
                    ' The return stops a toggle click from also loading symbols or changing the
                    ' move button state.
                    ShowHideEditButtonsComponent()

                    Return
                End If

            End If

            ' Only leaf folders load symbols.
            If e.Node.Nodes.Count = 0 Then
                If RbtLocalDB.Checked Then
                    Try
                        SelectedLibraryName = ComLibrary.Text
                        ' A fresh menu data object is built for the library currently named in
                        ' ComLibrary.
                        libMenuData = Nothing
                        libMenuData = GetMenuData()
                        Dim DatasourceName As String = String.Empty
                        ' Page data is read by node tag for the local database; MC passes Nothing
                        ' to PopulateImagesWithDisplayOrder instead.
                        Dim rsMenuData As DataTable = libMenuData.GetPageData(e.Node.Tag)
                        If rsMenuData.Rows.Count <= 0 And e.Clicks = 2 And e.Node.Nodes.Count > 0 Then
                            Return
                        End If
                        If e.Node.Tag Is Nothing Then
                            Return
                        End If
                        ' The clicked folder's ID is remembered in mvrComponentFolderID.
                        mvrComponentFolderID = e.Node.Tag

                        TxtTreePath.Text = e.Node.FullPath
                        ToolTip1.SetToolTip(TxtTreePath, TxtTreePath.Text)
                        PopulateImagesWithDisplayOrder(e.Node.Tag, rsMenuData, False, "")

                        ' Hides the navigator panel and shows the symbol list.
                        SplitContainerLibrary.Panel1Collapsed = True
                        SplitContainerLibrary.Panel2Collapsed = False
                        LSviewMenuSymbol.Visible = True
                        LblHelp.Text = InsertStatusMsg
                        ' The component type comes from the first page row, or Nothing for an
                        ' empty folder.
                        If rsMenuData.Rows.Count > 0 Then
                            SetComponentType(rsMenuData.Rows(0))

                        Else
                            SetComponentType(Nothing)
                        End If
                        ShowHideEditButtonsComponent()

                    Catch ex As Exception

                    End Try
                ElseIf RbtMC.Checked Then
                    ' MC mode loads without local page data and sets no component type.
                    Try
                        If e.Clicks = 2 And e.Node.Nodes.Count > 0 Then
                            Return
                        End If
                        If e.Node.Tag Is Nothing Then
                            Return
                        End If
                        mvrComponentFolderID = e.Node.Tag
                        TxtTreePath.Text = e.Node.FullPath
                        ToolTip1.SetToolTip(TxtTreePath, TxtTreePath.Text)
                        PopulateImagesWithDisplayOrder(e.Node.Tag, Nothing, False, "")
                        SplitContainerLibrary.Panel1Collapsed = True
                        SplitContainerLibrary.Panel2Collapsed = False
                        LSviewMenuSymbol.Visible = True
                        LblHelp.Text = InsertStatusMsg
                        ShowHideEditButtonsComponent()
                    Catch ex As Exception

                    End Try
                End If
                ' The search navigator is given the tree after a leaf is loaded.
                SearchAndNavigatorCompType.SetTreeView(TreeViewComponent)
            End If
            ' Move buttons update for every left click outside the toggle zone, including clicks
            ' on parent nodes.
            SetMoveUpMoveDownButtonState(e.Node)
        End If
    End Sub

#End Region

End Class
