Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD2024_LicenseCheck
Imports VestLocalization
Imports System.Runtime.InteropServices

Partial Public Class ManageSymbol
    Inherits System.Windows.Forms.UserControl

    Private BaseDoc As Document
    ''' <summary>
    ''' Shared sub-folder name of the current library. PopulateImagesWithDisplayOrder appends it to
    ''' SymbolLibraryPath and also stores it as the third "@" field of each list item tag.
    ''' </summary>
    Private Shared symbolLibPath As String
    ''' <summary>
    ''' Settings read from the drawing that EditSymbol opens, changed to millimetres, and written
    ''' back to that same drawing.
    ''' </summary>
    Private Shared DrawingSettings As HyDrawCAD2024_Utility.Settings
    Private oUtility As HyDrawCAD2024_Utility.CUtility
    Private MsgCaption As String
    ''' <summary>
    ''' Library name that GetMenuData passes to GetDatabaseNamebyLibraryName to find the database
    ''' path; the combo text is not used for that lookup.
    ''' </summary>
    Public Shared SelectedLibraryName As String
    ''' <summary>
    ''' Flat node list that exists only while PopulateTreeView runs; PopulateChildNode reads it
    ''' recursively, and the Finally block then sets it back to Nothing.
    ''' </summary>
    Dim oCNodeData As CNodeData
    ''' <summary>
    ''' EditSymbol reads the editor from this field before assigning it, then sets it to the
    ''' application's DocumentManager just before opening a drawing.
    ''' </summary>
    Dim oDocsManager As DocumentCollection
    Private Shared resManager As VestLocalization.ResManager
    ''' <summary>
    ''' Cached library data; GetMenuData builds it once and returns the same instance until it is
    ''' set back to Nothing.
    ''' </summary>
    Dim libMenuData As TalvaBex.SymbolLibraryData
    ''' <summary>
    ''' Compared in EditSymbol with the parent library id, to warn when a symbol belongs to another
    ''' library.
    ''' </summary>
    Public Shared LibraryID As Integer
    ''' <summary>
    ''' Folder id of the folder shown last; set from the clicked node's tag and again from NodeID
    ''' when the symbols are listed.
    ''' </summary>
    Public Shared mvrFolderID As Integer
    Dim oWindow As Autodesk.AutoCAD.Windows.Window

    ''' <summary>
    ''' Rebuilds the library combo, picks the library to show and then loads its folder tree.
    ''' </summary>
    Private Sub ShowInsertExplorer()
        Try
            Dim ixCounter As Short
            Dim oDefaultData As String = String.Empty

            'Create the object of Library Object list
            oLibList = New CLibraryList

            'Clear all from combolist
            ComLibrary.Items.Clear()

            'Populate all libraries into Manage Symbol dialogue
            For ixCounter = 1 To oLibList.getCount
                ' Sub-system libraries are left out of the combo, but the default check below runs
                ' for every entry, so the default can be a library that is not listed.
                If Not oLibList.IsSubSystem(ixCounter) Then
                    ComLibrary.Items.Add(oLibList.GetLibraryName(ixCounter))
                End If
                ' If several entries are flagged as default, the last one wins.
                If oLibList.GetIsDefaultData(ixCounter) Then
                    oDefaultData = oLibList.GetLibraryName(ixCounter)
                End If
            Next
            ' A missing stored setting returns "NULL", which then selects the default library
            ' unless a listed library has that exact name.
            Dim LibString As String = GetSetting("AppCAD2019", "Type", "Lib", "NULL")
            If Not ComLibrary.Items.Contains(LibString) Then
                ComLibrary.Text = oDefaultData
            Else
                ComLibrary.Text = LibString
            End If
            If ComLibrary.Text Is String.Empty Then
                ComLibrary.Text = oDefaultData
            End If
            ' PopulateTreeView only checks this name for blank; the folders come from GetMenuData.
            PopulateTreeView(ComLibrary.Text)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message, , MsgCaption)
        End Try
    End Sub

    Private Sub TreeView1_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles TreeViewComponent.AfterCollapse
        e.Node.TreeView.SelectedNode = Nothing 'Set Selected as Nothing so that focuse rectangle can be removed
    End Sub

    Private Sub TreeView1_AfterExpand(sender As Object, e As TreeViewEventArgs) Handles TreeViewComponent.AfterExpand
    End Sub

    ''' <summary>
    ''' Builds the tree in two passes: first every menu row is copied into a flat CNodeData list,
    ''' then nodes whose parent is zero become roots and PopulateChildNode hangs their descendants
    ''' under them.
    ''' </summary>
    Private Sub PopulateTreeView(ByVal oLibName As String)
        Dim TreeNode As TreeNode
        Dim Counter As Integer
        Dim NodeID As String
        Dim ParentID As String
        Dim treedata As System.Data.DataTable
        Dim N_Counter As Integer
        If oLibName.Trim = String.Empty Then
            Exit Sub
        End If
        ' Returns the cached libMenuData when one exists, so switching libraries only takes effect
        ' once that cache has been cleared.
        libMenuData = GetMenuData()
        treedata = libMenuData.GetMenuData()
        oCNodeData = New CNodeData
        ParentID = String.Empty
        If treedata IsNot Nothing Then
            For Counter = 0 To treedata.Rows.Count - 1
                NodeID = treedata.Rows(Counter)("NodeID")
                ' A ParentID cell that cannot be turned into a string, such as a DBNull, becomes
                ' empty, so that node is neither a root nor anyone's child and is never shown.
                Try
                    ParentID = treedata.Rows(Counter)("ParentID")
                Catch
                    ParentID = String.Empty
                End Try
                oCNodeData.AddNode(NodeID, ParentID, treedata.Rows(Counter)("NodeName"), treedata.Rows(Counter)("NodeID"))
            Next
        End If
        'Clear all nodes from the tree
        TreeViewComponent.Nodes.Clear()
        Try
            'First Populate Level 1 nodes
            For N_Counter = 1 To oCNodeData.getCount
                ' CDbl makes "0" and "0.0" both count as root; an empty parent id is skipped
                ' before the conversion is reached.
                If oCNodeData.getNodeParentID(N_Counter) IsNot String.Empty AndAlso CDbl(oCNodeData.getNodeParentID(N_Counter)) = 0 Then 'Node having parent id as zero are level 1 nodes
                    'Add root level elemet in tree view
                    TreeNode = New TreeNode(oCNodeData.getNodeName(N_Counter))
                    ' The tag keeps the node id as a string; NodeMouseClick later uses it as the
                    ' folder id for GetPageData and mvrFolderID.
                    TreeNode.Tag = oCNodeData.getNodeID(N_Counter).ToString
                    ' Children are attached before the root goes into the TreeView, so each root
                    ' arrives with its whole subtree.
                    PopulateChildNode(TreeNode, oCNodeData.getNodeID(N_Counter).ToString)
                    TreeViewComponent.Nodes.Add(TreeNode)
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Finally
            TreeNode = Nothing
            oCNodeData = Nothing
        End Try
        treedata = Nothing
    End Sub

    ''' <summary>
    ''' Scans the whole list for every node and matches by exact string equality, so "5" does not
    ''' match "05"; parent ids must form a tree, because a node that is its own ancestor would
    ''' recurse without end.
    ''' </summary>
    Private Sub PopulateChildNode(ByRef oTreeNode As TreeNode, ByVal ParendID As String)
        Dim NodeCount As Integer

        For NodeCount = 1 To oCNodeData.getCount
            If oCNodeData.getNodeParentID(NodeCount) = ParendID Then 'Extract child node of parent node
                oTreeNode.Nodes.Add(oCNodeData.getNodeName(NodeCount))
                ' LastNode is the node just added, so the tag and the recursion apply to that
                ' child.
                oTreeNode.LastNode.Tag = oCNodeData.getNodeID(NodeCount).ToString
                PopulateChildNode(oTreeNode.LastNode, oCNodeData.getNodeID(NodeCount).ToString)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Selects whatever node lies under the cursor, or none when the click is on empty space, then
    ''' sets the folder buttons and menu items to match.
    ''' </summary>
    Private Sub TreeView1_MouseDown(sender As Object, e As MouseEventArgs) Handles TreeViewComponent.MouseDown
        Dim selTreeNode As TreeNode
        selTreeNode = TreeViewComponent.GetNodeAt(e.X, e.Y)
        'Set selected node
        TreeViewComponent.SelectedNode = selTreeNode
        If e.Button = MouseButtons.Right Then 'Show Right button  menu
            If selTreeNode Is Nothing Then 'No parent node is selected so disable rename/ delete  options
                RenameToolStripMenuItem.Enabled = False
                DeleteToolStripMenuItem.Enabled = False
                ExpandToolStripMenuItem.Enabled = False
                CollapseToolStripMenuItem.Enabled = False
                Btn_RenameFolder.Visible = False
                Btn_DeleteFolder.Visible = False

            Else
                Btn_RenameFolder.Visible = True
                Btn_DeleteFolder.Visible = True
                RenameToolStripMenuItem.Enabled = True
                DeleteToolStripMenuItem.Enabled = True
                tsbRenameFolder.Enabled = True
                tsbDeleteFolderBut.Enabled = True
                ' Expand is enabled only for a collapsed node with children, and Collapse only for
                ' an expanded node with children; a leaf node gets both disabled.
                If selTreeNode.IsExpanded = False Then
                    If selTreeNode.Nodes.Count = 0 Then
                        ExpandToolStripMenuItem.Enabled = False
                    Else
                        ExpandToolStripMenuItem.Enabled = True
                    End If
                Else
                    ExpandToolStripMenuItem.Enabled = False
                End If
                If selTreeNode.IsExpanded = True Then
                    If selTreeNode.Nodes.Count = 0 Then
                        CollapseToolStripMenuItem.Enabled = False
                    Else
                        CollapseToolStripMenuItem.Enabled = True
                    End If
                Else
                    CollapseToolStripMenuItem.Enabled = False
                End If

            End If
            ' The menu is attached on every right click, after its items have been enabled or
            ' disabled above.
            TreeViewComponent.ContextMenuStrip = ContextMenuStripFolder
        ElseIf e.Button = MouseButtons.Left Then
            ' Reads the SelectedNode that was just set from GetNodeAt, so a click on empty space
            ' hides the folder buttons.
            If TreeViewComponent.SelectedNode Is Nothing Then
                tsbRenameFolder.Enabled = False
                tsbDeleteFolderBut.Enabled = False
                Btn_RenameFolder.Visible = False
                Btn_DeleteFolder.Visible = False
            Else
                tsbRenameFolder.Enabled = True
                tsbDeleteFolderBut.Enabled = True
                Btn_RenameFolder.Visible = True
                Btn_DeleteFolder.Visible = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Creates the library data on first use from SelectedLibraryName and caches it in libMenuData.
    ''' </summary>
    Public Function GetMenuData() As TalvaBex.SymbolLibraryData
        If libMenuData Is Nothing Then
            Dim SymlibraryPath, SymLibrarysymbolDrawingPath As String
            SymlibraryPath = String.Empty
            SymLibrarysymbolDrawingPath = String.Empty
            ' Fills both ByRef strings, but only the drawing path is used below.
            Call GetDatabaseNamebyLibraryName(SelectedLibraryName, SymlibraryPath, SymLibrarysymbolDrawingPath)
            Dim SymdatabasePath As String
            Dim tutility As New HyDrawCAD2024_Utility.CUtility
            ' Joined with no separator, so the base path and the drawing path must supply the
            ' backslash between them.
            SymdatabasePath = tutility.SymbolLibraryPath & SymLibrarysymbolDrawingPath
            ' Keeps the base library path on the combo for other code to read.
            ComLibrary.Tag = tutility.SymbolLibraryPath
            libMenuData = New TalvaBex.SymbolLibraryData(SymdatabasePath)
        End If
        Return libMenuData
    End Function

    ''' <summary>
    ''' A left click either toggles the node's expansion or lists the symbols of the clicked folder.
    ''' </summary>
    Private Sub TreeView1_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles TreeViewComponent.NodeMouseClick
        Dim NodeDatas As System.Data.DataTable
        If e.Button = MouseButtons.Left Then 'Request for populating tree only on left button mouse click
            LblHelpManage.Text = resManager.GetString("NavigateThroughSymbolLibrary")
            ClearDisplayedItems()
            ' A single click that falls strictly within 13 pixels to the right of the node's left
            ' edge, on a node that has children, only toggles it; with Bounds.X = 40, X values
            ' from 41 to 52 toggle.
            If (e.Location.X > e.Node.Bounds.X And e.Location.X < e.Node.Bounds.X + 13) AndAlso (e.Node.Nodes.Count > 0 And e.Clicks = 1) Then
                e.Node.TreeView.SelectedNode = e.Node
                If e.Node.IsExpanded Then
                    e.Node.Collapse()
                Else
                    e.Node.Expand()
                End If
            Else
                If ParentNode Is Nothing Then
                    Try
                        SearchedFrom = "TREEVIEW"
                        libMenuData = GetMenuData()
                        Dim res As String = String.Empty
                        ' GetPageData is queried before the Nothing check on the tag below, and
                        ' the string tag is converted to an integer for mvrFolderID.
                        NodeDatas = libMenuData.GetPageData(e.Node.Tag)
                        mvrFolderID = e.Node.Tag
                        ' A double click on a folder that has sub-folders but no symbols stops
                        ' here, leaving the list cleared.
                        If NodeDatas.Rows.Count <= 0 And e.Clicks = 2 And e.Node.Nodes.Count > 0 Then
                            Exit Sub
                        End If
                        If e.Node.Tag Is Nothing Then
                            Exit Sub
                        End If
                        ' Remembers the last folder whose symbols were listed.
                        BtnCollapse.Tag = e.Node
                        ViewPageDetails(e.Node.Tag, NodeDatas)
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    End Try
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns a folder's drawing rows into CDrawingData, builds one "@"-joined tag per drawing and
    ''' hands them to DisplaySymbols, or clears the list when the folder has no drawings.
    ''' </summary>
    Public Sub PopulateImagesWithDisplayOrder(ByVal NodeID As Int16, ByVal menuDataTable As System.Data.DataTable, Optional ByVal SymLibrary As String = "Hydraulic", Optional ByVal IsSelected As Boolean = False, Optional ByVal SelectedDrawingName As String = "")
        Dim strDestinationFolder As String = String.Empty ' Destination folder to which data is need to copy
        Dim imagePath As String = String.Empty 'Path of gif file
        Dim strdocumentDir As String = String.Empty 'Path of source folder
        Dim oDrawingdata As New CDrawingData
        Dim FullDrawingPath As String = String.Empty
        Dim oData As String
        If SelectedLibraryName = "" Then
            oData = SymLibrary & " Symbols"
        End If

        Dim searchPattern As String = "*.gif"
        Dim AutocadInstallationPath As String = String.Empty
        Dim ConstDirectory As String = String.Empty
        Dim currentPathString As String 'Current path
        If oUtility Is Nothing Then
            oUtility = New HyDrawCAD2024_Utility.CUtility
        End If
        'read drawing data from db
        If menuDataTable IsNot Nothing Then
            For Counter As Int32 = 0 To menuDataTable.Rows.Count - 1 'Check the selected item is there or not in existing folder

                Dim DisplayOrder As Integer = 0
                Try
                    ' Rows whose DisplayOrder reads as 0 are added with an explicit 0; any other
                    ' row passes the raw cell value as its order.
                    DisplayOrder = menuDataTable.Rows(Counter)("DisplayOrder")
                Catch ex As InvalidCastException
                End Try
                If DisplayOrder = 0 Then
                    oDrawingdata.AddDrawingData(menuDataTable.Rows(Counter)("DrawingName"), menuDataTable.Rows(Counter)("Path"), 0)
                Else
                    oDrawingdata.AddDrawingData(menuDataTable.Rows(Counter)("DrawingName"), menuDataTable.Rows(Counter)("Path"), menuDataTable.Rows(Counter)("DisplayOrder"))

                End If
            Next
        End If

        menuDataTable = Nothing
        ' Base library path plus the current library's sub-folder.
        strdocumentDir = oUtility.SymbolLibraryPath + symbolLibPath
        Dim arrGif() As String = Nothing
        Try
            If oDrawingdata.getCount <> 0 Then
                Dim arrcounter As Integer = 0
                For directoryCounter As Integer = 1 To oDrawingdata.getCount

                    Dim drawingName As String
                    drawingName = oDrawingdata.getDrawingName(directoryCounter)

                    'Primary Path 
                    currentPathString = strdocumentDir + "\" + oDrawingdata.getDrawingPath(directoryCounter) + "\" + oDrawingdata.getDrawingPath(directoryCounter) + "gif\" + drawingName

                    ' The array is resized to one slot more than the number filled so far, so with
                    ' three drawings it ends with length 4 and its last element Nothing.
                    ReDim Preserve arrGif(arrcounter + 1)
                    ' Example: path "Valves", name "V1", library folder "Hyd" and node 7 give
                    ' "Valves@V1@Hyd@7".
                    arrGif(arrcounter) = oDrawingdata.getDrawingPath(directoryCounter) & "@" & drawingName & "@" & symbolLibPath & "@" & NodeID
                    arrcounter = arrcounter + 1
                Next
                mvrFolderID = NodeID
                ' With IsSelected set, an empty SelectedDrawingName displays every item unchecked;
                ' a given name is passed on so that drawing can be marked.
                If IsSelected Then
                    If SelectedDrawingName.Equals("") Then
                        'Diaplay all images in listview with check box as unchecked except selected drawing
                        DisplaySymbols(oUtility.SymbolLibraryPath, arrGif, True, "")
                    Else
                        'Diaplay all images in listview
                        DisplaySymbols(oUtility.SymbolLibraryPath, arrGif, True, SelectedDrawingName)
                    End If
                Else
                    DisplaySymbols(oUtility.SymbolLibraryPath, arrGif, False, "")
                End If
            Else
                'Clear all preveiously populated list of controls
                mvrFolderID = NodeID
                ' A folder with no drawings still becomes the current folder, but the list and the
                ' symbol buttons are cleared.
                ClearDisplayedItems()
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
        oDrawingdata = Nothing
    End Sub

    ''' <summary>
    ''' Empties the symbol list and hides the buttons that need a selected symbol.
    ''' </summary>
    Sub ClearDisplayedItems()
        ListViewExplorer.Items.Clear()
        'Disable below two buttons on selection of Folder on treeview
        Btn_EditSymbol.Visible = False
        Btn_DeleteSymbol.Visible = False
    End Sub

    ''' <summary>
    ''' Opens the selected symbol's drawing for editing, then moves its content to the origin, sets
    ''' millimetre units and writes the symbol tag into it.
    ''' </summary>
    Public Sub EditSymbol()
        Dim Doceditor As Editor = oDocsManager.MdiActiveDocument.Editor
        Dim selectedSymbolPath As String
        Dim selectedItemData() As String
        Try
            If ListViewExplorer.SelectedItems.Count > 0 Then
                'Path of File
                selectedItemData = ListViewExplorer.SelectedItems(0).Tag.ToString.Split("@")
                ' With folder "Valves", name "V1" and library "Hyd" this gives base +
                ' "Hyd\Valves\Valvesdwg\V1.dwg".
                selectedSymbolPath = oUtility.SymbolLibraryPath + selectedItemData(2).Trim + "\" + selectedItemData(0) + "\" + selectedItemData(0) + "dwg\" + selectedItemData(1) + ".dwg"
                StrSymbolName = selectedItemData(1)
                mvrDrawingName = selectedSymbolPath
                'build gif file path
                strGifFilename = oUtility.SymbolLibraryPath + selectedItemData(2).Trim + "\" + selectedItemData(0) + "\" + selectedItemData(0) + "gif\" + selectedItemData(1) + ".gif"
                ' Both the drawing and its preview must exist before anything is opened.
                If System.IO.File.Exists(strGifFilename) And System.IO.File.Exists(mvrDrawingName) Then
                    Dim oData As New TalvaBex.HyDrawGenData
                    Dim ParentID As Integer
                    Dim libname As String
                    libname = oData.GetLibraryName(LibraryID)
                    ParentID = oData.GetParentLibraryID(libname)
                    If oData IsNot Nothing Then
                        oData.Dispose()
                        oData = Nothing
                    End If
                    Dim msgToCheckMutipleLibrary As String = resManager.GetString("TheSelectedSymbolIsUsedInMultipleLibrariesEditingTheSymbolWillAutomaticallyUpdateAllTheReferences")
                    msgToCheckMutipleLibrary = msgToCheckMutipleLibrary & Environment.NewLine & Environment.NewLine & resManager.GetString("ClickOKToContinue")
                    ' For an Integer, Nothing equals 0, so the warning shows only when a parent
                    ' library exists and differs from the current one; Cancel leaves everything
                    ' unchanged except the fields set above.
                    If ParentID <> Nothing And ParentID <> LibraryID Then
                        If MsgBox(msgToCheckMutipleLibrary, MsgBoxStyle.OkCancel, "HyDraw CAD") = MsgBoxResult.Cancel Then
                            Exit Sub
                        End If
                    End If
                    IsOpenForEdit = True
                    Try
                        'Open drawing
                        oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                        ' Keeps the window of the document that was active before the symbol
                        ' drawing opens.
                        oWindow = oActiveDocument.Window
                        oDocsManager = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
                        ' Opens the file for writing (read-only is False); from here on
                        ' oActiveDocument is the symbol drawing that the following steps change.
                        oActiveDocument = oDocsManager.Open(selectedSymbolPath, False)
                        BaseDoc = oActiveDocument
                        ' The zoom is queued rather than run now, so it executes after this method
                        ' returns and sees the content already moved.
                        oActiveDocument.SendStringToExecute("_Zoom" & vbCr & "_E" & vbCr, True, False, False)
                        MoveAllEntitytoOrigin()
                        'Update hydraw settings as mm
                        DrawingSettings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)
                        DrawingSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.MM
                        HyDrawCAD2024_Utility.CUtility.SaveData(DrawingSettings, oActiveDocument)
                        'save drawing name and path in new dictionary for all components
                        AddExtensionData()
                        'used to open another drawing of other application
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute("cc1 ", True, False, False)

                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        'for if same drawing is already open
                        MsgBox(resManager.GetString("UnableToOpenDrawing"), Microsoft.VisualBasic.MsgBoxStyle.OkOnly, MsgCaption)
                    End Try
                Else
                    ' Reached when either the .dwg or its .gif is missing.
                    MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), Microsoft.VisualBasic.MsgBoxStyle.OkOnly, MsgCaption)
                End If
            End If
        Catch ex As System.Exception
            MsgBox(ex.Message, , MsgCaption)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the symbol name in a "ManageLibrary" record in the extension dictionary of the
    ''' drawing's named objects dictionary.
    ''' </summary>
    Private Sub AddExtensionData()
        Dim dictKey As String = "ManageLibrary"
        Dim tr As Transaction = oActiveDocument.TransactionManager.StartTransaction()
        ' The lock is taken for the writes below, and both the lock and the transaction are
        ' released in Finally.
        Dim acLckmtVar As DocumentLock = oActiveDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            'ob is a handle to entity NOD being returned 
            Dim ob As DBObject = tr.GetObject(oActiveDocument.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
            ' The extension dictionary is created only when absent, and the object is opened for
            ' write just long enough to create it.
            If ob.ExtensionDictionary.IsNull = True Then
                ob.UpgradeOpen()
                ob.CreateExtensionDictionary()
                ob.DowngradeOpen()
            End If
            Dim dict As DBDictionary = DirectCast(tr.GetObject(ob.ExtensionDictionary, OpenMode.ForRead), DBDictionary)

            Dim xrec As Xrecord
            Dim values As ResultBuffer = New ResultBuffer()
            ' The record holds the symbol name followed by the fixed string "Components".
            values.Add(New TypedValue(1000, StrSymbolName))
            values.Add(New TypedValue(1002, "Components"))

            Try
                ' GetAt throws when the key is absent, and the catch then creates the record, so
                ' repeated calls overwrite the one record instead of adding more.
                Dim oobj As ObjectId = dict.GetAt(dictKey)
                xrec = DirectCast(tr.GetObject(oobj, OpenMode.ForRead), Xrecord)
                xrec.UpgradeOpen()
                xrec.Data = values
                xrec.DowngradeOpen()
                xrec.Dispose()
            Catch
                xrec = New Xrecord
                xrec.Data = values
                dict.UpgradeOpen()
                dict.SetAt(dictKey, xrec)
                dict.DowngradeOpen()
                ' The new record must be added to the transaction after SetAt so that the commit
                ' keeps it.
                tr.AddNewlyCreatedDBObject(xrec, True)
                xrec.Dispose()

            End Try

            ' Skipped if an AutoCAD exception is raised, which aborts every change made above.
            tr.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            tr.Abort()
        Finally
            acLckmtVar.Dispose() 'unlock object
            tr.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Shifts every entity by the vector from INSBASE to the origin, then sets INSBASE to the
    ''' origin; with INSBASE at (10,5,0) the shift is (-10,-5,0), so a point at (12,7,0) ends at
    ''' (2,2,0).
    ''' </summary>
    Private Sub MoveAllEntitytoOrigin()
        Dim Ed As Editor = oActiveDocument.Editor

        Dim ptfrom As Point3d = CType(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("INSBASE"), Point3d)
        Dim ptto As New Point3d(0, 0, 0)
        ' If the selection does not succeed, for example in an empty drawing, nothing moves, but
        ' INSBASE is still reset below.
        Dim Result As PromptSelectionResult = Ed.SelectAll()
        If Result.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
            Dim SS As SelectionSet = Result.Value
            Dim IDs As ObjectId() = Result.Value.GetObjectIds

            If IDs.Length > 0 Then

                Dim mat As Matrix3d = Matrix3d.Displacement(ptfrom.GetVectorTo(ptto))
                Dim tr As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
                Dim acLckmtVar As DocumentLock = oActiveDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Try
                    For Each id As ObjectId In IDs
                        Dim Obj As Autodesk.AutoCAD.DatabaseServices.Entity = tr.GetObject(id, OpenMode.ForWrite)
                        ' When INSBASE is already the origin each entity is still opened for write
                        ' but left unmoved.
                        If Not ptfrom.IsEqualTo(Point3d.Origin) Then
                            Obj.TransformBy(mat)
                        End If
                        Obj.DowngradeOpen()
                        Obj.Dispose()
                    Next
                    tr.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    tr.Abort()
                Finally
                    tr.Dispose()
                    acLckmtVar.Dispose() 'unlock object
                End Try
            End If
        End If
        ' Runs on every path, so INSBASE is the origin after each call.
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("INSBASE", ptto)
    End Sub

    ''' <summary>
    ''' Coordinates are rounded to 4 decimals first, so a Y of 5.00001 against a midpoint of 5.0
    ''' counts as equal, and equal counts as TOP.
    ''' </summary>
    Private Function IsPortTopBottom(ByVal Midpoint As Point3d, ByVal Point As Point3d) As String
        Dim strPosition As String = String.Empty
        If Math.Round(Point.Y, 4) < Math.Round(Midpoint.Y, 4) Then
            strPosition = "BOTTOM"
        Else
            strPosition = "TOP"
        End If
        Return strPosition
    End Function
    ''' <summary>
    ''' Same rounding as above; an X equal to the midpoint after rounding gives RIGHT.
    ''' </summary>
    Private Function IsPortLeftRight(ByVal Midpoint As Point3d, ByVal Point As Point3d) As String
        Dim strPosition As String = String.Empty
        If Math.Round(Point.X, 4) < Math.Round(Midpoint.X, 4) Then
            strPosition = "LEFT"
        Else
            strPosition = "RIGHT"
        End If
        Return strPosition
    End Function
    ''' <summary>
    ''' Erases every attribute definition inside the block definition behind the reference, which
    ''' changes every reference to that same block.
    ''' </summary>
    Private Sub DeleteDisplayText(ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef BlkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference)

        Dim acBlkTblRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
        acBlkTblRec = acTrans.GetObject(BlkRef.BlockTableRecord, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
        Dim Enty As Autodesk.AutoCAD.DatabaseServices.DBObject


        Dim blkblkEnum As BlockTableRecordEnumerator = CType(acBlkTblRec.GetEnumerator, BlockTableRecordEnumerator)

        While blkblkEnum.MoveNext()

            Enty = acTrans.GetObject(blkblkEnum.Current, OpenMode.ForWrite)
            If TypeOf Enty Is AttributeDefinition Then
                Enty.Erase()
            End If
        End While
        acBlkTblRec.DowngradeOpen()
        acBlkTblRec.Dispose()
    End Sub


    ''' <summary>
    ''' Sorts the block's attributes into solenoid ids and functions and records text, position and
    ''' alignment for each in the three dictionaries, which must already exist.
    ''' </summary>
    Private Sub ReadSolenoidIDForComponent(ByVal acTrans As Transaction, ByVal blkRef As BlockReference)
        Dim strSolenoidID As String = String.Empty
        Dim counter As Integer = 0
        Dim funcCounter As Integer = 0
        Dim strLeftRight, strTopBottom As String
        Dim AttCol As AttributeCollection = blkRef.AttributeCollection
        For Each AttID As ObjectId In AttCol

            ' Each attribute starts at LEFT and BOTTOM; these are what gets stored unless
            ' GetTextAlignmentPosition changes them.
            strLeftRight = "LEFT"
            strTopBottom = "BOTTOM"
            Dim AttRef As AttributeReference
            AttRef = acTrans.GetObject(AttID, OpenMode.ForRead)
            'check for solenoid ID
            If AttRef.Tag.ToUpper.Contains("SOLENOID") And Not AttRef.Tag.ToUpper.Contains("FUNCTION") Then
                strSolenoidID = AttRef.TextString
                ' Id keys start at 1: the first id is stored as "Solenoid1ID".
                counter = counter + 1
                'Add Solenoid ID in dictonary
                SolDictionary.Add("Solenoid" & counter & "ID", AttRef.TextString)
                'Add Solenoid Position into collection
                SolPositionDictionary.Add("Solenoid" & counter & "ID", AttRef.Position)
                'Find its alignment 
                GetTextAlignmentPosition(acTrans, blkRef, AttRef, strTopBottom, strLeftRight, strSolenoidID)
                'Add Solenoid Alignment into collection
                SolAlignmentDictionary.Add("Solenoid" & counter & "ID", strLeftRight & "|" & strTopBottom)
            ElseIf AttRef.Tag.ToUpper.Contains("FUNCTION") Then
                ' Function keys start at 1, as the ids do, so the first empty function is stored
                ' under "Solenoid1Function" with the text "<Solenoid1Function>".
                Dim strKey As String = "Solenoid" & funcCounter + 1 & "Function"
                If AttRef.TextString Is Nothing Or AttRef.TextString = String.Empty Then
                    strSolenoidID = "<Solenoid" & funcCounter + 1 & "Function" & ">"
                Else
                    strSolenoidID = AttRef.TextString
                End If
                funcCounter = funcCounter + 1
                'Add Function in dictonary
                SolDictionary.Add(strKey, strSolenoidID)
                'Add Function Position into collection
                SolPositionDictionary.Add(strKey, AttRef.Position)
                'Find its alignment
                GetTextAlignmentPosition(acTrans, blkRef, AttRef, strTopBottom, strLeftRight, strSolenoidID)
                ' Stored under the same key as the function text, so text and alignment stay
                ' paired.
                SolAlignmentDictionary.Add(strKey, strLeftRight & "|" & strTopBottom)
            End If
        Next
    End Sub

End Class
