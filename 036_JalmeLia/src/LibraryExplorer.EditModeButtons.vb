Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD.COMMONFUNCTION.COMMONFUNCTIONS
Imports HyDrawCAD.PROPERTYMANAGER
Imports HyDrawCAD.SYMBOLEDITOR
Imports HyDrawCAD.UTILITY.UTILITYFUNCTIONS
Imports JalmeLia.LibrariesCollection
Imports JalmeLia.PortEdit
Imports JalmeLia.SubSystem
Imports HyDrawCAD_NewSymbolGroupControl
Imports HyDrawCAD_ObjectsManager
Imports HyDrawControls
Imports HyDrawSystem
Imports VestLocalization
Imports System.Windows.Forms
Imports HyDrawCAD2024_Utility
Imports Autodesk.AutoCAD.Internal

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Shows Panel1 and collapses Panel2 of both subsystem split containers. Then it re-runs
    ''' ButtonSearchSubSysEnable. Collapsing SplitContainerSubsysMainBottom.Panel2 matters because
    ''' ExpandedEditModeSubsystem and SetSubsystemEditButStateAfterTab branch on that flag.
    ''' </summary>
    Private Sub CloseSearchResultSubSys()
        Me.SplitContainerSubSysLibrary.Panel1Collapsed = False
        Me.SplitContainerSubSysLibrary.Panel2Collapsed = True
        Me.SplitContainerSubsysMainBottom.Panel1Collapsed = False
        Me.SplitContainerSubsysMainBottom.Panel2Collapsed = True
        ButtonSearchSubSysEnable()
    End Sub
    ''' <summary>
    ''' Re-runs the same check on every keystroke in the subsystem model-code box, so the search
    ''' button tracks the text as it is typed.
    ''' </summary>
    Private Sub TxtSubSystemModelCode_TextChanged(sender As Object, e As EventArgs) Handles TxtSubSystemModelCode.TextChanged
        ButtonSearchSubSysEnable()
    End Sub
    Private Sub ExpandToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExpandToolStripMenuItem.Click
        ' ExpandAll opens every descendant of the selected node, not just one level. With no
        ' selection the click does nothing.
        If TreeViewComponent.SelectedNode IsNot Nothing Then TreeViewComponent.SelectedNode.ExpandAll()

    End Sub

    Private Sub CollapseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CollapseToolStripMenuItem.Click
        ' Guarded the same way as the expand handler, so a click with nothing selected is ignored.
        If TreeViewComponent.SelectedNode IsNot Nothing Then TreeViewComponent.SelectedNode.Collapse()
    End Sub
    ''' <summary>
    ''' Prompts on the AutoCAD command line for a port type, offering the localized External and
    ''' Internal keywords. Both a selected tree node and an active document are needed, otherwise
    ''' the method returns without prompting.
    ''' </summary>
    Private Sub UpdateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UpdateToolStripMenuItem.Click
        If TreeViewComponent.SelectedNode IsNot Nothing Then
            If oActiveDocument Is Nothing Then Return
            Dim options As New PromptKeywordOptions(resManager.GetString("PortType"))
            options.Keywords.Add(resManager.GetString("External"))
            options.Keywords.Add(resManager.GetString("Internal"))
            ' GetKeywords blocks until the user picks a keyword or cancels. StringResult holds the
            ' picked keyword only when the status is OK.
            Dim res As PromptResult = oActiveDocument.Editor.GetKeywords(options)
            If res.Status = PromptStatus.OK Then
                PortType = res.StringResult
            Else
                Exit Sub
            End If
        End If
    End Sub
    ''' <summary>
    ''' Switches the component view to the search-criteria layout. It shows Panel1 with the
    ''' advanced-search panel, collapses Panel2 and puts the search hint into LblHelp. The edit
    ''' toolbar is hidden when BtnEditMode is visible or IsOpenINBE() is True. Otherwise the toolbar
    ''' stays visible with every folder and symbol button disabled.
    ''' </summary>
    Public Sub ExpandedLabelSearch()
        Me.SplitContainerMain.Panel1Collapsed = False
        Me.PanelAdvSearch.Visible = True

        ' Or does not short-circuit, so IsOpenINBE() is evaluated even when BtnEditMode is
        ' visible.
        If Me.BtnEditMode.Visible = True Or IsOpenINBE() Then
            Me.PanelEditControls.Visible = False
        Else
            Me.PanelEditControls.Visible = True


            'Setting Component Toolbar buttons Disabled
            Me.Btn_AddNewFolder_Component.Enabled = False
            Me.Btn_RenameFolder_Component.Enabled = False
            Me.Btn_DeleteFolder_Component.Enabled = False
            Me.tsbFolderSeperator.Enabled = False
            Me.tsbMoveDown.Enabled = False
            Me.tsbMoveUp.Enabled = False
            Me.Btn_AddSymbol.Enabled = False
            Me.Btn_EditSymbol_Component.Enabled = False
            Me.Btn_DeleteSymbol_Component.Enabled = False
        End If


        Me.SplitContainerMain.Panel2Collapsed = True
        ' This exact text is the marker the two tab-change methods test; changing the key or
        ' overwriting LblHelp elsewhere changes when they return early.
        Me.LblHelp.Text = resManager.GetString("SpecifySearchCriteriaAndClickSearch")
        ' The search button is placed from the right edge of the text box, and the clear button to
        ' its left. For example, with a 300-pixel box and the scaled values staying 70 and 81,
        ' Search lands at X=230 and Clear at X=149. Y positions are kept.
        Me.BtnSearch.Location = New System.Drawing.Point(Me.TextModelCode.Width - CUtility.ChangeDimValueAccordingToDPI(70, Me), BtnSearch.Location.Y)
        Me.BtnClear.Location = New System.Drawing.Point(Me.BtnSearch.Location.X - CUtility.ChangeDimValueAccordingToDPI(81, Me), Me.BtnClear.Location.Y)
    End Sub
    ''' <summary>
    ''' Handles three cases. With AfterClose False and SplitContainerInsertComponent.Panel2
    ''' collapsed, it toggles the main edit toolbar and the splitter. With AfterClose False and
    ''' Panel2 shown, it toggles only the in-search controls and exits early. With AfterClose True,
    ''' it ignores IsEnabled and rebuilds the layout from BtnEditMode.Tag. The paths that don't exit
    ''' end in ShowHideEditButtonsComponent.
    ''' </summary>
    Public Sub ExpandedEditModeComponent(IsEnabled As Boolean, Optional ByVal AfterClose As Boolean = False)
        If AfterClose = False Then
            If SplitContainerInsertComponent.Panel2Collapsed Then
                If IsEnabled Then
                    ' Tag, Checked and tooltip are set together, so later calls that read Tag see
                    ' the same mode the button shows.
                    BtnEditMode.Tag = True
                    BtnEditMode.Checked = True
                    BtnEditMode.ToolTipText = resManager.GetString("CloseLibraryEditor")

                    Me.SplitContainerMain.Panel1Collapsed = False
                    If IsOpenINBE() Then
                        Me.PanelEditControls.Visible = False
                    Else
                        Me.PanelEditControls.Visible = True
                    End If


                    Me.PanelAdvSearch.Visible = False
                    ' FixedPanel.Panel1 keeps the top panel's height when the control is resized.
                    ' Edit mode uses the DPI-adjusted 42 for the splitter, and the browse layout
                    ' uses 25.
                    Me.SplitContainerMain.FixedPanel = FixedPanel.Panel1
                    Me.SplitContainerMain.SplitterDistance = CUtility.ChangeDimValueAccordingToDPI(42, Me)
                    BtnEditSymbolFromSearch.Visible = True
                Else
                    BtnEditMode.Tag = False
                    BtnEditMode.Checked = False
                    BtnEditMode.ToolTipText = resManager.GetString("OpenLibraryEditor")
                    Me.PanelEditControls.Visible = False
                    Me.PanelAdvSearch.Visible = True
                    ' Panel1 is collapsed only while Panel2 is showing, so this path never leaves
                    ' SplitContainerMain with both panels collapsed.
                    If Me.SplitContainerMain.Panel2Collapsed = False Then
                        Me.SplitContainerMain.Panel1Collapsed = True
                        Me.SplitContainerMain.FixedPanel = FixedPanel.Panel1
                        Me.SplitContainerMain.SplitterDistance = CUtility.ChangeDimValueAccordingToDPI(25, Me)
                    Else
                    End If
                    BtnEditSymbolFromSearch.Visible = False
                End If
            Else
                ' With Panel2 shown, SplitContainerMain is left as it is. Only the in-search edit
                ' panel, its edit button and the mode toggle change.
                If IsEnabled Then
                    BtnEditMode.Tag = True
                    BtnEditMode.Checked = True
                    BtnEditMode.ToolTipText = resManager.GetString("CloseLibraryEditor")
                    Me.BtnEditSymbolFromSearch.Visible = True
                    If IsOpenINBE() Then
                        Me.PanelEditControlsInSearch.Visible = False
                        Me.PanelEditControls.Visible = False
                    Else
                        Me.PanelEditControlsInSearch.Visible = True
                        Me.PanelEditControls.Visible = True
                    End If
                Else
                    Me.PanelEditControls.Visible = False
                    Me.PanelEditControlsInSearch.Visible = False
                    BtnEditMode.Tag = False
                    BtnEditMode.Checked = False
                    BtnEditMode.ToolTipText = resManager.GetString("OpenLibraryEditor")
                    Me.PanelEditControlsInSearch.Visible = False
                End If
                ' Leaving here skips ShowHideEditButtonsComponent, so the main toolbar's enabled
                ' states are not recomputed on this path.
                Exit Sub
            End If
        Else
            ' After a close, the stored Tag decides the layout and IsEnabled plays no part. Panel2
            ' is uncollapsed first so the Panel1 collapse that may follow doesn't hide both
            ' panels.
            If BtnEditMode.Tag = True Then
                Me.SplitContainerMain.FixedPanel = FixedPanel.Panel1
                Me.SplitContainerMain.Panel2Collapsed = False
                ' In IsOpenINBE() the top panel is collapsed and the edit toolbar hidden even in
                ' edit mode, consistent with the other IsOpenINBE checks.
                If IsOpenINBE() Then
                    Me.SplitContainerMain.Panel1Collapsed = True
                    Me.PanelEditControls.Visible = False
                Else
                    Me.SplitContainerMain.Panel1Collapsed = False
                    Me.SplitContainerMain.SplitterDistance = CUtility.ChangeDimValueAccordingToDPI(42, Me)
                    Me.PanelEditControls.Visible = True
                End If

                Me.PanelAdvSearch.Visible = False

            Else
                Me.SplitContainerMain.Panel1Collapsed = True
                Me.PanelEditControls.Visible = False
                Me.PanelAdvSearch.Visible = True
                Me.SplitContainerMain.FixedPanel = FixedPanel.Panel1
                Me.SplitContainerMain.SplitterDistance = CUtility.ChangeDimValueAccordingToDPI(25, Me)
            End If
        End If

        ShowHideEditButtonsComponent()
    End Sub
    ''' <summary>
    ''' Re-applies the component layout from the stored Tag after a tab switch, without changing Tag
    ''' itself. It does nothing while the search-criteria hint is shown, so the layout from
    ''' ExpandedLabelSearch survives. When SplitContainerInsertComponent.Panel2 is shown, only the
    ''' in-search panel is updated and the method returns before ShowHideEditButtonsComponent.
    ''' </summary>
    Public Sub SetComponentEditButStateAfterTabChange()
        If LblHelp.Text = resManager.GetString("SpecifySearchCriteriaAndClickSearch") Then
            Exit Sub
        End If
        ' The collapsed and shown branches mirror the two AfterClose=False branches of
        ' ExpandedEditModeComponent, with the same 25 and 42 splitter distances.
        If SplitContainerInsertComponent.Panel2Collapsed Then
            If BtnEditMode.Tag = False Then
                'set after change tab    

                Me.SplitContainerMain.Panel1Collapsed = True
                Me.PanelEditControls.Visible = False
                Me.PanelAdvSearch.Visible = True
                Me.SplitContainerMain.FixedPanel = FixedPanel.Panel1
                Me.SplitContainerMain.SplitterDistance = CUtility.ChangeDimValueAccordingToDPI(25, Me)
            Else
                Me.SplitContainerMain.Panel1Collapsed = False
                Me.PanelEditControls.Visible = True
                Me.PanelAdvSearch.Visible = False
                Me.SplitContainerMain.FixedPanel = FixedPanel.Panel1
                Me.SplitContainerMain.SplitterDistance = CUtility.ChangeDimValueAccordingToDPI(42, Me)
            End If
        Else
            If BtnEditMode.Tag = False Then
                Me.PanelEditControlsInSearch.Visible = False
            Else
                Me.PanelEditControlsInSearch.Visible = True
                ' The in-search edit and delete buttons are switched on only when
                ' BtnShowLinkedModel is enabled. Otherwise they keep whatever state they had.
                If BtnShowLinkedModel.Enabled Then
                    Me.BtnEditSymbolFromSearch.Enabled = True
                    Me.BtnDeleteSymbolFromSearch.Enabled = True
                End If
            End If
            Exit Sub
        End If
        ShowHideEditButtonsComponent()
    End Sub
    ''' <summary>
    ''' Sets the component toolbar's visibility and enabled states from Tag, the collapse flags of
    ''' three split containers, ChildLibrary and the current selection. Outside edit mode, every
    ''' main-toolbar button is disabled and only the in-search edit and delete buttons follow the
    ''' search list's selection.
    ''' </summary>
    Private Sub ShowHideEditButtonsComponent()
        Dim Selectedode As TreeNode
        ' With Tag True there are three outcomes. SplitContainerInsertComponent.Panel2 collapsed
        ' together with SplitContainerLibrary.Panel1 collapsed gives the symbol buttons.
        ' InsertComponent.Panel2 shown gives the folder buttons. InsertComponent.Panel2 collapsed
        ' with Library.Panel1 shown changes nothing.
        If BtnEditMode.Tag = True Then
            If SplitContainerInsertComponent.Panel2Collapsed Then
                If Me.SplitContainerLibrary.Panel1Collapsed Then
                    ' Symbol buttons replace folder buttons only while SplitContainerMain.Panel2
                    ' is showing. When it is collapsed, as ExpandedLabelSearch leaves it, every
                    ' button is disabled but keeps its current visibility.
                    If Me.SplitContainerMain.Panel2Collapsed = False Then
                        Me.Btn_AddNewFolder_Component.Visible = False
                        Me.Btn_RenameFolder_Component.Visible = False
                        Me.Btn_DeleteFolder_Component.Visible = False
                        Me.tsbFolderSeperator.Visible = False
                        Me.tsbMoveDown.Visible = False
                        Me.tsbMoveUp.Visible = False
                        ' Btn_AddSymbol is enabled here and disabled again just below for a child
                        ' library, so the ChildLibrary check has to follow this line.
                        Me.Btn_AddSymbol.Visible = True
                        Me.Btn_AddSymbol.Enabled = True
                        Me.Btn_EditSymbol_Component.Visible = True
                        Me.Btn_DeleteSymbol_Component.Visible = True
                        Me.tsbSymbolSeperator.Visible = True
                        ' For a child library, add and delete stay off whatever the selection.
                        ' Edit follows the list, so with one symbol selected only Edit is enabled.
                        If ChildLibrary Then
                            Me.Btn_AddSymbol.Enabled = False
                            Me.Btn_DeleteSymbol_Component.Enabled = False
                            If LSviewMenuSymbol.ListViewExplorer.SelectedItems.Count > 0 Then
                                Me.Btn_EditSymbol_Component.Enabled = True
                            Else
                                Me.Btn_EditSymbol_Component.Enabled = False
                            End If
                        Else
                            ' For a normal library, edit, delete and the separator are all driven
                            ' by whether at least one item in LSviewMenuSymbol is selected.
                            If LSviewMenuSymbol.ListViewExplorer.SelectedItems.Count > 0 Then
                                Me.Btn_EditSymbol_Component.Enabled = True
                                Me.Btn_DeleteSymbol_Component.Enabled = True
                                Me.tsbSymbolSeperator.Enabled = True
                            Else
                                Me.Btn_EditSymbol_Component.Enabled = False
                                Me.Btn_DeleteSymbol_Component.Enabled = False
                                Me.tsbSymbolSeperator.Enabled = False
                            End If
                        End If
                    Else


                        'Setting Component Toolbar buttons Disabled
                        Me.Btn_AddNewFolder_Component.Enabled = False
                        Me.Btn_RenameFolder_Component.Enabled = False
                        Me.Btn_DeleteFolder_Component.Enabled = False
                        Me.tsbFolderSeperator.Enabled = False
                        Me.tsbMoveDown.Enabled = False
                        Me.tsbMoveUp.Enabled = False
                        Me.Btn_BuildNewSymbol_Component.Enabled = False
                        Me.Btn_EditSymbol_Component.Enabled = False
                        Me.Btn_DeleteSymbol_Component.Enabled = False
                        Me.tsbSymbolSeperator.Enabled = False
                        Me.Btn_AddSymbol.Enabled = False


                    End If

                End If
            Else
                ' Folder mode shows the folder and move buttons and hides the symbol buttons, the
                ' reverse of the symbol branch. If SplitContainerMain.Panel2 is collapsed,
                ' everything is disabled instead.
                If Me.SplitContainerMain.Panel2Collapsed = False Then
                    Me.Btn_AddNewFolder_Component.Visible = True
                    Me.Btn_AddNewFolder_Component.Enabled = True
                    Me.Btn_RenameFolder_Component.Visible = True
                    Me.Btn_DeleteFolder_Component.Visible = True
                    Me.tsbFolderSeperator.Visible = True
                    Me.tsbMoveDown.Visible = True
                    Me.tsbMoveUp.Visible = True
                    ' In a child library, adding and deleting folders stay disabled. Rename
                    ' follows whether a tree node is selected, and the folder separator is not
                    ' enabled on this path.
                    If ChildLibrary Then
                        Me.Btn_AddNewFolder_Component.Enabled = False
                        Me.Btn_DeleteFolder_Component.Enabled = False
                        Selectedode = Me.TreeViewComponent.SelectedNode
                        If Selectedode Is Nothing Then
                            Me.Btn_RenameFolder_Component.Enabled = False
                            Me.tsbFolderSeperator.Enabled = False
                            Me.tsbMoveDown.Enabled = False
                            Me.tsbMoveUp.Enabled = False
                        Else
                            Me.Btn_RenameFolder_Component.Enabled = True
                            ' Move-up and move-down states are passed on to
                            ' SetMoveUpMoveDownButtonState, and only while a node is selected.
                            ' With no node selected, both are disabled directly above.
                            SetMoveUpMoveDownButtonState(Nothing)
                        End If

                    Else
                        Selectedode = Me.TreeViewComponent.SelectedNode
                        If Selectedode Is Nothing Then
                            Me.Btn_RenameFolder_Component.Enabled = False
                            Me.Btn_DeleteFolder_Component.Enabled = False
                            Me.tsbFolderSeperator.Enabled = False
                            Me.tsbMoveDown.Enabled = False
                            Me.tsbMoveUp.Enabled = False
                        Else
                            Me.Btn_RenameFolder_Component.Enabled = True
                            Me.Btn_DeleteFolder_Component.Enabled = True
                            Me.tsbFolderSeperator.Enabled = True
                            SetMoveUpMoveDownButtonState(Nothing)
                        End If

                    End If

                    Me.Btn_BuildNewSymbol_Component.Visible = False
                    Me.Btn_EditSymbol_Component.Visible = False
                    Me.Btn_DeleteSymbol_Component.Visible = False
                    Me.tsbSymbolSeperator.Visible = False
                    Me.Btn_AddSymbol.Visible = False

                Else
                    ' Only Enabled is cleared here. Visibility is left alone, so whichever button
                    ' set was last shown stays visible but greyed out.
                    Me.Btn_AddNewFolder_Component.Enabled = False
                    Me.Btn_RenameFolder_Component.Enabled = False
                    Me.Btn_DeleteFolder_Component.Enabled = False
                    Me.tsbFolderSeperator.Enabled = False
                    Me.tsbMoveDown.Enabled = False
                    Me.tsbMoveUp.Enabled = False
                    Me.Btn_AddSymbol.Enabled = False
                    'setting component toolbar buttons disabled
                    Me.Btn_EditSymbol_Component.Enabled = False
                    Me.Btn_DeleteSymbol_Component.Enabled = False

                End If
            End If

        Else
            ' Edit mode is off, so the whole main toolbar is disabled regardless of which panels
            ' are showing.
            Me.Btn_AddNewFolder_Component.Enabled = False
            Me.Btn_RenameFolder_Component.Enabled = False
            Me.Btn_DeleteFolder_Component.Enabled = False
            Me.tsbFolderSeperator.Enabled = False
            Me.tsbMoveDown.Enabled = False
            Me.tsbMoveUp.Enabled = False
            Me.Btn_AddSymbol.Enabled = False
            Me.Btn_EditSymbol_Component.Enabled = False
            Me.Btn_DeleteSymbol_Component.Enabled = False
            ' The in-search edit and delete buttons follow the LsSearchedSymbol selection, for
            ' example one selected result enables both and none disables both.
            If LsSearchedSymbol.ListViewExplorer.SelectedItems.Count > 0 Then
                Me.BtnEditSymbolFromSearch.Enabled = True
                Me.BtnDeleteSymbolFromSearch.Enabled = True
            Else
                Me.BtnEditSymbolFromSearch.Enabled = False
                Me.BtnDeleteSymbolFromSearch.Enabled = False
            End If

        End If

    End Sub
    ''' <summary>
    ''' Same three-case structure as ExpandedEditModeComponent, using
    ''' SplitContainerSubsysMainBottom.Panel2Collapsed and SplitContainerSubSystemMain instead. Here
    ''' no path exits early, so ShowHideEditButtonsSubsystem always runs at the end. Turning edit
    ''' mode off does not reset the splitter distance.
    ''' </summary>
    Public Sub ExpandedEditModeSubsystem(IsEnabled As Boolean, Optional ByVal AfterClose As Boolean = False)
        If AfterClose = False Then
            If Me.SplitContainerSubsysMainBottom.Panel2Collapsed Then
                If IsEnabled Then
                    BtnEditMode.Tag = True
                    BtnEditMode.Checked = True
                    BtnEditMode.ToolTipText = resManager.GetString("CloseLibraryEditor")

                    Me.SplitContainerSubSystemMain.Panel1Collapsed = False
                    If IsOpenINBE() Then
                        Me.PanelEditControlSubsystem.Visible = False
                    Else
                        Me.PanelEditControlSubsystem.Visible = True
                    End If

                    Me.SplitContainerSubSystemMain.FixedPanel = FixedPanel.Panel1
                    ' Panel1 is fixed at the DPI-adjusted 42 in subsystem edit mode and keeps that
                    ' height on resize.
                    Me.SplitContainerSubSystemMain.SplitterDistance = CUtility.ChangeDimValueAccordingToDPI(42, Me)

                Else

                    BtnEditMode.Tag = False
                    BtnEditMode.Checked = False
                    BtnEditMode.ToolTipText = resManager.GetString("OpenLibraryEditor")
                    Me.PanelEditControlSubsystem.Visible = False
                    Me.PanelAdvSearchSubsystem.Visible = True
                    ' As in the component version, Panel1 is collapsed only while Panel2 is
                    ' showing, so both panels are never hidden together.
                    If Me.SplitContainerSubSystemMain.Panel2Collapsed = False Then
                        Me.SplitContainerSubSystemMain.Panel1Collapsed = True
                        Me.SplitContainerSubSystemMain.FixedPanel = FixedPanel.Panel1
                    Else

                    End If
                End If
            Else
                ' With SplitContainerSubsysMainBottom.Panel2 shown, only PanelEditSubsysSearch and
                ' the mode toggle change. That panel stays hidden inside IsOpenINBE().
                If IsEnabled Then
                    BtnEditMode.Tag = True
                    If IsOpenINBE() Then
                        Me.PanelEditSubsysSearch.Visible = False
                    Else
                        Me.PanelEditSubsysSearch.Visible = True
                    End If
                    BtnEditMode.Checked = True
                    BtnEditMode.ToolTipText = resManager.GetString("CloseLibraryEditor")
                Else
                    Me.PanelEditSubsysSearch.Visible = False
                    BtnEditMode.Tag = False
                    BtnEditMode.Checked = False
                    BtnEditMode.ToolTipText = resManager.GetString("OpenLibraryEditor")
                End If
            End If
        Else
            ' After a close, Tag alone decides. The advanced-search panel and the edit panel are
            ' shown alternately, never both.
            If BtnEditMode.Tag = True Then

                Me.PanelAdvSearchSubsystem.Visible = False
                Me.SplitContainerSubSystemMain.Panel2Collapsed = False
                Me.SplitContainerSubSystemMain.FixedPanel = FixedPanel.Panel1
                If IsOpenINBE() Then
                    Me.SplitContainerSubSystemMain.Panel1Collapsed = True
                    Me.PanelEditControlSubsystem.Visible = False
                Else
                    Me.SplitContainerSubSystemMain.Panel1Collapsed = False
                    Me.SplitContainerSubSystemMain.SplitterDistance = CUtility.ChangeDimValueAccordingToDPI(42, Me)
                    Me.PanelEditControlSubsystem.Visible = True
                End If

            Else
                Me.PanelEditControlSubsystem.Visible = False
                Me.PanelAdvSearchSubsystem.Visible = True
                Me.SplitContainerSubSystemMain.Panel1Collapsed = True
                Me.SplitContainerSubSystemMain.FixedPanel = FixedPanel.Panel1
            End If
        End If
        ShowHideEditButtonsSubsystem()
    End Sub
    ''' <summary>
    ''' Re-applies the subsystem layout from Tag after a tab switch, leaving Tag unchanged. It
    ''' returns early while the search hint is in LblHelp. The layout is rebuilt only while
    ''' SplitContainerSubsysMainBottom.Panel2 is collapsed, but ShowHideEditButtonsSubsystem runs in
    ''' either case.
    ''' </summary>
    Public Sub SetSubsystemEditButStateAfterTab()
        If LblHelp.Text = resManager.GetString("SpecifySearchCriteriaAndClickSearch") Then
            Exit Sub
        End If

        If SplitContainerSubsysMainBottom.Panel2Collapsed Then
            If BtnEditMode.Tag = False Then
                Me.SplitContainerSubSystemMain.Panel1Collapsed = True
                ' Panel2 is explicitly uncollapsed here, so collapsing Panel1 just above can't
                ' leave the container with both panels hidden.
                Me.SplitContainerSubSystemMain.Panel2Collapsed = False
                Me.PanelEditControlSubsystem.Visible = False
                Me.PanelAdvSearchSubsystem.Visible = True
                Me.SplitContainerSubSystemMain.FixedPanel = FixedPanel.Panel1
            Else
                Me.SplitContainerSubSystemMain.Panel1Collapsed = False
                Me.PanelEditControlSubsystem.Visible = True
                Me.SplitContainerSubSystemMain.FixedPanel = FixedPanel.Panel1
                ' In this path the splitter goes to the DPI-adjusted 60.
                Me.SplitContainerSubSystemMain.SplitterDistance = CUtility.ChangeDimValueAccordingToDPI(60, Me)

            End If

        End If
        ShowHideEditButtonsSubsystem()
    End Sub
    ''' <summary>
    ''' The port view has no layout to change: turning edit mode on shows PanelPortEdit and turning
    ''' it off hides it. Edit and delete are enabled only when a port is selected and IsHyDrawPort()
    ''' returns False, so ports whose Tag names one of the listed shapes stay read-only.
    ''' </summary>
    Public Sub ExpandedEditPort(IsEnabled As Boolean)
        If IsEnabled Then
            BtnEditMode.Tag = True
            BtnEditMode.Checked = True
            BtnEditMode.ToolTipText = resManager.GetString("CloseLibraryEditor")
            Me.PanelPortEdit.Visible = True
            ' The count check must come before IsHyDrawPort(), which reads SelectedItems(0)
            ' without checking that anything is selected.
            If Me.ListViewPort.ListViewExplorer.SelectedItems.Count > 0 Then
                If IsHyDrawPort() = False Then

                    Me.Btn_EditPort.Enabled = True
                    Me.Btn_DeletePort.Enabled = True
                Else
                    Me.Btn_EditPort.Enabled = False
                    Me.Btn_DeletePort.Enabled = False
                End If

            Else
                Me.Btn_EditPort.Enabled = False
                Me.Btn_DeletePort.Enabled = False
            End If

        Else
            BtnEditMode.Tag = False
            BtnEditMode.Checked = False
            BtnEditMode.ToolTipText = resManager.GetString("OpenLibraryEditor")
            Me.PanelPortEdit.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Applies the same port button rules as ExpandedEditPort, but reads Tag instead of setting it,
    ''' so the toggle's Checked state and tooltip are left as they are.
    ''' </summary>
    Public Sub SetPortEditButStateAfterTab()
        If BtnEditMode.Tag = False Then
            Me.PanelPortEdit.Visible = False
        Else
            Me.PanelPortEdit.Visible = True
            If Me.ListViewPort.ListViewExplorer.SelectedItems.Count > 0 Then
                If IsHyDrawPort() = False Then

                    Me.Btn_EditPort.Enabled = True
                    Me.Btn_DeletePort.Enabled = True
                Else
                    Me.Btn_EditPort.Enabled = False
                    Me.Btn_DeletePort.Enabled = False
                End If
            Else
                Me.Btn_EditPort.Enabled = False
                Me.Btn_DeletePort.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Requires at least one selected port. The selected item's Tag is split on "@", and the second
    ''' field is uppercased and tested for CIRCLE, LINE, RECTANGLE, SQUARE or ELIPSE. A Nothing Tag
    ''' returns False.
    ''' </summary>
    Private Function IsHyDrawPort() As Boolean

        If Not Me.ListViewPort.ListViewExplorer.SelectedItems(0).Tag Is Nothing Then

            Dim PortParams() As String = Me.ListViewPort.ListViewExplorer.SelectedItems(0).Tag.ToString.Split("@")
            ' The tests are substring matches and Or evaluates all five. For example, Tag
            ' "P1@Circle" gives "CIRCLE" and returns True, while "P1@Arrow" matches none and
            ' returns False.
            If PortParams(1).ToUpper.Contains("CIRCLE") Or
                PortParams(1).ToUpper.Contains("LINE") Or
                PortParams(1).ToUpper.Contains("RECTANGLE") Or
                PortParams(1).ToUpper.Contains("SQUARE") Or
                PortParams(1).ToUpper.Contains("ELIPSE") Then
                Return True
            End If
        End If
        Return False
    End Function
End Class
