Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Windows.Forms.ListView
Imports Autodesk.AutoCAD.EditorInput
Partial Public Class ManageSymbol
    Inherits System.Windows.Forms.UserControl
#Region "Methods"
    ''' <summary>
    ''' Turns a list item dropped onto the drawing into an insertion: the drop's screen position
    ''' becomes a world point in the viewport under the cursor, and the item's symbol path is
    ''' checked on disk before anything is queued. Any exception is swallowed, so a failed drop
    ''' leaves the drawing unchanged and shows nothing.
    ''' </summary>
    Public Sub OnDropSymbol(ByVal e As System.Windows.Forms.DragEventArgs)
        Dim oEd As Editor = oDocsManager.MdiActiveDocument.Editor
        Try
            Dim tempPoint As Windows.Point = New Windows.Point(e.X, e.Y)
            ' GetViewportNumber picks the viewport under the drop point, so in a drawing with
            ' several viewports the point lands in the one the user dropped on.
            Dim oPnt As Point3d = oEd.PointToWorld(tempPoint, oEd.GetViewportNumber(tempPoint))
            Dim item As ListViewItem
            item = e.Data.GetData(GetType(ListViewItem))
            Dim FilePath As String = GetSymbolPath(item.Tag.ToString)
            If System.IO.File.Exists(FilePath) = True Then
                ' These shared fields are all filled before SendCommand, so they are in place when
                ' InsertManageSymbol runs; AskForSymbolInsertionPoint is cleared because the drop
                ' itself supplies the point.
                SelectedLibraryName = ComLibrary.Text
                SelectedSymbolName = FilePath
                AskForSymbolInsertionPoint = False
                SymbolInsertionPoint = oPnt
                ' Focus moves to the AutoCAD main window before the command is sent, so the
                ' command goes to the drawing editor rather than to this palette.
                SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
                SendCommand("InsertManageSymbol")
            Else
                MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), , MsgCaption)
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Function GetSymbolPath(SymbolPathInfo As String) As String
        Dim arraySymbolPath() As String = SymbolPathInfo.Split("@")
        oUtility = New HyDrawCAD2024_Utility.CUtility
        Dim symbolLibraryPath As String = oUtility.SymbolLibraryPath + arraySymbolPath(2)
        Dim symbolPath As String
        Dim symbolPathGif As String
        ' A blank or whitespace-only folder part means the symbol sits directly under the
        ' library's own dwg folder.
        If arraySymbolPath(0).Trim = String.Empty Then
            symbolPath = symbolLibraryPath + "\dwg\" + arraySymbolPath(1) + ".dwg"
            symbolPathGif = symbolLibraryPath + "\gif\" + arraySymbolPath(1)
        Else
            symbolPath = symbolLibraryPath + "\" + arraySymbolPath(0) + "\" + arraySymbolPath(0) + "dwg\" + arraySymbolPath(1) + ".dwg"
            symbolPathGif = symbolLibraryPath + "\" + arraySymbolPath(0) + "\" + arraySymbolPath(0) + "gif\" + arraySymbolPath(1)
        End If
        Return symbolPath
    End Function
    ''' <summary>
    ''' Sets the context menu's enabled items from the selection when the right button is released:
    ''' nothing selected disables all three, several selected allows only delete, and one selected
    ''' also allows show-in-folder and allows edit when CheckFortheAutocadImage approves.
    ''' </summary>
    Private Sub ListViewExplorer_Mouseup(ByVal sender As Object,
    ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewExplorer.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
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
        ' Runs for every mouse button, so a left click also refreshes the buttons and toolbar
        ' through the shared selection logic.
        RaiseEventListViewExplorer_Click()
    End Sub
    ''' <summary>
    ''' Decides whether a symbol can be edited as a drawing. It returns False only when the preview
    ''' image exists, the drawing file does not, and the symbol library database still holds a row
    ''' for that drawing name; in every other case it returns True. Only AutoCAD runtime exceptions
    ''' are caught, so other errors reach the caller.
    ''' </summary>
    Private Function CheckFortheAutocadImage(SymbolPathInfo As String) As Boolean
        Try
            Dim arraySymbolPath() As String = SymbolPathInfo.Split("@")
            oUtility = New HyDrawCAD2024_Utility.CUtility
            Dim symbolLibraryPath As String = oUtility.SymbolLibraryPath + arraySymbolPath(2)
            Dim FilePath As String
            Dim symbolGifPath As String
            If arraySymbolPath(0).Trim = String.Empty Then
                FilePath = symbolLibraryPath + "\dwg\" + arraySymbolPath(1) + ".dwg"
                ' Same tag layout as GetSymbolPath, but the preview path here carries the ".gif"
                ' extension so it can be tested with File.Exists.
                symbolGifPath = (symbolLibraryPath + "\gif\") & arraySymbolPath(1) & ".gif"
            Else
                FilePath = symbolLibraryPath + "\" + arraySymbolPath(0) + "\" + arraySymbolPath(0) + "dwg\" + arraySymbolPath(1) + ".dwg"
                symbolGifPath = (symbolLibraryPath + "\") & arraySymbolPath(0) & "\" & arraySymbolPath(0) & "gif\" & arraySymbolPath(1) & ".gif"
            End If

            ' The database is only consulted in the image-only case, so a symbol whose drawing
            ' exists never opens either data object.
            If System.IO.File.Exists(symbolGifPath) And Not System.IO.File.Exists(FilePath) Then
                Dim objlibray As New TalvaBex.HyDrawGenData
                Dim LibraryDetail As DataTable = objlibray.GetLibraryDetail(LibraryID)
                If Not objlibray Is Nothing Then
                    objlibray.Dispose()
                    objlibray = Nothing
                End If
                ' The library database sits beside the symbols tree: "\Symbols" in the path is
                ' swapped for "\MenuData", and column 2 of the first library-detail row supplies
                ' the file name. An empty LibraryDetail table throws here.
                Dim DBpath As String = symbolLibraryPath.Replace("\Symbols", "\MenuData")
                DBpath = DBpath + "\" & LibraryDetail.Rows(0).Item(2)
                Dim objsymbollibray As New TalvaBex.SymbolLibraryData(DBpath)
                Dim Detail As DataTable = objsymbollibray.GetSymbolDetailsByDrawingName(arraySymbolPath(1))
                If Not objsymbollibray Is Nothing Then
                    objsymbollibray.Dispose()
                    objsymbollibray = Nothing
                End If
                If Detail.Rows.Count > 0 Then
                    Return False
                End If
            End If
            Return True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Refreshes the edit, delete and add controls for the current selection and for the view the
    ''' list was filled from, as recorded in SearchedFrom. With several items selected, editing is
    ''' hidden and adding is allowed only in tree mode. With one item selected, show-in-folder is
    ''' offered only for search results and adding only in tree mode. The final button state comes
    ''' from ControlListViewClick.
    ''' </summary>
    Private Sub RaiseEventListViewExplorer_Click()
        If ListViewExplorer.SelectedItems.Count = 0 Then
            ControlListViewClick(False, False)
        ElseIf ListViewExplorer.SelectedItems.Count > 1 Then
            Btn_EditSymbol.Visible = False
            Btn_DeleteSymbol.Visible = True
            ' SearchedFrom holds "TREEVIEW" when the list shows a folder's contents and "SEARCH"
            ' when it shows search results; any other value hides Add like search mode.
            If SearchedFrom = "TREEVIEW" Then
                Btn_Add.Visible = True
                AddSymbolToolStripMenuItem.Enabled = True
            ElseIf SearchedFrom = "SEARCH" Then
                Btn_Add.Visible = False
                AddSymbolToolStripMenuItem.Enabled = False
            Else
                Btn_Add.Visible = False
                AddSymbolToolStripMenuItem.Enabled = False
            End If
        Else
            If SearchedFrom = "TREEVIEW" Then
                ShowInFolderToolStripMenuItem.Enabled = False
                AddSymbolToolStripMenuItem.Enabled = True
            ElseIf SearchedFrom = "SEARCH" Then
                ShowInFolderToolStripMenuItem.Enabled = True
                AddSymbolToolStripMenuItem.Enabled = False
            Else
                AddSymbolToolStripMenuItem.Enabled = False
                ShowInFolderToolStripMenuItem.Enabled = False
            End If
            DeleteSymbolToolStripMenuItem.Enabled = True
            If CheckFortheAutocadImage(ListViewExplorer.SelectedItems(0).Tag) = True Then
                ControlListViewClick(True, True)
            Else
                ControlListViewClick(True, False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the button state for a selection. SymbolSelected says whether an item is selected
    ''' and DWGSymbolExist chooses between the edit and add-drawing toolbar buttons. While a symbol
    ''' is open for editing (IsOpenForEdit), edit, delete and add are all withheld so the library is
    ''' not changed under the open edit.
    ''' </summary>
    Private Sub ControlListViewClick(SymbolSelected As Boolean, DWGSymbolExist As Boolean)
        If SymbolSelected Then
            tsbDeleteSymbol.Enabled = True
            Btn_DeleteSymbol.Visible = True
            Btn_EditSymbol.Visible = True
            If IsOpenForEdit Then
                Btn_DeleteSymbol.Visible = False
                Btn_EditSymbol.Visible = False
                DeleteSymbolToolStripMenuItem.Enabled = False
                EditSymbolToolStripMenuItem.Enabled = False
                Btn_Add.Visible = False
                AddSymbolToolStripMenuItem.Enabled = False
            Else
                Btn_Add.Visible = (SearchedFrom = "TREEVIEW")
                AddSymbolToolStripMenuItem.Enabled = (SearchedFrom = "TREEVIEW")
                If DWGSymbolExist Then
                    tsbEditSymbol.Enabled = True
                    tsbAddDWGSymbol.Enabled = False
                Else
                    tsbAddDWGSymbol.Enabled = True
                    tsbEditSymbol.Enabled = False
                End If
            End If
        Else
            ' With nothing selected, adding is offered only when browsing a folder and no edit is
            ' open; all per-symbol toolbar and panel buttons are turned off.
            If SearchedFrom = "SEARCH" Or IsOpenForEdit Then
                AddSymbolToolStripMenuItem.Enabled = False
                Btn_Add.Visible = False
            Else
                AddSymbolToolStripMenuItem.Enabled = True
                Btn_Add.Visible = True
            End If
            tsbDeleteSymbol.Enabled = False
            tsbEditSymbol.Enabled = False
            tsbAddDWGSymbol.Enabled = False
            Btn_DeleteSymbol.Visible = False
            Btn_EditSymbol.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Stops at once without write permission to the data. Otherwise it hides and disables every
    ''' editing control before EditSymbol starts, so a second edit, add or delete cannot begin
    ''' during it, and then raises LibraryChangedEvent so listeners reload. An AutoCAD runtime
    ''' failure clears IsOpenForEdit so the controls can be offered again.
    ''' </summary>
    Private Sub EditToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditSymbolToolStripMenuItem.Click
        Try
            oUtility = New HyDrawCAD2024_Utility.CUtility
            If oUtility.CheckDataWritePermission(False) = False Then
                Exit Sub
            End If
            Btn_Add.Visible = False
            Btn_EditSymbol.Visible = False
            Btn_DeleteSymbol.Visible = False
            AddSymbolToolStripMenuItem.Enabled = False
            DeleteSymbolToolStripMenuItem.Enabled = False
            EditSymbolToolStripMenuItem.Enabled = False

            EditSymbol()
            RaiseEvent LibraryChangedEvent()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            IsOpenForEdit = False
        End Try
    End Sub
    ''' <summary>
    ''' Opens the save form for the given document without blocking (Show, not ShowDialog); the form
    ''' is kept in EditSymbolObj.
    ''' </summary>
    Public Sub ShowSaveChangesForm(ByVal oDoc As Document, OpenedForSave As Boolean)
        EditSymbolObj = New SaveForm(oDoc, OpenedForSave)
        EditSymbolObj.Show()
    End Sub
    ''' <summary>
    ''' Opens the symbol's drawing to prepare its preview. The drawing path comes from
    ''' strGifFilename with every "gif" replaced by "dwg", e.g. "...\Valves\Valvesgif\V01.gif"
    ''' becomes "...\Valves\Valvesdwg\V01.dwg". Inside one transaction it erases attribute
    ''' definitions and measures the model-space extents, then adjusts display settings. The drawing
    ''' is closed with CloseAndDiscard, so none of these changes are written back to the file.
    ''' </summary>
    Private Sub SaveImageAfterEdit()
        Dim GifFilePath As String = strGifFilename.Replace("gif", "dwg")
        oActiveDocument = oDocsManager.Open(GifFilePath)
        ChangePortName(oActiveDocument)
        Dim lwpMinPoint() As Double = New Double(1) {}
        Dim lwpMaxPoint() As Double = New Double(1) {}

        ' The transaction is started before the document lock is taken; both are disposed in the
        ' Finally block, whichever way the Try ends.
        Dim oTR = oActiveDocument.Database.TransactionManager.StartTransaction()
        Dim docLock = oActiveDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim oBlkTbl As BlockTable =
                 oTR.GetObject(oActiveDocument.Database.BlockTableId, OpenMode.ForRead)
            Dim oBlkTblRec As BlockTableRecord =
                 oTR.GetObject(oBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim blkTblRecEnum As BlockTableRecordEnumerator = oBlkTblRec.GetEnumerator
            ' MinMaxBoolean marks that no extents have been recorded yet, so the first visible
            ' entity seeds the box and later ones only widen it.
            Dim MinMaxBoolean As Boolean = True
            While blkTblRecEnum.MoveNext
                Dim oEnt As Entity = oTR.GetObject(blkTblRecEnum.Current, OpenMode.ForRead)
                ' Attribute definitions are erased so they stay out of the preview; they are
                ' opened for read and upgraded just before the erase.
                If TypeOf oEnt Is AttributeDefinition Then
                    oEnt.UpgradeOpen()
                    oEnt.Erase()
                Else
                    ' Text entities and hidden entities are skipped, so only visible geometry sets
                    ' the preview bounds.
                    If Not (TypeOf oEnt Is DBText) Then
                        If oEnt.Visible Then
                            Dim BlkEntExtents As Extents3d
                            Try
                                BlkEntExtents = oEnt.GeometricExtents
                            Catch
                                Continue While
                            End Try
                            If MinMaxBoolean = True Then
                                lwpMinPoint(0) = BlkEntExtents.MinPoint.X
                                lwpMinPoint(1) = BlkEntExtents.MinPoint.Y
                                lwpMaxPoint(0) = BlkEntExtents.MaxPoint.X
                                lwpMaxPoint(1) = BlkEntExtents.MaxPoint.Y
                                MinMaxBoolean = False
                            Else

                                ' Grows the running box. For example, extents (0,0)-(10,5)
                                ' followed by (-2,1)-(8,9) give a minimum of (-2,0) and a maximum
                                ' of (10,9).
                                If BlkEntExtents.MinPoint.X <= lwpMinPoint(0) Then
                                    lwpMinPoint(0) = BlkEntExtents.MinPoint.X
                                End If
                                If BlkEntExtents.MinPoint.Y <= lwpMinPoint(1) Then
                                    lwpMinPoint(1) = BlkEntExtents.MinPoint.Y
                                End If
                                If BlkEntExtents.MaxPoint.X >= lwpMaxPoint(0) Then
                                    lwpMaxPoint(0) = BlkEntExtents.MaxPoint.X
                                End If
                                If BlkEntExtents.MaxPoint.Y >= lwpMaxPoint(1) Then
                                    lwpMaxPoint(1) = BlkEntExtents.MaxPoint.Y
                                End If
                            End If
                        End If
                    End If
                End If
            End While
            oBlkTblRec.DowngradeOpen()
            oBlkTblRec.Dispose()
            oTR.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime exceptions abort the transaction; an entity whose
            ' GeometricExtents throw is skipped.
            oTR.Abort()
        Finally
            docLock.Dispose()
            oTR.Dispose()
        End Try
        AddSymbol.ChangeSymbolToNonColor(oActiveDocument)
        oActiveDocument.Editor.Regen()
        ' The box size is stored as UInteger, so each difference is rounded to a whole number, and
        ' zero is used when no visible entity was found.
        Dim xLength As UInteger = Math.Abs(lwpMaxPoint(0) - lwpMinPoint(0))
        Dim yLength As UInteger = Math.Abs(lwpMaxPoint(1) - lwpMinPoint(1))

        ' Scales drawing units to image size by 3.9 and then clamps the width to 116..256,
        ' shrinking the height in proportion when the width is capped. For example, a width of 100
        ' becomes 390, so the height is multiplied by 256/390 and the width set to 256. A width of
        ' 20 becomes 78 and is raised to 116. Heights under 40 become 40.
        xLength = xLength * 3.9
        yLength = yLength * 3.9
        If xLength > 256 Then
            yLength = yLength * 256 / xLength
            xLength = 256
        ElseIf xLength < 116 Then
            xLength = 116
        End If
        If yLength < 40 Then
            yLength = 40
        End If
        Dim currentBackColor As UInteger
        Try
            ' The current model-space background colour is saved and then set to white; failures
            ' are ignored, so on error the colour is left as it was.
            currentBackColor = Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(Color.White))
        Catch ex As Exception

        End Try
        Dim hqGeomState As Object
        hqGeomState = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("HQGEOM")
        ' HQGEOM and LINESMOOTHING are read before being changed and are set back afterwards, so
        ' the user's settings survive this method.
        If hqGeomState = 1 Then
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("HQGEOM", 0)
        End If
        Dim linesmoothingState As Object
        linesmoothingState = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("LINESMOOTHING")
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", 0)

        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", linesmoothingState)
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("HQGEOM", hqGeomState)
        Try
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = currentBackColor
        Catch ex As Exception

        End Try

        oActiveDocument.CloseAndDiscard()
    End Sub
    ''' <summary>
    ''' Moves from a search result back to its folder in the tree. It expands the tree, opens the
    ''' current library's symbol database and reloads the list for the folder held in mvrFolderID,
    ''' passing on nodeName as ExpandNodes left it. It then sets SearchedFrom to "TREEVIEW" so later
    ''' menu states follow folder browsing.
    ''' </summary>
    Private Sub ShowInFolderToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowInFolderToolStripMenuItem.Click
        Dim nodeName As String = String.Empty
        ExpandNodes(nodeName)
        Dim dbName As String = String.Empty
        Dim dbPath As String = String.Empty
        GetDatabaseNamebyLibraryName(SelectedLibraryName, dbName, dbPath)
        Dim SymbolLibraryPath As String
        Dim utility As New HyDrawCAD2024_Utility.CUtility
        SymbolLibraryPath = utility.SymbolLibraryPath + dbPath
        Dim symbolLibrayObj As TalvaBex.SymbolLibraryData
        symbolLibrayObj = New TalvaBex.SymbolLibraryData(SymbolLibraryPath)
        ' The folder ID is narrowed to Short, so an mvrFolderID outside the Short range throws
        ' OverflowException.
        Dim tempNodeID As Short
        tempNodeID = mvrFolderID
        Dim pageTable As DataTable = symbolLibrayObj.GetPageData(tempNodeID)
        symbolLibrayObj.Dispose()
        symbolLibrayObj = Nothing
        PopulateImagesWithDisplayOrder(tempNodeID, pageTable, "Hydraulic", True, nodeName)
        SearchedFrom = "TREEVIEW"
    End Sub
    ''' <summary>
    ''' Deletes every selected symbol after one confirmation. For each symbol it removes the
    ''' database row by drawing name, removes the model-code link for this library, and deletes the
    ''' drawing and preview files when the library owns them. Permission is checked and the
    ''' selection must not be empty before asking. The editing buttons are reset afterwards, even
    ''' when the user answered No.
    ''' </summary>
    Private Sub DeleteSymbolToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteSymbolToolStripMenuItem.Click
        Dim item As ListViewItem = Nothing
        oUtility = New HyDrawCAD2024_Utility.CUtility
        If oUtility.CheckDataWritePermission(False) AndAlso ListViewExplorer.SelectedItems.Count > 0 Then
            Dim symbolPath As String
            Dim symbolPathGif As String
            Dim DrawingName As String
            Dim MsgBoxResult As MsgBoxResult
            MsgBoxResult = MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheSelectedSymbol"), MsgBoxStyle.YesNo, resManager.GetString("DeleteSymbol"))
            If MsgBoxResult = MsgBoxResult.Yes Then
                ' The loop bound is read once, and each pass takes item 0 and removes it from the
                ' list, so every selected item is handled once. With three selected, each pass
                ' takes the current first item.
                For j As Integer = 0 To ListViewExplorer.SelectedItems.Count - 1
                    item = Me.ListViewExplorer.SelectedItems(0)
                    Dim arraySymbolPath() As String = ListViewExplorer.SelectedItems(0).Tag.ToString.Split("@")
                    ' Unlike GetSymbolPath, this path always uses the folder layout; the preview
                    ' path uses the same layout with "gif".
                    symbolPath = oUtility.SymbolLibraryPath + arraySymbolPath(2) + "\" + arraySymbolPath(0) + "\" + arraySymbolPath(0) + "dwg\" + arraySymbolPath(1) + ".dwg"
                    symbolPathGif = oUtility.SymbolLibraryPath + arraySymbolPath(2) + "\" + arraySymbolPath(0) + "\" + arraySymbolPath(0) + "gif\" + arraySymbolPath(1) + ".gif"
                    DrawingName = arraySymbolPath(1)

                    Dim objlibray As New TalvaBex.HyDrawGenData
                    Dim LibraryDetail As DataTable = objlibray.GetLibraryDetail(LibraryID)
                    Dim libId As Integer = objlibray.GetParentLibraryID(objlibray.GetLibraryName(LibraryID))
                    objlibray.Dispose()

                    ' The symbol database path is the library root, then column 1 of the library
                    ' detail, then "\MenuData\", then column 2.
                    Dim DBpath As String = oUtility.SymbolLibraryPath + "\" & LibraryDetail.Rows(0).Item(1) & "\MenuData\" & LibraryDetail.Rows(0).Item(2)
                    Dim objsymbollibray As New TalvaBex.SymbolLibraryData(DBpath)
                    objsymbollibray.DeleteSymbolDrawingName(DrawingName)
                    If Not objsymbollibray Is Nothing Then
                        objsymbollibray.Dispose()
                        objsymbollibray = Nothing
                    End If

                    Dim ComponentData As New TalvaBex.ComponentData
                    ComponentData.DeleteModelCodeSymbolLink(DrawingName, LibraryID)
                    If Not ComponentData Is Nothing Then
                        ComponentData.Dispose()
                        ComponentData = Nothing
                    End If
                    ' The files are removed only when GetParentLibraryID gives 0 or this library's
                    ' own ID. For any other parent ID, only the database rows and the list item
                    ' go, and the drawing and preview stay on disk.
                    If libId = 0 Or libId = LibraryID Then
                        Try
                            If File.Exists(symbolPath) = True Then
                                File.Delete(symbolPath)
                            End If
                            If File.Exists(symbolPathGif) = True Then
                                File.Delete(symbolPathGif)
                            End If
                        Catch ex As Exception
                            MsgBox(ex.Message, , MsgCaption)
                        End Try
                    End If
                    ListViewExplorer.Items.Remove(item)

                Next j
                RaiseEvent LibraryChangedEvent()
            End If
        End If
        Btn_DeleteSymbol.Visible = False
        Btn_EditSymbol.Visible = False
        Btn_Add.Visible = True
        EditSymbolToolStripMenuItem.Enabled = False
        DeleteSymbolToolStripMenuItem.Enabled = False
        ShowInFolderToolStripMenuItem.Enabled = False

    End Sub
    ''' <summary>
    ''' Inserts the first selected symbol through SymbolDoubleClick when its drawing file exists; an
    ''' untagged item is ignored and a missing file gets a message.
    ''' </summary>
    Private Sub ListViewExplorer_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewExplorer.MouseDoubleClick
        Dim symbolPath As String
        If ListViewExplorer.SelectedItems.Count > 0 Then
            If Not ListViewExplorer.SelectedItems(0).Tag Is Nothing Then
                symbolPath = GetSymbolPath(ListViewExplorer.SelectedItems(0).Tag.ToString)
                If System.IO.File.Exists(symbolPath) = True Then
                    SymbolDoubleClick(symbolPath)
                Else
                    MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), , MsgCaption)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handles two kinds of drop on the tree. A dropped list item moves that symbol to the target
    ''' folder in the database and takes it out of the list. A dropped tree node re-parents that
    ''' folder, after the user confirms, both in the tree and in the database. The drop target is
    ''' the node under the cursor, and its Tag is the folder ID.
    ''' </summary>
    Private Sub TreeViewComponent_DragDrop(ByVal sender As Object,
            ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeViewComponent.DragDrop
        Try
            Dim dbName As String = String.Empty
            Dim dbPath As String = String.Empty
            Dim item As ListViewItem = e.Data.GetData(GetType(ListViewItem))
            Dim node As TreeNode = e.Data.GetData(GetType(TreeNode))
            Dim tempPoint As Point = New Point(e.X, e.Y)
            ' The drop position arrives in screen coordinates and is converted to tree client
            ' coordinates; a drop on empty space gives Nothing and is ignored.
            Dim tempNode As TreeNode = Me.TreeViewComponent.GetNodeAt(Me.TreeViewComponent.PointToClient(tempPoint))
            If tempNode Is Nothing Then
                Exit Sub
            End If
            Dim FolderID As String = tempNode.Tag
            GetDatabaseNamebyLibraryName(SelectedLibraryName, dbName, dbPath)
            Dim libraryData As TalvaBex.SymbolLibraryData
            libraryData = New TalvaBex.SymbolLibraryData(dbPath)
            If Not item Is Nothing Then
                ' A symbol dropped on the folder already selected, whose contents the list shows,
                ' is left as it is.
                If TreeViewComponent.SelectedNode.Tag <> tempNode.Tag Then
                    Dim symbolName As String = oUtility.GetFileName(item.Tag)
                    symbolName = oUtility.GetFileNameWithOutExt(symbolName)
                    libraryData.UpdateSymbolFolder(symbolName, FolderID)
                    ListViewExplorer.Items.Remove(item)
                End If
            ElseIf Not node Is Nothing Then
                If FolderID <> node.Tag Then
                    Dim str As String = String.Concat(New String() {resManager.GetString("AreYouSureYouWantToMoveThe"), " ", node.Text, " ", resManager.GetString("Folder")})
                    If MsgBox(str, MsgBoxStyle.YesNo, MsgCaption) = MsgBoxResult.Yes Then
                        ' A root-level target always accepts the folder. Otherwise the move is
                        ' refused when the dragged folder is any ancestor of the target.
                        If tempNode.Parent Is Nothing Then
                            node.Remove()
                            tempNode.Nodes.Add(node)
                            libraryData.ChangeParentFolder(FolderID, node.Tag)
                        Else
                            If Not IsNodeUnderFolder(tempNode, node) Then
                                node.Remove()
                                tempNode.Nodes.Add(node)
                                libraryData.ChangeParentFolder(FolderID, node.Tag)
                            Else
                                MsgBox(resManager.GetString("ParentFolderCanNotMoveToItsOwnChildFolder"), MsgBoxStyle.Information, MsgCaption)
                                ' The early Exit skips the cleanup at the end, so the drop
                                ' highlight is reset here as well.
                                libraryData.Dispose()
                                libraryData = Nothing
                                DragSelectedNode.ImageIndex = 0
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            End If
            libraryData.Dispose()
            libraryData = Nothing
            ' Restores the normal icon on the node that DragOver highlighted.
            DragSelectedNode.ImageIndex = 0
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Sub
    Private Function IsNodeUnderFolder(ByVal target As TreeNode, ByVal folder As TreeNode) As Boolean
        Dim current As TreeNode = target.Parent
        While Not current Is Nothing
            If current.Tag.ToString.Trim = folder.Tag.ToString.Trim Then
                Return True
            End If
            current = current.Parent
        End While
        Return False
    End Function
    Private Sub TreeViewComponent_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles TreeViewComponent.DragEnter
        ' Every drag over the tree is offered as a move, so both list items and tree nodes can be
        ' dropped here.
        e.Effect = DragDropEffects.Move
    End Sub
    Private Sub TreeViewComponent_DragLeave(sender As Object, e As System.EventArgs) Handles TreeViewComponent.DragLeave
        If Not DragSelectedNode Is Nothing Then DragSelectedNode.ImageIndex = 0
    End Sub

    ''' <summary>
    ''' Moves the drop highlight to the node under the cursor: the previous target's icon goes back
    ''' to index 0, and the new target, if any, shows index 2.
    ''' </summary>
    Private Sub TreeViewComponent_DragOver(ByVal sender As Object,
      ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeViewComponent.DragOver
        If Not DragSelectedNode Is Nothing Then DragSelectedNode.ImageIndex = 0
        Dim tempPoint As Point = New Point(e.X, e.Y)
        DragSelectedNode = Me.TreeViewComponent.GetNodeAt(Me.TreeViewComponent.PointToClient(tempPoint))
        If Not DragSelectedNode Is Nothing Then DragSelectedNode.ImageIndex = 2
    End Sub

    Private Sub TreeViewComponent_ItemDrag(ByVal sender As Object,
           ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles TreeViewComponent.ItemDrag
        ' Starts a move drag with the node itself as data, which TreeViewComponent_DragDrop reads
        ' back as a TreeNode.
        Me.TreeViewComponent.DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub

    Private Sub TreeViewComponent_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeViewComponent.BeforeSelect
        ' Clears the background colour of the node being left before the selection changes.
        If Not TreeViewComponent.SelectedNode Is Nothing Then
            TreeViewComponent.SelectedNode.BackColor = Color.White
        End If
    End Sub
    ''' <summary>
    ''' Shows a folder's symbols in display order and sets the component-type box from the types
    ''' linked to the node. No row or a single row selects "AllComponentTypes"; two or more rows use
    ''' the type of the first row. NodeID is narrowed with CShort, so an ID above 32767 throws
    ''' OverflowException.
    ''' </summary>
    Public Sub ViewPageDetails(NodeID As Integer, menuDataTable As DataTable)
        Dim iNodeID As Short = CShort(NodeID)
        PopulateImagesWithDisplayOrder(iNodeID, menuDataTable, "Hydraulic", False, "")
        SplitContainerLibrary.Panel2Collapsed = False
        If IsOpenForEdit Then
            Btn_Add.Visible = False
        Else
            Btn_Add.Visible = True
        End If
        Dim objComponentData As New TalvaBex.ComponentData
        Dim CompTypeTable As DataTable = libMenuData.GetComponentTypeIDFromNode(NodeID)
        If CompTypeTable Is Nothing = False Then
            If CompTypeTable.Rows.Count <= 1 Then
                ComponentType = resManager.GetString("AllComponentTypes")
            Else
                Dim CompTypeID As Integer = CInt(CompTypeTable.Rows(0).Item(0))
                ComponentType = objComponentData.GetCompTypeFromCompTypeID(CompTypeID)
            End If
        Else
            ComponentType = resManager.GetString("AllComponentTypes")
        End If
        ComboBoxCompType.SelectedItem = ComponentType
        ListViewExplorer.Visible = True
        LblHelpManage.Text = InsertStatusMsg
        objComponentData.Dispose()
        objComponentData = Nothing
    End Sub

    ''' <summary>
    ''' Moves the selected folder one place down among its siblings, first in the database and then
    ''' in the tree; the last sibling has no NextNode and is left as it is.
    ''' </summary>
    Private Sub tsmMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbMoveDown.Click
        If Not TreeViewComponent.SelectedNode Is Nothing Then
            Dim dbPath As String = String.Empty
            dbPath = GetDataBasePathByLibraryName(SelectedLibraryName)
            Dim nextNode As TreeNode = TreeViewComponent.SelectedNode.NextNode
            If nextNode Is Nothing Then
                Exit Sub
            End If
            Dim selectedNodeID As Integer = CInt(TreeViewComponent.SelectedNode.Tag)
            Dim nextNodeID As Integer = CInt(nextNode.Tag)
            libMenuData = GetMenuData()
            libMenuData.ChangeNodeOrder(selectedNodeID, nextNodeID)
            Dim tempNode As TreeNode = TreeViewComponent.SelectedNode
            ' After the selected node is removed, nextNode's index drops by one, so inserting at
            ' Index + 1 puts the node right after it. With siblings A, B, C and A selected:
            ' removing A leaves B at 0, and inserting at 1 gives B, A, C.
            TreeViewComponent.SelectedNode.Remove()
            If nextNode.Parent Is Nothing Then
                TreeViewComponent.Nodes.Insert(nextNode.Index + 1, tempNode)
            Else
                nextNode.Parent.Nodes.Insert(nextNode.Index + 1, tempNode)
            End If
            ' Re-selects the moved node, because removing it cleared the selection.
            TreeViewComponent.SelectedNode = tempNode
        End If
    End Sub
#End Region
End Class
