Imports System.ComponentModel
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.Caching
Imports HyDraw_Add_Symbols
Imports HyDraw_Add_Symbols.HyDraw_Add_Symbols
Imports HyDrawCADTools
Imports HyDrawCADTools.DESIGN_PARAMETERS.HyDraw_DesignParameters
Imports HyDrawCADTools.HyDrawLog
Imports TalvaBex
Imports CalvaTec
Imports HyDrawControls
Imports HyDrawLibraryManager_Utility
Imports TalvaBex.HyDrawDataService
Imports HyDrawSystem
Imports SearchAndNavigator
Imports VESTDataGridViewAutoFilter.DataGridDropDownFilter
Imports VESTDataGridViewAutoFilter.VESTData

Partial Public Class LibraryExplorer
    Inherits UserControl

    ''' <summary>
    ''' Turns a flat node table (columns NodeID, ParentID, NodeName) into the component or subsystem
    ''' tree. It first loads every row into the shared oCNodeData, because PopulateChildNode reads
    ''' that field. It then attaches each root and its whole subtree. In online catalogue mode it
    ''' also collects childless roots whose images are not cached and fetches them in one batch.
    ''' </summary>
    Private Sub PopulateSearchTreeView(ByVal pagaDataTable As System.Data.DataTable, ByVal IsSubsys As Boolean)
        'pagaDataTable contains drawing list
        oCNodeData = New CNodeData
        Dim nodeID As String
        Dim parentID As String = String.Empty

        If Not pagaDataTable Is Nothing Then
            For i As Integer = 0 To pagaDataTable.Rows.Count - 1
                ' Rows are loaded in table order. CNodeData is later read back with 1-based
                ' indexes, so the first row becomes index 1.
                nodeID = pagaDataTable.Rows(i)("NodeID")
                ' A missing ParentID column throws ArgumentException, and a DBNull value cannot
                ' convert to String. Both are caught here, and the row is stored with an empty
                ' parent.
                Try
                    parentID = pagaDataTable.Rows(i)("ParentID")
                Catch
                    parentID = String.Empty
                End Try
                oCNodeData.AddNode(nodeID, parentID, pagaDataTable.Rows(i)("NodeName"), pagaDataTable.Rows(i)("NodeID"))

            Next

        End If

        ' Only the target tree is cleared, so building the subsystem tree leaves the component
        ' tree intact and the reverse.
        If IsSubsys Then
            TreeViewSubSystem.Nodes.Clear()
        Else
            TreeViewComponent.Nodes.Clear()
        End If

        Dim rootnode As TreeNode
        Dim intcount As Integer
        Dim oOEMLibList As New List(Of Integer)
        Try
            ' CShort throws OverflowException once the index passes 32767. That overflow lands in
            ' the Catch below, and tree building stops with the roots added so far.
            For intcount = 1 To oCNodeData.getCount()
                If oCNodeData.getNodeParentID(CShort(intcount)) IsNot String.Empty Then
                    ' A node is a root when its parent ID converts to 0. For example, a row with
                    ' NodeID 5 and ParentID "0" becomes a top-level node tagged "5".
                    If oCNodeData.getNodeParentID(CShort(intcount)) = 0 Then
                        rootnode = New TreeNode(oCNodeData.getNodeName(CShort(intcount)))
                        rootnode.Tag = oCNodeData.getNodeID(CShort(intcount)).ToString()
                        ' The whole subtree is built before the root is added to the control.
                        PopulateChildNode(rootnode, oCNodeData.getNodeID(CShort(intcount)).ToString())
                        If IsSubsys Then
                            TreeViewSubSystem.Nodes.Add(rootnode)
                        Else
                            TreeViewComponent.Nodes.Add(rootnode)
                            ' The cache key is the library name, a caret and the node ID. For
                            ' example, library "Std" with root tag "12" gives "Std^12".
                            If RbtMC.Checked Then
                                ' A root with no child folders holds symbols directly. If its
                                ' image list is not cached yet, it is queued for the batch fetch
                                ' below.
                                If rootnode.Nodes.Count = 0 And Not Cache.Contains(ComLibrary.Text & "^" & rootnode.Tag, Nothing) Then
                                    oOEMLibList.Add(Convert.ToInt64(rootnode.Tag))
                                End If
                            End If

                        End If
                    End If
                End If
            Next

            If Not oOEMLibList Is Nothing Then
                If oOEMLibList.Count > 0 Then
                    ' All uncached roots are fetched in one call instead of one at a time, as each
                    ' is opened.
                    StoreImageDataInCache(oOEMLibList)
                End If

            End If

            oOEMLibList = Nothing

        Catch ex As Exception

        Finally
            rootnode = Nothing
            oCNodeData = Nothing
        End Try

        pagaDataTable = Nothing
    End Sub
    ''' <summary>
    ''' Builds the subsystem folder tree from the cached subsystem menu database. The argument is
    ''' only checked for blank text, and the data always comes from GetSubsystemMenuData.
    ''' </summary>
    Private Sub PopulateSubSystemTreeView(ByVal oLibName As String)
        If oLibName.Trim() = String.Empty Then Exit Sub

        Dim subsystemMenuData As SymbolLibraryData = GetSubsystemMenuData()
        Dim menuDataTable As System.Data.DataTable = subsystemMenuData.GetMenuData()
        oCNodeData = New CNodeData
        Dim parentID As String = String.Empty
        Dim nodeID As String

        If Not menuDataTable Is Nothing Then
            For i As Integer = 0 To menuDataTable.Rows.Count - 1
                nodeID = menuDataTable.Rows(i)("NodeID")
                ' A ParentID that is missing or DBNull becomes empty here, so that row is never
                ' picked as a root.
                Try
                    parentID = menuDataTable.Rows(i)("ParentID")
                Catch
                    parentID = String.Empty
                End Try
                oCNodeData.AddNode(nodeID, parentID, menuDataTable.Rows(i)("NodeName"), menuDataTable.Rows(i)("NodeID"))
            Next
        End If

        ' The tree is cleared only after the node data has been loaded. An exception while loading
        ' leaves the old tree on screen.
        TreeViewSubSystem.Nodes.Clear()

        Dim rootnode As TreeNode
        Dim intcount As Integer

        Try
            For intcount = 1 To oCNodeData.getCount()
                If oCNodeData.getNodeParentID(CShort(intcount)) IsNot String.Empty Then
                    ' Roots are nodes whose parent ID converts to 0, just as in
                    ' PopulateSearchTreeView.
                    If oCNodeData.getNodeParentID(CShort(intcount)) = 0 Then
                        rootnode = New TreeNode(oCNodeData.getNodeName(CShort(intcount)))
                        rootnode.Tag = oCNodeData.getNodeID(CShort(intcount)).ToString()
                        PopulateChildNode(rootnode, oCNodeData.getNodeID(CShort(intcount)).ToString())
                        TreeViewSubSystem.Nodes.Add(rootnode)
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)

        Finally
            rootnode = Nothing
            oCNodeData = Nothing
        End Try
        menuDataTable = Nothing

        ' The navigator is handed the rebuilt tree after it is filled, so its search runs over the
        ' current nodes. The search bar is shown only while the tree's panel is expanded.
        SearchAndNavigatorSubsystem.SetTreeView(TreeViewSubSystem)
        If Not Me.SplitContainerSubSysLibrary.Panel1Collapsed Then
            SearchAndNavigatorSubsystem.ShowSearchBar()
        End If
    End Sub
    ''' <summary>
    ''' Adds every child of the given parent ID under oTreeNode and recurses on each one. Each call
    ''' scans all nodes in oCNodeData, so building n nodes costs about n squared comparisons. It
    ''' needs oCNodeData to be loaded, and the parent links must form a tree.
    ''' </summary>
    Private Sub PopulateChildNode(ByRef oTreeNode As TreeNode, ByVal ParendID As String)

        Dim intCount As Integer
        Dim m As Integer = oCNodeData.getCount()
        For intCount = 1 To m
            ' IDs are compared as strings, so a child must carry exactly the parent's ID text.
            If oCNodeData.getNodeParentID(CShort(intCount)) = ParendID Then
                oTreeNode.Nodes.Add(oCNodeData.getNodeName(CShort(intCount)))
                ' LastNode is the node just added. Its Tag takes the node ID, which later code
                ' reads as the folder ID.
                oTreeNode.LastNode.Tag = oCNodeData.getNodeID(CShort(intCount)).ToString
                PopulateChildNode(oTreeNode.LastNode, oCNodeData.getNodeID(CShort(intCount)).ToString())
            End If
        Next
    End Sub
    ''' <summary>
    ''' Sets the component tree's selection to the node under the pointer before the menus are
    ''' built, so the commands act on that node for either button. It then enables folder toolbar
    ''' and menu commands by library source: local database libraries allow edits, and online
    ''' catalogues allow only browsing.
    ''' </summary>
    Private Sub TreeView1_MouseDown(sender As Object, e As MouseEventArgs) Handles TreeViewComponent.MouseDown
        Dim clickedNode As TreeNode = TreeViewComponent.GetNodeAt(e.X, e.Y)
        TreeViewComponent.SelectedNode = clickedNode
        If e.Button = MouseButtons.Right Then
            ' A click on empty space gives no node, so every folder command is turned off.
            If clickedNode Is Nothing Then
                RenameToolStripMenuItem.Enabled = False
                DeleteToolStripMenuItem.Enabled = False
                ExpandToolStripMenuItem.Enabled = False
                CollapseToolStripMenuItem.Enabled = False
                Btn_RenameFolder_Component.Enabled = False
                Btn_DeleteFolder_Component.Enabled = False
                tsbFolderSeperator.Enabled = False
                tsbMoveUp.Enabled = False
                tsbMoveDown.Enabled = False
            Else
                If RbtLocalDB.Checked Then
                    Btn_RenameFolder_Component.Visible = True
                    Btn_DeleteFolder_Component.Visible = True
                    tsbFolderSeperator.Enabled = True
                    tsbMoveUp.Enabled = True
                    tsbMoveDown.Enabled = True

                    RenameToolStripMenuItem.Enabled = True
                    DeleteToolStripMenuItem.Enabled = True
                    tsbRenameFolder.Enabled = True
                    tsbDeleteFolderBut.Enabled = True
                    ' Expand is offered only for a collapsed node that has children. Collapse is
                    ' offered only for an expanded node that has children. For example, a
                    ' collapsed leaf gets neither.
                    If clickedNode.IsExpanded = False Then
                        If clickedNode.Nodes.Count = 0 Then

                            ExpandToolStripMenuItem.Enabled = False
                        Else
                            ExpandToolStripMenuItem.Enabled = True
                        End If
                    Else
                        ExpandToolStripMenuItem.Enabled = False
                    End If

                    If clickedNode.IsExpanded Then
                        If clickedNode.Nodes.Count = 0 Then
                            CollapseToolStripMenuItem.Enabled = False
                        Else
                            CollapseToolStripMenuItem.Enabled = True
                        End If
                    Else
                        CollapseToolStripMenuItem.Enabled = False
                    End If
                ElseIf RbtMC.Checked Then
                    Btn_RenameFolder_Component.Visible = False
                    Btn_DeleteFolder_Component.Visible = False
                    tsbFolderSeperator.Enabled = True
                    tsbMoveUp.Enabled = False
                    tsbMoveDown.Enabled = False


                    RenameToolStripMenuItem.Enabled = False
                    DeleteToolStripMenuItem.Enabled = False
                    tsbRenameFolder.Enabled = False
                    tsbDeleteFolderBut.Enabled = False
                    If clickedNode.IsExpanded = False Then
                        If clickedNode.Nodes.Count = 0 Then

                            ExpandToolStripMenuItem.Enabled = False
                        Else
                            ExpandToolStripMenuItem.Enabled = True
                        End If
                    Else
                        ExpandToolStripMenuItem.Enabled = False
                    End If

                    If clickedNode.IsExpanded Then
                        If clickedNode.Nodes.Count = 0 Then
                            CollapseToolStripMenuItem.Enabled = False
                        Else
                            CollapseToolStripMenuItem.Enabled = True
                        End If
                    Else
                        CollapseToolStripMenuItem.Enabled = False
                    End If
                End If

            End If

            ' The folder context menu is attached only in edit mode. Otherwise an empty
            ' ContextMenuStrip is assigned, so a right-click shows nothing.
            If BtnEditMode.Tag = True Then
                If Not IsOpenINBE() Then
                    TreeViewComponent.ContextMenuStrip = ContextMenuStripFolder
                Else
                    ' If BE Editor is open folder cannot be renamed or deleted
                    TreeViewComponent.ContextMenuStrip = New ContextMenuStrip

                End If
            Else
                TreeViewComponent.ContextMenuStrip = New ContextMenuStrip
            End If
        ElseIf e.Button = MouseButtons.Left Then
            If TreeViewComponent.SelectedNode Is Nothing Then
                tsbRenameFolder.Enabled = False
                tsbDeleteFolderBut.Enabled = False
                Btn_RenameFolder_Component.Enabled = False
                Btn_DeleteFolder_Component.Enabled = False
                tsbFolderSeperator.Enabled = False
                tsbMoveUp.Enabled = False
                tsbMoveDown.Enabled = False
            Else
                ' A child library never allows adding or deleting folders, whatever the source.
                If ChildLibrary Then
                    tsbAddNewFolder.Enabled = False
                    tsbDeleteFolderBut.Enabled = False
                    Btn_DeleteFolder_Component.Enabled = False
                    Btn_AddNewFolder_Component.Enabled = False
                Else
                    If RbtLocalDB.Checked Then
                        tsbAddNewFolder.Enabled = True
                        tsbDeleteFolderBut.Enabled = True
                        Btn_DeleteFolder_Component.Enabled = True
                        Btn_AddNewFolder_Component.Enabled = True
                        Btn_RenameFolder_Component.Enabled = True
                        tsbMoveUp.Enabled = True
                        tsbMoveDown.Enabled = True
                    ElseIf RbtMC.Checked Then
                        tsbAddNewFolder.Enabled = False
                        tsbDeleteFolderBut.Enabled = False
                        Btn_DeleteFolder_Component.Enabled = False
                        Btn_AddNewFolder_Component.Enabled = False
                        Btn_RenameFolder_Component.Enabled = False
                        tsbMoveUp.Enabled = False
                        tsbMoveDown.Enabled = False

                    End If
                End If
                ' Rename is enabled for any selected node outside an online catalogue, and the
                ' separator for any selected node, after the branches above.
                tsbRenameFolder.Enabled = Not RbtMC.Checked
                tsbFolderSeperator.Enabled = True
            End If

        End If
    End Sub
    ''' <summary>
    ''' Opens the subsystem menu database once and keeps it in libSubsystemMenuData for later calls.
    ''' Nothing in this method resets that field.
    ''' </summary>
    Private Function GetSubsystemMenuData() As SymbolLibraryData
        If libSubsystemMenuData Is Nothing Then
            Dim strMenuDBName As String
            Dim Location As String
            Dim databasename As String
            Dim sNewLocation As String
            Dim pUtil As New HyDrawCAD2024_Utility.CUtility
            Dim oDrawingData As New CDrawingData
            Location = "Subsystems"
            strMenuDBName = String.Empty

            sNewLocation = String.Empty

            ' The lookup uses the fixed location "Subsystems" and returns the database file name.
            databasename = GetDatabaseNamebyLibraryNameSubSystem(Location, strMenuDBName, sNewLocation)

            ' For example, a database name of "Sys1" gives SubSystemDataPath followed by
            ' "\MenuData\Sys1".
            sNewLocation = "\MenuData\" & databasename
            Dim menuMdbFile As String = pUtil.SubSystemDataPath & sNewLocation
            libSubsystemMenuData = New SymbolLibraryData(menuMdbFile)
        End If

        Return libSubsystemMenuData
    End Function
    ''' <summary>
    ''' Opens the menu database of the library named in ComLibrary and caches it in libMenuData.
    ''' ComLibrary_SelectedIndexChanged clears that field, so the next call reopens the database for
    ''' the newly chosen library.
    ''' </summary>
    Private Function GetMenuData() As SymbolLibraryData
        If libMenuData Is Nothing Then
            Dim databasename As String = String.Empty
            Dim sLibraryname As String
            Dim sMenuLibraryPath As String
            Dim path As String = String.Empty
            sLibraryname = ComLibrary.Text

            ' The third argument comes back as the library's path relative to SymbolLibraryPath.
            Call GetDatabaseNamebyLibraryName(sLibraryname, databasename, path)

            Dim pUtil As New HyDrawCAD2024_Utility.CUtility
            sMenuLibraryPath = pUtil.SymbolLibraryPath & path
            ' olderlibrary is set on every first load here, and it mirrors the utility's
            ' UseSQLLibrary setting.
            If pUtil.UseSQLLibrary Then
                olderlibrary = True

            Else
                olderlibrary = False
            End If
            ' ComLibrary.Tag keeps the symbol library root for other code that needs it.
            ComLibrary.Tag = pUtil.SymbolLibraryPath

            libMenuData = New SymbolLibraryData(sMenuLibraryPath)
        End If

        Return libMenuData

    End Function
    ''' <summary>
    ''' Shows search hits in LsSearchedSymbol. Each result row becomes a
    ''' "path@name@\library\Symbols" string. At most the first 200 rows are shown, and no hits
    ''' clears the list.
    ''' </summary>
    Private Sub PopulateSymbolSearch(ByVal menuDataTable As System.Data.DataTable)

        Dim strTemp As String

        Dim DrawingName As String
        Dim sUseLibaryNmae As String
        Dim ZipFileName As String
        Dim pUtil As New HyDrawCAD2024_Utility.CUtility
        Dim oDrawingData As String = String.Empty

        Dim oSearchData As New CDrawingData

        sUseLibaryNmae = ComLibrary.Text

        DrawingName = String.Empty
        ZipFileName = String.Empty
        Call GetDatabaseNamebyLibraryName(sUseLibaryNmae, DrawingName, ZipFileName)

        strTemp = pUtil.SymbolLibraryPath & ZipFileName

        Dim oSymbolLib As New SymbolLibraryData(strTemp)
        Dim intRecordLimit As Integer = menuDataTable.Rows.Count
        ' For example, a search that returns 350 rows fills the list with only rows 0 to 199.
        If intRecordLimit > 200 Then intRecordLimit = 200
        Dim index As Integer
        Dim DisplayOrder As Integer
        If Not menuDataTable Is Nothing Then

            For index = 0 To intRecordLimit - 1
                Try
                    ' A DBNull DisplayOrder cannot convert to Integer. The InvalidCastException is
                    ' caught, and the row is stored with order 0.
                    If menuDataTable.Columns.Contains("DisplayOrder") Then
                        DisplayOrder = menuDataTable.Rows(index)("DisplayOrder")
                    End If
                Catch ex As InvalidCastException
                    DisplayOrder = 0
                End Try
                If DisplayOrder = 0 Then

                    oSearchData.AddDrawingData(menuDataTable.Rows(index)("DrawingName"), menuDataTable.Rows(index)("Path"), 0)
                Else
                    oSearchData.AddDrawingData(menuDataTable.Rows(index)("DrawingName"), menuDataTable.Rows(index)("Path"), menuDataTable.Rows(index)("DisplayOrder"))
                End If
            Next

        End If
        menuDataTable = Nothing

        Dim temp As String = pUtil.SymbolLibraryPath & symbolLibPath

        Dim strSymbolPath() As String

        Dim Name As String
        Dim i1 As Integer
        Dim i2 As Integer

        Using HyDraw_DB_Manager As New HyDrawGenData

            Try

                If oSearchData.getCount() <> 0 Then

                    For i2 = 0 To oSearchData.getCount - 1
                        Name = oSearchData.getDrawingName(CShort(i2 + 1))
                        ' The array grows each pass, and Preserve keeps the earlier entries. Its
                        ' length stays one more than the number of entries written.
                        ReDim Preserve strSymbolPath(i1 + 1)


                        strSymbolPath(i1) = oSearchData.getDrawingPath(CShort(i2 + 1)) & "@" & Name & "@" & symbolLibPath
                        ' For example, path "Valves", name "Gate" and library "Std" give
                        ' "Valves@Gate@\Std\Symbols".
                        strSymbolPath(i1) = oSearchData.getDrawingPath(CShort(i2 + 1)) & "@" & Name & "@\" & sUseLibaryNmae & "\Symbols"
                        i1 = i1 + 1
                    Next

                    LsSearchedSymbol.SearchedFrom = "BaseModel"
                    ' DisplaySymbols receives the library root plus these strings, with no
                    ' preselected symbol.
                    LsSearchedSymbol.DisplaySymbols(pUtil.SymbolLibraryPath, strSymbolPath, False, "", False, Nothing)
                Else
                    LsSearchedSymbol.SearchedFrom = "BaseModel"
                    LsSearchedSymbol.ClearDisplayedItems()
                End If

            Catch ex As Exception
                LsSearchedSymbol.ClearDisplayedItems()

            End Try

        End Using
        oSearchData = Nothing
    End Sub
    ''' <summary>
    ''' Fills the menu symbol list for one folder. For a local database library it takes the drawing
    ''' rows passed in. For an online catalogue it takes the cached image list of the folder,
    ''' fetching it first on a cache miss. IsSelected and SelectedDrawingName mark one symbol as
    ''' selected and enable the symbol edit buttons.
    ''' </summary>
    Private Sub PopulateImagesWithDisplayOrder(ByVal NodeID As Short, Optional ByVal menuDataTable As System.Data.DataTable = Nothing, Optional ByVal IsSelected As Boolean = False, Optional ByVal SelectedDrawingName As String = "")
        ' menuDataTable contains drawing list
        If RbtLocalDB.Checked Then
            Dim oSelData As String = String.Empty
            Dim drawingFolderPath As String
            Dim ZipFileName As String
            Dim oDrawingData As New CDrawingData
            SelectedLibraryName = ComLibrary.Text
            drawingFolderPath = String.Empty
            ZipFileName = String.Empty
            ' oUtility is created on first use and then reused on later calls.
            If oUtility Is Nothing Then oUtility = New HyDrawCAD2024_Utility.CUtility

            Dim index As Integer
            Dim DisplayOrder As Integer
            If Not menuDataTable Is Nothing Then

                For index = 0 To menuDataTable.Rows.Count - 1
                    Try
                        ' A DBNull DisplayOrder raises InvalidCastException, and that row is added
                        ' with order 0.
                        DisplayOrder = menuDataTable.Rows(index)("DisplayOrder")
                    Catch ex As InvalidCastException
                        DisplayOrder = 0
                    End Try
                    If DisplayOrder = 0 Then
                        oDrawingData.AddDrawingData(menuDataTable.Rows(index)("DrawingName"), menuDataTable.Rows(index)("Path"), 0)
                    Else
                        oDrawingData.AddDrawingData(menuDataTable.Rows(index)("DrawingName"), menuDataTable.Rows(index)("Path"), menuDataTable.Rows(index)("DisplayOrder"))
                    End If
                Next

            End If
            menuDataTable = Nothing

            Dim temp As String = oUtility.SymbolLibraryPath & symbolLibPath

            Dim strSymbolPath() As String

            Dim Name As String

            Using HyDraw_DB_Manager As New HyDrawGenData
                Try

                    If oDrawingData.getCount() <> 0 Then
                        Dim i1 As Integer = 0
                        Dim i2 As Integer

                        For i2 = 0 To oDrawingData.getCount - 1
                            Name = oDrawingData.getDrawingName(CShort(i2 + 1))
                            ReDim Preserve strSymbolPath(i1 + 1)
                            strSymbolPath(i1) = temp & "\" & oDrawingData.getDrawingPath(CShort(i2 + 1)) & "\" & oDrawingData.getDrawingPath(CShort(i2 + 1)) & "gif\" & Name

                            ' Each entry takes the form path@name@symbolLibPath@NodeID, so every
                            ' symbol carries the ID of the folder it was listed under.
                            strSymbolPath(i1) = oDrawingData.getDrawingPath(CShort(i2 + 1)) & "@" & Name & "@" & symbolLibPath & "@" & NodeID
                            i1 = i1 + 1

                        Next
                        LSviewMenuSymbol.SearchedFrom = "BaseModel"
                        ' FolderID is set before the display or clear call in every branch, so the
                        ' list always records the folder it is showing.
                        LSviewMenuSymbol.FolderID = NodeID
                        ' With IsSelected set, a blank SelectedDrawingName displays the list with
                        ' selection on but no symbol picked. A name picks that symbol.
                        If IsSelected Then

                            If SelectedDrawingName.Equals("") Then
                                LSviewMenuSymbol.DisplaySymbols(oUtility.SymbolLibraryPath, strSymbolPath, True, "", False, Nothing)
                            Else

                                LSviewMenuSymbol.DisplaySymbols(oUtility.SymbolLibraryPath, strSymbolPath, True, SelectedDrawingName, False, Nothing)
                            End If

                            Btn_EditSymbol_Component.Enabled = True
                            ' Symbols in a child library can be edited but never deleted.
                            If ChildLibrary Then
                                Btn_DeleteSymbol_Component.Enabled = False
                            Else
                                Btn_DeleteSymbol_Component.Enabled = True
                            End If

                        Else
                            LSviewMenuSymbol.DisplaySymbols(oUtility.SymbolLibraryPath, strSymbolPath, False, "", False, Nothing)

                        End If
                        LblHelp.Text = InsertStatusMsg

                    Else
                        LSviewMenuSymbol.SearchedFrom = "BaseModel"
                        LSviewMenuSymbol.FolderID = NodeID
                        LSviewMenuSymbol.ClearDisplayedItems()
                    End If

                Catch ex As Exception
                    LSviewMenuSymbol.ClearDisplayedItems()

                End Try

            End Using
            oDrawingData = Nothing
        ElseIf RbtMC.Checked Then

            ' The key matches the one PopulateSearchTreeView uses: the library name, a caret and
            ' the node ID.
            Dim oOEMData As BindingList(Of ImageData) = CType(Cache.Item(ComLibrary.Text & "^" & NodeID.ToString()), BindingList(Of ImageData))
            Dim oOEMLibList As List(Of Integer)
            ' On a cache miss, only this folder is fetched, and then the cache is read again.
            If oOEMData Is Nothing Then
                oOEMLibList = New List(Of Integer)
                oOEMLibList.Add(NodeID)
                StoreImageDataInCache(oOEMLibList)
                oOEMData = CType(Cache.Item(ComLibrary.Text & "^" & NodeID.ToString()), BindingList(Of ImageData))
                oOEMLibList = Nothing
            End If

            Try
                ' If the fetch stored nothing, oOEMData is still Nothing and this line throws. The
                ' Catch then clears the list just as it does for an empty folder.
                If oOEMData.Count <> 0 Then

                    LSviewMenuSymbol.SearchedFrom = "BaseModel"
                    LSviewMenuSymbol.FolderID = NodeID
                    ' The catalogue is picked by the position of the library name in ComLibrary's
                    ' items. OEMLibList and the combo box items must therefore stay in the same
                    ' order.
                    LSviewMenuSymbol.DisplaySymbols(OEMLibList.GetOEMSymbolLibrary(ComLibrary.Items.IndexOf(ComLibrary.Text)), Nothing, False, "", True, oOEMData)
                    ' Online catalogue symbols can never be deleted.
                    Btn_DeleteSymbol_Component.Enabled = False
                    LblHelp.Text = InsertStatusMsg
                Else
                    LSviewMenuSymbol.SearchedFrom = "BaseModel"
                    LSviewMenuSymbol.FolderID = NodeID
                    LSviewMenuSymbol.ClearDisplayedItems()

                End If
            Catch ex As Exception
                LSviewMenuSymbol.SearchedFrom = "BaseModel"
                LSviewMenuSymbol.FolderID = NodeID
                LSviewMenuSymbol.ClearDisplayedItems()
            End Try

        End If

    End Sub
    ''' <summary>
    ''' Shows the component navigation panel and hides the second panel of the split.
    ''' </summary>
    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        SplitContainerInsertComponent.Panel1Collapsed = False
        SplitContainerInsertComponent.Panel2Collapsed = True
        LblHelp.Text = resManager.GetString("NavigateThroughSymbolLibrary")
        SplitContainerInsertComponent.BorderStyle = BorderStyle.FixedSingle
    End Sub
    ''' <summary>
    ''' Switches the explorer to the library chosen in ComLibrary and rebuilds the component tree.
    ''' Blank text is ignored. The choice is saved so it can be restored later. Folder commands
    ''' start disabled until a node is clicked, and symbol buttons stay hidden until a folder is
    ''' opened.
    ''' </summary>
    Private Sub ComLibrary_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComLibrary.SelectedIndexChanged
        If ComLibrary.Text.Trim() = String.Empty Then
            Exit Sub
        End If

        If RbtLocalDB.Checked Then
            Dim utility As New HyDrawCAD2024_Utility.CUtility()

            ' Clearing the cached menu data makes the next GetMenuData call open the new library's
            ' database.
            libMenuData = Nothing
            Dim oPIDDatabase As New HyDrawGenData()

            ' Only the first detail row is read, so the library name must match at least one row.
            ' Otherwise Rows(0) throws.
            Dim oLibraryData As DataTable = oPIDDatabase.GetLibraryDetails(ComLibrary.Text)
            Dim isEvalLib As Boolean = oLibraryData.Rows(0).Item("IsEvalVersion")
            oLibraryID = oLibraryData.Rows(0).Item("ID")
            If Not isEvalLib Then
                PanelInfo.Visible = False
            Else
                PanelInfo.Visible = False
            End If
            ' The same library ID goes to all three symbol lists, so their later lookups match the
            ' library that is now chosen.
            LsSearchedSymbol.LibraryID = oLibraryID
            LSviewMenuSymbol.LibraryID = oLibraryID
            ListViewSusSystem.LibraryID = oLibraryID
            ' The detail data has already been read, so the connection object is released before
            ' the tree is built.
            oPIDDatabase.Dispose()
            oPIDDatabase = Nothing
            utility = Nothing

            ' ChildLibrary is set before PopulateTreeView, because the mouse handlers and
            ' PopulateImagesWithDisplayOrder read it to block adding and deleting.
            If isChildLibrary(ComLibrary.Text) Then
                ChildLibrary = True
            Else
                ChildLibrary = False
            End If
            PopulateTreeView(ComLibrary.Text)

            ' SaveSetting writes the library name to the per-user VB program settings in the
            ' registry.
            SaveSetting(appName:="AppCAD2019", Section:="Type", Key:="Lib", Setting:=ComLibrary.Text)
            Me.SplitContainerLibrary.Panel1Collapsed = False
            Me.SplitContainerLibrary.Panel2Collapsed = True
            LblHelp.Text = resManager.GetString("NavigateThroughSymbolLibrary")
            Btn_AddNewFolder_Component.Visible = True
            Btn_RenameFolder_Component.Visible = True
            Btn_DeleteFolder_Component.Visible = True
            tsbMoveUp.Visible = True
            tsbMoveDown.Visible = True
            MoveUpToolStripMenuItem.Visible = True
            MoveDownToolStripMenuItem.Visible = True
            If ChildLibrary Then
                Btn_AddNewFolder_Component.Enabled = False
            Else
                Btn_AddNewFolder_Component.Enabled = True
            End If

            ' Rename, delete and move stay disabled until TreeView1_MouseDown finds a node under
            ' the pointer.
            Btn_RenameFolder_Component.Enabled = False
            Btn_DeleteFolder_Component.Enabled = False
            tsbFolderSeperator.Visible = True
            tsbMoveUp.Enabled = False
            tsbMoveDown.Enabled = False

            MoveUpToolStripMenuItem.Enabled = False
            MoveDownToolStripMenuItem.Enabled = False
            ' Symbol commands are hidden until a folder's symbols are shown.
            Btn_AddSymbol.Visible = False
            Btn_BuildNewSymbol_Component.Visible = False
            Btn_EditSymbol_Component.Visible = False
            Btn_DeleteSymbol_Component.Visible = False
            tsbSymbolSeperator.Visible = False

            tsbRenameFolder.Enabled = False
            tsbDeleteFolderBut.Enabled = False
        ElseIf RbtMC.Checked Then
            ' An online catalogue is never a child library.
            ChildLibrary = False
            ' The catalogue tree data is taken by the library's position in ComLibrary's items,
            ' just as in PopulateImagesWithDisplayOrder.
            PopulateTreeView(OEMLibList.GetOEMSymbolData(ComLibrary.Items.IndexOf(ComLibrary.Text)))

            SaveSetting(appName:="AppCAD2019", Section:="Type", Key:="Lib", Setting:=ComLibrary.Text)
            Me.SplitContainerLibrary.Panel1Collapsed = False
            Me.SplitContainerLibrary.Panel2Collapsed = True
            LblHelp.Text = resManager.GetString("NavigateThroughSymbolLibrary")
        End If

        SearchAndNavigatorCompType.ShowSearchBar()

    End Sub

#Region "For SubSystem Chk AutoInsert "

    Private Sub ChkReplaceSymbol_CheckedChanged(sender As Object, e As EventArgs) Handles ChkReplaceSymbol.CheckedChanged
        LSviewMenuSymbol.ReplaceSymbol = ChkReplaceSymbol.Checked
    End Sub
    ''' <summary>
    ''' The setting is saved at once, so the choice to explode subsystems persists across sessions.
    ''' </summary>
    Private Sub ChkBxSubSysExplode_CheckedChanged(sender As Object, e As EventArgs)
        ListViewSusSystem.ExplodeSystem = ChkBxSubSysExplode.Checked

        My.Settings.IsExplodeSubSys = ChkBxSubSysExplode.Checked
        My.Settings.Save()
    End Sub
    ''' <summary>
    ''' This choice changes only the list view's current setting and is not saved.
    ''' </summary>
    Private Sub ChkSubSystemSearchExploded_CheckedChanged(sender As Object, e As EventArgs)
        ListViewSusSystem.ExplodeSystem = ChkSubSystemSearchExploded.Checked
    End Sub

#End Region

End Class
