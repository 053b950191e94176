Imports System.Text
Imports System.Resources
Imports Autodesk.AutoCAD.DatabaseServices
Imports CalvaTec
Imports HyDrawSystem
Imports HyDrawCAD_Connections
Imports TalvaBex

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Looks up the component type linked to a tree node and stores its name in
    ''' ComponentTypeSubSystem or ComponentTypeSymbol, depending on IsSubsys. A Nothing table and a
    ''' table with zero rows both fall back to the localized AllComponentTypes text; otherwise only
    ''' the first column of the first row is read as the type ID, so any further rows are ignored.
    ''' </summary>
    Private Sub SetComponentType(NodeID As Integer, IsSubsys As Boolean)
        Dim component As New ComponentData
        Dim objDt As New DataTable
        If IsSubsys Then
            objDt = libSubsystemMenuData.GetComponentTypeIDFromNode(NodeID)
            If objDt IsNot Nothing Then
                If objDt.Rows.Count = 0 Then
                    ComponentTypeSubSystem = resManager.GetString("AllComponentTypes") ' Clear component type
                Else
                    ' The cell's Object value is converted to Integer; for example, a row holding
                    ' 12 yields ID 12, which GetCompTypeFromCompTypeID turns into a type name.
                    Dim ComponentTypeID As Integer = objDt.Rows(0)(0)
                    ComponentTypeSubSystem = component.GetCompTypeFromCompTypeID(ComponentTypeID)
                End If

            Else
                ComponentTypeSubSystem = resManager.GetString("AllComponentTypes") ' Clear component type
            End If
        Else
            objDt = libMenuData.GetComponentTypeIDFromNode(NodeID)
            If objDt IsNot Nothing Then
                If objDt.Rows.Count = 0 Then
                    ComponentTypeSymbol = resManager.GetString("AllComponentTypes") ' Clear component type
                Else
                    Dim ComponentTypeID As Integer = objDt.Rows(0)(0)
                    ComponentTypeSymbol = component.GetCompTypeFromCompTypeID(ComponentTypeID)
                End If
            Else
                ComponentTypeSymbol = resManager.GetString("AllComponentTypes") ' Clear component type
            End If
        End If

    End Sub
    ''' <summary>
    ''' Does the same lookup as the subsystem branch of SetComponentType(NodeID, True) and always
    ''' writes ComponentTypeSubSystem.
    ''' </summary>
    Private Sub SetComponentTypeforsubsystem(NodeID As Integer)
        Dim component As New ComponentData
        Dim objDt As New DataTable
        objDt = libSubsystemMenuData.GetComponentTypeIDFromNode(NodeID)
        If objDt IsNot Nothing Then
            If objDt.Rows.Count = 0 Then
                ComponentTypeSubSystem = resManager.GetString("AllComponentTypes") ' Clear component type
            Else
                Dim componentTypeID As Integer = objDt.Rows(0)(0)

                ComponentTypeSubSystem = component.GetCompTypeFromCompTypeID(componentTypeID)
            End If
        Else
            ComponentTypeSubSystem = resManager.GetString("AllComponentTypes") ' Clear component type
        End If
    End Sub

    ''' <summary>
    ''' Grid-row variant for symbols that reads ComponentTypeID straight from the row rather than
    ''' querying by node, so the row must carry a ComponentTypeID column; a Nothing row resets
    ''' ComponentTypeSymbol to the all-types text.
    ''' </summary>
    Private Sub SetComponentType(orow As DataRow)
        Dim component As New ComponentData
        If orow IsNot Nothing Then
            Dim ComponentTypeID As Integer = orow("ComponentTypeID")
            ComponentTypeSymbol = component.GetCompTypeFromCompTypeID(ComponentTypeID)
        Else
            ComponentTypeSymbol = resManager.GetString("AllComponentTypes") ' Clear component type
        End If
    End Sub

    ''' <summary>
    ''' Stores a new symbol order in which the array position becomes the display order, so the
    ''' names {"A","B","C"} store A=0, B=1 and C=2. The page for mvrComponentFolderID is then
    ''' reloaded and its images are repainted in the stored order.
    ''' </summary>
    Private Sub UpdateDispalyOrderComponent(DrawingNames As String())
        libMenuData = Nothing
        libMenuData = GetMenuData()
        For i = 0 To DrawingNames.Length - 1
            libMenuData.UpdateDisplayOrder(i, DrawingNames(i))
        Next

        ' The page is read after the loop, so it reflects every order value written above.
        Dim ndt = libMenuData.GetPageData(mvrComponentFolderID)
        PopulateImagesWithDisplayOrder(mvrComponentFolderID, ndt, False, "")

        ' Disposed and cleared here, so libMenuData is Nothing once a reorder finishes.
        libMenuData.Dispose()
        libMenuData = Nothing
    End Sub
    ''' <summary>
    ''' Subsystem variant that only writes the new order positions; it reloads nothing and repaints
    ''' nothing before disposing the data object.
    ''' </summary>
    Private Sub UpdateDispalyOrderSubsystem(DrawingNames As String())
        libSubsystemMenuData = GetSubsystemMenuData()
        For i = 0 To DrawingNames.Length - 1
            libSubsystemMenuData.UpdateDisplayOrder(i, DrawingNames(i))
        Next
        libSubsystemMenuData.Dispose()
        libSubsystemMenuData = Nothing
    End Sub

    ''' <summary>
    ''' Raised by LSviewMenuSymbol after a reorder, with DrawingNames in their new order;
    ''' isSubsystem picks which library's order is written.
    ''' </summary>
    Private Sub AfterListViewOrderChange(DrawingNames As String(), isSubsystem As Boolean) Handles LSviewMenuSymbol.OrderChanged

        If isSubsystem Then
            UpdateDispalyOrderSubsystem(DrawingNames)
        Else
            UpdateDispalyOrderComponent(DrawingNames)
        End If
    End Sub

    Private Sub ToolStripPort_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStripPort.ItemClicked
    End Sub

    ''' <summary>
    ''' A user click marks the next selection change as user-made.
    ''' </summary>
    Private Sub DGVBaseModels_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGVBaseModels.CellClick
        RowSelectedProgramatically = False
    End Sub

    ''' <summary>
    ''' Runs a component-type search on every text change. When the text becomes blank (whitespace
    ''' counts as blank because of Trim) and a type search had replaced the tree, it restores the
    ''' full Subsystems tree and clears the flag. SetTreeView runs first so the navigator works on
    ''' TreeViewSubSystem.
    ''' </summary>
    Private Sub SubSystemTextChangedHandler(sender As Object, e As SearchBarAndNavigator.TextChangedEventArgs)
        SearchAndNavigatorSubsystem.SetTreeView(TreeViewSubSystem)
        SearchSubSysComponentType(e.NewText) ' For Search by Component Type
        If e.NewText.Trim = "" Then
            If IsCompTypeTreeSearch Then
                PopulateSubSystemTreeView("Subsystems")
                IsCompTypeTreeSearch = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Does the same restore as blanking the search text, but runs no search.
    ''' </summary>
    Private Sub SubSystemClearClicked(sender As Object, e As SearchBarAndNavigator.ButtonEventArgs)
        SearchAndNavigatorSubsystem.SetTreeView(TreeViewSubSystem)
        If IsCompTypeTreeSearch Then
            PopulateSubSystemTreeView("Subsystems")
            IsCompTypeTreeSearch = False
        End If
    End Sub

    ''' <summary>
    ''' Shows Panel1 and collapses Panel2 of the subsystem split container, then resets the help
    ''' text and edit buttons for the subsystem view.
    ''' </summary>
    Private Sub SubSystemNavigatorBackButtonClicked(sender As Object, e As SearchBarAndNavigator.ButtonEventArgs)
        ' Subsystem result panel 
        SplitContainerSubSysLibrary.Panel1Collapsed = False
        SplitContainerSubSysLibrary.Panel2Collapsed = True
        LblHelp.Text = resManager.GetString("NavigateThroughSubSystemLibrary")
        ShowHideEditButtonsSubsystem()
    End Sub

    Private Sub Btn_AddPort_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Btn_AddPort.MouseDown

    End Sub

    ''' <summary>
    ''' Swaps the selected folder with its previous sibling, first in storage and then in the tree.
    ''' ChangeNodeOrder always receives the selected node's ID first, and node Tags must hold
    ''' integer IDs. On the top node nothing happens. Example: with siblings [X, Y] and Y selected,
    ''' Y is removed, X stays at index 0 and Y is inserted at 0, giving [Y, X].
    ''' </summary>
    Private Sub MoveUpToolStripMenuItemSubSys_Click(sender As Object, e As EventArgs) Handles MoveUpToolStripMenuItemSubSys.Click, tsbMoveUpFolderSubsystem.Click
        If TreeViewSubSystem.SelectedNode Is Nothing Then Exit Sub
        Dim LibraryName As String = GetDataBasePathByLibraryName(Me.LibraryName)
        Dim ppnode = TreeViewSubSystem.SelectedNode.PrevNode
        If ppnode Is Nothing Then Exit Sub
        Dim secondid As Integer = TreeViewSubSystem.SelectedNode.Tag
        Dim firstId As Integer = ppnode.Tag
        libSubsystemMenuData = GetSubsystemMenuData()
        libSubsystemMenuData.ChangeNodeOrder(secondid, firstId)
        Dim inode = TreeViewSubSystem.SelectedNode
        ' Index is read after this Remove, so it is the previous sibling's current position; the
        ' insert uses the parent's node collection, or the root collection for top-level nodes.
        TreeViewSubSystem.SelectedNode.Remove()
        If ppnode.Parent Is Nothing Then
            TreeViewSubSystem.Nodes.Insert(ppnode.Index, inode)
        Else
            ppnode.Parent.Nodes.Insert(ppnode.Index, inode)
        End If
        ' The moved node is selected again, then the move button states are recomputed for its new
        ' position.
        TreeViewSubSystem.SelectedNode = inode
        SetMoveUpMoveDownButtonStateSubsys(Nothing)
    End Sub

    ''' <summary>
    ''' Mirrors the move-up handler using the next sibling. After the selected node is removed,
    ''' NextNode.Index has dropped by one, so inserting at Index + 1 places the node just after it:
    ''' [X, Y] with X selected becomes [Y] and then [Y, X].
    ''' </summary>
    Private Sub MoveDownToolStripMenuItemSubSys_Click(sender As Object, e As EventArgs) Handles MoveDownToolStripMenuItemSubSys.Click, tsbMoveDownFolderSubsystem.Click
        If TreeViewSubSystem.SelectedNode Is Nothing Then Exit Sub
        Dim LibraryName As String = GetDataBasePathByLibraryName(Me.LibraryName)
        Dim NextNode = TreeViewSubSystem.SelectedNode.NextNode
        If NextNode Is Nothing Then Exit Sub
        Dim firstId As Integer = TreeViewSubSystem.SelectedNode.Tag
        Dim secondid As Integer = NextNode.Tag
        libSubsystemMenuData = GetSubsystemMenuData()
        libSubsystemMenuData.ChangeNodeOrder(firstId, secondid)
        Dim inode = TreeViewSubSystem.SelectedNode
        TreeViewSubSystem.SelectedNode.Remove()
        If NextNode.Parent Is Nothing Then
            TreeViewSubSystem.Nodes.Insert(NextNode.Index + 1, inode)
        Else
            NextNode.Parent.Nodes.Insert(NextNode.Index + 1, inode)
        End If
        TreeViewSubSystem.SelectedNode = inode
        SetMoveUpMoveDownButtonStateSubsys(Nothing)
    End Sub

    ''' <summary>
    ''' Lets the action go ahead only when the MC option is checked and visible, or when OEM is
    ''' checked and CheckLinkedSymOpen(1) returns True; local and online data never pass. When it is
    ''' allowed, any open edit panels are collapsed and the edit-mode button is disabled.
    ''' </summary>
    Private Sub Btn_AddSymbol_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Btn_AddSymbol.MouseDown
        Dim nReturn As Boolean
        If RbtMC.Checked AndAlso RbtMC.Visible Then
            nReturn = True
        ElseIf RbtOEM.Checked Then
            nReturn = CheckLinkedSymOpen(1)
        Else
            nReturn = False
        End If
        If nReturn Then
            If PanelEditControls.Visible Then
                ExpandedEditModeComponent(False, False)
                ExpandedEditPort(False)
                ExpandedEditModeSubsystem(False, False)
            End If
            BtnEditMode.Enabled = False

        Else
        End If
    End Sub

    Private Sub ToolStrip1_MouseHover(sender As Object, e As EventArgs) Handles ToolStrip1.MouseHover
        ToolStrip1.Focus()
    End Sub

    ''' <summary>
    ''' Only changes made while the grid has focus are handled. The current flag is passed to
    ''' DGVBaseModels_MouseClick1 and then set True, so a later change with no click or mouse-down
    ''' in between counts as programmatic.
    ''' </summary>
    Private Sub DGVBaseModels_SelectionChanged(sender As Object, e As EventArgs) Handles DGVBaseModels.SelectionChanged
        If DGVBaseModels.Focused Then
            If (DGVBaseModels.SelectedRows.Count > 0) Then
                DGVBaseModels_MouseClick1(RowSelectedProgramatically)
            End If
            RowSelectedProgramatically = True
        End If
    End Sub

    ''' <summary>
    ''' A right-click selects the row under the cursor (flagged as programmatic) unless it is
    ''' already the first selected row, then attaches the context menu and enables its items
    ''' according to the grid's mode. A RowIndex of -1, meaning a header, selects nothing. A
    ''' left-click only acts when every visible cell is selected.
    ''' </summary>
    Private Sub DGVBaseModels_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGVBaseModels.CellMouseDown
        RowSelectedProgramatically = False
        If e.Button = MouseButtons.Right Then
            If DGVBaseModels.SelectedRows.Count > 0 Then
                If DGVBaseModels.SelectedRows(0).Index <> e.RowIndex And e.RowIndex >= 0 Then
                    RowSelectedProgramatically = True
                    DGVBaseModels.Rows(e.RowIndex).Selected = True
                End If
            Else
                If e.RowIndex >= 0 Then
                    RowSelectedProgramatically = True
                    DGVBaseModels.Rows(e.RowIndex).Selected = True
                End If
            End If

            DGVBaseModels.ContextMenuStrip = ContextMenuListViewMenu
            ' The first column's Tag must be set; "Base" anywhere in it switches the menu to the
            ' Add/Open state.
            If DGVBaseModels.Columns(0).Tag.ToString().Contains("Base") Then
                ContextMenuListViewMenu.Items(0).Enabled = True ' Add Base
                ContextMenuListViewMenu.Items(1).Enabled = False ' Edit Base
                ContextMenuListViewMenu.Items(2).Enabled = True ' Open Base

            Else
                ContextMenuListViewMenu.Items(0).Enabled = False ' Add Base
                ContextMenuListViewMenu.Items(1).Enabled = True ' Edit Base
                If rbLocalComponentData.Checked Then
                    ' ModelCode is taken from the right-clicked row (the current row for a header),
                    ' and Open is enabled only when IsCatalogPresent finds that code.
                    Dim nIndex = If(e.RowIndex >= 0, e.RowIndex, DGVBaseModels.CurrentRow.Index)
                    ' Without a ModelCode column, Open keeps whatever enabled state it had before.
                    If DGVBaseModels.Columns.Contains("ModelCode") Then
                        Dim ansIndex = DGVBaseModels.Columns("ModelCode").Index
                        Dim IsCatalog = IsCatalogPresent(CStr(DGVBaseModels.Rows(nIndex).Cells(ansIndex).Value))
                        If Not IsCatalog Then
                            ContextMenuListViewMenu.Items(2).Enabled = False ' Open Base
                        Else
                            ContextMenuListViewMenu.Items(2).Enabled = True ' Open Base
                        End If
                    End If

                Else
                    ' With online or OEM data, Open is always enabled, and no catalog check is
                    ' made.
                    ContextMenuListViewMenu.Items(2).Enabled = True ' Open Base
                End If
            End If
        Else
            If DGVBaseModels.AreAllCellsSelected(False) Then
                DGVBaseModels_MouseClick1(RowSelectedProgramatically)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Focus goes to the UserControl first and then to the strip as the pointer enters it; the two
    ''' other strips do the same.
    ''' </summary>
    Private Sub tbSymols_MouseEnter(sender As Object, e As EventArgs) Handles tbSymols.MouseEnter
        MyBase.Focus()
        tbSymols.Focus()
    End Sub

    Private Sub ToolStripPort_MouseEnter(sender As Object, e As EventArgs) Handles ToolStripPort.MouseEnter
        MyBase.Focus()
        ToolStripPort.Focus()
    End Sub

    Private Sub ToolStripSubSystem_MouseEnter(sender As Object, e As EventArgs) Handles ToolStripSubSystem.MouseEnter
        MyBase.Focus()
        ToolStripSubSystem.Focus()
    End Sub

    ''' <summary>
    ''' All five close buttons share one exit: they make BtnEditMode visible and click it in code,
    ''' so leaving edit mode runs that button's own handler.
    ''' </summary>
    Private Sub Btn_CloseEditMode_Click(sender As Object, e As EventArgs) Handles Btn_CloseEditMode.Click, Btn_CloseEditorSub.Click, Btn_CloseEditorPort.Click, Btn_CloseEditModeInSearch.Click, Btn_CloseEditorSubSearch.Click
        BtnEditMode.Visible = True
        BtnEditMode.PerformClick()
    End Sub

    ''' <summary>
    ''' Each close image switches to its highlight resource on enter and back on leave, and every
    ''' new resource image goes through ScaleImage before it is shown.
    ''' </summary>
    Private Sub PictureBox2_MouseEnter(sender As Object, e As EventArgs) Handles PictureBox2.MouseEnter
        PictureBox2.Image = My.Resources.SearchCloseHighlight
        PictureBox2.Image = ScaleImage(PictureBox2.Image)
    End Sub

    Private Sub PictureBoxClose_MouseEnter(sender As Object, e As EventArgs) Handles PictureBoxClose.MouseEnter
        PictureBoxClose.Image = My.Resources.SearchCloseHighlight
        PictureBoxClose.Image = ScaleImage(PictureBoxClose.Image)
    End Sub

    Private Sub PictureBoxCloseSubsystem_MouseEnter(sender As Object, e As EventArgs) Handles PictureBoxCloseSubsystem.MouseEnter
        PictureBoxCloseSubsystem.Image = My.Resources.SearchCloseHighlight
        PictureBoxCloseSubsystem.Image = ScaleImage(PictureBoxCloseSubsystem.Image)
    End Sub

    Private Sub PicCloseSubSysResult_MouseEnter(sender As Object, e As EventArgs) Handles PicCloseSubSysResult.MouseEnter
        PicCloseSubSysResult.Image = My.Resources.SearchCloseHighlight
        PicCloseSubSysResult.Image = ScaleImage(PicCloseSubSysResult.Image)
    End Sub

    ''' <summary>
    ''' The close buttons take the hover colour on enter and the resting colour on leave; the same
    ''' pair is repeated for each button below.
    ''' </summary>
    Private Sub Btn_CloseEditMode_MouseEnter(sender As Object, e As EventArgs) Handles Btn_CloseEditMode.MouseEnter
        Btn_CloseEditMode.BackColor = Color.FromArgb(232, 17, 35)
    End Sub

    Private Sub PicCloseSubSysResult_MouseLeave(sender As Object, e As EventArgs) Handles PicCloseSubSysResult.MouseLeave
        PicCloseSubSysResult.Image = My.Resources.SearchClose
        PicCloseSubSysResult.Image = ScaleImage(PicCloseSubSysResult.Image)
    End Sub

    Private Sub Btn_CloseEditorSubSearch_MouseLeave(sender As Object, e As EventArgs) Handles Btn_CloseEditorSubSearch.MouseLeave
        Btn_CloseEditorSubSearch.BackColor = Color.FromArgb(205, 205, 205)
    End Sub

    Private Sub Btn_CloseEditorSubSearch_MouseEnter(sender As Object, e As EventArgs) Handles Btn_CloseEditorSubSearch.MouseEnter
        Btn_CloseEditorSubSearch.BackColor = Color.FromArgb(232, 17, 35)
    End Sub

    Private Sub PictureBox2_MouseLeave(sender As Object, e As EventArgs) Handles PictureBox2.MouseLeave
        PictureBox2.Image = My.Resources.SearchClose
        PictureBox2.Image = ScaleImage(PictureBox2.Image)
    End Sub

    Private Sub PictureBoxClose_MouseLeave(sender As Object, e As EventArgs) Handles PictureBoxClose.MouseLeave
        PictureBoxClose.Image = My.Resources.SearchClose
        PictureBoxClose.Image = ScaleImage(PictureBoxClose.Image)
    End Sub

    Private Sub PictureBoxCloseSubsystem_MouseLeave(sender As Object, e As EventArgs) Handles PictureBoxCloseSubsystem.MouseLeave
        PictureBoxCloseSubsystem.Image = My.Resources.SearchClose
        PictureBoxCloseSubsystem.Image = ScaleImage(PictureBoxCloseSubsystem.Image)
    End Sub

    Private Sub Btn_CloseEditMode_MouseLeave(sender As Object, e As EventArgs) Handles Btn_CloseEditMode.MouseLeave
        Btn_CloseEditMode.BackColor = Color.FromArgb(205, 205, 205)
    End Sub

    Private Sub Btn_CloseEditorSub_MouseLeave(sender As Object, e As EventArgs) Handles Btn_CloseEditorSub.MouseLeave
        Btn_CloseEditorSub.BackColor = Color.FromArgb(205, 205, 205)
    End Sub

    Private Sub Btn_CloseEditorSub_MouseEnter(sender As Object, e As EventArgs) Handles Btn_CloseEditorSub.MouseEnter
        Btn_CloseEditorSub.BackColor = Color.FromArgb(232, 17, 35)
    End Sub

    Private Sub ToolStripButton1_MouseLeave(sender As Object, e As EventArgs) Handles Btn_CloseEditorPort.MouseLeave
        Btn_CloseEditorPort.BackColor = Color.FromArgb(205, 205, 205)
    End Sub

    Private Sub ToolStripButton1_MouseEnter(sender As Object, e As EventArgs) Handles Btn_CloseEditorPort.MouseEnter
        Btn_CloseEditorPort.BackColor = Color.FromArgb(232, 17, 35)
    End Sub

    Private Sub Btn_CloseEditModeInSearch_MouseLeave(sender As Object, e As EventArgs) Handles Btn_CloseEditModeInSearch.MouseLeave
        Btn_CloseEditModeInSearch.BackColor = Color.FromArgb(205, 205, 205)
    End Sub

    Private Sub Btn_CloseEditModeInSearch_MouseEnter(sender As Object, e As EventArgs) Handles Btn_CloseEditModeInSearch.MouseEnter
        Btn_CloseEditModeInSearch.BackColor = Color.FromArgb(232, 17, 35)
    End Sub

    ''' <summary>
    ''' The collapse labels use LightBlue on hover and AliceBlue otherwise.
    ''' </summary>
    Private Sub LblAvlSymbolColapse_MouseLeave(sender As Object, e As EventArgs) Handles LblAvlSymbolColapse.MouseLeave
        LblAvlSymbolColapse.BackColor = Color.AliceBlue
    End Sub

    Private Sub LblAvlSymbolColapse_MouseEnter(sender As Object, e As EventArgs) Handles LblAvlSymbolColapse.MouseEnter
        LblAvlSymbolColapse.BackColor = Color.LightBlue
    End Sub

    Private Sub LblSearchModel_MouseLeave(sender As Object, e As EventArgs) Handles LblAvLinkedSymbolColapse.MouseLeave
        LblAvLinkedSymbolColapse.BackColor = Color.AliceBlue
    End Sub

    Private Sub LblSearchModel_MouseEnter(sender As Object, e As EventArgs) Handles LblAvLinkedSymbolColapse.MouseEnter
        LblAvLinkedSymbolColapse.BackColor = Color.LightBlue
    End Sub

    Private Sub LblSubSysSearchResultColapse_MouseLeave(sender As Object, e As EventArgs) Handles LblSubSysSearchResultColapse.MouseLeave
        LblSubSysSearchResultColapse.BackColor = Color.AliceBlue
    End Sub

    Private Sub LblSubSysSearchResultColapse_MouseEnter(sender As Object, e As EventArgs) Handles LblSubSysSearchResultColapse.MouseEnter
        LblSubSysSearchResultColapse.BackColor = Color.LightBlue
    End Sub

    Private Sub DGVBaseModels_Scroll(sender As Object, e As ScrollEventArgs) Handles DGVBaseModels.Scroll
    End Sub

    ''' <summary>
    ''' Exactly one of the two controls gets a FixedSingle border, depending on whether the search
    ''' edit panel is visible.
    ''' </summary>
    Private Sub PanelEditControlsInSearch_VisibleChanged(sender As Object, e As EventArgs) Handles PanelEditControlsInSearch.VisibleChanged
        If PanelEditControlsInSearch.Visible Then
            SplitContainerInsertComponent.BorderStyle = BorderStyle.None
            PanelSearchClose.BorderStyle = BorderStyle.FixedSingle
        Else
            SplitContainerInsertComponent.BorderStyle = BorderStyle.FixedSingle
            PanelSearchClose.BorderStyle = BorderStyle.None
        End If
    End Sub

    ''' <summary>
    ''' Sets up the data source radio buttons. When the OEM service is unavailable, the OEM option
    ''' is hidden, local data is checked and the OEM panel's height is taken out of the model-code
    ''' search panel. My.Settings.IsSearchUsing then picks the source: "local", "fpt" for online
    ''' data, or anything else for OEM when the service is up.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(Sub() BackgroundWorker1_DoWork(sender, e)))
            Return
        End If
        FPTComponentsFetched = False
        ' update radiobutton oem text
        RbtOEM.Text = resManager.GetString("OEMCertified")
        If OEMLibList.ServiceNotAvailable Then
            'show hide oem radiobutton
            RbtOEM.Enabled = False
            RbtOEM.Visible = False
            rbLocalComponentData.Checked = True
            ' Hide OEM Panel and adjust the Model Code Search panel
            Dim oemPanelHeight As Integer = PanelOEM.Height
            PanelOEM.Height = 0
            PanelOEM.Visible = False
            PanelModelCodeSearch.Height = PanelModelCodeSearch.Height - oemPanelHeight

        ElseIf (Not OEMLibList.ServiceNotAvailable) Then
            RbtOEM.Enabled = True
            RbtOEM.Visible = True
        End If
        ' The comparison ignores case because of ToLowerInvariant. An unrecognized value with the
        ' service down keeps local data, which the unavailable branch already checked.
        If My.Settings.IsSearchUsing.ToLowerInvariant() = "local" Then
            rbLocalComponentData.Checked = True
        ElseIf My.Settings.IsSearchUsing.ToLowerInvariant() = "fpt" Then
            rbVESTOnlineData.Checked = True
        Else
            If Not OEMLibList.ServiceNotAvailable Then RbtOEM.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' Fetches OEM page data with component types for the library chosen in ComLibrary, whose
    ''' selected index drives both OEMLibList lookups. When the service is down this is skipped, and
    ''' OEMPageWComp keeps its previous value.
    ''' </summary>
    Private Sub BgBringCompTypeTable_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BgBringCompTypeTable.DoWork
        If OEMLibList.ServiceNotAvailable = False Then
            Dim libIndex As Integer = CInt(Me.Invoke(New Func(Of Integer)(Function() ComLibrary.SelectedIndex)))
            OEMPageWComp = hydrawOEMServices.GetPagedataWithComptypeOEM(OEMLibList.GetOEMDatabaseName(libIndex), OEMLibList.GetOEMSymbolData(libIndex))
        End If
    End Sub

    Private Sub BtnDeleteSymbolFromSearch_Click(sender As Object, e As MouseEventArgs) Handles BtnDeleteSymbolFromSearch.Click, BtnDeleteSymbolFromSearch.MouseDown
    End Sub

    ''' <summary>
    ''' Uses the same gate as the add button: MC checked and visible, or OEM with
    ''' CheckLinkedSymOpen(1). When it passes, edit panels are collapsed and edit mode is disabled.
    ''' </summary>
    Private Sub tsbDeleteSymbol_Click(sender As Object, e As MouseEventArgs) Handles Btn_DeleteSymbol_Component.Click, Btn_DeleteSymbol_Component.MouseDown
        Dim nReturn As Boolean
        If RbtMC.Checked AndAlso RbtMC.Visible Then
            nReturn = True
        ElseIf RbtOEM.Checked Then
            nReturn = CheckLinkedSymOpen(1)
        Else
            nReturn = False
        End If
        If nReturn Then
            If PanelEditControls.Visible Then
                ExpandedEditModeComponent(False, False)
                ExpandedEditPort(False)
                ExpandedEditModeSubsystem(False, False)
            End If
            BtnEditMode.Enabled = False

            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Turns the list view's delete menu item on before clicking it, since
    ''' ToolStripItem.PerformClick has no effect while the item is disabled. It then refreshes the
    ''' search-result state according to whether any item is still selected.
    ''' </summary>
    Private Sub BtnDeleteSubsysFromSearch_Click(sender As Object, e As EventArgs) Handles BtnDeleteSubsysFromSearch.Click

        If HyDrawSubSysListViewSearch.DeleteSubSysToolStripMenuItem.Enabled = False Then
            HyDrawSubSysListViewSearch.DeleteSubSysToolStripMenuItem.Enabled = True
        End If

        HyDrawSubSysListViewSearch.DeleteSubSysToolStripMenuItem.PerformClick()
        If HyDrawSubSysListViewSearch.ListViewExplorer.SelectedItems.Count > 0 Then
            LSviewSearchedSymbol_ControlListViewClick(Nothing, True, False)
        Else
            LSviewSearchedSymbol_ControlListViewClick(Nothing, False, False)
        End If

    End Sub

    ''' <summary>
    ''' Marks the list view as showing search results before triggering its edit menu item.
    ''' </summary>
    Private Sub BtnEditSubsysFromSearch_Click(sender As Object, e As EventArgs) Handles BtnEditSubsysFromSearch.Click
        HyDrawSubSysListViewSearch.IsSeachedSymbol = True
        HyDrawSubSysListViewSearch.EditSubSysToolStripMenuItem.PerformClick()
    End Sub

    ''' <summary>
    ''' Removes a deleted symbol from the shared clipboard caches: its image by list index (only
    ''' when cutSymbol is 1 and images exist), its drawing name from dwgsList, and its GIF file name
    ''' from copiedSymbolsGif and SymbolDictionry. Each cache is checked for Nothing first, so a
    ''' call made before anything was copied changes nothing. Lvitem is only read inside the image
    ''' branch.
    ''' </summary>
    Public Shared Sub ClearItemsAfterDelete(Lvitem As ListViewItem, strDrawingName As String, strGifFilename As String)
        If cutSymbol = 1 AndAlso
           itemIndxNImage IsNot Nothing AndAlso
           itemIndxNImage.Count > 0 Then
            ' Keys are list-view indexes, so an item at index 3 clears key 3 and nothing else.
            Dim containsKey As Boolean = itemIndxNImage.ContainsKey(Lvitem.Index)
            If containsKey Then
                itemIndxNImage.Remove(Lvitem.Index)
            End If
        End If

        ' A Collection lookup with a string goes by key, so this matches the drawing name the
        ' entry was added under.
        If dwgsList IsNot Nothing AndAlso dwgsList.Contains(strDrawingName) Then
            dwgsList.Remove(strDrawingName)
        End If
        If copiedSymbolsGif IsNot Nothing AndAlso copiedSymbolsGif.Keys.Contains(strGifFilename) Then
            copiedSymbolsGif.Remove(strGifFilename)
        End If
        If SymbolDictionry IsNot Nothing AndAlso
           SymbolDictionry.Keys.Contains(strGifFilename) Then
            SymbolDictionry.Remove(strGifFilename)
        End If
    End Sub


    ''' <summary>
    ''' Subsystem twin of ClearItemsAfterDelete that works on the subsys caches and is gated by
    ''' cutSymbolsubsys instead of cutSymbol.
    ''' </summary>
    Public Shared Sub ClearItemsAfterDeleteSubsys(Lvitem As ListViewItem, strDrawingName As String, strGifFilename As String)
        If cutSymbolsubsys = 1 AndAlso
        itemIndxNImagesubsys IsNot Nothing AndAlso
        itemIndxNImagesubsys.Count > 0 Then
            Dim containsKey As Boolean = itemIndxNImagesubsys.ContainsKey(Lvitem.Index)
            If containsKey Then
                itemIndxNImagesubsys.Remove(Lvitem.Index)
            End If
        End If

        If dwgsListsubsys IsNot Nothing AndAlso
       dwgsListsubsys.Contains(strDrawingName) Then
            dwgsListsubsys.Remove(strDrawingName)
        End If
        If copiedSymbolsGifsubsys IsNot Nothing AndAlso
       copiedSymbolsGifsubsys.Keys.Contains(strGifFilename) Then
            copiedSymbolsGifsubsys.Remove(strGifFilename)
        End If
        If SymbolDictionrysubsys IsNot Nothing AndAlso
       SymbolDictionrysubsys.Keys.Contains(strGifFilename) Then
            SymbolDictionrysubsys.Remove(strGifFilename)
        End If
    End Sub

End Class
