Imports System.IO
Imports System.Drawing.Imaging
Imports System.Resources
Imports HyDrawCAD_Exception.Localization
Imports VestLocalization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Acml = Autodesk.AutoCAD.Windows
Imports System.Data.OleDb
Imports HyDraw


Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Handles the panel's folder and data-sheet actions: opening the selected model's data sheet,
    ''' creating, renaming and deleting folders in the component tree, keeping the move up/down
    ''' buttons and context menus in step with the selected node, and passing symbol build and edit
    ''' requests to the symbol menus. The data-sheet lookup takes the selected grid row and picks a
    ''' source from the local, OEM or online radio buttons. It then resolves a path, which
    ''' TryGetWebUri sorts into a web address or a file path before ProcessStart opens it. The three
    ''' folder handlers share one guard: in RbtMC mode, or under OEM when CheckLinkedSymOpen returns
    ''' True, they close the edit panels and disable edit mode instead of acting. Otherwise, folder
    ''' changes go through dialog forms or SymbolLibraryData, the tree nodes are updated to match,
    ''' and SetMoveUpMoveDownButtonState refreshes the move buttons.
    ''' </summary>
    Private Sub ViewDataSheetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnViewDatatSheet.Click, ViewDataSheetToolStripMenuItem.Click
        ' Without a selected row there is nothing to open, and the SelectedRows(0) reads below
        ' depend on this early exit.
        If (DGVBaseModels.SelectedRows.Count = 0) Then Exit Sub
        LblHelp.Text = resManager.GetString("OpeningDataSheet")
        ' The local data interface object is used only when local data is chosen, and it is
        ' disposed only in the model-code branch.
        Dim hyDrawcomponentData As New TalvaBex.ComponentData()
        Dim dtComponent As DataTable = Nothing
        Dim Models() As String = Nothing
        Dim ModelFamily() As String = Nothing
        Dim selectedRowCollection As DataGridViewSelectedRowCollection = Me.DGVBaseModels.SelectedRows
        ' Cell 0 holds either a model family or a model code, depending on what the grid's first
        ' column is. Cell 1 is the component type, wrapped in a one-element array because the
        ' lookup services take an array.
        Dim selectedModelFamily As String = DGVBaseModels.SelectedRows(0).Cells(0).Value
        Dim arrComponentType() As String = {DGVBaseModels.SelectedRows(0).Cells(1).Value}
        Dim ApplicationName As String = String.Empty
        Dim totalCount As Integer = 0
        Dim IsModelCode As Boolean = False
        Dim ModelCode As String = String.Empty
        ' Always true here because of the early exit, so IsModelCode is False only when column 0
        ' matches neither header. Both sides are upper-cased for a case-insensitive match, so a
        ' column named "Part Number" becomes "PART NUMBER" and counts as a model code.
        If selectedRowCollection.Count > 0 Then
            If DGVBaseModels.Columns(0).HeaderText.ToUpper = resManager.GetString("ModelCode").ToUpper Or DGVBaseModels.Columns(0).Name.ToUpper = "MODELCODE" Or DGVBaseModels.Columns(0).Name.ToUpper = "MODEL CODE" Then
                IsModelCode = True
            ElseIf DGVBaseModels.Columns(0).HeaderText.ToUpper = resManager.GetString("PartNumber").ToUpper Or DGVBaseModels.Columns(0).Name.ToUpper = "PARTNUMBER" Or DGVBaseModels.Columns(0).Name.ToUpper = "PART NUMBER" Then
                IsModelCode = True
            Else
                IsModelCode = False
            End If
        End If

        Dim hyDrawCompData As New TalvaBex.HyDrawComponentDataService()
        ' For a model family, the family's linked models are fetched first and the data sheet is
        ' taken from them. The source is local data, then OEM, and otherwise online. The online
        ' call passes 0 as the type list and always uses ImperialInch instead of the drawing unit.
        If Not IsModelCode Then
            If rbLocalComponentData.Checked Then
                dtComponent = hyDrawcomponentData.GetModelsLinkedByModelFamily(CompTypeIDList, arrComponentType, selectedModelFamily, ModelFamily, _
                        Applicationid, DrawingSettings.DrawingUnit, Models)
            ElseIf RbtOEM.Checked Then
                ' The OEM service takes integer type ids, read by name from the row's
                ' "componenttypeid" cell, besides the string type array.
                Dim ComponentType(0) As Integer
                ComponentType(0) = DGVBaseModels.SelectedRows(0).Cells("componenttypeid").Value
                dtComponent = hydrawOEMServices.GetModelsLinkedByModelFamilyServicesOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), HyDrawLicenceSerialNo, ComponentType, arrComponentType, selectedModelFamily, ModelFamily, _
                        Applicationid, DrawingSettings.DrawingUnit, Models, totalCount, IsUserOnlineData, DiskID)
            Else
                ' A new service instance replaces the one created above before the online lookup.
                hyDrawCompData = New TalvaBex.HyDrawComponentDataService()
                dtComponent = hyDrawCompData.GetModelsLinkedByModelFamilyServices(HyDrawLicenceSerialNo, 0, arrComponentType, selectedModelFamily, ModelFamily, _
                        Applicationid, HyDrawSystem.Utilities.EnumUnitType.Imperial, Models, totalCount, IsUserOnlineData, DiskID)
            End If

            If Not dtComponent Is Nothing Then
                ' Rows are walked in order and rows with an empty model code are skipped. The walk
                ' ends at the first row whose data sheet is opened or reported missing. An
                ' exception from opening is shown and the walk moves on to the next row.
                For i As Integer = 0 To dtComponent.Rows.Count - 1
                    Dim componentRow As DataRow = dtComponent.Rows(i)
                    ModelCode = componentRow("ModelCode")
                    Cursor.Current = Cursors.WaitCursor
                    If Not ModelCode = String.Empty Then
                        Dim DataSheetPath As String = String.Empty
                        ' Any source other than local data, OEM included, resolves the path
                        ' through the hyDrawCompData service instance.
                        If rbLocalComponentData.Checked Then
                            DataSheetPath = hyDrawcomponentData.GetDataSheet(ModelCode)
                        Else
                            DataSheetPath = hyDrawCompData.GetDataSheet(HyDrawLicenceSerialNo, ModelCode, IsUserOnlineData)
                        End If
                        If Not DataSheetPath = String.Empty Then
                            Try
                                Dim dataSheetUri As Uri = Nothing
                                ' A web address is checked first, so only a non-web path is tested
                                ' as a file. A path that is neither gets the missing-file message.
                                If TryGetWebUri(DataSheetPath, dataSheetUri) Then
                                    ProcessStart(dataSheetUri.AbsoluteUri)
                                    Exit For
                                ElseIf IO.File.Exists(DataSheetPath) Then
                                    ProcessStart(DataSheetPath)
                                Else
                                    MsgBox(DataSheetPath & " " & resManager.GetString("FileDoesnotExist"))
                                End If
                                ' Reached after opening a file or reporting it missing, so either
                                ' outcome ends the search just as opening a web address does.
                                Exit For
                            Catch ex As Exception
                                MsgBox(ex.Message, MsgBoxStyle.ApplicationModal + MsgBoxStyle.ApplicationModal, MsgCaption)
                            End Try
                        Else
                            ' An empty path gives a message only on the last row. For example,
                            ' three linked models with no data sheet show one message, after the
                            ' third row.
                            If i = dtComponent.Rows.Count - 1 Then
                                MsgBox(resManager.GetString("ThereIsNoDataSheetAttachedToTheModel"), MsgBoxStyle.ApplicationModal + MsgBoxStyle.ApplicationModal, MsgCaption)
                            End If
                        End If
                    End If

                Next
            End If
            hyDrawCompData = Nothing
        Else
            ' The selected row is itself the model. Its code is read from the column named
            ' ModelCode, not from column 0.
            ModelCode = DGVBaseModels.SelectedRows(0).Cells("ModelCode").Value
            Cursor.Current = Cursors.WaitCursor
            If Not ModelCode = String.Empty Then
                Dim DataSheetPath As String = String.Empty
                If rbLocalComponentData.Checked Then
                    DataSheetPath = hyDrawcomponentData.GetDataSheet(ModelCode)
                    ' This is the only place the local data object is disposed after its lookup.
                    If Not hyDrawcomponentData Is Nothing Then
                        hyDrawcomponentData.Dispose()
                        hyDrawcomponentData = Nothing
                    End If
                ElseIf RbtOEM.Checked Then
                    ' In this branch OEM mode uses the OEM service against the database chosen in
                    ' the manufacturer combo.
                    DataSheetPath = hydrawOEMServices.GetDataSheetOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), HyDrawLicenceSerialNo, ModelCode, IsUserOnlineData)
                Else
                    hyDrawCompData = New TalvaBex.HyDrawComponentDataService()
                    DataSheetPath = hyDrawCompData.GetDataSheet(HyDrawLicenceSerialNo, ModelCode, IsUserOnlineData)
                    hyDrawCompData = Nothing
                End If

                ' Same web-or-file classification as the family branch. There is no loop, so at
                ' most one message is shown.
                If Not DataSheetPath = String.Empty Then
                    Try
                        Dim dataSheetUri As Uri = Nothing
                        If TryGetWebUri(DataSheetPath, dataSheetUri) Then
                            ProcessStart(dataSheetUri.AbsoluteUri)
                        ElseIf IO.File.Exists(DataSheetPath) Then
                            ProcessStart(DataSheetPath)
                        Else
                            MsgBox(DataSheetPath & " " & resManager.GetString("FileDoesnotExist"))
                        End If
                    Catch ex As Exception
                        MsgBox(ex.Message, , MsgCaption)
                    End Try
                Else
                    MsgBox(resManager.GetString("ThereIsNoDataSheetAttachedToTheModel"), MsgBoxStyle.ApplicationModal + MsgBoxStyle.ApplicationModal, MsgCaption)
                End If
            End If
        End If
        ' The cursor and the status text are restored whether or not a data sheet was opened.
        System.Windows.Forms.Cursor.Current = Cursors.Default
        LblHelp.Text = InsertStatusMsg
    End Sub

    ''' <summary>
    ''' Boolean-only wrapper over TryGetWebUri that discards the parsed Uri.
    ''' </summary>
    Private Function isValidWebpath(ByVal path As String) As Boolean
        Dim webUri As Uri = Nothing
        Return TryGetWebUri(path, webUri)
    End Function

    Private Function TryGetWebUri(ByVal path As String, ByRef webUri As Uri) As Boolean
        webUri = Nothing
        If path Is Nothing Then Return False
        Dim candidate As String = path.Trim()
        If candidate.StartsWith("www.", StringComparison.OrdinalIgnoreCase) Then
            candidate = "http://" & candidate
        End If
        Dim parsed As Uri = Nothing
        If Uri.TryCreate(candidate, UriKind.Absolute, parsed) AndAlso
            (parsed.Scheme = Uri.UriSchemeHttp OrElse parsed.Scheme = Uri.UriSchemeHttps) Then
            webUri = parsed
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Switching to online data clears the OEM mode and the OEM advanced search, and shows the
    ''' checked manufacturer list in place of the OEM combo. It also forces model-code search and
    ''' stores the search choice in settings.
    ''' </summary>
    Private Sub rbVESTOnlineData_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbVESTOnlineData.CheckedChanged
        If rbVESTOnlineData.Checked Then
            IsOEMAdvSearch = False
            ' Unchecking RbtOEM raises that button's own CheckedChanged event, so its handler runs
            ' during this one.
            RbtOEM.Checked = False
            If Not OEMManufacturerCombobox Is Nothing Then
                OEMManufacturerCombobox.Visible = False
                CheckedComboBoxManufacturer.Visible = True
            End If
            ' DoEvents lets pending UI messages, including other event handlers, run between these
            ' steps.
            System.Windows.Forms.Application.DoEvents()
            ' Edit mode is switched on only when it is currently disabled and IsOpenINBE returns
            ' False.
            If Not BtnEditMode.Enabled And Not (IsOpenINBE()) Then
                BtnEditMode.Enabled = True
            End If
            System.Windows.Forms.Application.DoEvents()
            PopulateManufacturerCombo()

            IsModelCodeSearch = True
            LblModelCode.Text = resManager.GetString("ModelCode")
            ' The application combo is fixed to its first entry and locked. Setting index 0
            ' requires the combo to hold at least one item.
            cmbApplication.SelectedIndex = 0
            cmbApplication.Enabled = False
            SetSearchOptions()
            ' Saved at once so the search choice carries into the next session.
            My.Settings.IsSearchUsing = "FPT"
            My.Settings.Save()


        End If

    End Sub

    ''' <summary>
    ''' UseShellExecute must be True on .NET 8, where it defaults to False, for a URL or document to
    ''' open in its associated program. Exceptions from Process.Start reach the caller, and the
    ''' data-sheet code catches them.
    ''' </summary>
    Public Sub ProcessStart(ByVal strUrl As String)
        Dim psi As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo
        psi.FileName = strUrl
        psi.UseShellExecute = True
        System.Diagnostics.Process.Start(psi)
    End Sub

    ''' <summary>
    ''' When the licence has user data, the list of users on the licence is shown in a dialog.
    ''' Otherwise an access message is shown through HyDrawException.
    ''' </summary>
    Private Sub ToolStripMenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim hyDrawCompData As New TalvaBex.HyDrawComponentDataService()
        Dim UserCurrentLicenseUsed As Boolean = False
        If hyDrawCompData.ISUserDataAvailable(HyDrawLicenceSerialNo) Then

            Dim UserList As String() = hyDrawCompData.UserLicenseUsed(HyDrawLicenceSerialNo, UserCurrentLicenseUsed)
            Dim UserString As String = String.Empty
            ' Builds one numbered line per user. For example, {"A","B"} becomes "1.A", newline,
            ' "2.B", newline.
            For i As Integer = 0 To UserList.Length - 1
                UserString = UserString & (i + 1).ToString & "." & UserList(i)
                UserString = UserString & vbNewLine
            Next
            Dim frmUserOnline As HyDrawCAD_Exception.UserOnlineMsgBox

            ' The resource manager is set on the form type before the form is constructed.
            HyDrawCAD_Exception.UserOnlineMsgBox.SetResourceManager(resManager)
            frmUserOnline = New HyDrawCAD_Exception.UserOnlineMsgBox(UserString)
            frmUserOnline.ShowDialog()
            frmUserOnline = Nothing
        Else
            Dim msg As String = resManager.GetString("YouDonotHaveAccessToThisFacilityPleaseContactSupport@CymeroComIfYouHaveBeenProvidedToThisFacililtyAndItIsNotWorking")
            Dim objError As New HyDrawCAD_Exception.HyDrawException()
            objError.ShowHyDrawMessage(msg)
            objError = Nothing
        End If
        hyDrawCompData = Nothing
    End Sub
    ''' <summary>
    ''' Any failure to save settings is swallowed, so callers never see it.
    ''' </summary>
    Private Sub SaveSettings()
        Try
            My.Settings.Save()
        Catch ex As System.Exception
        End Try
    End Sub
    Private Sub CreateNewFolder(ByVal sender As Object, ByVal e As EventArgs) Handles Btn_AddNewFolder_Component.Click, tsbAddNewFolder.Click, AddNewFolderToolStripMenuItem.Click
        Dim IsToExit As Boolean
        ' Guard shared with rename and delete: in RbtMC mode, or under OEM when
        ' CheckLinkedSymOpen(1) returns True, the edit panels are collapsed and edit mode is
        ' disabled instead of creating a folder.
        If RbtMC.Checked = True AndAlso RbtMC.Visible = True Then
            IsToExit = True
        ElseIf RbtOEM.Checked Then
            Dim LinkedCount As Integer = 1
            IsToExit = CheckLinkedSymOpen(LinkedCount)
        Else
            IsToExit = False
        End If
        If IsToExit Then
            If PanelEditControls.Visible Then
                ExpandedEditModeComponent(False, False)
                ExpandedEditPort(False)
                ExpandedEditModeSubsystem(False, False)
            End If
            BtnEditMode.Enabled = False
        Else
            Dim FrmNewUserMenu As FNewUserMenuItem
            FNewUserMenuItem.SetResourceManager(resManager)
            FrmNewUserMenu = New FNewUserMenuItem
            ' With no selected node, ParentNodeID keeps the form's own default, and the new folder
            ' becomes a root node when that value is not above 0.
            If Not TreeViewComponent.SelectedNode Is Nothing Then
                FrmNewUserMenu.ParentNodeID = TreeViewComponent.SelectedNode.Tag
                FrmNewUserMenu.ParentNodeName = TreeViewComponent.SelectedNode.Text
                ' ChildrenPresent is set False only for a leaf. Otherwise the form's default
                ' stands.
                If TreeViewComponent.SelectedNode.Nodes.Count = 0 Then
                    FrmNewUserMenu.ChildrenPresent = False
                End If
            End If
            FrmNewUserMenu.LibraryName = ComLibrary.Text.Trim
            If FrmNewUserMenu.ShowDialog() = DialogResult.OK Then
                Dim NewNode As TreeNode
                If FrmNewUserMenu.ParentNodeID > 0 Then
                    ' When the parent was a leaf that holds symbols, a child named after the
                    ' parent is added first and tagged with ParentDuplicateNodeID, unless the new
                    ' folder has the parent's own name. For example, a leaf "Valves" with 3
                    ' symbols plus a new folder "Pumps" ends with the children "Valves" and
                    ' "Pumps".
                    If Not FrmNewUserMenu.ChildrenPresent And FrmNewUserMenu.SymbolCount > 0 Then
                        If Not FrmNewUserMenu.TextBoxNodeName.Text = FrmNewUserMenu.ParentNodeName Then
                            NewNode = TreeViewComponent.SelectedNode.Nodes.Add(FrmNewUserMenu.ParentNodeName)
                            NewNode.Tag = FrmNewUserMenu.ParentDuplicateNodeID
                        End If
                    End If
                    NewNode = TreeViewComponent.SelectedNode.Nodes.Add(FrmNewUserMenu.TextBoxNodeName.Text)
                    TreeViewComponent.SelectedNode.Expand()
                    TreeViewComponent.SelectedNode = NewNode
                Else
                    NewNode = TreeViewComponent.Nodes.Add(FrmNewUserMenu.TextBoxNodeName.Text)
                    TreeViewComponent.SelectedNode = NewNode
                End If
                ' The Tag holds the folder id that rename, delete and DeleteFolderAndSymbol later
                ' read from the node.
                NewNode.Tag = FrmNewUserMenu.NodeID
                tsbRenameFolder.Enabled = True
                tsbDeleteFolderBut.Enabled = True
                Btn_RenameFolder_Component.Enabled = True
                Btn_DeleteFolder_Component.Enabled = True
                ' The move buttons are recomputed for the new node, which is now the selected one.
                SetMoveUpMoveDownButtonState()
            End If
        End If

    End Sub
    Private Sub RenameFolder(ByVal sender As Object, ByVal e As EventArgs) Handles Btn_RenameFolder_Component.Click, RenameToolStripMenuItem.Click, tsbRenameFolder.Click
        Dim IsToExit As Boolean
        ' Same guard as folder creation: blocked modes close the edit panels instead of renaming.
        If RbtMC.Checked = True AndAlso RbtMC.Visible = True Then
            IsToExit = True
        ElseIf RbtOEM.Checked Then
            Dim LinkedCount As Integer = 1
            IsToExit = CheckLinkedSymOpen(LinkedCount)
        Else
            IsToExit = False
        End If
        If IsToExit Then
            If PanelEditControls.Visible Then
                ExpandedEditModeComponent(False, False)
                ExpandedEditPort(False)
                ExpandedEditModeSubsystem(False, False)
            End If
            BtnEditMode.Enabled = False
        Else
            If Not TreeViewComponent.SelectedNode Is Nothing Then
                FEditUserMenuItem.SetResourceManager(resManager)
                ' The dialog gets the current name, the folder id from the node Tag and, when
                ' there is a parent, the parent's id.
                Dim editFrmUserMenu As New FEditUserMenuItem(TreeViewComponent.SelectedNode.Text)
                If Not TreeViewComponent.SelectedNode Is Nothing Then
                    editFrmUserMenu.NodeID = TreeViewComponent.SelectedNode.Tag
                End If
                If Not TreeViewComponent.SelectedNode.Parent Is Nothing Then
                    editFrmUserMenu.ParentNodeID = TreeViewComponent.SelectedNode.Parent.Tag
                End If
                editFrmUserMenu.LibraryName = ComLibrary.Text.Trim
                editFrmUserMenu.ShowDialog()
                ' The tree text changes only when the dialog reports OK. Cancelling leaves the
                ' node as it was.
                If editFrmUserMenu.IsButtonOKClicked Then
                    TreeViewComponent.SelectedNode.Text = editFrmUserMenu.TextBoxName.Text
                End If
            End If
        End If

    End Sub
    Private Sub tsbDeleteFolder(ByVal sender As Object, ByVal e As EventArgs) Handles Btn_DeleteFolder_Component.Click, tsbDeleteFolderBut.Click, DeleteToolStripMenuItem.Click
        Dim IsToExit As Boolean
        ' Same guard as folder creation: blocked modes close the edit panels instead of deleting.
        If RbtMC.Checked = True AndAlso RbtMC.Visible = True Then
            IsToExit = True
        ElseIf RbtOEM.Checked Then
            Dim LinkedCount As Integer = 1
            IsToExit = CheckLinkedSymOpen(LinkedCount)
        Else
            IsToExit = False
        End If
        If IsToExit Then
            If PanelEditControls.Visible Then
                ExpandedEditModeComponent(False, False)
                ExpandedEditPort(False)
                ExpandedEditModeSubsystem(False, False)
            End If
            BtnEditMode.Enabled = False
        Else
            If Not TreeViewComponent.SelectedNode Is Nothing Then
                If MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheFolder") & " " & TreeViewComponent.SelectedNode.Text & " " & resManager.GetString("AndItsContents"), MsgBoxStyle.YesNo, resManager.GetString("LibraryExplorer")) = MsgBoxResult.Yes Then
                    ' Stored data is deleted first, depth-first through the subtree, and only then
                    ' is the node removed from the tree.
                    DeleteFolderAndContents(TreeViewComponent.SelectedNode)
                    TreeViewComponent.Nodes.Remove(TreeViewComponent.SelectedNode)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Recurses into the children before the node itself, so subfolders are deleted before their
    ''' parent. A folder with two subfolders makes three DeleteFolderAndSymbol calls, children
    ''' first. Each call opens its own SymbolLibraryData on the current library's database, with
    ''' paths formed by prefixing oUtility.SymbolLibraryPath to the library-relative paths.
    ''' </summary>
    Private Sub DeleteFolderAndContents(ByVal Node As TreeNode)
        If Node.Nodes.Count > 0 Then
            For i As Integer = 0 To Node.Nodes.Count - 1
                DeleteFolderAndContents(Node.Nodes(i))
            Next
        End If
        Dim databasePath As String = GetDataBasePathByLibraryName(ComLibrary.Text.Trim)
        databasePath = oUtility.SymbolLibraryPath + databasePath

        Dim SymbolLibraryPath As String = GetSymbolLibraryPathByLibraryName(ComLibrary.Text.Trim)
        SymbolLibraryPath = oUtility.SymbolLibraryPath + SymbolLibraryPath

        Dim objSymbolLibrary As New TalvaBex.SymbolLibraryData(databasePath)
        ' Node.Tag supplies the folder id, and the symbol path and library name tell the data
        ' layer where the symbol files are.
        objSymbolLibrary.DeleteFolderAndSymbol(Node.Tag, SymbolLibraryPath, ComLibrary.Text.Trim)
        If Not objSymbolLibrary Is Nothing Then
            objSymbolLibrary.Dispose()
            objSymbolLibrary = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Selects the node under the cursor before acting. A right click sets the context-menu items
    ''' and a left click sets the toolbar buttons. Rename, add and delete are enabled only in
    ''' RbtLocalDB mode, and ChildLibrary keeps add and delete disabled.
    ''' </summary>
    Private Sub TreeView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewComponent.MouseUp

        Dim objNode As TreeNode
        objNode = TreeViewComponent.GetNodeAt(e.X, e.Y)
        ' Clicking empty space assigns Nothing, which clears the selection for the handlers that
        ' run later.
        TreeViewComponent.SelectedNode = objNode
        If e.Button = MouseButtons.Right Then
            If objNode Is Nothing Then
                RenameToolStripMenuItem.Enabled = False
                DeleteToolStripMenuItem.Enabled = False
                ExpandToolStripMenuItem.Enabled = False
                CollapseToolStripMenuItem.Enabled = False
                UpdateToolStripMenuItem.Enabled = False

                Btn_RenameFolder_Component.Enabled = False
                Btn_DeleteFolder_Component.Enabled = False

                ' On empty space, only adding a root folder can be enabled, and only for a local
                ' library that is not a ChildLibrary.
                If ChildLibrary Then
                    AddNewFolderToolStripMenuItem.Enabled = False
                Else
                    If RbtLocalDB.Checked Then
                        AddNewFolderToolStripMenuItem.Enabled = True
                    End If
                End If
            Else
                If RbtLocalDB.Checked Then
                    RenameToolStripMenuItem.Enabled = True

                    Btn_RenameFolder_Component.Enabled = True
                End If
                If ChildLibrary Then
                    AddNewFolderToolStripMenuItem.Enabled = False
                    DeleteToolStripMenuItem.Enabled = False

                    Btn_AddNewFolder_Component.Enabled = False
                    Btn_DeleteFolder_Component.Enabled = False
                Else
                    If RbtLocalDB.Checked Then
                        AddNewFolderToolStripMenuItem.Enabled = True
                        DeleteToolStripMenuItem.Enabled = True

                        Btn_AddNewFolder_Component.Enabled = True
                        Btn_DeleteFolder_Component.Enabled = True
                    End If
                End If

                ' Expand is offered only for a collapsed node with children, and Collapse only for
                ' an expanded node with children. A leaf gets neither.
                If objNode.IsExpanded = False Then
                    If objNode.Nodes.Count = 0 Then
                        ExpandToolStripMenuItem.Enabled = False
                    Else
                        ExpandToolStripMenuItem.Enabled = True
                    End If
                Else
                    ExpandToolStripMenuItem.Enabled = False
                End If

                If objNode.IsExpanded = True Then
                    If objNode.Nodes.Count = 0 Then
                        CollapseToolStripMenuItem.Enabled = False
                    Else
                        CollapseToolStripMenuItem.Enabled = True
                    End If
                Else
                    CollapseToolStripMenuItem.Enabled = False
                End If
                UpdateToolStripMenuItem.Enabled = True
            End If
            'Edit mode
            If BtnEditMode.Tag = True Then
                ' The folder context menu is attached only in edit mode, shown by BtnEditMode.Tag
                ' being True, and when IsOpenINBE returns False. Otherwise an empty
                ' ContextMenuStrip is attached, so a right click shows no menu.
                If IsOpenINBE() = False Then
                    TreeViewComponent.ContextMenuStrip = ContextMenuStripFolder

                    SetMoveUpMoveDownButtonState()

                Else
                    TreeViewComponent.ContextMenuStrip = New ContextMenuStrip
                End If
            Else
                TreeViewComponent.ContextMenuStrip = New ContextMenuStrip
            End If

        ElseIf e.Button = MouseButtons.Left Then
            ' No selection, or RbtMC mode, disables the folder toolbar, move buttons included.
            ' Both conditions are always evaluated because Or does not short-circuit.
            If TreeViewComponent.SelectedNode Is Nothing Or RbtMC.Checked = True Then
                tsbRenameFolder.Enabled = False
                tsbDeleteFolderBut.Enabled = False

                tsbFolderSeperator.Enabled = False
                tsbMoveUp.Enabled = False

                tsbMoveDown.Enabled = False
            Else
                If RbtLocalDB.Checked Then


                    tsbRenameFolder.Enabled = True

                    Btn_RenameFolder_Component.Enabled = True

                    ' A ChildLibrary keeps rename available but blocks adding and deleting
                    ' folders.
                    If ChildLibrary Then
                        Btn_DeleteFolder_Component.Enabled = False
                        Btn_AddNewFolder_Component.Enabled = False
                        tsbDeleteFolderBut.Enabled = False
                        tsbAddNewFolder.Enabled = False
                    Else
                        Btn_DeleteFolder_Component.Enabled = True
                        Btn_AddNewFolder_Component.Enabled = True
                        tsbDeleteFolderBut.Enabled = True
                        tsbAddNewFolder.Enabled = True
                    End If


                    tsbFolderSeperator.Enabled = True
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' A node under a parent loses Move up when it is the first child and Move down when it is the
    ''' last, and loses both when it is an only child. A root node uses PrevNode and NextNode
    ''' instead. A button is enabled only in RbtLocalDB mode. For example, with the children A, B
    ''' and C, B gets both buttons and A gets only Move down. When no node is passed, the selected
    ''' node is used, and with no node at all every move control is disabled.
    ''' </summary>
    Private Sub SetMoveUpMoveDownButtonState(Optional ByVal oTreeNode As TreeNode = Nothing)
        If oTreeNode Is Nothing Then
            oTreeNode = TreeViewComponent.SelectedNode
            If oTreeNode Is Nothing Then
                tsbMoveUp.Enabled = False
                tsbMoveDown.Enabled = False
                MoveUpToolStripMenuItem.Enabled = False
                MoveDownToolStripMenuItem.Enabled = False
                Exit Sub
            End If
        End If
        If Not oTreeNode.Parent Is Nothing Then
            If oTreeNode.Parent.Nodes.Count = 1 Then
                tsbMoveUp.Enabled = False
                tsbMoveDown.Enabled = False
                MoveUpToolStripMenuItem.Enabled = False
                MoveDownToolStripMenuItem.Enabled = False
            Else
                If oTreeNode.Parent.FirstNode.Equals(oTreeNode) Then
                    tsbMoveUp.Enabled = False
                    MoveUpToolStripMenuItem.Enabled = False
                Else
                    If RbtLocalDB.Checked Then
                        tsbMoveUp.Enabled = True
                        MoveUpToolStripMenuItem.Enabled = True
                    Else
                        tsbMoveUp.Enabled = False
                        MoveUpToolStripMenuItem.Enabled = False
                    End If

                End If
                If oTreeNode.Parent.LastNode.Equals(oTreeNode) Then
                    tsbMoveDown.Enabled = False
                    MoveDownToolStripMenuItem.Enabled = False
                Else
                    If RbtLocalDB.Checked Then
                        tsbMoveDown.Enabled = True
                        MoveDownToolStripMenuItem.Enabled = True
                    Else
                        tsbMoveDown.Enabled = False
                        MoveDownToolStripMenuItem.Enabled = False
                    End If
                End If
            End If
        Else
            If oTreeNode.NextNode Is Nothing Then
                tsbMoveDown.Enabled = False
                MoveDownToolStripMenuItem.Enabled = False
            Else
                If RbtLocalDB.Checked Then
                    tsbMoveDown.Enabled = True
                    MoveDownToolStripMenuItem.Enabled = True
                Else
                    tsbMoveDown.Enabled = False
                    MoveDownToolStripMenuItem.Enabled = False
                End If
            End If
            If oTreeNode.PrevNode Is Nothing Then
                tsbMoveUp.Enabled = False
                MoveUpToolStripMenuItem.Enabled = False
            Else
                If RbtLocalDB.Checked Then
                    tsbMoveUp.Enabled = True
                    MoveUpToolStripMenuItem.Enabled = True
                Else
                    tsbMoveUp.Enabled = False
                    MoveUpToolStripMenuItem.Enabled = False
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The same first, last and only-child rules applied to TreeViewSubSystem and its own buttons.
    ''' Here enabling does not depend on RbtLocalDB.
    ''' </summary>
    Private Sub SetMoveUpMoveDownButtonStateSubsys(Optional ByVal oTreeNode As TreeNode = Nothing)
        If oTreeNode Is Nothing Then
            oTreeNode = TreeViewSubSystem.SelectedNode
            If oTreeNode Is Nothing Then
                tsbMoveUpFolderSubsystem.Enabled = False
                tsbMoveDownFolderSubsystem.Enabled = False
                MoveUpToolStripMenuItemSubSys.Enabled = False
                MoveDownToolStripMenuItemSubSys.Enabled = False
                Exit Sub
            End If

        End If
        If Not oTreeNode.Parent Is Nothing Then
            If oTreeNode.Parent.Nodes.Count = 1 Then
                tsbMoveUpFolderSubsystem.Enabled = False
                tsbMoveDownFolderSubsystem.Enabled = False
                MoveUpToolStripMenuItemSubSys.Enabled = False
                MoveDownToolStripMenuItemSubSys.Enabled = False
            Else
                If oTreeNode.Parent.FirstNode.Equals(oTreeNode) Then
                    tsbMoveUpFolderSubsystem.Enabled = False
                    MoveUpToolStripMenuItemSubSys.Enabled = False
                Else
                    tsbMoveUpFolderSubsystem.Enabled = True
                    MoveUpToolStripMenuItemSubSys.Enabled = True
                End If
                If oTreeNode.Parent.LastNode.Equals(oTreeNode) Then
                    tsbMoveDownFolderSubsystem.Enabled = False
                    MoveDownToolStripMenuItemSubSys.Enabled = False
                Else
                    tsbMoveDownFolderSubsystem.Enabled = True
                    MoveDownToolStripMenuItemSubSys.Enabled = True
                End If
            End If
        Else
            If oTreeNode.NextNode Is Nothing Then
                tsbMoveDownFolderSubsystem.Enabled = False
                MoveDownToolStripMenuItemSubSys.Enabled = False
            Else
                tsbMoveDownFolderSubsystem.Enabled = True
                MoveDownToolStripMenuItemSubSys.Enabled = True
            End If
            If oTreeNode.PrevNode Is Nothing Then
                tsbMoveUpFolderSubsystem.Enabled = False
                MoveUpToolStripMenuItemSubSys.Enabled = False
            Else
                tsbMoveUpFolderSubsystem.Enabled = True
                MoveUpToolStripMenuItemSubSys.Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Clears the port selection and drops the cached port size list along with it.
    ''' </summary>
    Private Sub butPortDataclear_Click_1(ByVal sender As Object, ByVal e As EventArgs) Handles butPortDataclear.Click
        ClearPortSelection()
        oPortSizeList = Nothing
    End Sub

    ''' <summary>
    ''' Re-reads the drawing settings from the active document on every call, overwriting the shared
    ''' DrawingSettings field that the data-sheet lookup also reads. The given symbol is recoloured
    ''' only when ChangeSymbolColor is set.
    ''' </summary>
    Private Sub SetSymbolColorPerSetting(ByVal SymbolID As ObjectId)
        Dim oSymbolLayer As New HyDrawCAD2024_Utility.LayerSettings
        DrawingSettings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)
        If DrawingSettings.ChangeSymbolColor Then
            oSymbolLayer.ChangeSymbolToNonColorForInsert(oActiveDocument, SymbolID)
        End If
    End Sub
    ''' <summary>
    ''' Same settings check as the overload above, but the change is applied through the document,
    ''' not to one symbol id.
    ''' </summary>
    Private Sub SetSymbolColorPerSetting()
        Dim oSymbolLayer As New HyDrawCAD2024_Utility.LayerSettings
        DrawingSettings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)
        If DrawingSettings.ChangeSymbolColor Then
            oSymbolLayer.ChangeSymbolToNonColor(oActiveDocument)
        End If
    End Sub
    Private Sub tsbAddNewSymbol_Click(sender As Object, e As EventArgs) Handles Btn_BuildNewSymbol_Component.Click

        ' Building a symbol goes through LSviewMenuSymbol's menu item, so that item's click
        ' handler does the work.
        LSviewMenuSymbol.BuildNewSymbolToolStripMenuItem.PerformClick()

    End Sub
    Private Sub tsbEditSymbol_Click(sender As Object, e As EventArgs) Handles Btn_EditSymbol_Component.Click

        ' The item is enabled first because PerformClick has no effect on a disabled
        ' ToolStripItem.
        If Not LSviewMenuSymbol.EditSymbolToolStripMenuItem.Enabled Then
            LSviewMenuSymbol.EditSymbolToolStripMenuItem.Enabled = True
        End If
        LSviewMenuSymbol.EditSymbolToolStripMenuItem.PerformClick()
    End Sub
    Private Sub BtnEditSymbolFromEdit_Click(sender As Object, e As EventArgs) Handles BtnEditSymbolFromSearch.Click

        ' The searched-symbol flag is set before the click, so it is in place when the edit
        ' handler runs. The button is then disabled after one use.
        LsSearchedSymbol.IsSeachedSymbol = True
        LsSearchedSymbol.EditSymbolToolStripMenuItem.PerformClick()
        BtnEditSymbolFromSearch.Enabled = False
    End Sub

End Class
