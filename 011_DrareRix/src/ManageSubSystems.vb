Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Interop.Common
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.Windows
Imports Autodesk.AutoCAD.Interop
Imports System.EventArgs
Imports TalvaBex
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Data
Imports Autodesk.AutoCAD.Internal
Imports System
Imports VestLocalization
Imports AcadException = Autodesk.AutoCAD.Runtime.Exception

Partial Public Class ManageSubSystem
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Signature of LibraryChangedEvent, which is raised after an add or an edit finishes. It
    ''' carries no arguments, so a listener learns only that the library changed and must read the
    ''' library again for details.
    ''' </summary>
    Public Delegate Sub LibraryChangedEventEventHandler()

    ''' <summary>
    ''' Subclasses AxHost only to reach its protected shared GetPictureFromIPictureDisp, which turns
    ''' a COM picture into a System.Drawing.Image; no ActiveX control is ever hosted through it.
    ''' </summary>
    Private Class PictureDispConverterToImage
        Inherits AxHost

        Public Sub New()
            ' AxHost has no parameterless constructor and requires a CLSID string, so one is
            ' passed to the base constructor; the conversion method below does not depend on it.
            MyBase.New("{63109182-966B-4e3c-A8B2-8BC4A88D221C}")
        End Sub

        ''' <summary>
        ''' Returns the converted image straight from the inherited helper, so any failure in that
        ''' conversion reaches the caller unhandled.
        ''' </summary>
        Public Function GetImageFromIPictureDisp(objImage As stdole.IPictureDisp) As System.Drawing.Image
            Dim objTmpImage As System.Drawing.Image

            objTmpImage = GetPictureFromIPictureDisp(objImage)
            Return objTmpImage
        End Function

    End Class 'PictureDispConverterToImage
    ''' <summary>
    ''' AutoCAD drop target for the drawing window; when something is dropped on the drawing, the
    ''' work is handed on through an event.
    ''' </summary>
    Private Class MyDropTarget
        Inherits DropTarget

        Event SymbolDropedinTheDrawing(ByVal e As DragEventArgs)

        ''' <summary>
        ''' Refreshes the active document's screen before raising SymbolDropedinTheDrawing, so a
        ''' handler sees the drawing already redrawn; the drag arguments are passed through
        ''' unchanged.
        ''' </summary>
        Public Overrides Sub OnDrop(ByVal e As System.Windows.Forms.DragEventArgs)

            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.UpdateScreen()
            RaiseEvent SymbolDropedinTheDrawing(e)

        End Sub

    End Class
    Private Sub ListViewExplorer_Mouseup(sender As Object, e As MouseEventArgs) Handles ListViewExplorer.MouseUp
        ' A right-click sets up the context menu items for the current selection: none enables
        ' nothing, several allow only delete, and one also allows show-in-folder, with edit
        ' allowed only when CheckFortheAutocadImage passes.
        If e.Button = MouseButtons.Right Then

            ListViewExplorer.ContextMenuStrip = ContextMenuLibrary
            If ListViewExplorer.SelectedItems.Count = 0 Then
                EditSymbolToolStripMenuItem.Enabled = False
                ShowInFolderToolStripMenuItem.Enabled = False
                DeleteSymbolToolStripMenuItem.Enabled = False
            ElseIf ListViewExplorer.SelectedItems.Count > 1 Then
                EditSymbolToolStripMenuItem.Enabled = False
                ShowInFolderToolStripMenuItem.Enabled = False
                DeleteSymbolToolStripMenuItem.Enabled = True
            Else
                DeleteSymbolToolStripMenuItem.Enabled = True
                ShowInFolderToolStripMenuItem.Enabled = True
                If CheckFortheAutocadImage(ListViewExplorer.SelectedItems(0).Tag) = True Then
                    EditSymbolToolStripMenuItem.Enabled = True
                Else
                    EditSymbolToolStripMenuItem.Enabled = False
                End If
            End If
        End If
        ' Runs for every mouse-up, not only right-clicks. It can overwrite the ShowInFolder state
        ' set above, because for a single selection it enables that item only when the list came
        ' from a search.
        RaiseEventListViewExplorer_Click()
    End Sub
    ''' <summary>
    ''' Decides whether the symbol in a list item's Tag can be edited. The Tag is split on "@" into
    ''' subfolder, drawing name and library subpath. It returns True when no GIF preview exists or
    ''' when the DWG exists. It returns False only when a GIF exists without its DWG and the menu
    ''' data holds a record for that drawing name, or when an AutoCAD exception is thrown.
    ''' </summary>
    Private Function CheckFortheAutocadImage(ByVal SymbolPathInfo As String) As Boolean
        Try
            Dim SymbolPath, DwgPath, GifPath As String
            Dim objSymbolData As TalvaBex.SymbolLibraryData
            Dim objGenData As TalvaBex.HyDrawGenData
            Dim TableName As System.Data.DataTable
            Dim TableNameLib As System.Data.DataTable
            Dim strMenuDataXMLPath As String
            Dim SplitStrings() As String
            SplitStrings = SymbolPathInfo.Split("@")
            ' Worked example: Tag "Pump@P100@\Lib" gives SymbolPath TopLevelLibraryPath & "\Lib",
            ' then DWG "...\Lib\Pump\Pumpdwg\P100.dwg" and GIF "...\Lib\Pump\Pumpgif\P100.gif". A
            ' Tag with fewer than three parts throws IndexOutOfRangeException, which the
            ' AcadException catch does not handle.
            SymbolPath = TopLevelLibraryPath & SplitStrings(2)
            If SplitStrings(0).Trim <> String.Empty Then
                DwgPath = SymbolPath & "\" & SplitStrings(0) & "\" & SplitStrings(0) & "dwg" & "\" & SplitStrings(1) & ".dwg"
                GifPath = SymbolPath & "\" & SplitStrings(0) & "\" & SplitStrings(0) & "gif" & "\" & SplitStrings(1) & ".gif"
            Else
                ' A blank or whitespace-only first part means the symbol sits directly under the
                ' library, so the folders are just "dwg" and "gif" with no subfolder prefix.
                DwgPath = SymbolPath & "\" & "dwg" & "\" & SplitStrings(1) & ".dwg"
                GifPath = SymbolPath & "\" & "gif" & "\" & SplitStrings(1) & ".gif"
            End If
            If System.IO.File.Exists(GifPath) = True Then
                If System.IO.File.Exists(DwgPath) = False Then
                    objGenData = New TalvaBex.HyDrawGenData
                    TableNameLib = objGenData.GetLibraryDetail(LibraryID)
                    If Not objGenData Is Nothing Then
                        objGenData.Dispose()
                        objGenData = Nothing
                    End If
                    ' The menu data XML sits in a sibling tree of the symbol files: "\Symbols" in
                    ' the path is swapped for "\MenuData", and column 2 of the first
                    ' library-detail row names the file. If the library has no detail rows,
                    ' Rows(0) throws.
                    strMenuDataXMLPath = SymbolPath.Replace("\Symbols", "\MenuData")
                    strMenuDataXMLPath = strMenuDataXMLPath & "\" & TableNameLib.Rows(0)(2)
                    objSymbolData = New TalvaBex.SymbolLibraryData(strMenuDataXMLPath)
                    TableName = objSymbolData.GetSymbolDetailsByDrawingName(SplitStrings(1))
                    If Not objSymbolData Is Nothing Then
                        objSymbolData.Dispose()
                        objSymbolData = Nothing
                    End If
                    ' A preview with a registered record but no drawing is a symbol whose DWG must
                    ' be added first, so editing is refused. A preview with no record falls
                    ' through to the final True.
                    If TableName.Rows.Count > 0 Then
                        Return False
                    End If
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Catch ex As AcadException

            Return False
        End Try
        Return True

    End Function
    ''' <summary>
    ''' Sets the side buttons and menu items after the list selection changes. SearchedFrom decides
    ''' whether Add is offered: only a list filled from the tree has a target folder, while search
    ''' results and any other source do not.
    ''' </summary>
    Private Sub RaiseEventListViewExplorer_Click()
        If ListViewExplorer.SelectedItems.Count = 0 Then
            ' With nothing selected, ControlListViewClick(False, False) hides the symbol buttons
            ' and decides whether Add stays available.
            ControlListViewClick(False, False)
            Exit Sub
        ElseIf ListViewExplorer.SelectedItems.Count > 1 Then
            ' With several items selected, Edit is hidden because editing works on one symbol, and
            ' Delete stays visible because the delete loop handles every selected item.
            Btn_EditSymbol.Visible = False
            Btn_DeleteSymbol.Visible = True
            If SearchedFrom = "TREEVIEW" Then
                AddToolStripMenuItem.Enabled = True
            ElseIf SearchedFrom = "SEARCH" Then
                AddToolStripMenuItem.Enabled = False
            Else
                AddToolStripMenuItem.Enabled = False
            End If
        Else
            If SearchedFrom = "TREEVIEW" Then
                ShowInFolderToolStripMenuItem.Enabled = False
                AddToolStripMenuItem.Enabled = True
            ElseIf SearchedFrom = "SEARCH" Then
                ShowInFolderToolStripMenuItem.Enabled = True
                AddToolStripMenuItem.Enabled = False
            Else
                ShowInFolderToolStripMenuItem.Enabled = False
                AddToolStripMenuItem.Enabled = False
            End If
            DeleteSymbolToolStripMenuItem.Enabled = True
            ' The result of CheckFortheAutocadImage is passed on as DWGSymbolExist, so the toolbar
            ' offers Edit for a symbol that has a drawing and Add DWG for one that has only a
            ' registered preview.
            If CheckFortheAutocadImage(CStr(ListViewExplorer.SelectedItems(0).Tag)) = True Then
                ControlListViewClick(True, True)
            Else
                ControlListViewClick(True, False)
            End If

        End If
    End Sub


    ''' <summary>
    ''' Single place that shows or hides the symbol action controls. When IsOpenForEdit is set,
    ''' every add, edit and delete control is turned off so nothing changes the library while the
    ''' edit form is open.
    ''' </summary>
    Private Sub ControlListViewClick(ByVal SymbolSelected As Boolean, ByVal DWGSymbolExist As Boolean)
        If SymbolSelected = True Then
            tsbDeleteSymbol.Enabled = True
            Btn_Add.Visible = (SearchedFrom <> "SEARCH")
            AddToolStripMenuItem.Enabled = (SearchedFrom <> "SEARCH")
            Btn_DeleteSymbol.Visible = True
            Btn_EditSymbol.Visible = True
            If IsOpenForEdit = True Then
                Btn_DeleteSymbol.Visible = False
                Btn_EditSymbol.Visible = False
                DeleteSymbolToolStripMenuItem.Enabled = False
                EditSymbolToolStripMenuItem.Enabled = False
                Btn_Add.Visible = False
                AddToolStripMenuItem.Enabled = False
            Else
                ' Edit and Add DWG are opposites: exactly one of the two toolbar buttons is
                ' enabled for a selected symbol.
                If DWGSymbolExist = True Then
                    tsbEditSymbol.Enabled = True
                    tsbAddDWGSymbol.Enabled = False
                Else
                    Dim enableEditSymbol As Boolean = True
                    tsbAddDWGSymbol.Enabled = True
                    tsbEditSymbol.Enabled = False
                End If

            End If

        Else
            ' With no selection, Add is offered only when the list shows a tree folder and no edit
            ' is in progress, because search results have no folder to add into.
            If SearchedFrom = "SEARCH" Or IsOpenForEdit = True Then
                AddToolStripMenuItem.Enabled = False
                Btn_Add.Visible = False
            Else
                AddToolStripMenuItem.Enabled = True
                Btn_Add.Visible = True
            End If

            tsbDeleteSymbol.Enabled = False
            tsbEditSymbol.Enabled = False
            tsbAddDWGSymbol.Enabled = False
            Btn_DeleteSymbol.Visible = False
            Btn_EditSymbol.Visible = False
        End If
    End Sub

    Private Sub EditToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditSymbolToolStripMenuItem.Click
        Try

            ' The data write permission is checked before the edit starts, and the method exits
            ' silently when CheckDataWritePermission returns False.
            oUtility = New HyDrawCAD2024_Utility.CUtility

            If oUtility.CheckDataWritePermission(False) = False Then
                Exit Sub
            End If
            ' All add, edit and delete controls are hidden before EditSubSystem runs, so the same
            ' symbol cannot be edited or deleted twice from this panel.
            Btn_Add.Visible = False
            Btn_DeleteSymbol.Visible = False
            Btn_EditSymbol.Visible = False
            AddToolStripMenuItem.Enabled = False
            DeleteSymbolToolStripMenuItem.Enabled = False
            EditSymbolToolStripMenuItem.Enabled = False
            EditSubSystem()
            RaiseEvent LibraryChangedEvent()
        Catch ex As AcadException
            ' If an AutoCAD exception ends the edit, IsOpenForEdit is cleared so that
            ' ControlListViewClick stops hiding the controls on the next selection.
            IsOpenForEdit = False
        End Try
    End Sub
    Private Sub ShowInFolderToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowInFolderToolStripMenuItem.Click

        ' Jumps from a search result to its folder: ExpandNodes works from the tree, and the page
        ' data for mvrFolderID is loaded again with PageName passed as the drawing to select.
        Dim PageName As String = String.Empty
        ExpandNodes(PageName)
        Dim NodeID As Short
        ' CShort throws OverflowException for a folder ID above 32767.
        NodeID = CShort(mvrFolderID)
        libSubsystemMenuData = GetSubsystemMenuData()
        Dim menuDataTable As System.Data.DataTable = libSubsystemMenuData.GetPageData(NodeID)
        PopulateImagesWithDisplayOrderInSubSys(NodeID, menuDataTable, True, PageName)
        ' Marks the list as tree-sourced so later selections enable Add and disable Show In Folder
        ' again.
        SearchedFrom = "TREEVIEW"
    End Sub

    Private Sub DeleteSymbolToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteSymbolToolStripMenuItem.Click
        Dim MyItem As ListViewItem = Nothing
        Dim objSymbolData As TalvaBex.SymbolLibraryData
        oUtility = New HyDrawCAD2024_Utility.CUtility

        If oUtility.CheckDataWritePermission(False) = True Then
            If ListViewExplorer.SelectedItems.Count > 0 Then
                If MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheSelectedSymbol"), MsgBoxStyle.YesNo, resManager.GetString("DeleteSymbol")) = MsgBoxResult.Yes Then

                    ' The loop runs once per item selected at the start. Each pass reads
                    ' SelectedItems(0) and removes that item at the end, so the next selected item
                    ' moves to index 0.
                    For i As Integer = 0 To ListViewExplorer.SelectedItems.Count - 1
                        MyItem = ListViewExplorer.SelectedItems(0)

                        Dim SplitStrings() As String
                        Dim SymbolPath, DwgPath, GifPath, DrawingName As String
                        Dim objGenData As TalvaBex.HyDrawGenData
                        Dim TableNameLib As System.Data.DataTable
                        Dim ParentLibraryID As Integer
                        Dim strMenuDataXMLPath As String

                        SplitStrings = ListViewExplorer.SelectedItems(0).Tag.ToString.Split("@")
                        ' Builds the DWG path from the Tag parts in the same layout as
                        ' CheckFortheAutocadImage. The GIF path uses the same layout, so
                        ' "\Pump\Pumpdwg\P100.dwg" pairs with "\Pump\Pumpgif\P100.gif".
                        SymbolPath = TopLevelLibraryPath & SplitStrings(2) & "\" & SplitStrings(0) & "\" & SplitStrings(0) & "dwg" & "\" & SplitStrings(1) & ".dwg"
                        GifPath = TopLevelLibraryPath & SplitStrings(2) & "\" & SplitStrings(0) & "\" & SplitStrings(0) & "gif" & "\" & SplitStrings(1) & ".gif"
                        DrawingName = SplitStrings(1)

                        objGenData = New TalvaBex.HyDrawGenData
                        TableNameLib = objGenData.GetLibraryDetail(LibraryID)
                        ParentLibraryID = objGenData.GetParentLibraryID(objGenData.GetLibraryName(LibraryID))
                        objGenData.Dispose()
                        objGenData = Nothing
                        ' Here the menu data path is built from the utility's SubSystemDataPath,
                        ' not from the symbol path as in CheckFortheAutocadImage.
                        strMenuDataXMLPath = oUtility.SubSystemDataPath & "\MenuData\" & TableNameLib.Rows(0)(2)

                        objSymbolData = New TalvaBex.SymbolLibraryData(strMenuDataXMLPath)
                        ' The menu record and the model-code links for the drawing name are both
                        ' removed, whichever library owns the files.
                        objSymbolData.DeleteSymbolDrawingName(DrawingName)

                        If Not objSymbolData Is Nothing Then
                            objSymbolData.Dispose()
                            objSymbolData = Nothing
                        End If
                        Dim objComp As New TalvaBex.ComponentData
                        objComp.DeleteModelCodeSymbolLink(DrawingName, LibraryID)
                        If Not objComp Is Nothing Then
                            objComp.Dispose()
                            objComp = Nothing
                        End If
                        ' Files are removed from disk only when the symbol belongs to this
                        ' library, meaning it has no parent library or its parent is itself. For a
                        ' library with a different parent, only the records are removed and the
                        ' shared files stay.
                        If ParentLibraryID = 0 Or ParentLibraryID = LibraryID Then
                            Try
                                System.IO.File.Delete(SymbolPath)
                                System.IO.File.Delete(GifPath)
                            Catch ex As System.Exception
                                MsgBox(ex.Message, MsgBoxStyle.OkOnly, MsgCaption)
                            End Try

                        ElseIf ParentLibraryID <> 0 And ParentLibraryID <> LibraryID Then
                            'it means user want to delete parent library symbol using Foreign library, which is not allowed. Only symbols created in Foreign library can be deleted

                        End If
                        ' The list item is removed whichever branch was taken, so the list matches
                        ' the records that were just deleted.
                        ListViewExplorer.Items.Remove(MyItem)
                    Next
                End If
            End If
        End If
        ' After a delete, or a cancelled or refused one, the panel returns to the no-selection
        ' state: Add is shown, and the symbol actions are hidden or disabled.
        Btn_Add.Visible = True
        Btn_DeleteSymbol.Visible = False
        Btn_EditSymbol.Visible = False
        EditSymbolToolStripMenuItem.Enabled = False
        DeleteSymbolToolStripMenuItem.Enabled = False
        ShowInFolderToolStripMenuItem.Enabled = False
    End Sub

    Private Sub ListViewExplorer_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewExplorer.MouseDoubleClick
        If ListViewExplorer.SelectedItems.Count > 0 Then
            If ListViewExplorer.SelectedItems(0).Tag Is Nothing Then Exit Sub
            Dim strSymbolName As String
            ' GetSymbolPath turns the Tag into a drawing path, and SymbolDoubleClick is called
            ' only when that file exists on disk.
            strSymbolName = GetSymbolPath(ListViewExplorer.SelectedItems(0).Tag.ToString)
            If System.IO.File.Exists(strSymbolName) = True Then
                SymbolDoubleClick(strSymbolName)
            Else
                MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), MsgBoxStyle.OkOnly, MsgCaption)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles two kinds of drop on the folder tree. A symbol dropped from the list is reassigned
    ''' to the target folder, and a tree node dropped on another node is moved under it in both the
    ''' tree and the menu data.
    ''' </summary>
    Private Sub TreeViewComponent_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeViewComponent.DragDrop
        Try
            Dim strDatabasePath As String = String.Empty
            Dim strTableName As String = String.Empty

            Dim objLibItem As ListViewItem
            ' GetData returns Nothing when the dragged data is not of the requested type, so at
            ' most one of objLibItem and objFolder is set, and that decides the branch below.
            objLibItem = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)
            Dim objFolder As TreeNode
            objFolder = CType(e.Data.GetData(GetType(TreeNode)), TreeNode)
            'it collects the dragged folder from here
            Dim p As System.Drawing.Point
            p = New System.Drawing.Point(e.X, e.Y)
            'finds the coordinate of the node
            Dim target As TreeNode

            ' DragEventArgs gives screen coordinates, so they are converted to tree-client
            ' coordinates before the hit test. A drop on empty space exits.
            target = TreeViewComponent.GetNodeAt(TreeViewComponent.PointToClient(p))
            If target Is Nothing Then Exit Sub
            Dim NodeID As String = CType(target.Tag, String)
            Dim ParentShift, ParentFolder As String

            Dim destinationtext As String = String.Empty
            ParentShift = String.Empty
            ParentFolder = String.Empty

            GetDatabaseNamebyLibraryName(LibraryName, strTableName, strDatabasePath)
            libSubsystemMenuData = GetSubsystemMenuData()
            If Not objLibItem Is Nothing Then
                ' Dropping a symbol on the folder that is already selected, and so already holds
                ' the symbol, does nothing.
                If TreeViewComponent.SelectedNode IsNot Nothing AndAlso TreeViewComponent.SelectedNode.Tag = target.Tag Then
                    libSubsystemMenuData.Dispose()
                    libSubsystemMenuData = Nothing
                    Exit Sub
                End If
                Dim str As String

                ' Only the file name of the Tag is used, without its extension, to identify the
                ' symbol for UpdateSymbolFolder. The item then leaves the list because it no
                ' longer belongs to the folder on view.
                str = oUtility.GetFileName(CStr(objLibItem.Tag))
                str = oUtility.GetFileNameWithOutExt(str)
                libSubsystemMenuData.UpdateSymbolFolder(str, NodeID)
                ListViewExplorer.Items.Remove(objLibItem)
            ElseIf Not objFolder Is Nothing Then

                If NodeID = objFolder.Tag Then
                    libSubsystemMenuData.Dispose()
                    libSubsystemMenuData = Nothing
                    Exit Sub
                End If

                If MsgBox(resManager.GetString("AreYouSureYouWantToMoveThe") & " " & objFolder.Text & " " & resManager.GetString("Folder"), MsgBoxStyle.YesNo, MsgCaption) = MsgBoxResult.No Then
                    libSubsystemMenuData.Dispose()
                    libSubsystemMenuData = Nothing
                    Exit Sub
                End If

                ' A root-level target is always accepted. Otherwise the move is refused when the
                ' dragged folder is an ancestor of the target. ChangeParentFolder takes the
                ' new parent ID first and the moved folder second.
                If target.Parent Is Nothing Then
                    objFolder.Remove()
                    target.Nodes.Add(objFolder)
                    libSubsystemMenuData.ChangeParentFolder(NodeID, CStr(objFolder.Tag))
                ElseIf Not IsDescendantNode(target, objFolder) Then
                    objFolder.Remove()
                    target.Nodes.Add(objFolder)
                    libSubsystemMenuData.ChangeParentFolder(NodeID, CStr(objFolder.Tag))
                Else
                    MsgBox(resManager.GetString("ParentFolderCanNotMoveToItsOwnChildFolder"), MsgBoxStyle.Information, MsgCaption)
                    libSubsystemMenuData.Dispose()
                    libSubsystemMenuData = Nothing
                    DragSelectedNode.ImageIndex = 0
                    Exit Sub
                End If
            End If
            libSubsystemMenuData.Dispose()
            libSubsystemMenuData = Nothing
            ' Restores the normal icon on the node that DragOver highlighted with image index 2.
            DragSelectedNode.ImageIndex = 0

        Catch ex As AcadException
        End Try


    End Sub

    Private Function IsDescendantNode(ByVal node As TreeNode, ByVal ancestor As TreeNode) As Boolean
        Dim current As TreeNode = node.Parent
        While Not current Is Nothing
            If current.Tag.ToString.Trim = ancestor.Tag.ToString.Trim Then Return True
            current = current.Parent
        End While
        Return False
    End Function

    Private Sub TreeViewComponent_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeViewComponent.DragEnter
        ' Any drag entering the tree is shown as a move. DragDrop then decides whether the data
        ' can be used.
        e.Effect = DragDropEffects.Move
    End Sub

    Private Sub TreeViewComponent_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeViewComponent.DragLeave
        If Not DragSelectedNode Is Nothing Then
            DragSelectedNode.ImageIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Keeps exactly one drop-target highlight: the previous node gets image 0 again, and the node
    ''' now under the cursor gets image 2. DragSelectedNode stays Nothing over empty space.
    ''' </summary>
    Private Sub TreeViewComponent_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeViewComponent.DragOver
        If Not DragSelectedNode Is Nothing Then
            DragSelectedNode.ImageIndex = 0
        End If

        Dim p As System.Drawing.Point
        p = New System.Drawing.Point(e.X, e.Y)

        DragSelectedNode = CType(TreeViewComponent.GetNodeAt(TreeViewComponent.PointToClient(p)), TreeNode)
        If Not DragSelectedNode Is Nothing Then
            DragSelectedNode.ImageIndex = 2
        End If

    End Sub

    Private Sub TreeViewComponent_ItemDrag(sender As Object, e As ItemDragEventArgs) Handles TreeViewComponent.ItemDrag
        ' Starts a move drag carrying the TreeNode itself, which TreeViewComponent_DragDrop reads
        ' back with GetData(GetType(TreeNode)).
        TreeViewComponent.DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub
    ''' <summary>
    ''' Shows a folder's symbols and resets the panel for a folder with nothing selected.
    ''' libSubsystemMenuData must already be assigned by the caller, because it is read here and
    ''' then disposed and set to Nothing at the end.
    ''' </summary>
    Sub ViewPageDetails(ByVal NodeID As Integer, ByVal menuDataTable As System.Data.DataTable)
        PopulateImagesWithDisplayOrderInSubSys(NodeID, menuDataTable, False, "")

        SplitContainerLibrary.Panel2Collapsed = False
        If IsOpenForEdit = True Then
            Btn_Add.Visible = False
        Else
            Btn_Add.Visible = True
        End If


        Btn_RenameFolder.Visible = False
        Btn_DeleteFolder.Visible = False
        tsbAddDWGSymbol.Enabled = False
        tsbEditSymbol.Enabled = False
        tsbDeleteSymbol.Enabled = False
        Btn_EditSymbol.Visible = False
        Btn_DeleteSymbol.Visible = False
        Dim objComp As New TalvaBex.ComponentData
        Dim ComponentTypeIDTable As System.Data.DataTable
        ' The folder's component type comes from the first cell of the first row. A missing or
        ' empty table means the folder is not tied to one type, so the combo shows
        ' AllComponentTypes.
        ComponentTypeIDTable = libSubsystemMenuData.GetComponentTypeIDFromNode(NodeID)
        If Not ComponentTypeIDTable Is Nothing Then
            If ComponentTypeIDTable.Rows.Count = 0 Then
                ComponentType = resManager.GetString("AllComponentTypes")
            Else
                Dim componentypeID As Integer
                componentypeID = ComponentTypeIDTable.Rows(0)(0)
                ComponentType = objComp.GetCompTypeFromCompTypeID(componentypeID)
            End If
        Else
            ComponentType = resManager.GetString("AllComponentTypes")
        End If
        ComboBoxCompType.SelectedItem = ComponentType
        ListViewExplorer.Visible = True
        LblHelpManage.Text = InsertStatusMsg
        objComp.Dispose()
        objComp = Nothing
        libSubsystemMenuData.Dispose()
        libSubsystemMenuData = Nothing
    End Sub

    Private Sub tsmMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbMoveDown.Click

        ' Both move buttons first persist the swap with ChangeNodeOrder, then mirror it in the
        ' tree by removing the selected node and inserting it again beside the sibling.
        If Not TreeViewComponent.SelectedNode Is Nothing Then
            ' Get the database to find the order of siblings.
            Dim databasePath As String = GetDataBasePathByLibraryName(LibraryName)

            ' Get the next sibling and swap order.
            Dim siblingsNode As TreeNode = TreeViewComponent.SelectedNode.NextNode()
            If Not siblingsNode Is Nothing Then
                Dim nNodeID As Integer = CInt(TreeViewComponent.SelectedNode.Tag)
                Dim nSiblingsNodeID As Integer = CInt(siblingsNode.Tag)
                libSubsystemMenuData = GetSubsystemMenuData()
                libSubsystemMenuData.ChangeNodeOrder(nNodeID, nSiblingsNodeID)
                libSubsystemMenuData.Dispose()
                libSubsystemMenuData = Nothing

                ' Update the treeview.
                Dim oldNode As TreeNode = TreeViewComponent.SelectedNode
                TreeViewComponent.SelectedNode.Remove()
                If siblingsNode.Parent Is Nothing Then
                    ' Worked example: the selected node is at index 2 and its next sibling at 3.
                    ' After the removal, the sibling is at 2, so inserting at 2 + 1 = 3 puts the
                    ' selected node after it. Root nodes use the tree's own collection.
                    TreeViewComponent.Nodes.Insert(siblingsNode.Index + 1, oldNode)
                Else
                    siblingsNode.Parent.Nodes.Insert(siblingsNode.Index + 1, oldNode)
                End If
                TreeViewComponent.SelectedNode = oldNode

            End If
        End If
    End Sub

    Private Sub tsmMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbMoveUp.Click


        If Not TreeViewComponent.SelectedNode Is Nothing Then
            ' Get the database to find the order of siblings.
            Dim databasePath As String = GetDataBasePathByLibraryName(LibraryName)

            ' Get the previous sibling and swap order.
            Dim siblingsNode As TreeNode = TreeViewComponent.SelectedNode.PrevNode()
            ' Without a previous sibling, the first node in its level stays where it is and
            ' nothing is written.
            If Not siblingsNode Is Nothing Then
                Dim nNodeID As Integer = CInt(TreeViewComponent.SelectedNode.Tag)
                Dim nSiblingsNodeID As Integer = CInt(siblingsNode.Tag)
                libSubsystemMenuData = GetSubsystemMenuData()

                libSubsystemMenuData.ChangeNodeOrder(nNodeID, nSiblingsNodeID)
                libSubsystemMenuData.Dispose()
                libSubsystemMenuData = Nothing

                ' Update the treeview.
                Dim oldNode As TreeNode = TreeViewComponent.SelectedNode
                TreeViewComponent.SelectedNode.Remove()
                If siblingsNode.Parent Is Nothing Then
                    ' Worked example: the selected node is at index 3 and its previous sibling at
                    ' 2. The removal leaves the sibling at 2, so inserting at 2 places the
                    ' selected node before it.
                    TreeViewComponent.Nodes.Insert(siblingsNode.Index, oldNode)
                Else
                    siblingsNode.Parent.Nodes.Insert(siblingsNode.Index, oldNode)
                End If
                ' The node is selected again because Remove drops the selection and the move
                ' buttons act on SelectedNode.
                TreeViewComponent.SelectedNode = oldNode
            End If
        End If
    End Sub

    Private Sub ExpandToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExpandToolStripMenuItem.Click
        If Not TreeViewComponent.SelectedNode Is Nothing Then
            TreeViewComponent.SelectedNode.ExpandAll()
        End If
    End Sub

    Private Sub CollapseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CollapseToolStripMenuItem.Click
        If Not TreeViewComponent.SelectedNode Is Nothing Then
            TreeViewComponent.SelectedNode.Collapse()
        End If
    End Sub

    Private Sub BtnExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExpand.Click
        ' Shows both the tree and the preview panel again, and hides the expand button until a
        ' panel is collapsed once more.
        SplitContainerLibrary.Panel1Collapsed = False
        SplitContainerLibrary.Panel2Collapsed = False
        BtnExpand.Visible = False
    End Sub

    Private Sub LblDropSymbol_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Collects entities to add as a symbol. A pre-selection (pickfirst) is used first and then
    ''' cleared. With none, the user is prompted. A cancelled or empty prompt leaves
    ''' SelectedEntities as Nothing and nothing is added.
    ''' </summary>
    Private Sub LblDropSymbol_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LblDropSymbol.LinkClicked

        LblHelpManage.Text = "Select the symbol to add it to the Library"

        SelectedEntities = Nothing
        Dim selectionResult As PromptSelectionResult = oActiveDocument.Editor.SelectImplied()
        Dim emptySelSet() As ObjectId = Nothing
        Dim ablankSS() As ObjectId = Nothing
        If selectionResult.Status = PromptStatus.OK Then
            ' Some pre-selection was made, so use it and deselect it - 
            SelectedEntities = selectionResult.Value.GetObjectIds()
            ' SetImpliedSelection clears the pre-selection set:
            oActiveDocument.Editor.SetImpliedSelection(emptySelSet)
        End If

        If SelectedEntities Is Nothing Then
            Dim options As PromptSelectionOptions = New PromptSelectionOptions
            'here we can optionally overriding the default message prompting for Adding method
            options.MessageForAdding = resManager.GetString("SelectSymbolsAndConnections")
            'getting the selectionResult by prompting the user for a quick interactive object selection
            Dim selectionResult1 As PromptSelectionResult = oActiveDocument.Editor.GetSelection(options)
            'checking the Status property to see if the user entered any object
            If selectionResult1.Status = PromptStatus.OK Then
                'getting the selection set from the selectionResult property
                Dim existingSelection As SelectionSet = selectionResult1.Value
                'the selection set can be processed by enumerating through the selected objects. An ObjectId
                'array can be created from the selection set in this way:
                SelectedEntities = existingSelection.GetObjectIds
            Else
                ' Silently continue (either with no pre-selection or
                ' empty pre-selection)
            End If

        End If
        If SelectedEntities Is Nothing Then

        Else
            'if there are objects then add them
            AddSymbolDragDrop()
        End If
        ' The status text is restored whether or not a symbol was added.
        LblHelpManage.Text = InsertStatusMsg
    End Sub


    ''' <summary>
    ''' Same selection flow as LblDropSymbol_LinkClicked, except that focus moves to the drawing
    ''' view before the prompt so the user can pick at once.
    ''' </summary>
    Private Sub Button2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAddSubSystem.Click
        LblHelpManage.Text = "Select the symbol to add it to the Library"

        SelectedEntities = Nothing
        Dim selectionResult As PromptSelectionResult = oActiveDocument.Editor.SelectImplied()
        Dim emptySelSet() As ObjectId = Nothing
        Dim ablankSS() As ObjectId = Nothing
        If selectionResult.Status = PromptStatus.OK Then
            ' Some pre-selection was made, so use it and deselect it - 
            SelectedEntities = selectionResult.Value.GetObjectIds()
            ' SetImpliedSelection clears the pre-selection set:
            oActiveDocument.Editor.SetImpliedSelection(emptySelSet)
        End If
        If SelectedEntities Is Nothing Then
            ' Without this the selection prompt would wait while keyboard focus stays in the
            ' panel.
            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
            Dim options As PromptSelectionOptions = New PromptSelectionOptions

            'here we can optionally overriding the default message prompting for Adding method
            options.MessageForAdding = resManager.GetString("SelectSymbolsAndConnections")
            'getting the selectionResult by prompting the user for a quick interactive object selection
            Dim selectionResult1 As PromptSelectionResult = oActiveDocument.Editor.GetSelection(options)
            'checking the Status property to see if the user entered any object
            If selectionResult1.Status = PromptStatus.OK Then
                'getting the selection set from the selectionResult property
                Dim existingSelection As SelectionSet = selectionResult1.Value
                'the selection set can be processed by enumerating through the selected objects. An ObjectId
                'array can be created from the selection set in this way:
                SelectedEntities = existingSelection.GetObjectIds
            Else
                ' Silently continue (either with no pre-selection or
                ' empty pre-selection)
            End If

        End If
        If SelectedEntities IsNot Nothing Then
            AddSymbolDragDrop()
        End If
        LblHelpManage.Text = InsertStatusMsg
    End Sub


    Private Sub TxtModelCode_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtModelCode.TextChanged

        ' Search is enabled only when there is a filter: a model code or a specific component
        ' type. For example, an empty code with "All component types" disables it, and the same
        ' code with one type chosen enables it. The combo handler below keeps the same rule.
        If TxtModelCode.Text = "" And ComboCompSearch.Text.Equals(resManager.GetString("AllComponentTypes")) Then
            BtnSearch.Enabled = False
        Else
            BtnSearch.Enabled = True
        End If
    End Sub

    Private Sub ComboCompSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboCompSearch.TextChanged
        If ComboCompSearch.Text = resManager.GetString("AllComponentTypes") And TxtModelCode.Text = "" Then
            BtnSearch.Enabled = False
        Else
            BtnSearch.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Shared by the Add button and the context menu item. Add is hidden before the form opens so
    ''' it cannot be opened twice. The form is shown without blocking, so the list is refreshed
    ''' later in AddSymbolObj_FromClose1.
    ''' </summary>
    Private Sub Btn_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Add.Click, AddToolStripMenuItem.Click
        oUtility = New HyDrawCAD2024_Utility.CUtility

        If oUtility.CheckDataWritePermission(False) = False Then

            Exit Sub
        End If
        Btn_Add.Visible = False
        AddToolStripMenuItem.Enabled = False
        AddFormObj = AddSubSystem.GetInstance
        ' GetInstance can return Nothing, and then the add controls stay hidden.
        If AddFormObj Is Nothing Then Exit Sub

        AddFormObj.Show()
    End Sub

    ''' <summary>
    ''' When the add form closes, the current folder is loaded again, selecting the given drawing if
    ''' SelectinLV is set, and listeners are told the library changed.
    ''' </summary>
    Private Sub AddSymbolObj_FromClose1(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs, ByVal SelectinLV As Boolean, ByVal SelectedDrawing As String) Handles AddFormObj.FromClose

        PopulateImage(SelectinLV, SelectedDrawing)

        RaiseEvent LibraryChangedEvent()
    End Sub

    ''' <summary>
    ''' Loads the page data for the folder in mvrFolderID and fills the list in display order.
    ''' libSubsystemMenuData is replaced with a new instance first.
    ''' </summary>
    Private Sub PopulateImage(ByVal SelectinLV As Boolean, ByVal SelectedDrawing As String)
        libSubsystemMenuData = Nothing
        libSubsystemMenuData = GetSubsystemMenuData()
        Dim menuDataTable As System.Data.DataTable = libSubsystemMenuData.GetPageData(mvrFolderID)
        PopulateImagesWithDisplayOrderInSubSys(mvrFolderID, menuDataTable, SelectinLV, SelectedDrawing)

    End Sub

    Private Sub ListViewExplorer_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewExplorer.DragLeave
        ' An index of -1 hides the list's insertion mark once a drag leaves the list.
        ListViewExplorer.InsertionMark.Index = -1
    End Sub

    Private Sub ListViewExplorer_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewExplorer.GotFocus
        ' Drops on the list are allowed only while it has focus, so drops are refused while the
        ' user works elsewhere.
        ListViewExplorer.AllowDrop = True
    End Sub

    Private Sub ListViewExplorer_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewExplorer.LostFocus
        ListViewExplorer.AllowDrop = False
    End Sub

    Private Sub EditFormObj_EditFormClose(sender As Object, e As FormClosedEventArgs) Handles EditFormObj.EditFormClose
        ' After the edit form closes, the list is loaded again with the edited symbol,
        ' StrSymbolName, selected, and listeners are told the library changed.
        PopulateImage(True, StrSymbolName)
        RaiseEvent LibraryChangedEvent()
    End Sub

    Private Sub ContextMenuLibrary_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuLibrary.Opening

    End Sub


    ''' <summary>
    ''' ParentNode holds the selected node only when it has child folders, and is Nothing for a leaf
    ''' folder.
    ''' </summary>
    Private Sub TreeViewComponent_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewComponent.AfterSelect
        If e.Node.Nodes.Count > 0 Then
            ParentNode = e.Node
        Else
            ParentNode = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Clears the background of the node losing the selection before the new one is selected. When
    ''' nothing is selected yet, there is nothing to clear.
    ''' </summary>
    Private Sub TreeViewComponent_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeViewComponent.BeforeSelect
        If TreeViewComponent.SelectedNode Is Nothing = True Then
            Exit Sub
        End If

        TreeViewComponent.SelectedNode.BackColor = System.Drawing.Color.White

    End Sub


End Class
#Region "Structures"
Partial Public Class ManageSubSystem
    ''' <summary>
    ''' A plain pair of double coordinates.
    ''' </summary>
    Public Structure ControlXY
        Dim X As Double
        Dim Y As Double
    End Structure
End Class
#End Region
