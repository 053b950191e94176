Imports System.Data
Imports Autodesk.AutoCAD.DatabaseServices
Imports TalvaBex
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD_Utility
Imports System.IO
Imports Autodesk.AutoCAD.Windows
Imports System.Reflection


Partial Public Class ManageSymbol
    Inherits UserControl

#Region "---------------Library----------------"

    ''' <summary>
    ''' Runs whenever the library combo changes. It reads the library's row to set LibraryID,
    ''' rebuilds the folder tree and component types for that library, and stores the name as the
    ''' last used library. It then resets the folder and symbol buttons, because no folder or symbol
    ''' is selected after the reload.
    ''' </summary>
    Private Sub ComLibrary_SelectedIndexChanged(ByVal sender As Object, _
                                           ByVal e As System.EventArgs) Handles ComLibrary.SelectedIndexChanged
        ' Blank or whitespace-only text skips the whole reload, so the tree, LibraryID and buttons
        ' keep their previous state.
        If ComLibrary.Text.Trim <> String.Empty Then
            SelectedLibraryName = ComLibrary.Text.Trim

            Dim m_oUtility As New HyDrawCAD2024_Utility.CUtility()

            ' Cached menu data from the previous library is dropped here; the list view's
            ' drag-drop handler rebuilds it through GetMenuData before reading page data.
            libMenuData = Nothing
            Dim m_MenuStepData As New HyDrawGenData
            Dim m_dtblMenuStepInfo As DataTable
            m_dtblMenuStepInfo = m_MenuStepData.GetLibraryDetails(ComLibrary.Text)
            ' Rows(0) assumes GetLibraryDetails returns at least one row for the chosen name; an
            ' empty table makes this indexing throw before any UI state changes.
            Dim IsEval As Boolean = m_dtblMenuStepInfo.Rows(0)("IsEvalVersion")

            LibraryID = m_dtblMenuStepInfo.Rows(0)("ID")
            ' The data object is disposed as soon as LibraryID has been read, before the tree is
            ' rebuilt.
            m_MenuStepData.Dispose()
            ' Both branches set the same value, so tsbAddDWGSymbol ends up hidden whatever
            ' isChildLibrary returns.
            If isChildLibrary(ComLibrary.Text) Then
                tsbAddDWGSymbol.Visible = False
            Else
                tsbAddDWGSymbol.Visible = False
            End If
            PopulateTreeView(ComLibrary.Text)
            PopulateComponentType()
            ' SaveSetting writes to the per-user VB program settings store under "AppCAD2019",
            ' section "Type", key "Lib".
            SaveSetting("AppCAD2019", "Type", "Lib", ComLibrary.Text)
            SplitContainerLibrary.Panel1Collapsed = False
            LblHelpManage.Text = resManager.GetString("NavigateThroughSymbolLibrary")
            ' After a library switch only "add folder" stays available; rename and delete need a
            ' selected folder, and CreateNewFolder enables them again once a new node is selected.
            ClearDisplayedItems()
            Btn_AddNewFolder.Visible = True
            Btn_RenameFolder.Visible = False
            Btn_DeleteFolder.Visible = False
            Btn_EditSymbol.Visible = False
            Btn_DeleteSymbol.Visible = False
            tsbRenameFolder.Enabled = False
            tsbDeleteFolderBut.Enabled = False

        End If
    End Sub


    ''' <summary>
    ''' Shared by the button and the context menu. It needs write permission and a selected node,
    ''' and passes the node's Tag as NodeID and its parent's Tag as ParentNodeID to the edit dialog.
    ''' </summary>
    Private Sub RenameFolder(ByVal sender As Object, _
                              ByVal e As System.EventArgs) Handles Btn_RenameFolder.Click, RenameToolStripMenuItem.Click
        oUtility = New HyDrawCAD2024_Utility.CUtility()
        If oUtility.CheckDataWritePermission = True Then
            If Not TreeViewComponent.SelectedNode Is Nothing Then
                FEditUserMenuItem.SetResourceManager(resManager)
                Dim oFEditUserMenuItem As New FEditUserMenuItem(TreeViewComponent.SelectedNode.Text)
                If Not TreeViewComponent.SelectedNode Is Nothing Then
                    oFEditUserMenuItem.NodeID = TreeViewComponent.SelectedNode.Tag

                End If

                ' Root-level folders have no parent node, so ParentNodeID keeps whatever default
                ' the dialog holds.
                If Not TreeViewComponent.SelectedNode.Parent Is Nothing Then

                    oFEditUserMenuItem.ParentNodeID = TreeViewComponent.SelectedNode.Parent.Tag
                End If
                oFEditUserMenuItem.LibraryName = ComLibrary.Text.Trim
                oFEditUserMenuItem.ShowDialog()
                ' The node caption changes only when the dialog reports OK. LibraryChangedEvent is
                ' raised on both paths, including when the dialog is cancelled.
                If oFEditUserMenuItem.IsButtonOKClicked = True Then
                    TreeViewComponent.SelectedNode.Text = oFEditUserMenuItem.TextBoxName.Text
                End If
                RaiseEvent LibraryChangedEvent()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Shared by the toolbar button, the panel button and the context menu. Nothing is deleted
    ''' unless write permission passes, a node is selected and the user answers Yes.
    ''' </summary>
    Private Sub tsbDeleteFolder(ByVal sender As Object, _
                             ByVal e As System.EventArgs) Handles tsbDeleteFolderBut.Click, Btn_DeleteFolder.Click, DeleteToolStripMenuItem.Click
        oUtility = New HyDrawCAD2024_Utility.CUtility()
        If oUtility.CheckDataWritePermission = True Then
            If Not TreeViewComponent.SelectedNode Is Nothing Then
                Dim Result As MsgBoxResult
                Result = MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheFolder") & " " & TreeViewComponent.SelectedNode.Text & " " & resManager.GetString("AndItsContents"), MsgBoxStyle.YesNo, resManager.GetString("ManageSymbol"))
                If Result = MsgBoxResult.Yes Then
                    ' The stored folder is deleted while the node is still selected, because
                    ' DeleteFolderAndContents receives that node and the removal on the next line
                    ' uses SelectedNode.
                    DeleteFolderAndContents(TreeViewComponent.SelectedNode)
                    TreeViewComponent.Nodes.Remove(TreeViewComponent.SelectedNode)
                    RaiseEvent LibraryChangedEvent()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates a folder through the FNewUserMenuItem dialog. If a node is selected, its Tag becomes
    ''' the parent ID, so the new folder goes under the current selection.
    ''' </summary>
    Private Sub CreateNewFolder(ByVal sender As Object, _
                             ByVal e As System.EventArgs) Handles Btn_AddNewFolder.Click, AddNewFolderToolStripMenuItem.Click

        oUtility = New HyDrawCAD2024_Utility.CUtility()


        If oUtility.CheckDataWritePermission = True Then


            Dim oFNewUserMenuItem As FNewUserMenuItem
            FNewUserMenuItem.SetResourceManager(resManager)
            oFNewUserMenuItem = New FNewUserMenuItem()
            If Not TreeViewComponent.SelectedNode Is Nothing Then
                oFNewUserMenuItem.ParentNodeID = TreeViewComponent.SelectedNode.Tag
            End If

            oFNewUserMenuItem.LibraryName = ComLibrary.Text.Trim
            If oFNewUserMenuItem.ShowDialog = Windows.Forms.DialogResult.OK Then

                Dim Node As TreeNode
                ' A positive ParentNodeID adds the node under the selected node and expands it.
                ' Otherwise the node is added at the root. In both cases the new node becomes the
                ' selection.
                If oFNewUserMenuItem.ParentNodeID > 0 Then

                    Node = TreeViewComponent.SelectedNode.Nodes.Add(oFNewUserMenuItem.TextBoxNodeName.Text)
                    TreeViewComponent.SelectedNode.Expand()
                    TreeViewComponent.SelectedNode = Node


                Else
                    Node = TreeViewComponent.Nodes.Add(oFNewUserMenuItem.TextBoxNodeName.Text)
                    TreeViewComponent.SelectedNode = Node

                End If
                ' The Tag holds the folder ID returned by the dialog; SelectNodeByTag and
                ' ExpandNodes later match tree nodes against this value.
                Node.Tag = oFNewUserMenuItem.NodeID
                ' The new node is selected, so rename and delete become valid toolbar actions.
                tsbRenameFolder.Enabled = True
                tsbDeleteFolderBut.Enabled = True
                RaiseEvent LibraryChangedEvent()
            End If
        End If


    End Sub


    ''' <summary>
    ''' Reuses the context menu's delete logic by calling PerformClick on its item, then calls
    ''' ControlListViewClick with both flags False.
    ''' </summary>
    Private Sub Btn_DeleteSymbol_Clicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_DeleteSymbol.Click
        DeleteSymbolToolStripMenuItem.PerformClick()
        ControlListViewClick(False, False)
    End Sub

    Private Sub ComboBoxCompType_SelectedIndexChanged(ByVal sender As Object, _
                                          ByVal e As System.EventArgs) Handles ComboBoxCompType.SelectedIndexChanged

        ' ComponentType always mirrors the visible text of the combo, not its selected index.
        ComponentType = ComboBoxCompType.Text
    End Sub

    Private Sub oActiveDocument_ImpliedSelectionChanged(ByVal sender As Object, _
                                                        ByVal e As System.EventArgs) Handles oActiveDocument.ImpliedSelectionChanged
        'When selection is changed on cAD editor set SelectedEntities
        Dim rPs As PromptSelectionResult = oActiveDocument.Editor.SelectImplied

        ' Only an OK status updates SelectedEntities; any other status leaves the previously
        ' stored ObjectIds in place.
        If rPs.Status = PromptStatus.OK Then
            SelectedEntities = rPs.Value.GetObjectIds()
        End If
    End Sub

    ''' <summary>
    ''' Runs a symbol search for the current library from the component type combo and the model
    ''' code box. It clears the list and tree selection first, and keeps the search button disabled
    ''' until the results are shown.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As Object, _
                                ByVal e As System.EventArgs) Handles BtnSearch.Click
        ListViewExplorer.Items.Clear()
        TreeViewComponent.SelectedNode = Nothing
        LblHelpManage.Text = InsertStatusMsg
        SearchedFrom = "SEARCH"

        BtnSearch.Enabled = False
        Dim DbName As String = String.Empty
        Dim Groupname As String = String.Empty
        SelectedLibraryName = ComLibrary.Text
        GetDatabaseNamebyLibraryName(SelectedLibraryName, DbName, Groupname)
        ' The group name returned for the library is appended to SymbolLibraryPath to form the
        ' folder that SymbolLibraryData opens.
        Groupname = oUtility.SymbolLibraryPath & Groupname
        Dim oSymbolLibraryData As New SymbolLibraryData(Groupname)

        Dim oComponentData As New ComponentData


        Dim ApplicationID As Integer = GetApplicationIDFromString(SelectedLibraryName)

        ' -1 marks "no type chosen". It is passed on unchanged when the combo text is blank.
        Dim ComponenTypeID As Integer = -1
        If ComboCompSearch.Text.Trim <> String.Empty Then
            ComponenTypeID = oComponentData.GetCompTypeIDFromCompType(ComboCompSearch.SelectedItem, ApplicationID)
            ComboBoxCompType.Text = ComboCompSearch.Text
        End If


        Dim DT As DataTable = Nothing
        ' Three cases choose the query. Code plus a specific type uses the linked lookup. No code
        ' plus a specific type searches by type ID. Code plus "all types" matches a partial model
        ' code. Blank text counts as a specific type, so code "P10" with a blank combo takes the
        ' first branch with type ID -1. No code with "all types" leaves DT as Nothing.
        If TxtModelCode.Text.Trim <> String.Empty And ComboCompSearch.Text.Trim <> resManager.GetString("AllComponentTypes") Then
            DT = oComponentData.GetSymbolsLinkedToModelCodeAndCompType(TxtModelCode.Text.Trim, ComponenTypeID)

        ElseIf TxtModelCode.Text.Trim = String.Empty And ComboCompSearch.Text.Trim <> resManager.GetString("AllComponentTypes") Then
            DT = oSymbolLibraryData.SearchSymbols(New Integer() {ComponenTypeID})

        ElseIf TxtModelCode.Text.Trim <> String.Empty And ComboCompSearch.Text.Trim = resManager.GetString("AllComponentTypes") Then
            DT = oComponentData.GetSymbolNamesFromPartialModelCode(TxtModelCode.Text.Trim)

        End If
        ' The component data object is released once DT has been fetched; the table stays usable
        ' afterwards.
        oComponentData.Dispose()
        oComponentData = Nothing
        If Not DT Is Nothing Then
            Dim Numrows As Integer
            ' An empty table and a Nothing table both end in the same "no result" message, and the
            ' list stays empty because it was cleared at the start.
            If DT.Rows.Count = 0 Then
                MsgBox(resManager.GetString("SearchIsCompleteThereIsNoResultToDisplay") + Environment.NewLine + resManager.GetString("ChangeTheSearchCriteriaAndTryAgain"), , MsgCaption)
            Else
                Numrows = DT.Rows.Count
                PopulateSymbols(DT, False)
                SplitContainerLibrary.Panel1Collapsed = False
                SplitContainerLibrary.Panel2Collapsed = False
                ' Search results show the list but collapse the symbol detail pane and hide
                ' Btn_Add; ExpandNodes shows Btn_Add again once a result is located in the tree.
                SplitContainerSymbol.Panel2Collapsed = True
                Btn_Add.Visible = False
            End If
        Else
            MsgBox(resManager.GetString("SearchIsCompleteThereIsNoResultToDisplay") + Environment.NewLine + resManager.GetString("ChangeTheSearchCriteriaAndTryAgain"), , MsgCaption)
        End If

        oSymbolLibraryData.Dispose()
        oSymbolLibraryData = Nothing
        BtnSearch.Visible = True
        BtnSearch.Enabled = True
        BtnClear.Visible = True
        BtnClear.Enabled = True

    End Sub

    ''' <summary>
    ''' Resets the search inputs to index 0 and an empty model code, clears the displayed items and
    ''' deselects the tree. The search button stays disabled after this.
    ''' </summary>
    Private Sub BtnClear_Click(ByVal sender As Object, _
                               ByVal e As System.EventArgs) Handles BtnClear.Click

        ComboCompSearch.SelectedIndex = 0
        TxtModelCode.Text = String.Empty
        BtnSearch.Enabled = False
        ClearDisplayedItems()

        TreeViewComponent.SelectedNode = Nothing
    End Sub


    ''' <summary>
    ''' Depth-first search for the node whose Tag equals Tag. A match is selected only if it differs
    ''' from the current selection, and mvrFolderID is updated with it. Results from the recursive
    ''' calls are ignored, so a miss at this level returns False by the Function default even if a
    ''' descendant matched. Children of a matching node are not searched.
    ''' </summary>
    Private Function SelectNodeByTag(ByVal node As System.Windows.Forms.TreeNode, _
                                     ByVal Tag As String) As Boolean
        If node.Tag = Tag Then
            If TreeViewComponent.SelectedNode Is Nothing Then
                node.TreeView.SelectedNode = node
                mvrFolderID = node.Tag
            Else
                If TreeViewComponent.SelectedNode.Equals(node) Then
                Else
                    node.TreeView.SelectedNode = node
                    mvrFolderID = node.Tag
                End If
            End If

            Return True
        Else
            If node.Nodes.Count > 0 Then
                For Each n As TreeNode In node.Nodes
                    SelectNodeByTag(n, Tag)
                Next

            End If
        End If


    End Function


    Private Sub PanelMain_Resize(ByVal sender As Object, _
                                 ByVal e As System.EventArgs) Handles PanelMain.Resize

        Dim controlWidth As Double = Me.Size.Width
        ' The Double is implicitly converted to the Integer SplitterDistance with banker's
        ' rounding, so width 301 gives 150.5 and then 150.
        Me.SplitContainerLibrary.SplitterDistance = controlWidth / 2
    End Sub

    ''' <summary>
    ''' Expand Node for selected Symbol
    ''' </summary>
    ''' <param name="strDrawingName">Symbol Name</param>
    Private Sub ExpandNodes(ByRef strDrawingName As String)
        ' Finds the tree folder that holds the selected list item. The symbol name is returned
        ' through strDrawingName and also copied to the clipboard.
        Dim lvi As ListViewItem

        ' Indexing SelectedItems with nothing selected throws. The catch turns that into Nothing,
        ' so the method then does nothing.
        Try
            lvi = ListViewExplorer.SelectedItems(0)

        Catch
            lvi = Nothing
        End Try

        Dim Tokens() As String
        If Not lvi Is Nothing Then
            'for Database Symbol changes
            Tokens = lvi.Tag.ToString.Split(CChar("@"))
            strDrawingName = Tokens(1)
            Clipboard.SetText(strDrawingName)

            Dim DbName As String = String.Empty
            Dim Groupname As String = String.Empty

            GetDatabaseNamebyLibraryName(SelectedLibraryName, DbName, Groupname)
            Groupname = oUtility.SymbolLibraryPath & Groupname
            Dim oSymbolLibraryData As New SymbolLibraryData(Groupname)
            Dim SymbolNodeID As Integer = oSymbolLibraryData.GetSymbolNodeID(strDrawingName)
            oSymbolLibraryData.Dispose()

            ' The tree is collapsed before the search, so only the path to the node selected
            ' afterwards is opened.
            TreeViewComponent.CollapseAll()

            ' A matching root node is selected directly and ends the loop. Each non-matching root
            ' is searched recursively, and the loop goes on to later roots even after a recursive
            ' match.
            For Each Node As TreeNode In TreeViewComponent.Nodes


                If Node.Tag = SymbolNodeID Then

                    If TreeViewComponent.SelectedNode Is Nothing Then
                        Node.TreeView.SelectedNode = Node
                        mvrFolderID = Node.Tag
                        Exit For
                    Else

                        If TreeViewComponent.SelectedNode.Equals(Node) Then
                            Exit For
                        Else
                            Node.TreeView.SelectedNode = Node
                            mvrFolderID = Node.Tag
                            Exit For
                        End If

                    End If
                Else


                    SelectNodeByTag(Node, SymbolNodeID)


                End If
            Next
            ' Showing Btn_Add reverses the hiding done by btnSearch_Click.
            Btn_Add.Visible = True
        End If

    End Sub


    ''' <summary>
    ''' The drop label shows a working message while AddSymbolDragDrop runs, then returns to its
    ''' click prompt. The help label keeps the "Adding" text afterwards.
    ''' </summary>
    Private Sub LblDropSymbol_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles LblDropSymbol.DragDrop
        LblDropSymbol.Text = "Adding Symbol to Library"
        AddSymbolDragDrop()
        LblDropSymbol.Text = "Drag And Drop" & vbCrLf & "Or" & vbCrLf & "Click Here" & vbCrLf & "To Add Symbol"
        LblHelpManage.Text = "Adding Symbol to Library"
    End Sub

    Private Sub Label3_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles LblDropSymbol.DragEnter
        ' Move is offered for any dragged data; the payload is not checked here.
        e.Effect = System.Windows.Forms.DragDropEffects.Move
        LblDropSymbol.Text = "Drop It!"
        LblHelpManage.Text = "Drop the Symbol to add it to the Library"
    End Sub

    Private Sub LblDropSymbol_DragLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LblDropSymbol.DragLeave
        ' Leaving the label restores a shorter prompt and the insert status message for the help
        ' label.
        LblDropSymbol.Text = "Drag And Drop Symbol" & vbCrLf & "Here to Add"
        LblHelpManage.Text = InsertStatusMsg

    End Sub

    ''' <summary>
    ''' Displays Symbols in Explorer in Symbol LIbrary
    ''' </summary>
    ''' <param name="LibrarayPath">Library Path</param>
    ''' <param name="symbolsNames">Symbol names</param>
    ''' <param name="IsSelected">If true:Node is expanded and selected
    ''' symbol is selected in explorer
    ''' </param>
    Public Sub DisplaySymbols(ByVal LibrarayPath As String, ByVal symbolsNames() As String, Optional ByVal IsSelected As Boolean = False, Optional ByVal SelectedSymbolName As String = "")
        ' Index into symbolsNames of the entry whose name matches SelectedSymbolName. It stays 0
        ' when nothing matches, which selects the first item.
        Dim ItemSelected As Integer = 0
        ListViewExplorer.Items.Clear()
        ' A one-element array shows only the missing-symbol placeholder. Both loops below stop at
        ' Length - 2, so the last array element is never displayed.
        If symbolsNames.Length = 1 Then
            DisplayMissingImage(symbolsNames(0))
            Exit Sub
        End If

        Dim gifpath As String

        Dim oImageList As New System.Windows.Forms.ImageList()
        Dim i As Integer

        ' The first pass only measures. Tile and image-list sizes start at 32x32 and grow to the
        ' largest trimmed thumbnail, capped at 256 per side. Trimmed sizes 40x20 and 300x100 give
        ' 256x100.
        Dim WidthMin As Integer = 32
        Dim HeightMin As Integer = 32
        Dim HorzDiff As Integer = 0
        Dim VertDiff As Integer = 0
        oImageList.ColorDepth = ColorDepth.Depth32Bit
        Dim Path As String
        For i = 0 To symbolsNames.Length - 2

            If symbolsNames(i) Is Nothing Then
                Continue For
            End If

            Dim Tokens As String() = symbolsNames(i).Split(CChar("@"))
            ' Tokens: 0 is the subfolder, 1 the symbol name, 2 the path under LibrarayPath, and an
            ' optional 3 the folder ID.
            gifpath = LibrarayPath & Tokens(2).Trim
            Dim strDwgPath As String

            If Tokens.Length > 3 Then
                ' mvrFolderID is overwritten for each entry that has a fourth token, so the last
                ' such entry decides its value.
                mvrFolderID = CType(Tokens(3), Integer)
            End If
            ' With subfolder "Valves" and name "V1" the GIF is <path>\Valves\Valvesgif\V1.gif.
            ' With no subfolder it is <path>\gif\V1.gif. The DWG path follows the same pattern.
            If Not Tokens(0).Trim = String.Empty Then
                Path = gifpath & "\" & Tokens(0) & "\" & Tokens(0) & "gif\" + Tokens(1) & ".gif"
                strDwgPath = gifpath & "\" & Tokens(0) & "\" & Tokens(0) & "dwg\" + Tokens(1) & ".dwg"

            Else
                Path = gifpath & "\gif\" + Tokens(1) & ".gif"
                strDwgPath = gifpath & "\dwg\" + Tokens(1) & ".dwg"

            End If


            If IO.File.Exists(Path) Then


                Dim img As Image
                Using fs As New System.IO.FileStream(Path, _
                                                 IO.FileMode.Open, _
                                                 IO.FileAccess.Read)
                    ' The stream is closed right after trimming. RemoveWhiteSpaceFromImage copies the
                    ' pixels into a new Bitmap, so the returned image does not depend on the stream.
                    Using srcImage As Image = Image.FromStream(fs)
                        img = RemoveWhiteSpaceFromImage(srcImage)
                    End Using
                    fs.Close()
                    fs.Dispose()
                End Using

                Dim TempWidth = img.Width
                Dim TempHeight = img.Height
                img.Dispose()
                If TempWidth > 256 Then

                    TempWidth = 256
                End If
                If TempHeight > 256 Then
                    TempHeight = 256
                End If
                If TempWidth > WidthMin Then
                    WidthMin = TempWidth
                End If
                If TempHeight > HeightMin Then
                    HeightMin = TempHeight
                End If
            End If
        Next

        ListViewExplorer.View = View.Tile
        ' Tiles get 10 pixels of padding around the common image size, for example 266x110 for a
        ' 256x100 image size.
        ListViewExplorer.TileSize = New Size(WidthMin + 10, HeightMin + 10)
        oImageList.ImageSize = New Size(WidthMin, HeightMin)
        For i = 0 To symbolsNames.Length - 2

            If symbolsNames(i) Is Nothing Then
                Continue For
            End If

            Dim Tokens As String() = symbolsNames(i).Split(CChar("@"))
            ' The name is upper-cased before comparing, so a match needs SelectedSymbolName in
            ' upper case.
            If Tokens(1).ToUpper.Equals(SelectedSymbolName) Then
                ItemSelected = i

            End If
            gifpath = (LibrarayPath & Tokens(2).Trim)

            If Tokens.Length > 3 Then
                mvrFolderID = CType(Tokens(3), Integer)
            End If
            Dim strDwgPath As String

            If Not Tokens(0).Trim = String.Empty Then
                Path = gifpath & "\" & Tokens(0) & "\" & Tokens(0) & "gif\" + Tokens(1) & ".gif"
                strDwgPath = gifpath & "\" & Tokens(0) & "\" & Tokens(0) & "dwg\" + Tokens(1) & ".dwg"

            Else
                Path = gifpath & "\gif\" + Tokens(1) & ".gif"
                strDwgPath = gifpath & "\dwg\" + Tokens(1) & ".dwg"

            End If

            If IO.File.Exists(Path) Then
                Dim img As Image
                Using fs As New System.IO.FileStream(Path, _
                                                IO.FileMode.Open, _
                                                IO.FileAccess.Read)
                    Using srcImage As Image = Image.FromStream(fs)
                        img = RemoveWhiteSpaceFromImage(srcImage)
                    End Using
                    fs.Close()
                    fs.Dispose()
                End Using
                ' Each thumbnail is drawn onto a canvas of the common size, so every entry in the
                ' image list matches ImageSize.
                Dim oBitMap As New Bitmap(WidthMin, HeightMin)

                Dim oWorkingGraphics As Graphics = _
                              Graphics.FromImage(oBitMap)

                ' Images that fit are drawn unscaled at the top-left. Larger ones use the smaller
                ' of the width and height ratios: 300x100 into 256x100 gives 0.853 and a 255x84
                ' drawing.
                If img.Width <= WidthMin _
                    And img.Height <= HeightMin Then

                    oWorkingGraphics.DrawImage(img, 0, 0)
                Else
                    Dim scale As Double = _
                         WidthMin / CDbl(img.Width)
                    If scale > _
                            HeightMin / CDbl(img.Height) Then
                        scale = HeightMin / CDbl(img.Height)
                    End If

                    oWorkingGraphics.DrawImage(img, _
                                               0, 0, CInt(img.Width * scale) - 1, CInt(img.Height * scale) - 1)

                End If
                oWorkingGraphics.Dispose()
                oImageList.Images.Add(oBitMap)
                img.Dispose()

                ' The loop index i is used as the item's image index, and the full token string is
                ' kept in Tag for ExpandNodes, UpdateDispalyOrder and drag-and-drop.
                Dim Item As New ListViewItem("", i)

                Item.Tag = symbolsNames(i)
                Item.Text = String.Empty
                ListViewExplorer.Items.Add(Item)


            Else
                ' A missing GIF still gets an item and an image entry, drawn from the
                ' MissingSymbol resource at its own size, so item and image positions stay
                ' aligned.
                Dim imgMissing As Image = My.Resources.MissingSymbol

                Dim oBitMap As New Bitmap(WidthMin, HeightMin)
                Dim oWorkingGraphics As Graphics = _
                              Graphics.FromImage(oBitMap)

                oWorkingGraphics.DrawImage(imgMissing, _
                                           New Point(0, 0))
                oWorkingGraphics.Dispose()

                oImageList.Images.Add(oBitMap)


                Dim Item As New ListViewItem("", i)
                Item.Tag = symbolsNames(i)
                Item.Text = String.Empty
                ListViewExplorer.Items.Add(Item)
            End If
        Next


        ListViewExplorer.LargeImageList = oImageList


        ' With IsSelected, an empty SelectedSymbolName selects the last item. Otherwise the item
        ' at ItemSelected is scrolled into view, focused and selected.
        If IsSelected Then
            ListViewExplorer.Select()
            If SelectedSymbolName = "" Then
                Dim count As Integer = ListViewExplorer.Items.Count - 1
                ListViewExplorer.EnsureVisible(count)
                ListViewExplorer.Items(count).Selected = True
            Else
                ListViewExplorer.EnsureVisible(ItemSelected)
                ListViewExplorer.Items(ItemSelected).Focused = True
                ListViewExplorer.Items(ItemSelected).Selected = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Shows a single placeholder item with image index 0 and no Tag. It adds to the existing
    ''' items; DisplaySymbols clears the list before calling it.
    ''' </summary>
    Private Sub DisplayMissingImage(ByVal symbolsNames As String)
        Dim oImageList As New System.Windows.Forms.ImageList()

        Dim WidthMin As Integer = 32
        Dim HeightMin As Integer = 32

        Dim imgMissing As Image = My.Resources.MissingSymbol

        Dim oBitMap As New Bitmap(WidthMin, HeightMin)
        Dim oWorkingGraphics As Graphics = Graphics.FromImage(oBitMap)

        oWorkingGraphics.DrawImage(imgMissing, _
                                   New Point(0, 0))
        oWorkingGraphics.Dispose()

        oImageList.Images.Add(oBitMap)


        Dim Item As New ListViewItem("", 0)
        Item.Text = String.Empty


        ListViewExplorer.Items.Add(Item)
        ListViewExplorer.LargeImageList = oImageList
    End Sub


    ''' <summary>
    ''' Crops a thumbnail to its non-white content plus about a one-pixel margin. Each bound comes
    ''' from one scan direction of GetNonWhitePixel. A zero-width or zero-height image reaches no
    ''' Return, so the function yields Nothing.
    ''' </summary>
    Private Shared Function RemoveWhiteSpaceFromImage(ByVal myImage As Image) As Bitmap
        If myImage.Height <> 0 And _
            myImage.Width <> 0 Then

            Dim workingImage As Bitmap = _
            New Bitmap(myImage)

            ' Get the necessary bounds:
            Dim bottomBound As Integer = _
               GetNonWhitePixel(workingImage, 3)
            Dim leftBound As Integer = _
               GetNonWhitePixel(workingImage, 2)
            Dim topBound As Integer = _
               GetNonWhitePixel(workingImage, 1)
            Dim rightBound As Integer = _
               GetNonWhitePixel(workingImage, 4)

            Try

                ' Example on a 10x10 image whose non-white pixels fill rows 3–5 and columns 2–6:
                ' top 2, left 1, bottom 6, right 7. That gives Rectangle(1, 2, 6, 4), covering
                ' columns 1–6 and rows 2–5.
                Dim rectImage As Rectangle = _
                             New Rectangle(leftBound, _
                                                    topBound, _
                                                    rightBound - _
                                                    leftBound, _
                                                    bottomBound - _
                                                    topBound)

                ' Clone keeps the source pixel format. An empty crop area or an AutoCAD runtime
                ' exception falls back to the uncropped copy.
                If rectImage.Width <= 0 Or rectImage.Height <= 0 Then
                    Return workingImage
                End If
                Dim croppedImage As Bitmap = workingImage.Clone(rectImage, workingImage.PixelFormat)
                workingImage.Dispose()
                Return croppedImage
            Catch ex As Autodesk.AutoCAD.Runtime.Exception

                Return workingImage
            End Try

        End If
    End Function

    ''' <summary>
    ''' The direction comments inside the cases do not match the scans. Going by the code: 1 scans
    ''' rows top-down, 2 columns left-to-right, 3 rows bottom-up, 4 columns right-to-left. 1 and 2
    ''' return one before the first non-white line, floored at 0. 3 and 4 return one past it, which
    ''' is Height or Width when it is the edge line. Any other type, or an all-white image, returns
    ''' 0.
    ''' </summary>
    Private Shared Function GetNonWhitePixel(ByVal objBmp As Bitmap, ByVal iPixelType As Integer) As Integer


        'Deals with our strategy:
        'Left to Right (column by column)
        'Top to Bottom (row by row)
        'Right to Left (column by column)
        'Bottom Top (row by row)
        Dim iXCoordinate As Integer
        Dim iYCoordinate As Integer
        Dim currentPixel As Color

        Select Case iPixelType

            Case 1
                'Bottom Top
                For iYCoordinate = 0 To objBmp.Height - 1

                    For iXCoordinate = 0 To objBmp.Width - 1

                        currentPixel = objBmp.GetPixel(iXCoordinate, _
                                                       iYCoordinate)
                        ' Each channel turns into one or two hex digits, so the text equals
                        ' "FFFFFF" only when R, G and B are all 255. Alpha is ignored, so
                        ' transparent white counts as white and transparent black does not.
                        If CStr(Hex(currentPixel.R)) + CStr(Hex _
                           (currentPixel.G)) + CStr(Hex(currentPixel.B)) _
                           <> "FFFFFF" Then

                            If iYCoordinate = 0 Then
                                Return iYCoordinate
                            Else
                                Return iYCoordinate - 1
                            End If

                        End If

                    Next

                Next
                Exit Select

            Case 2
                ' Left to right

                For iXCoordinate = 0 To objBmp.Width - 1

                    For iYCoordinate = 0 To objBmp.Height - 1

                        currentPixel = objBmp.GetPixel(iXCoordinate, _
                                                   iYCoordinate)
                        If CStr(Hex(currentPixel.R)) + CStr(Hex _
                           (currentPixel.G)) + CStr(Hex(currentPixel.B)) _
                           <> "FFFFFF" Then

                            If iXCoordinate = 0 Then
                                Return iXCoordinate
                            Else
                                Return iXCoordinate - 1
                            End If

                        End If

                    Next

                Next
                Exit Select

            Case 3
                'Top to Bottom

                For iYCoordinate = objBmp.Height - 1 To 0 Step -1

                    For iXCoordinate = 0 To objBmp.Width - 1

                        currentPixel = objBmp.GetPixel(iXCoordinate, _
                                                       iYCoordinate)
                        If CStr(Hex(currentPixel.R)) + CStr(Hex _
                           (currentPixel.G)) + CStr(Hex(currentPixel.B)) _
                           <> "FFFFFF" Then

                            If iYCoordinate = objBmp.Height - 1 Then
                                Return objBmp.Height
                            Else
                                Return iYCoordinate + 1
                            End If

                        End If

                    Next

                Next
                Exit Select

            Case 4
                'Right to left

                For iXCoordinate = objBmp.Width - 1 To 0 Step -1

                    For iYCoordinate = 0 To objBmp.Height - 1

                        currentPixel = objBmp.GetPixel(iXCoordinate, _
                                                       iYCoordinate)
                        If CStr(Hex(currentPixel.R)) + CStr(Hex _
                           (currentPixel.G)) + CStr(Hex(currentPixel.B)) _
                           <> "FFFFFF" Then

                            If iXCoordinate = objBmp.Width - 1 Then
                                Return objBmp.Width
                            Else
                                Return iXCoordinate + 1
                            End If

                        End If

                    Next

                Next
                Exit Select

        End Select

        Return 0
    End Function

    Private Sub ListViewExplorer_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewExplorer.DragLeave
        ' Remove the insertion mark when the drag-operation leaves the control
        ListViewExplorer.InsertionMark.Index = -1
    End Sub

    ''' <summary>
    ''' Keeps the insertion mark at the nearest tile during a drag inside the list; the DragDrop
    ''' handler reads the mark's Index and AppearsAfterItem.
    ''' </summary>
    Private Sub ListViewExplorer_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewExplorer.DragOver
        ' Retrieve the client coordinates of the mouse pointer.
        Dim targetPoint As Point = ListViewExplorer.PointToClient(New Point(e.X, e.Y))

        ' Retrieve the index of the item closest to the mouse pointer.
        Dim targetIndex As Integer = ListViewExplorer.InsertionMark.NearestIndex(targetPoint)

        ' Confirm that the mouse pointer is not over the dragged item.
        If targetIndex > -1 Then
            ' Determine whether the mouse pointer is to the left or 
            ' the right of the midpoint of the closest item and set 
            ' the InsertionMark.AppearsAfterItem property accordingly.
            Dim itemBounds As Rectangle = ListViewExplorer.GetItemRect(targetIndex)
            If targetPoint.X > itemBounds.Left + (itemBounds.Width / 2) Then
                ListViewExplorer.InsertionMark.AppearsAfterItem = True
            Else
                ListViewExplorer.InsertionMark.AppearsAfterItem = False
            End If
        End If

        ' Set the location of the insertion mark. If the mouse is 
        ' over the dragged item, the targetIndex value is -1 and 
        ' the insertion mark disappears.
        ListViewExplorer.InsertionMark.Index = targetIndex
    End Sub

    ''' <summary>
    ''' Starts the drag through AutoCAD's Application.DoDragDrop with the first selected
    ''' ListViewItem as data. A drop in the drawing raises SymbolDropedinTheDrawing on the target,
    ''' and a drop back on the list arrives in ListViewHyDwExplorer_DragDrop as a ListViewItem.
    ''' </summary>
    Private Sub ListViewHyDwExplorer_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ListViewExplorer.ItemDrag


        ' Start the drag-and-drop operation with a cloned copy of the node.

        mDroptarget = New MyDropTarget()

        AddHandler mDroptarget.SymbolDropedinTheDrawing, AddressOf Me.OnDropSymbol

        Autodesk.AutoCAD.ApplicationServices.Application.DoDragDrop(Me, ListViewExplorer.SelectedItems(0), DragDropEffects.All, mDroptarget)
    End Sub

    Private Sub ListViewHyDwExplorer_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewExplorer.DragDrop
        ' Retrieve the index of the insertion mark; 
        Dim targetIndex As Integer = ListViewExplorer.InsertionMark.Index

        ' If the insertion mark is not visible, exit the method.
        If targetIndex = -1 Then
            Return
        End If

        ' If the insertion mark is to the right of the item with 
        ' the corresponding index, increment the target index.
        If ListViewExplorer.InsertionMark.AppearsAfterItem Then
            ' Moving item A at 0 to after item C at 2 gives 3. A clone goes in at 3
            ' ([A,B,C,A',D]), then removing A leaves [B,C,A',D].
            targetIndex += 1
        End If

        ' Retrieve the dragged item.
        Dim targetitem As ListViewItem = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)
        If targetitem Is Nothing Then
            Return
        End If

        ' Insert a copy of the dragged item at the target index.
        ' A copy must be inserted before the original item is removed
        ' to preserve item index values. 
        ListViewExplorer.Items.Insert(targetIndex, CType(targetitem.Clone(), ListViewItem))

        ' Remove the original copy of the dragged item.
        ListViewExplorer.Items.Remove(targetitem)
        ' The new order is saved before the page is reloaded, so the refreshed display reflects
        ' the saved order.
        UpdateDispalyOrder()

        ' Menu data is fetched again and the page for mvrFolderID is redrawn. mvrFolderID holds
        ' the folder last set by DisplaySymbols or by tree selection.
        libMenuData = Nothing
        libMenuData = GetMenuData()
        Dim m_dtblMenuStepInfo As DataTable
        m_dtblMenuStepInfo = libMenuData.GetPageData(mvrFolderID)
        PopulateImagesWithDisplayOrder(mvrFolderID, m_dtblMenuStepInfo, "Hydraulic", False, "")

    End Sub

    Private Sub ListViewHyDwExplorer_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewExplorer.DragEnter
        ' Accepts whatever effect the drag source allows, so both in-list moves and the AutoCAD
        ' drag started in ItemDrag are accepted.
        e.Effect = e.AllowedEffect
    End Sub

    ''' <summary>
    ''' Writes each item's current list position as its display order, keyed by the symbol name in
    ''' Tag token 1. A list [B,C,A] stores B=0, C=1, A=2.
    ''' </summary>
    Private Sub UpdateDispalyOrder()
        'Update Display Order
        Dim Groupname As String = String.Empty
        Dim DbName As String = String.Empty
        GetDatabaseNamebyLibraryName(SelectedLibraryName, DbName, Groupname)
        Groupname = oUtility.SymbolLibraryPath & Groupname

        Dim oSymbolLibraryData As New SymbolLibraryData(Groupname)
        For n As Integer = 0 To ListViewExplorer.Items.Count - 1

            Dim ItemText As String = CStr(ListViewExplorer.Items(n).Tag).Split(CChar("@"))(1)
            oSymbolLibraryData.UpdateDisplayOrder(n, ItemText)
        Next
        oSymbolLibraryData.Dispose()
        oSymbolLibraryData = Nothing
    End Sub

#End Region

End Class
