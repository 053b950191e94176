Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports TalvaBex
Imports ObvaRia
Imports HyDrawCAD_PropertyManager
Imports HyDrawCAD2024_Utility

Partial Public Class LibraryExplorer
    Inherits UserControl

    ''' <summary>
    ''' Runs whenever the active document's pickfirst set changes and reads it with SelectImplied.
    ''' It only ever turns replace options off; enabling them is left to UpdateReplaceCheckBoxes,
    ''' which is reached through SelectionAddedHandler.
    ''' </summary>
    Private Sub oDocsManager_ImpliedSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The implied selection is read from oActiveDocument, so this depends on
            ' oDocsManager_BecameCurrent having stored the document whose event is wired.
            Dim oPrs As PromptSelectionResult = oActiveDocument.Editor.SelectImplied()
            If oPrs.Status = PromptStatus.OK Then
                If oPrs Is Nothing Then Exit Sub
                If oPrs.Value Is Nothing Then
                    ' Unchecking as well as disabling keeps an earlier check from carrying over to
                    ' the next selection.
                    chkReplaceByModel.Enabled = False
                    chkReplaceByModel.Checked = False
                    ChkReplacePort.Enabled = False
                    ChkReplacePort.Checked = False
                End If
                If oPrs.Value.Count = 0 Then
                    chkReplaceByModel.Enabled = False
                    chkReplaceByModel.Checked = False
                    ChkReplacePort.Enabled = False
                    ChkReplacePort.Checked = False
                End If
            ElseIf oPrs.Status = PromptStatus.Error Then
                ' On an Error status all three options are cleared, symbol replacement included,
                ' whereas the OK branch above leaves ChkReplaceSymbol untouched.
                chkReplaceByModel.Enabled = False
                chkReplaceByModel.Checked = False
                ChkReplacePort.Enabled = False
                ChkReplacePort.Checked = False
                ChkReplaceSymbol.Enabled = False
                ChkReplaceSymbol.Checked = False
            End If
        Catch ex As Exception
            ' Failures are logged with a prefix naming this handler rather than shown, since it
            ' runs on every selection change.
            Log("LE oDocsManager_ImpliedSelectionChanged " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the editor's SelectionAdded event in two stages. While a component is open for
    ''' editing, it first drops a POINT entity from the added objects. It then decides from the
    ''' pickfirst state whether a single added object may drive the replace check boxes.
    ''' </summary>
    Private Sub SelectionAddedHandler(sender As Object, e As SelectionAddedEventArgs)
        Try
            ' Both IsOpenINBE and IsOpenForEditing must be true before points are filtered;
            ' otherwise a POINT passes through like any other entity.
            If IsOpenINBE() Then
                If IsOpenForEditing() Then
                    Dim OBB() As ObjectId = e.AddedObjects.GetObjectIds()
                    If OBB Is Nothing Then
                        Exit Sub
                    End If
                    ' Only the first POINT found is removed, and the handler then returns without
                    ' touching the check boxes for this event.
                    For i As Integer = 0 To OBB.Length - 1
                        Dim oId As ObjectId = OBB(i)
                        ' The DXF name of the object's runtime class is upper-cased, so the match
                        ' does not depend on letter case.
                        If oId.ObjectClass.DxfName.ToUpper.Equals("POINT") Then
                            e.Remove(i) 'To prevent selection of Model Focus Point when hyDrawCAD's component is in edit mode by double clicking.
                            Exit Sub
                        End If
                    Next
                End If
            End If
            ' Only a fresh pickfirst selection, meaning an empty e.Selection together with the
            ' PickfirstSet flag, can update the boxes. VB's And evaluates both sides here.
            If e.Selection.Count = 0 And e.Flags = SelectionFlags.PickfirstSet Then
                ' When a fresh pickfirst selection adds two or more objects at once, nothing is
                ' changed and the boxes keep their previous state.
                If e.AddedObjects.Count = 1 Then
                    UpdateReplaceCheckBoxes(e.AddedObjects.GetObjectIds()(0))
                End If
            Else
                ' Any selection that is not a fresh pickfirst set disables and unchecks all three
                ' replace options.
                chkReplaceByModel.Enabled = False
                chkReplaceByModel.Checked = False
                ChkReplacePort.Enabled = False
                ChkReplacePort.Checked = False
                ChkReplaceSymbol.Enabled = False
                ChkReplaceSymbol.Checked = False
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Opens the selected entity read-only in its own transaction and classifies it through
    ''' oSymbolProperty as a subsystem, a symbol, or neither. Each outcome decides which replace
    ''' options can be used. A replaceable symbol is recorded in ReplaceSymbolObjectId, and a port
    ''' symbol in GaugePortParentSelected.
    ''' </summary>
    Private Sub UpdateReplaceCheckBoxes(ByVal SelectedObj As ObjectId)
        Using oAcadTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
            Try
                ' DirectCast throws if the id does not refer to an Entity; the Catch then aborts
                ' the transaction and the check boxes stay as they were.
                Dim oSelectedEnt As Entity = DirectCast(oAcadTrans.GetObject(SelectedObj, OpenMode.ForRead), Entity)
                ' oSymbolProperty is created on first use for the document that is current at that
                ' moment, and is reused after that.
                If oSymbolProperty Is Nothing Then
                    oSymbolProperty = New SymbolProperty(oActiveDocument)
                End If
                If oSymbolProperty Is Nothing Then
                    oSymbolProperty = New SymbolProperty(oActiveDocument)
                End If
                ' The subsystem test runs before the symbol test, so an entity that passes both is
                ' treated as a subsystem.
                If oSymbolProperty.IsValidSubSystem(oSelectedEnt) Then
                    ' For a subsystem block reference, model and symbol replacement are switched
                    ' off, and ChkReplacePort is left as it was.
                    If TypeOf (oSelectedEnt) Is BlockReference Then
                        chkReplaceByModel.Enabled = False
                        ChkReplaceSymbol.Enabled = False
                        chkReplaceByModel.Checked = False
                        ChkReplaceSymbol.Checked = False
                    End If
                ElseIf oSymbolProperty.IsValidSymbol(oSelectedEnt) Then

                    ' A symbol that is not a block reference changes nothing here.
                    If TypeOf (oSelectedEnt) Is BlockReference Then
                        ' A jumping reference cannot be replaced by model or symbol, but it still
                        ' goes through the port check below.
                        If IsJumpingReference(oSelectedEnt) Then
                            chkReplaceByModel.Enabled = False
                            ChkReplaceSymbol.Enabled = False
                        Else
                            chkReplaceByModel.Enabled = True
                            ChkReplaceSymbol.Enabled = True
                            ' ReplaceSymbolObjectId is set only on this path; the other branches
                            ' leave it unchanged.
                            ReplaceSymbolObjectId = oSelectedEnt.ObjectId
                        End If
                        ' The port test runs after the jumping check and overrides it: for a PORT
                        ' symbol only port replacement is enabled. The type is upper-cased with
                        ' the culture from resManager, so comparing it with "PORT" does not vary
                        ' with the UI culture.
                        If oSymbolProperty.GetComponentType(oSelectedEnt).ToUpper(resManager.GetEnCurrentCulture()) = "PORT" Then
                            GaugePortParentSelected = oSelectedEnt
                            ChkReplacePort.Enabled = True
                            chkReplaceByModel.Enabled = False
                            chkReplaceByModel.Checked = False
                            ChkReplaceSymbol.Enabled = False
                            ChkReplaceSymbol.Checked = False
                        Else
                            ChkReplacePort.Enabled = False
                            ChkReplacePort.Checked = False
                        End If
                    End If
                Else
                    ' An entity that is neither subsystem nor symbol clears model and symbol
                    ' replacement; port replacement is left unchanged here.
                    chkReplaceByModel.Enabled = False
                    chkReplaceByModel.Checked = False
                    ChkReplaceSymbol.Enabled = False
                    ChkReplaceSymbol.Checked = False

                End If

                ' Nothing was opened for write, so committing leaves the drawing unchanged.
                oAcadTrans.Commit()
            Catch ex As Exception
                oAcadTrans.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Returns True when the block reference has any XData registered under the application name
    ''' "JumpingReference"; the content of that data is not examined.
    ''' </summary>
    Private Function IsJumpingReference(ByVal BlkRef As BlockReference) As Boolean
        Dim oResultBuffer As ResultBuffer = BlkRef.GetXDataForApplication("JumpingReference")
        If oResultBuffer IsNot Nothing Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' When Panel1 of SplitContainerInsertComponent is collapsed, reports the radio button's
    ''' Checked state; otherwise it reports its Visible state. Index 0 selects RbtMC and 1 selects
    ''' RbtOEM; any other index returns False.
    ''' </summary>
    Private Function CheckLinkedSymOpen(ByRef index As Integer) As Boolean
        Dim flag As Boolean
        If SplitContainerInsertComponent.Panel1Collapsed Then
            If index = 0 Then
                flag = RbtMC.Checked
            ElseIf index = 1 Then
                flag = RbtOEM.Checked
            Else

            End If
        Else
            If index = 0 Then
                flag = RbtMC.Visible
            ElseIf index = 1 Then
                flag = RbtOEM.Visible
            End If
        End If
        Return flag
    End Function
    ''' <summary>
    ''' Returns True when either Panel1 of SplitContainerLibrary or Panel2 of SplitContainerMain is
    ''' collapsed, and False only when both are shown.
    ''' </summary>
    Private Function CheckIfTreeViewVisibleInHLE() As Boolean
        If SplitContainerLibrary.Panel1Collapsed Then
            Return True
        Else
            If SplitContainerMain.Panel2Collapsed Then
                Return True        'hide library tree 
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Recomputes the edit-mode UI. If RbtMC is checked and visible, IsOpenINBE holds, or RbtOEM
    ''' passes CheckLinkedSymOpen, editing is locked: the edit button and edit panels are hidden,
    ''' and the splitters collapse their edit panes. Otherwise edit mode is available, the edit
    ''' panels follow BtnEditMode, and each Add, Edit or Delete button follows the selection in its
    ''' list view.
    ''' </summary>
    Public Sub ChangeEditButtonState()
        Try
            ' VB's Or evaluates both operands, so IsOpenINBE is always called here.
            Dim blnMCSystemOpen As Boolean = (IsOpenINBE()) Or (RbtMC.Checked AndAlso RbtMC.Visible)
            Dim blnlinkedSymOpen As Boolean
            ' CheckLinkedSymOpen is consulted only when RbtOEM is checked.
            If RbtOEM.Checked Then
                blnlinkedSymOpen = CheckLinkedSymOpen(1)
            Else
                blnlinkedSymOpen = False
            End If
            If blnMCSystemOpen Or blnlinkedSymOpen Then
                BtnEditMode.Enabled = False
                PanelEditControls.Visible = False
                ' Panel1 of the main splitter is collapsed and made the fixed panel only while
                ' Panel2 is showing. The edit-mode code further down reopens Panel1 at a
                ' DPI-adjusted distance.
                If Not SplitContainerMain.Panel2Collapsed Then
                    SplitContainerMain.Panel1Collapsed = True
                    SplitContainerMain.FixedPanel = FixedPanel.Panel1
                End If
                PanelEditControlsInSearch.Visible = False
                PanelPortEdit.Visible = False
                PanelEditSubsysSearch.Visible = False
                If Not SplitContainerSubSystemMain.Panel2Collapsed Then
                    SplitContainerSubSystemMain.Panel1Collapsed = True
                    SplitContainerSubSystemMain.FixedPanel = FixedPanel.Panel1
                End If
                Dim blnlinkedSymclosed As Boolean
                ' When RbtMC is the checked, visible library, the edit toggle is forced off so
                ' that edit mode does not stay on in a locked library.
                If (RbtMC.Checked AndAlso RbtMC.Visible) Then
                    blnlinkedSymclosed = True
                ElseIf RbtOEM.Checked Then
                    blnlinkedSymclosed = CheckLinkedSymOpen(1)
                Else
                    blnlinkedSymclosed = False
                End If
                If blnlinkedSymclosed Then
                    BtnEditMode.Checked = False
                    HyDrawSymbolListView.IsEditEnabled = False
                End If
                ' Re-enables editing inside the locked branch when IsOpenINBE is false and RbtMC
                ' is unchecked but visible. For example, with RbtOEM checked and
                ' CheckLinkedSymOpen true while RbtMC is visible, the edit button comes back.
                If Not IsOpenINBE() And (Not RbtMC.Checked AndAlso RbtMC.Visible) Then
                    BtnEditMode.Enabled = True
                    Dim supressEditControls As Boolean = False
                    If BtnEditMode.Checked Then
                        PanelEditControls.Visible = True
                        If Not SplitContainerMain.Panel2Collapsed Then
                            ' If Panel2 of SplitContainerInsertComponent is collapsed,
                            ' PanelAdvSearch is hidden and the main splitter's Panel1 is reopened
                            ' for the edit controls. Otherwise PanelEditControlsInSearch is shown
                            ' instead.
                            If SplitContainerInsertComponent.Panel2Collapsed Then
                                PanelAdvSearch.Visible = False
                                SplitContainerMain.Panel1Collapsed = False
                                SplitContainerMain.FixedPanel = FixedPanel.Panel1
                                ' The value 48 goes through CUtility.ChangeDimValueAccordingToDPI
                                ' for this control before it is used as the splitter distance.
                                SplitContainerMain.SplitterDistance = CInt(CUtility.ChangeDimValueAccordingToDPI(48, Me))
                            Else
                                PanelEditControlsInSearch.Visible = True
                            End If
                        Else
                            supressEditControls = True
                        End If
                        PanelPortEdit.Visible = True
                        ' The subsystem panes follow the same pattern. If the bottom splitter's
                        ' Panel2 is collapsed, ExpandedEditModeSubsystem runs and the search bar
                        ' is shown; otherwise PanelEditSubsysSearch is shown.
                        If Not SplitContainerSubSystemMain.Panel2Collapsed Then
                            If SplitContainerSubsysMainBottom.Panel2Collapsed Then
                                SplitContainerSubSystemMain.FixedPanel = FixedPanel.Panel1
                                ExpandedEditModeSubsystem(False, True)
                                If Not SplitContainerSubSysLibrary.Panel1Collapsed Then
                                    SearchAndNavigatorSubsystem.ShowSearchBar()
                                End If
                            Else
                                PanelEditSubsysSearch.Visible = True
                            End If
                        End If
                    End If
                End If
            Else
                ' Unlocked path: the panel layout matches the block above, and in addition each
                ' button is enabled according to what is selected.
                BtnEditMode.Enabled = True
                Dim supressEditControls As Boolean = False
                If BtnEditMode.Checked Then
                    PanelEditControls.Visible = True
                    If Not SplitContainerMain.Panel2Collapsed Then
                        If SplitContainerInsertComponent.Panel2Collapsed Then
                            PanelAdvSearch.Visible = False
                            SplitContainerMain.Panel1Collapsed = False
                            SplitContainerMain.FixedPanel = FixedPanel.Panel1
                            SplitContainerMain.SplitterDistance = CInt(CUtility.ChangeDimValueAccordingToDPI(48, Me))
                        Else
                            PanelEditControlsInSearch.Visible = True
                        End If
                    Else
                        ' With the main splitter's Panel2 collapsed there is no room for the
                        ' symbol edit controls, so the Add, Edit and Delete symbol buttons are
                        ' disabled further down.
                        supressEditControls = True
                    End If
                    PanelPortEdit.Visible = True
                    If Not SplitContainerSubSystemMain.Panel2Collapsed Then
                        If SplitContainerSubsysMainBottom.Panel2Collapsed Then
                            SplitContainerSubSystemMain.FixedPanel = FixedPanel.Panel1
                            ExpandedEditModeSubsystem(False, True)
                            If Not SplitContainerSubSysLibrary.Panel1Collapsed Then
                                SearchAndNavigatorSubsystem.ShowSearchBar()
                            End If
                        Else
                            PanelEditSubsysSearch.Visible = True
                        End If
                    End If
                End If
                ' Port edit and delete need a selected port that IsHyDrawPort rejects; ports it
                ' accepts can be selected but not changed.
                If ListViewPort.ListViewExplorer.SelectedItems.Count > 0 Then
                    If IsHyDrawPort() Then
                        Btn_EditPort.Enabled = False
                        Btn_DeletePort.Enabled = False
                    Else
                        Btn_EditPort.Enabled = True
                        Btn_DeletePort.Enabled = True
                    End If
                Else
                    Btn_EditPort.Enabled = False
                    Btn_DeletePort.Enabled = False
                End If

                If supressEditControls Then
                    Btn_AddSymbol.Enabled = False
                    Btn_DeleteSymbol_Component.Enabled = False
                    Btn_EditSymbol_Component.Enabled = False
                ElseIf ChildLibrary Then
                    Btn_AddNewFolder_Component.Enabled = False
                    Btn_DeleteSymbol_Component.Enabled = False
                    If LSviewMenuSymbol.ListViewExplorer.SelectedItems.Count > 0 Then
                        Btn_EditSymbol_Component.Enabled = True
                    Else
                        Btn_EditSymbol_Component.Enabled = False
                    End If
                Else
                    If LSviewMenuSymbol.ListViewExplorer.SelectedItems.Count > 0 Then
                        Btn_EditSymbol_Component.Enabled = True
                        Btn_DeleteSymbol_Component.Enabled = True
                    Else
                        Btn_EditSymbol_Component.Enabled = False
                        Btn_DeleteSymbol_Component.Enabled = False
                    End If
                End If

                ' Subsystem edit and delete follow the selection in ListViewSusSystem, whatever
                ' the library type.
                If ListViewSusSystem.ListViewExplorer.SelectedItems.Count > 0 Then
                    Btn_EditSymbol_SubSymbol.Enabled = True
                    Btn_DeleteSymbol_SubSystem.Enabled = True
                Else
                    Btn_EditSymbol_SubSymbol.Enabled = False
                    Btn_DeleteSymbol_SubSystem.Enabled = False
                End If

                ' Final override: with IsOpenINBE false, RbtMC checked but hidden, and RbtOEM
                ' checked, editing is switched off again even though the steps above enabled it.
                If (Not IsOpenINBE() And (RbtMC.Checked AndAlso Not RbtMC.Visible) And RbtOEM.Checked) Then
                    BtnEditMode.Enabled = False
                    HyDrawSymbolListView.IsEditEnabled = False
                End If
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' On a document switch, stores the newly active document in oActiveDocument and wires this
    ''' control's selection handlers to it once. IsSelectionAddedHandler blocks a second
    ''' subscription until a deactivate or destroy event clears it.
    ''' </summary>
    Private Sub oDocsManager_BecameCurrent(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        Try
            If Not e.Document Is Nothing Then
                ' Documents that are not active are ignored, so the document stored here is always
                ' the active one.
                If Not e.Document.IsActive Then
                    Exit Sub
                End If
                oActiveDocument = e.Document

                If Not IsSelectionAddedHandler Then
                    AddHandler oActiveDocument.Editor.SelectionAdded, AddressOf SelectionAddedHandler
                    AddHandler oActiveDocument.Editor.SelectionRemoved, AddressOf SelectionRemovedHandler
                    IsSelectionAddedHandler = True
                    ' Removing the handler before adding it keeps the implied-selection handler
                    ' attached only once, even if it was still attached from earlier.
                    RemoveHandler oActiveDocument.ImpliedSelectionChanged, AddressOf oDocsManager_ImpliedSelectionChanged
                    AddHandler oActiveDocument.ImpliedSelectionChanged, AddressOf oDocsManager_ImpliedSelectionChanged

                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Before another document takes over, detaches the three handlers if the departing document,
    ''' matched by Name, is the one they were wired to. It then clears IsSelectionAddedHandler so
    ''' that BecameCurrent wires the next document.
    ''' </summary>
    Private Sub oDocsManager_DocumentToBeDeactivated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        If e.Document Is Nothing Then Exit Sub
        If oActiveDocument Is Nothing Then Exit Sub
        If oActiveDocument.Database Is Nothing Then Exit Sub
        Try
            If Not oActiveDocument Is Nothing Then
                If IsSelectionAddedHandler Then
                    If e.Document.Name = oActiveDocument.Name Then
                        RemoveHandler oActiveDocument.Editor.SelectionAdded, AddressOf SelectionAddedHandler
                        RemoveHandler oActiveDocument.Editor.SelectionRemoved, AddressOf SelectionRemovedHandler
                        RemoveHandler oActiveDocument.ImpliedSelectionChanged, AddressOf oDocsManager_ImpliedSelectionChanged
                        IsSelectionAddedHandler = False
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Performs the same unhooking as on deactivation, for a document about to be closed, so no
    ''' subscriptions remain on a destroyed document.
    ''' </summary>
    Private Sub oDocsManager_DocumentToBeDestroyed(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        If e.Document Is Nothing Then Exit Sub
        If oActiveDocument Is Nothing Then Exit Sub
        If oActiveDocument.Database Is Nothing Then Exit Sub
        Try
            If Not oActiveDocument Is Nothing Then
                If IsSelectionAddedHandler Then
                    If e.Document.Name = oActiveDocument.Name Then
                        RemoveHandler oActiveDocument.Editor.SelectionAdded, AddressOf SelectionAddedHandler
                        RemoveHandler oActiveDocument.Editor.SelectionRemoved, AddressOf SelectionRemovedHandler
                        RemoveHandler oActiveDocument.ImpliedSelectionChanged, AddressOf oDocsManager_ImpliedSelectionChanged
                        IsSelectionAddedHandler = False
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Makes the given symbol the editor's pickfirst selection, redraws the screen and shows the
    ''' symbol's properties; a null id does nothing.
    ''' </summary>
    Private Sub SelectSymbol(ByVal SymbolID As ObjectId, ByVal acTrans As Transaction)
        If Not SymbolID.IsNull Then
            ' SetImpliedSelection takes an array, so the single id is wrapped in a one-element
            ' array.
            Dim Entities1(0) As ObjectId
            Entities1(0) = SymbolID
            oActiveDocument.Editor.SetImpliedSelection(Entities1)
            oActiveDocument.Editor.UpdateScreen()
            HyDrawPropertyManager.ShowSymbolProperty(SymbolID)
        End If
    End Sub

    ''' <summary>
    ''' Refills the library combo box for the chosen source and then loads the tree. With RbtMC the
    ''' names come from OEMLibList; with RbtLocalDB they come from a new CLibraryList, with
    ''' subsystem libraries left out. Either way, the library saved under the AppCAD2019 / Type /
    ''' Lib setting is reselected if it is listed, otherwise the default is used.
    ''' </summary>
    Private Sub ShowInsertExplorer()
        Try
            Dim i As Short
            Dim DefaultLibName As String = String.Empty
            oLibList = New CLibraryList()

            If RbtMC.Checked Then
                ' My.Settings.MCSelected records which source was shown last.
                My.Settings.MCSelected = True
                ComLibrary.Items.Clear()
                If OEMLibList.GetCount <> 0 Then
                    For i = 0 To OEMLibList.GetCount - 1
                        ComLibrary.Items.Add(OEMLibList.GetOEMManufactureName(i))
                        ' The first manufacturer name becomes the fallback when the saved name is
                        ' not in the list.
                        If i = 0 Then
                            DefaultLibName = OEMLibList.GetOEMManufactureName(0)
                        End If
                    Next i
                    ' GetSetting returns the default "NULL" when nothing is saved, which normally
                    ' matches no entry, so the default library is chosen.
                    Dim LastOpendLibName As String = GetSetting("AppCAD2019", "Type", "Lib", "NULL")
                    If Not ComLibrary.Items.Contains(LastOpendLibName) Then
                        ComLibrary.Text = DefaultLibName
                    Else
                        ComLibrary.Text = LastOpendLibName
                    End If
                    ' The tree is filled only while PanelInfo is hidden; IndexOf maps the chosen
                    ' name back to its position in OEMLibList.
                    If Not PanelInfo.Visible Then
                        PopulateTreeView(OEMLibList.GetOEMSymbolData(ComLibrary.Items.IndexOf(ComLibrary.Text)))
                    End If
                Else
                    ' With no manufacturer libraries, the tree is emptied and PanelInfo shows the
                    ' OEMNoMenuData message.
                    If TreeViewComponent IsNot Nothing Then
                        If TreeViewComponent.Nodes.Count > 0 Then
                            TreeViewComponent.Nodes.Clear()
                        End If
                    End If
                    PanelInfo.Visible = True
                    Label1.Text = resManager.GetString("OEMNoMenuData")
                End If
            ElseIf RbtLocalDB.Checked Then
                My.Settings.MCSelected = False
                ComLibrary.Items.Clear()
                For i = 1 To oLibList.GetCount
                    ' Subsystem libraries are kept out of the combo box, but they can still supply
                    ' the default name below.
                    If Not oLibList.IsSubSystem(i) Then
                        ComLibrary.Items.Add(oLibList.GetLibraryName(i))
                    End If

                    ' If several libraries are flagged as default, the last one in the loop wins.
                    If oLibList.GetIsDefaultData(i) Then
                        DefaultLibName = oLibList.GetLibraryName(i)
                    End If
                Next i
                Dim LastOpendLibName As String = GetSetting("AppCAD2019", "Type", "Lib", "NULL")
                If Not ComLibrary.Items.Contains(LastOpendLibName) Then
                    ComLibrary.Text = DefaultLibName
                Else
                    ComLibrary.Text = LastOpendLibName
                End If
                If ComLibrary.Text Is String.Empty Then
                    ComLibrary.Text = DefaultLibName
                End If
                ' ChildLibrary is derived from the selected name after the tree is built, and
                ' ChangeEditButtonState reads it.
                PopulateTreeView(ComLibrary.Text)
                ChildLibrary = isChildLibrary(ComLibrary.Text)
            End If
        Catch ex As Exception
            ' Errors are shown to the user in a modal message box titled MsgCaption.
            MsgBox(ex.Message, MsgBoxStyle.ApplicationModal, MsgCaption)
        End Try
    End Sub


    ''' <summary>
    ''' Collapsing or expanding a node clears the tree's selected node, so neither action leaves a
    ''' node selected.
    ''' </summary>
    Private Sub TreeView1_AfterCollapse(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles TreeViewComponent.AfterCollapse
        e.Node.TreeView.SelectedNode = Nothing
    End Sub
    Private Sub TreeView1_AfterExpand(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles TreeViewComponent.AfterExpand
        e.Node.TreeView.SelectedNode = Nothing
    End Sub

    ''' <summary>
    ''' Builds the component tree. Each row's NodeID, ParentID and NodeName go into a CNodeData
    ''' list; nodes whose parent is 0 become roots, and PopulateChildNode fills each root's subtree.
    ''' With RbtLocalDB the rows come from GetMenuData; with RbtMC they come from hydrawOEMServices
    ''' for oLibName, and a background worker is started. A blank name returns without touching the
    ''' tree.
    ''' </summary>
    Private Sub PopulateTreeView(ByVal oLibName As String)

        If oLibName.Trim = String.Empty Then Exit Sub
        libMenuData = Nothing
        Dim NodeID As String
        If RbtLocalDB.Checked = True Then
            libMenuData = GetMenuData()
            Dim dt As System.Data.DataTable = libMenuData.GetMenuData

            oCNodeData = New CNodeData
            Dim PID As String = String.Empty
            Dim ParentNode As TreeNode
            Dim i As Integer
            If Not dt Is Nothing Then
                For i = 0 To dt.Rows.Count - 1
                    NodeID = dt.Rows(i)("NodeID")
                    Try
                        ' Reading a DBNull ParentID as a string throws, so such a row gets an
                        ' empty parent and is left out of the roots below.
                        PID = dt.Rows(i)("ParentID")
                    Catch ex As Exception
                        PID = String.Empty    '......for cases where NodeID of component for which ParentID is 32769 in AccessDB. it starts from 1     
                    End Try
                    oCNodeData.AddNode(NodeID, PID, dt.Rows(i)("NodeName"), dt.Rows(i)("NodeID"))
                Next
            Else
            End If

            TreeViewComponent.Nodes.Clear()
            Try
                ' CNodeData is read from index 1 here, while the rows were read from index 0.
                For i = 1 To oCNodeData.getCount
                    If Not oCNodeData.getNodeParentID(i) Is String.Empty Then
                        ' Only nodes whose parent is 0 become roots. The empty Catch means any
                        ' failure while building ends the loop silently, leaving the roots added
                        ' so far.
                        If oCNodeData.getNodeParentID(i) = 0 Then
                            ParentNode = New TreeNode(oCNodeData.getNodeName(i))
                            ParentNode.Tag = oCNodeData.getNodeID(i).ToString()

                            PopulateChildNode(ParentNode, oCNodeData.getNodeID(i).ToString)
                            TreeViewComponent.Nodes.Add(ParentNode)
                        End If
                    End If
                Next
            Catch ex As Exception
            Finally
                ' oCNodeData is reset to Nothing after every build, whether or not the build
                ' succeeded.
                ParentNode = Nothing
                oCNodeData = Nothing
            End Try
            dt = Nothing
        ElseIf RbtMC.Checked = True Then
            ' PanelInfo is hidden first and is shown again below only if the service returns no
            ' table.
            PanelInfo.Visible = False
            OEMMenuTable = hydrawOEMServices.GetMenuDataOEM(oLibName)

            ' The worker is started only when it is not already running, so a quick library change
            ' does not start a second run.
            If Not BgBringCompTypeTable.IsBusy Then
                BgBringCompTypeTable.RunWorkerAsync()
            End If

            oCNodeData = New CNodeData
            Dim PID As String = String.Empty
            Dim ParentNode As TreeNode
            Dim i As Integer
            If Not OEMMenuTable Is Nothing Then
                For i = 0 To OEMMenuTable.Rows.Count - 1
                    NodeID = OEMMenuTable.Rows(i)("NodeID")
                    Try
                        PID = OEMMenuTable.Rows(i)("ParentID")
                    Catch ex As Exception
                        PID = String.Empty    '......for cases where NodeID of component for which ParentID is 32769 in AccessDB. it starts from 1
                    End Try
                    oCNodeData.AddNode(NodeID, PID, OEMMenuTable.Rows(i)("NodeName"), OEMMenuTable.Rows(i)("NodeID"))
                Next
            ElseIf OEMMenuTable Is Nothing Then
                ' Without a table, the message names the library when ComLibrary has text;
                ' oCNodeData stays empty, so the tree is simply cleared.
                PanelInfo.Visible = True
                If ComLibrary.Text <> "" Then
                    Label1.Text = resManager.GetString("OEMNoMenuDataFor") & " " & ComLibrary.Text & "!"
                Else
                    Label1.Text = resManager.GetString("OEMNoMenuData")

                End If
            End If

            TreeViewComponent.Nodes.Clear()
            ' Collects roots that have no children and whose data for this library is not yet
            ' cached. The cache key is the library name, a caret and the node id, for example
            ' "LibA^12".
            Dim NodeIds As New List(Of Integer)
            Try
                For i = 1 To oCNodeData.getCount
                    If Not oCNodeData.getNodeParentID(i) Is String.Empty Then
                        If oCNodeData.getNodeParentID(i) = 0 Then
                            ParentNode = New TreeNode(oCNodeData.getNodeName(i))
                            ParentNode.Tag = oCNodeData.getNodeID(i).ToString()

                            PopulateChildNode(ParentNode, oCNodeData.getNodeID(i).ToString)
                            TreeViewComponent.Nodes.Add(ParentNode)
                            If ParentNode.Nodes.Count = 0 And Not Cache.Contains(ComLibrary.Text & "^" & ParentNode.Tag, Nothing) Then
                                ' Tag holds the node id as text. It is parsed as Int64 and then
                                ' narrowed with CInt, which throws for ids outside the Integer
                                ' range; the empty Catch swallows that exception.
                                NodeIds.Add(CInt(Convert.ToInt64(ParentNode.Tag)))
                            End If
                        End If
                    End If
                Next
                If NodeIds IsNot Nothing Then
                    If NodeIds.Count > 0 Then
                        ' The data for all collected ids is stored in one call, and only when at
                        ' least one id is missing.
                        StoreImageDataInCache(NodeIds)
                    End If
                End If
                NodeIds = Nothing
            Catch ex As Exception
            Finally
                ParentNode = Nothing
                oCNodeData = Nothing
            End Try

        End If

    End Sub

End Class
