Option Explicit On

Imports System.IO
Imports System.Drawing
Imports System.Drawing.Image
Imports System.Media

Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Windows.Forms
Imports Autodesk.Aec.DatabaseServices
Imports Autodesk.Aec.Geometry
Imports Autodesk.Aec.SystemDefaults
Imports Autodesk.Aec.Interop.Drawing
Imports Autodesk.Aec.Interop.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Windows
Imports VestSupportToolboxEnterprise.Common
Imports VestSupportToolboxEnterprise.Common.DrawingDocument
Imports TalvaBex

Imports System.Runtime.Serialization.Formatters.Binary


Partial Public Class ManageSubSystem
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Runs the subsystem symbol library panel, whose folder tree keeps each folder's ID in its
    ''' node Tag and whose ListViewExplorer shows one thumbnail tile per symbol. Each tile's Tag is
    ''' an "@"-separated record: subfolder, symbol name, relative directory, then an optional folder
    ''' ID. DisplaySymbols, GetSymbolPath, ExpandNodes and UpdateDispalyOrder all split that record
    ''' the same way. Folder edits first pass a write-permission check and then raise
    ''' LibraryChangedEvent. Dragging a tile inside the list reorders it and saves the new order,
    ''' while dragging it into the drawing goes through MyDropTarget to OnDropSymbol. GetSymbolPath
    ''' builds on TopLevelLibraryPath, which DisplaySymbols must have set earlier, and
    ''' ChangeSearchPanel uses the collapse button's ImageIndex as its state, shrinking the search
    ''' pane to a DPI-scaled 26 pixels or growing it to 170.
    ''' </summary>
    Private Sub ChangeSearchPanel()
        If BtnCollapseSerach.ImageIndex = 0 Then
            SplitContainerSearch.SplitterDistance = SplitContainerSearch.Height - ChangeDimValueAccordingToDPI(26, Me)
            BtnCollapseSerach.ImageIndex = 1
            LblHelpManage.Text = resManager.GetString("NavigateThroughSymbolLibrary")
        Else
            SplitContainerSearch.SplitterDistance = SplitContainerSearch.Height - ChangeDimValueAccordingToDPI(170, Me)
            BtnCollapseSerach.ImageIndex = 0
            LblHelpManage.Text = resManager.GetString("SpecifySearchCriteriaAndClickSearch")
        End If
    End Sub
    Private Sub RenameFolder(ByVal sender As Object, ByVal e As System.EventArgs) Handles RenameToolStripMenuItem.Click, Btn_RenameFolder.Click
        ' Nothing here runs unless CheckDataWritePermission returns True, and then nothing runs
        ' without a selected folder.
        oUtility = New HyDrawCAD2024_Utility.CUtility
        If oUtility.CheckDataWritePermission(False) Then
            If TreeViewComponent.SelectedNode Is Nothing Then Exit Sub
            FEditUserMenuItem.SetResourceManager(resManager)
            ' The dialog opens with the current folder name, and it gets the node's Tag (folder
            ' ID) and, for a non-root node, the parent's Tag, so it can find the folder in the
            ' "Subsystems" library.
            Dim dlg As New FEditUserMenuItem(TreeViewComponent.SelectedNode.Text)
            If Not TreeViewComponent.SelectedNode Is Nothing Then
                dlg.NodeID = TreeViewComponent.SelectedNode.Tag
            End If
            If Not TreeViewComponent.SelectedNode.Parent Is Nothing Then
                dlg.ParentNodeID = TreeViewComponent.SelectedNode.Parent.Tag
            End If
            dlg.LibraryName = "Subsystems"
            dlg.ShowDialog()
            ' The tree label changes only when OK was clicked; if the dialog is cancelled, the
            ' node keeps its old text.
            If dlg.IsButtonOKClicked Then
                TreeViewComponent.SelectedNode.Text = dlg.TextBoxName.Text
            End If
            ' Listeners are told about the change even when the dialog was cancelled.
            RaiseEvent LibraryChangedEvent()
        End If
    End Sub
    Private Sub tsbDeleteFolder(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbDeleteFolderBut.Click, Btn_DeleteFolder.Click, DeleteToolStripMenuItem.Click
        oUtility = New HyDrawCAD2024_Utility.CUtility
        If oUtility.CheckDataWritePermission(False) Then
            If TreeViewComponent.SelectedNode Is Nothing Then Exit Sub
            ' The confirmation message is put together from three resource strings with the folder
            ' name between them; nothing is deleted unless the user answers Yes.
            If MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheFolder") + " " + TreeViewComponent.SelectedNode.Text + " " + resManager.GetString("AndItsContents"), MsgBoxStyle.YesNo, resManager.GetString("ManageSubsystems")) = MsgBoxResult.Yes Then
                ' The stored folder and its contents are deleted first, and then the node is
                ' removed from the tree so the view matches.
                DeleteFolderAndContents(TreeViewComponent.SelectedNode)
                TreeViewComponent.Nodes.Remove(TreeViewComponent.SelectedNode)
                RaiseEvent LibraryChangedEvent()
            End If
        End If
    End Sub
    Private Sub CreateNewFolder(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddNewFolderToolStripMenuItem.Click, Btn_AddNewFolder.Click
        oUtility = New HyDrawCAD2024_Utility.CUtility
        If oUtility.CheckDataWritePermission(False) Then
            Dim CreateFolderDialog As FNewUserMenuItem
            Dim newNode As TreeNode

            FNewUserMenuItem.SetResourceManager(resManager)
            CreateFolderDialog = New FNewUserMenuItem
            If Not TreeViewComponent.SelectedNode Is Nothing Then
                CreateFolderDialog.ParentNodeID = TreeViewComponent.SelectedNode.Tag
            End If
            CreateFolderDialog.LibraryName = "Subsystems"
            If CreateFolderDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' A positive ParentNodeID puts the new node under the selected node, which is then
                ' expanded. Any other value, including when no node is selected, adds it as a root
                ' node.
                If CreateFolderDialog.ParentNodeID > 0 Then
                    newNode = TreeViewComponent.SelectedNode.Nodes.Add(CreateFolderDialog.TextBoxNodeName.Text)
                    TreeViewComponent.SelectedNode.Expand()
                    TreeViewComponent.SelectedNode = newNode
                Else
                    newNode = TreeViewComponent.Nodes.Add(CreateFolderDialog.TextBoxNodeName.Text)
                    TreeViewComponent.SelectedNode = newNode
                End If
                ' The new folder's ID, returned by the dialog, goes into the node Tag, which is
                ' where the rest of the panel looks up folder IDs.
                newNode.Tag = CreateFolderDialog.NodeID
                ' With a node now selected, the rename and delete buttons are enabled.
                tsbRenameFolder.Enabled = True
                tsbDeleteFolderBut.Enabled = True
                RaiseEvent LibraryChangedEvent()
            End If
        End If
    End Sub
    Private Sub Btn_DeleteSymbol_Clicked(sender As Object, e As EventArgs) Handles Btn_DeleteSymbol.Click
        ' Deleting reuses the context-menu item's Click handler, and the list view state is
        ' refreshed afterwards.
        DeleteSymbolToolStripMenuItem.PerformClick()
        ControlListViewClick(False, False)
    End Sub
    Private Sub ComboBoxCompType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxCompType.SelectedIndexChanged
        ' The combo box text is copied into ComponentType each time the selection changes.
        ComponentType = ComboBoxCompType.Text
    End Sub
    Private Sub oActiveDocument_ImpliedSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles oActiveDocument.ImpliedSelectionChanged
        Dim psr As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = oActiveDocument.Editor.SelectImplied()
        ' Only an OK prompt status replaces SelectedEntities; any other status keeps the previous
        ' IDs.
        If (psr.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK) Then SelectedEntities = psr.Value.GetObjectIds()
    End Sub
    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSearch.Click
        LblHelpManage.Text = InsertStatusMsg
        SearchedFrom = "SEARCH"
        ' Old tiles and the tree selection are cleared, and the button is disabled, until the
        ' search has finished.
        ClearDisplayedItems()
        TreeViewComponent.SelectedNode = Nothing
        BtnSearch.Enabled = False
        Dim oComponentData As ComponentData
        Dim Applicationid As Integer = -1
        oComponentData = New ComponentData
        ' Applicationid stays -1 unless a component type is chosen, and the chosen type is copied
        ' to ComboBoxCompType.
        If ComboCompSearch.Text.Trim <> String.Empty Then
            Applicationid = oComponentData.GetCompTypeIDFromCompType(ComboCompSearch.SelectedItem, Applicationid)
            ComboBoxCompType.Text = ComboCompSearch.Text
        End If
        Dim SymbolsFound As DataTable = Nothing
        libSubsystemMenuData = GetSubsystemMenuData()

        ' There are four cases: model code with type, type only (searched through the menu data
        ' with a one-element ID array), model code only, and neither, which only shows a prompt.
        If TxtModelCode.Text.Trim <> String.Empty And ComboCompSearch.Text.Trim <> String.Empty Then
            SymbolsFound = oComponentData.GetSymbolsLinkedToModelCodeAndCompType(TxtModelCode.Text.Trim, Applicationid.ToString, LibraryID)
        ElseIf TxtModelCode.Text.Trim = String.Empty And ComboCompSearch.Text.Trim <> String.Empty Then
            Dim ApplicationIds(0) As Integer
            ApplicationIds(0) = Applicationid
            SymbolsFound = libSubsystemMenuData.SearchSymbols(ApplicationIds)
        ElseIf TxtModelCode.Text.Trim <> String.Empty And ComboCompSearch.Text.Trim = String.Empty Then
            SymbolsFound = oComponentData.GetSymbolNamesFromModelCode(TxtModelCode.Text.Trim)
        Else
            MsgBox(resManager.GetString("EnterModelCode"), MsgBoxStyle.OkOnly, MsgCaption)
            'Notify user to Select atleast on component or model code
        End If
        ' The ComponentData object is used only for this search and is disposed once the results
        ' are in.
        oComponentData.Dispose()
        oComponentData = Nothing
        ' Both a Nothing result (the "neither" case) and an empty table show the same no-results
        ' message.
        If Not SymbolsFound Is Nothing Then
            Dim RowCount As Integer = SymbolsFound.Rows.Count
            If SymbolsFound.Rows.Count = 0 Then
                MsgBox(resManager.GetString("SearchIsCompleteThereIsNoResultToDisplay") & Environment.NewLine & resManager.GetString("ChangeTheSearchCriteriaAndTryAgain"), , MsgCaption)
            Else
                ' When there are hits, the library and list panes are shown and the symbol detail
                ' pane and Add button are hidden.
                PopulateSubSystems(SymbolsFound, False)
                SplitContainerLibrary.Panel1Collapsed = False
                SplitContainerLibrary.Panel2Collapsed = False
                SplitContainerSymbol.Panel2Collapsed = True
                Btn_Add.Visible = False
            End If
        Else
            MsgBox(resManager.GetString("SearchIsCompleteThereIsNoResultToDisplay") & Environment.NewLine & resManager.GetString("ChangeTheSearchCriteriaAndTryAgain"), , MsgCaption)
        End If
        BtnSearch.Visible = True
        BtnSearch.Enabled = True
        BtnClear.Visible = True
        BtnClear.Enabled = True
    End Sub
    Private Sub BtnClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClear.Click
        ' This resets the search combo to its first entry, so the combo must contain at least one
        ' item.
        ComboCompSearch.SelectedIndex = 0
        TxtModelCode.Text = String.Empty
        ListViewExplorer.Clear()
        TreeViewComponent.SelectedNode = Nothing
    End Sub
    ''' <summary>
    ''' Searches depth-first from node for the node whose Tag equals Tag. When it finds a match, it
    ''' selects that node only if it is not already selected, records its ID in mvrFolderID, and
    ''' returns True.
    ''' </summary>
    Private Function SelectNodeByTag(ByVal node As Windows.Forms.TreeNode, ByVal Tag As String) As Boolean
        If node.Tag = Tag Then
            If TreeViewComponent.SelectedNode Is Nothing Then
                node.TreeView.SelectedNode = node
                mvrFolderID = node.Tag
            ElseIf Not (TreeViewComponent.SelectedNode.Equals(node)) Then
                node.TreeView.SelectedNode = node
                mvrFolderID = node.Tag
            End If
            SelectNodeByTag = True
            Exit Function
        Else
            ' Child nodes are visited in order, each through a recursive call.
            If node.Nodes.Count > 0 Then
                For Each nd As Windows.Forms.TreeNode In node.Nodes
                    SelectNodeByTag(nd, Tag)
                Next
            End If
        End If
    End Function
    Private Sub ToolStripButtonDeleteSymbol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_DeleteSymbol.Click
    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub PanelMain_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PanelMain.Resize
        Dim d As Double = Me.Size.Width
        ' The library splitter is kept at half the control's current width, for example 300 for a
        ' width of 600.
        SplitContainerLibrary.SplitterDistance = CInt(d / 2)
    End Sub
    Private Sub ExpandNodes(ByRef strDrawingName As String)
        Dim lstItem As ListViewItem
        Try
            ' If no tile is selected, SelectedItems(0) throws, and this catch turns that into
            ' Nothing so the method quietly exits.
            lstItem = ListViewExplorer.SelectedItems(0)
        Catch ex As Exception
            lstItem = Nothing
        End Try
        If lstItem Is Nothing Then Exit Sub
        Dim strArray As String()
        ' Part 1 of the tile record is the symbol name. It is handed back through the ByRef
        ' argument and also put on the clipboard.
        strArray = lstItem.Tag.ToString.Split("@")
        strDrawingName = strArray(1)
        Clipboard.SetText(strDrawingName)
        libSubsystemMenuData = GetSubsystemMenuData()
        ' The symbol's folder ID is looked up from the menu data, which is disposed straight after
        ' the lookup.
        Dim NodeID As Integer = libSubsystemMenuData.GetSymbolNodeID(strDrawingName)
        libSubsystemMenuData.Dispose()
        libSubsystemMenuData = Nothing
        ' The tree is collapsed first so that only the path to the matched folder ends up open.
        TreeViewComponent.CollapseAll()
        ' Top-level nodes are checked directly; otherwise SelectNodeByTag walks each one's
        ' subtree. A direct match selects the node, sets mvrFolderID and ends the loop.
        For Each nd As Windows.Forms.TreeNode In TreeViewComponent.Nodes
            If nd.Tag = NodeID Then
                If TreeViewComponent.SelectedNode Is Nothing Then
                    nd.TreeView.SelectedNode = nd
                    mvrFolderID = nd.Tag
                ElseIf Not (TreeViewComponent.SelectedNode.Equals(nd)) Then
                    nd.TreeView.SelectedNode = nd
                    mvrFolderID = nd.Tag
                End If
                Exit For
            Else
                SelectNodeByTag(nd, NodeID)
            End If
        Next
        ' Btn_Add is shown again once the symbol's folder is in focus.
        Btn_Add.Visible = True
    End Sub
    Private Sub LblDropSymbol_DragDrop(sender As Object, e As DragEventArgs) Handles LblDropSymbol.DragDrop
        LblDropSymbol.Text = "Adding Symbol to Library"
        ' AddSymbolDragDrop does the actual work, and the label shows a progress text until it
        ' returns.
        AddSymbolDragDrop()
        LblDropSymbol.Text = "Drag And Drop" + vbCrLf + "Or" + vbCrLf + "Click Here" + vbCrLf + "To Add Symbol"
        LblHelpManage.Text = "Adding Symbol to Library"
    End Sub

    Private Sub Label3_DragEnter(sender As Object, e As DragEventArgs) Handles LblDropSymbol.DragEnter
        ' Setting Move here is what lets the label accept the drop.
        e.Effect = DragDropEffects.Move
        LblDropSymbol.Text = "Drop It!"
        LblHelpManage.Text = "Drop the Symbol to add it to the Library"
    End Sub

    Private Sub LblDropSymbol_DragLeave(sender As Object, e As EventArgs) Handles LblDropSymbol.DragLeave
        LblDropSymbol.Text = "Drag And Drop Symbol" + vbCrLf + "Here to Add"
        LblHelpManage.Text = InsertStatusMsg
    End Sub

    ''' <summary>
    ''' Fills ListViewExplorer with one tile per entry of symbolsNames. The last array element is
    ''' never shown, and a one-element array shows a single missing-symbol tile. A first pass works
    ''' out a shared tile size, and a second pass draws each thumbnail into a bitmap of that size.
    ''' </summary>
    Public Sub DisplaySymbols(ByVal LibrarayPath As String, ByVal symbolsNames() As String, Optional ByVal IsSelected As Boolean = False, Optional ByVal SelectedSymbolName As String = "")
        Dim SymbolsDirectory As String
        Dim SymbolGIFPath As String
        Dim sSymbolDwgname As String
        ' TopLevelLibraryPath is stored here because GetSymbolPath relies on it when a tile is
        ' later dropped into the drawing.
        TopLevelLibraryPath = LibrarayPath
        ListViewExplorer.Items.Clear()
        Dim tSelectedIndex As Integer = 0
        Dim flstr As FileStream
        If symbolsNames.Length = 1 Then
            DisplayMissingImage(symbolsNames(0))
            Exit Sub
        End If
        Dim imageList1 As ImageList = New ImageList()
        Dim myImage As Bitmap
        Dim nCtr As Integer
        Dim iHeight As Integer = 32
        Dim iWidth As Integer = 32
        Dim prevImgHeight As Integer = 0 'Store width of last Image loaded
        Dim prevImgWidth As Integer = 0 'Store Height of last Image loaded

        imageList1.ColorDepth = ColorDepth.Depth32Bit
        ' First pass: this only measures the cropped GIFs. iHeight ends up as the largest width
        ' and iWidth as the largest height, each capped at 256 and never below 32.
        For nCtr = 0 To symbolsNames.Length - 2
            If Not symbolsNames(nCtr) Is Nothing Then
                Dim SymbolNamesToDisplay() As String = symbolsNames(nCtr).Split("@")
                SymbolsDirectory = LibrarayPath + "\Symbols"
                If SymbolNamesToDisplay.Length > 3 Then
                    ' Records that have a fourth part overwrite mvrFolderID, so the last such
                    ' record decides its value.
                    mvrFolderID = SymbolNamesToDisplay(3)
                End If
                If Not SymbolNamesToDisplay(0).Trim = String.Empty Then
                    ' When a subfolder is given, the path is <dir>\<sub>\<sub>gif\<name>.gif. For
                    ' example, sub "Pumps" with name "P100" gives ...\Pumps\Pumpsgif\P100.gif, and
                    ' the matching drawing is in ...\Pumps\Pumpsdwg\P100.dwg.
                    SymbolGIFPath = SymbolsDirectory + "\" + SymbolNamesToDisplay(0) + "\" + SymbolNamesToDisplay(0) + "gif" + "\" + SymbolNamesToDisplay(1) + ".gif"             'Path of the Gif folder
                    sSymbolDwgname = SymbolsDirectory + "\" + SymbolNamesToDisplay(0) + "\" + SymbolNamesToDisplay(0) + "dwg" + "\" + SymbolNamesToDisplay(1) + ".dwg"             'Path of the Dwg file
                Else
                    ' When the subfolder part is blank, the GIF and DWG files sit in plain gif and
                    ' dwg folders directly under the directory.
                    SymbolGIFPath = SymbolsDirectory + "\gif" + "\" + SymbolNamesToDisplay(1) + ".gif"             'Path of the Gif folder
                    sSymbolDwgname = SymbolsDirectory + "\dwg" + "\" + SymbolNamesToDisplay(1) + ".dwg"             'Path of the Dwg file
                End If
                ' Entries without a GIF are left out of the size calculation; the second pass
                ' gives them the missing-symbol image instead.
                If Not File.Exists(SymbolGIFPath) Then
                    Continue For
                End If
                flstr = New FileStream(SymbolGIFPath, FileMode.Open, FileAccess.Read)
                ' The image is decoded and cropped before the stream is closed, so the measured
                ' size is that of the cropped image.
                Try
                    Using srcImage As System.Drawing.Image = System.Drawing.Image.FromStream(flstr)
                        myImage = RemoveWhiteSpaceFromImage(srcImage)
                    End Using
                Finally
                    flstr.Close()
                    flstr.Dispose()
                End Try
                prevImgWidth = myImage.Width
                prevImgHeight = myImage.Height
                myImage.Dispose()
                ' The 256 cap keeps one large image from making every tile large. For example, a
                ' 400x120 image counts as 256x120.
                If prevImgWidth > 256 Then
                    prevImgWidth = 256
                End If
                If prevImgHeight > 256 Then
                    prevImgHeight = 256
                End If
                If prevImgWidth > iHeight Then
                    iHeight = prevImgWidth
                End If
                If prevImgHeight > iWidth Then
                    iWidth = prevImgHeight
                End If
            End If
        Next

        ListViewExplorer.View = View.Tile
        ' Each tile is 10 pixels bigger than the image size in both directions, leaving some space
        ' between tiles.
        ListViewExplorer.TileSize = New Size(iHeight + 10, iWidth + 10)
        imageList1.ImageSize = New Size(iHeight, iWidth)
        For nCtr = 0 To symbolsNames.Length - 2
            If Not symbolsNames(nCtr) Is Nothing Then
                Dim SymbolNamesToDisplay() As String = symbolsNames(nCtr).Split("@")

                ' The symbol name is upper-cased before it is compared, so SelectedSymbolName only
                ' matches when it is given in upper case. When nothing matches, tSelectedIndex
                ' stays 0.
                If SymbolNamesToDisplay(1).ToUpper.Equals(SelectedSymbolName) Then

                    tSelectedIndex = nCtr
                End If
                ' This pass builds paths from the record's own relative directory, part 2,
                ' appended to the library path.
                SymbolsDirectory = LibrarayPath + SymbolNamesToDisplay(2).Trim
                If SymbolNamesToDisplay.Length > 3 Then
                    mvrFolderID = SymbolNamesToDisplay(3)
                End If
                If Not SymbolNamesToDisplay(0).Trim = String.Empty Then
                    SymbolGIFPath = SymbolsDirectory + "\" + SymbolNamesToDisplay(0) + "\" + SymbolNamesToDisplay(0) + "gif" + "\" + SymbolNamesToDisplay(1) + ".gif"             'Path of the Gif folder
                    sSymbolDwgname = SymbolsDirectory + "\" + SymbolNamesToDisplay(0) + "\" + SymbolNamesToDisplay(0) + "dwg" + "\" + SymbolNamesToDisplay(1) + ".dwg"        'Path of the Dwg file
                Else
                    SymbolGIFPath = SymbolsDirectory + "\gif" + "\" + SymbolNamesToDisplay(1) + ".gif"             'Path of the Gif folder
                    sSymbolDwgname = SymbolsDirectory + "\dwg" + "\" + SymbolNamesToDisplay(1) + ".dwg"             'Path of the Dwg file
                End If
                If File.Exists(SymbolGIFPath) Then
                    flstr = New FileStream(SymbolGIFPath, FileMode.Open, FileAccess.Read)
                    Dim srcImage As System.Drawing.Image = System.Drawing.Image.FromStream(flstr)
                    Dim Image1 As System.Drawing.Image = RemoveWhiteSpaceFromImage(srcImage)
                    srcImage.Dispose()
                    flstr.Close()
                    flstr.Dispose()

                    ' Every thumbnail is drawn at the top-left corner of a bitmap that has the
                    ' shared tile size.
                    Dim bmp As New Bitmap(iHeight, iWidth)
                    Dim myGraphics As Graphics
                    myGraphics = Graphics.FromImage(bmp)
                    ' An image that already fits is drawn at its own size and is never scaled up.
                    If Image1.Width <= iHeight And Image1.Height <= iWidth Then
                        'No need to resize image
                        myGraphics.DrawImage(Image1, 0, 0)
                    Else
                        'Resize the Image to fit in the maximum possible size
                        Dim sngFactor As Double = iHeight / Image1.Width
                        ' The smaller of the two ratios keeps the aspect ratio. For example, a
                        ' 512x300 image in a 256x256 tile gets 0.5 (not 0.853) and is drawn at
                        ' 255x149.
                        If sngFactor > (iWidth / Image1.Height) Then
                            sngFactor = iWidth / Image1.Height
                        End If
                        myGraphics.DrawImage(Image1, 0, 0, CInt(Image1.Width * sngFactor) - 1, CInt(Image1.Height * sngFactor) - 1)
                    End If
                    myGraphics.Dispose()
                    imageList1.Images.Add(bmp)
                    Image1.Dispose()
                    ' The tile's image index is the array position nCtr, and its Tag holds the
                    ' whole "@" record that the later path and order code split again.
                    Dim lvi As New System.Windows.Forms.ListViewItem("", nCtr)
                    lvi.Tag = symbolsNames(nCtr)
                    lvi.Text = String.Empty
                    ListViewExplorer.Items.Add(lvi)
                Else
                    ' A record with no GIF still gets a tile, using the built-in missing-symbol
                    ' image, so it can still be selected and dragged.
                    Dim Image1 As System.Drawing.Image = My.Resources.MissingSymbol
                    Dim bmp As New Bitmap(iHeight, iWidth)
                    Dim myGraphics As Graphics
                    myGraphics = Graphics.FromImage(bmp)
                    myGraphics.DrawImage(Image1, New Point(0, 0))
                    myGraphics.Dispose()
                    imageList1.Images.Add(bmp)
                    Dim lvi As New System.Windows.Forms.ListViewItem("", nCtr)
                    lvi.Tag = symbolsNames(nCtr)
                    lvi.Text = String.Empty
                    ListViewExplorer.Items.Add(lvi)
                End If
            End If
        Next
        ListViewExplorer.LargeImageList = imageList1
        ' The list is given focus and a tile is selected. With no name given, the last tile is
        ' selected; otherwise the matched index is scrolled into view, focused and selected.
        If IsSelected Then
            ListViewExplorer.Select()
            If SelectedSymbolName = "" Then
                ListViewExplorer.EnsureVisible(ListViewExplorer.Items.Count() - 1)
                ListViewExplorer.Items(ListViewExplorer.Items.Count() - 1).Selected = True
            Else
                ListViewExplorer.EnsureVisible(tSelectedIndex)
                ListViewExplorer.Items(tSelectedIndex).Focused = True
                ListViewExplorer.Items(tSelectedIndex).Selected = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' Adds one 32x32 missing-symbol tile with no Tag and makes it the list's only image. Items
    ''' already in the list are not cleared here.
    ''' </summary>
    Private Sub DisplayMissingImage(ByVal symbolsNames As String)
        Dim imageList1 As ImageList = New ImageList()
        Dim iHeight As Integer = 32
        Dim iWidth As Integer = 32

        Dim Image1 As System.Drawing.Image = My.Resources.MissingSymbol
        Dim bmp As New Bitmap(iHeight, iWidth)
        Dim myGraphics As Graphics
        myGraphics = Graphics.FromImage(bmp)
        myGraphics.DrawImage(Image1, New Point(0, 0))
        myGraphics.Dispose()
        imageList1.Images.Add(bmp)
        Dim lvi As New System.Windows.Forms.ListViewItem("", 0)
        lvi.Text = String.Empty
        ListViewExplorer.Items.Add(lvi)
        ListViewExplorer.LargeImageList = imageList1
    End Sub
    ''' <summary>
    ''' Crops the white border off an image. It works on a Bitmap copy, with the four bounds found
    ''' by GetNonWhitePixel.
    ''' </summary>
    Private Shared Function RemoveWhiteSpaceFromImage(ByVal myImage As System.Drawing.Image) As Bitmap
        Dim objBmp As New Bitmap(myImage)
        ' iTop takes the bottom-up scan (3) and iBottom the top-down scan (1), so iTop minus
        ' iBottom is a positive height.
        Dim iTop As Integer = GetNonWhitePixel(objBmp, 3)
        Dim iLeft As Integer = GetNonWhitePixel(objBmp, 2)
        Dim iBottom As Integer = GetNonWhitePixel(objBmp, 1)
        Dim iRight As Integer = GetNonWhitePixel(objBmp, 4)
        ' For example, a 100x50 image with content in columns 20-79 and rows 10-39 gives left 19,
        ' right 80, bottom 9 and top 40, which is the rectangle (19, 9, 61, 31) with one pixel of
        ' margin on each side.
        Dim croppedRect As Rectangle = New Rectangle(iLeft, iBottom, iRight - iLeft, iTop - iBottom)
        ' If Clone throws, the uncropped copy is returned. An all-white image gets 0 for all four
        ' bounds, which makes an empty rectangle.
        Try
            Dim croppedBmp As Bitmap = objBmp.Clone(croppedRect, objBmp.PixelFormat)
            objBmp.Dispose()
            Return croppedBmp
        Catch ex As Exception
            Return objBmp
        End Try
    End Function
    ''' <summary>
    ''' Returns the edge of the content for a scan direction: 1 is top-down rows, 2 is left-to-right
    ''' columns, 3 is bottom-up rows and 4 is right-to-left columns. Pixels are compared by RGB only
    ''' and alpha is ignored, and any other iPixelType returns 0.
    ''' </summary>
    Private Shared Function GetNonWhitePixel(ByVal objBmp As Bitmap, ByVal iPixelType As Integer) As Integer
        Dim objColor As Color
        Dim X As Integer
        Dim Y As Integer
        Select Case iPixelType
#Region "Top Pixel"
            Case 1
                For Y = 0 To objBmp.Height - 1
                    For X = 0 To objBmp.Width - 1
                        objColor = objBmp.GetPixel(X, Y)
                        ' FFFFFF is the hex value of white.
                        If Hex(objColor.R) & Hex(objColor.G) & Hex(objColor.B) <> "FFFFFF" Then
                            ' The top edge is reported one row above the first row with content,
                            ' but never below 0.
                            If Y = 0 Then
                                Return Y
                            Else
                                Return Y - 1
                            End If
                        End If
                    Next
                Next
#End Region
#Region "Left Pixel"
            Case 2
                For X = 0 To objBmp.Width - 1
                    For Y = 0 To objBmp.Height - 1
                        objColor = objBmp.GetPixel(X, Y)
                        ' FFFFFF is the hex value of white.
                        If Hex(objColor.R) & Hex(objColor.G) & Hex(objColor.B) <> "FFFFFF" Then
                            If X = 0 Then
                                Return X
                            Else
                                Return X - 1
                            End If
                        End If
                    Next
                Next
#End Region
#Region "Bottom Pixel"
            Case 3
                For Y = objBmp.Height - 1 To 0 Step -1
                    For X = 0 To objBmp.Width - 1
                        objColor = objBmp.GetPixel(X, Y)
                        ' FFFFFF is the hex value of white.
                        If Hex(objColor.R) & Hex(objColor.G) & Hex(objColor.B) <> "FFFFFF" Then
                            ' The bottom edge is reported one row below the last row with content,
                            ' and is capped at Height so the crop stays inside the bitmap.
                            If Y = objBmp.Height - 1 Then
                                Return objBmp.Height
                            Else
                                Return Y + 1
                            End If
                        End If
                    Next
                Next
#End Region
#Region "Right Pixel"
            Case 4
                For X = objBmp.Width - 1 To 0 Step -1
                    For Y = 0 To objBmp.Height - 1
                        objColor = objBmp.GetPixel(X, Y)
                        ' FFFFFF is the hex value of white.
                        If Hex(objColor.R) & Hex(objColor.G) & Hex(objColor.B) <> "FFFFFF" Then
                            ' The right edge is one column past the last column with content, and
                            ' is capped at Width.
                            If X = objBmp.Width - 1 Then
                                Return objBmp.Width
                            Else
                                Return X + 1
                            End If
                        End If
                    Next
                Next
#End Region
        End Select
        ' This is reached when no pixel is non-white, or when the scan type is unknown.
        Return 0
    End Function
    Private Sub ListViewHyDwExplorer_DragDrop(sender As Object, e As DragEventArgs) Handles ListViewExplorer.DragDrop
        ' The insertion mark placed by ListViewExplorer_DragOver decides where the dropped tile
        ' goes.
        Dim targetIndex As Integer = ListViewExplorer.InsertionMark.Index

        'If the insertion mark is not visible, exit this method.
        If targetIndex = -1 Then
            Exit Sub
        End If

        'If the insertion mark is to the right of the item with
        'the corresponding index, increment the target index.
        If ListViewExplorer.InsertionMark.AppearsAfterItem Then
            targetIndex += 1
        End If

        'Get the dragged ListViewItem from the DataObject.
        Dim draggedItem As ListViewItem = _
            CType(e.Data.GetData(GetType(System.Windows.Forms.ListViewItem)), _
                ListViewItem)
        'Insert a copy of the dragged item at the target index.
        'A copy must be inserted before the original item is removed
        'to preserve item index values.
        ListViewExplorer.Items.Insert(targetIndex, CType(draggedItem.Clone, ListViewItem))
        'Remove the original copy of the dragged item.
        ListViewExplorer.Items.Remove(draggedItem)
        ' After the tiles move, each tile's position is saved as its display order, and the
        ' current folder's page is reloaded so the tiles are rebuilt in the saved order.
        UpdateDispalyOrder()
        libSubsystemMenuData = Nothing
        libSubsystemMenuData = GetSubsystemMenuData()
        ' mvrFolderID selects which folder's page data is reloaded.
        Dim rs As DataTable = libSubsystemMenuData.GetPageData(mvrFolderID)
        PopulateImagesWithDisplayOrderInSubSys(mvrFolderID, rs, False, "")
    End Sub
    Private Sub ListViewHyDwExplorer_DragEnter(sender As Object, e As DragEventArgs) Handles ListViewExplorer.DragEnter
        e.Effect = e.AllowedEffect
    End Sub
    ''' <summary>
    ''' Saves the list order: the tile at index i gets display order i, keyed by the symbol name in
    ''' part 1 of its Tag record.
    ''' </summary>
    Private Sub UpdateDispalyOrder()
        libSubsystemMenuData = GetSubsystemMenuData()
        For i As Integer = 0 To ListViewExplorer.Items.Count - 1
            Dim listItem As Object = ListViewExplorer.Items(i).Tag
            Dim strArray As String = listItem
            Dim s() As String = strArray.Split("@")
            Dim SubSystemName As String = s(1)
            libSubsystemMenuData.UpdateDisplayOrder(i, SubSystemName)
        Next
        libSubsystemMenuData.Dispose()
        libSubsystemMenuData = Nothing
    End Sub
    Private Sub ListViewExplorer_DragOver(sender As Object, e As DragEventArgs) Handles ListViewExplorer.DragOver
        Dim pt As Point = ListViewExplorer.PointToClient(New Point(e.X, e.Y))
        ' NearestIndex gives -1 when the pointer is not near any tile, and the assignment below
        ' then hides the mark.
        Dim targetIndex As Integer = ListViewExplorer.InsertionMark.NearestIndex(pt)

        'If the cursor is not over an item, no target item is specified.
        If targetIndex > -1 Then
            'Determine whether the cursor is on the right or left 
            'half of the ListViewItem bounds.
            Dim itemBounds As Rectangle = ListViewExplorer.GetItemRect(targetIndex)

            ' The pointer's X position against the tile's midpoint chooses the side. For a tile at
            ' Left 100 with Width 40, X = 121 is past 120, so the mark shows after the item.
            If pt.X > itemBounds.Left + (itemBounds.Width / 2) Then
                ListViewExplorer.InsertionMark.AppearsAfterItem = True
            Else
                ListViewExplorer.InsertionMark.AppearsAfterItem = False
            End If
        End If

        'Set the location of the insertion mark. If you specify -1 for the
        'target index, the insertion mark will be hidden.
        ListViewExplorer.InsertionMark.Index = targetIndex
    End Sub

    Private Sub ListViewHyDwExplorer_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ListViewExplorer.ItemDrag
        ' A new drop target is created for each drag, and its SymbolDropedinTheDrawing event calls
        ' OnDropSymbol when the tile is dropped on the drawing.
        mDroptarget = New MyDropTarget
        AddHandler mDroptarget.SymbolDropedinTheDrawing, AddressOf OnDropSymbol
        ' The drag goes through AutoCAD's DoDragDrop with the first selected tile as its data, so
        ' a drop on the drawing arrives with that ListViewItem.
        Autodesk.AutoCAD.ApplicationServices.Application.DoDragDrop(Me, ListViewExplorer.SelectedItems(0), DragDropEffects.All, mDroptarget)
    End Sub

    ''' <summary>
    ''' Handles a tile dropped onto the drawing. It changes the drop's screen point to world
    ''' coordinates, finds the symbol's DWG, and stores the library name, path and insertion point
    ''' before it issues InsertManageSubSystem.
    ''' </summary>
    Public Sub OnDropSymbol(ByVal e As System.Windows.Forms.DragEventArgs)
        Dim ed As Editor = oDocsManager.MdiActiveDocument.Editor
        Try
            Dim point As System.Windows.Point = New System.Windows.Point(e.X, e.Y)
            ' The world point is computed in the viewport that is under the drop position.
            Dim p As Point3d = ed.PointToWorld(point, ed.GetViewportNumber(point))
            Dim SelectedListViewItem As ListViewItem = e.Data.GetData(GetType(System.Windows.Forms.ListViewItem))
            ' The DWG path comes from the dropped tile's "@" record.
            Dim SDrawingPath As String = GetSymbolPath(SelectedListViewItem.Tag.ToString)
            If IO.File.Exists(SDrawingPath) Then
                SelectedLibraryName = "Subsystems"
                SelectedSymbolName = SDrawingPath
                ' AskForSymbolInsertionPoint is set to False because the drop position already
                ' gives the insertion point.
                AskForSymbolInsertionPoint = False
                SymbolInsertionPoint = p
                ' The AutoCAD main window gets focus before the command string is sent.
                SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
                SendCommand("InsertManageSubSystem")
            Else
                ' When the DWG file does not exist, a message is shown and nothing is inserted.
                MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), , MsgCaption)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns the DWG path for a tile record, built with the same layout rules as DisplaySymbols
    ''' and based on TopLevelLibraryPath plus the record's relative directory (part 2).
    ''' </summary>
    Private Function GetSymbolPath(ByVal SymbolPathInfo As String) As String
        Dim SymbolPath() As String = SymbolPathInfo.Split("@")
        Dim sSymbolDwgname As String
        Dim SymbolGIFPath As String
        Dim SymbolsDirectory As String = TopLevelLibraryPath + SymbolPath(2)
        If Not SymbolPath(0).Trim = String.Empty Then
            sSymbolDwgname = SymbolsDirectory + "\" + SymbolPath(0) + "\" + SymbolPath(0) + "dwg" + "\" + SymbolPath(1) + ".dwg"             'Path of the Dwg file
            SymbolGIFPath = SymbolsDirectory + "\" + SymbolPath(0) + "\" + SymbolPath(0) + "gif" + "\" + SymbolPath(1)             'Path of the Gif folder
        Else
            sSymbolDwgname = SymbolsDirectory + "\dwg" + "\" + SymbolPath(1) + ".dwg"             'Path of the Dwg file
            SymbolGIFPath = SymbolsDirectory + "\gif" + "\" + SymbolPath(1)             'Path of the Gif folder
        End If
        Return sSymbolDwgname
    End Function
End Class
