Imports System.Data.OleDb
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports TalvaBex
Imports HyDrawLibraryManager_Utility

Imports HyDrawSystem

Imports HyDrawCAD_CommonFunction


Imports System.Data.SqlTypes
Imports System.Security.Cryptography
Imports HyDrawCAD2024_LicenseCheck
Imports HyDrawControls
Imports ZalbeVan
Imports HyDrawCAD_Connections
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_SymbolEditor
Imports Autodesk.AutoCAD.Windows
Imports HyDrawCAD_PropertyManager

Imports VestLocalization
Imports System.Data.Common
Imports System.Configuration.ConfigurationManager
Imports HyDrawCAD_Exception
Imports CalvaTec
Imports System.Collections.ObjectModel
Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Saves the selected symbols as the clipboard, greying them for a cut. If nothing is selected,
    ''' the previous collections stay, so the earlier clipboard can still be pasted.
    ''' </summary>
    Private Sub LSviewMenuSymbol_cutcopyclick(sender As Object) Handles LSviewMenuSymbol.cutcopyclick
        Try
            Dim selectedItemsCount As Int32
            selectedItemsCount = LSviewMenuSymbol.ListViewExplorer.SelectedItems.Count

            ' Saved image indices only describe the folder they came from, so moving to another
            ' tree node drops them and they are not restored or reselected in the wrong list.
            If curNodeId <> TreeViewComponent.SelectedNode.Tag Then
                itemIndxNImage = Nothing
            End If
            ' Runs while the previous clipboard collections are still in place, before anything
            ' below replaces them.
            Call DeletePastedSymbolsAfterCut()


            ' A previous cut that still holds greyed thumbnails is handed to clearcutsymbol before
            ' the new selection is captured.
            If cutSymbol = 1 Then
                If Not itemIndxNImage Is Nothing Then
                    If itemIndxNImage.Count > 0 Then
                        Call clearcutsymbol(LSviewMenuSymbol, False)
                    End If
                End If
            End If

            ' The Cut menu item gives mode 1 and any other sender gives 0; this is set before the
            ' selection check, so an empty selection changes the mode only for copy.
            If selectedItemsCount > 0 OrElse Not sender.Equals(LSviewMenuSymbol.CutSymbolToolStripMenuItem) Then
                cutSymbol = If(sender.Equals(LSviewMenuSymbol.CutSymbolToolStripMenuItem), 1, 0)
            End If
            curNodeId = TreeViewComponent.SelectedNode.Tag

            If (Not LSviewMenuSymbol.ListViewExplorer.SelectedItems Is Nothing) AndAlso (selectedItemsCount > 0) Then

                ' New collections replace the previous clipboard entirely; nothing from an earlier
                ' cut or copy carries over.
                itemIndxNImage = New Dictionary(Of Int32, Image)

                dwgsList = New Collection
                SymbolDictionry = New Dictionary(Of String, Boolean)
                copiedSymbolsGif = New Dictionary(Of String, DataTable)


                DataComponent = New TalvaBex.ComponentData
                HydGenData = New TalvaBex.HyDrawGenData

                ' The library id is looked up from the combo box text; CInt on it below throws if
                ' it is not numeric, and the catch then disables Paste.
                Dim libID As String = HydGenData.GetLibraryID(ComLibrary.Text)

                If (cutSymbol = 1) Then
                    ' BeginUpdate/EndUpdate batch the thumbnail swaps into one repaint.
                    LSviewMenuSymbol.ListViewExplorer.BeginUpdate()
                    Try
                        LSviewMenuSymbol.ListViewExplorer.LargeImageList.ColorDepth = ColorDepth.Depth32Bit
                        For Each oLvile As ListViewItem In LSviewMenuSymbol.ListViewExplorer.SelectedItems
                            Dim bmptest As Bitmap
                            Dim imgIndx As Int32 = oLvile.ImageIndex

                            bmptest = CType(LSviewMenuSymbol.ListViewExplorer.LargeImageList.Images(imgIndx), Bitmap)
                            itemIndxNImage.Add(imgIndx, bmptest)
                            ' The untouched bitmap stays in itemIndxNImage while a clone tinted with
                            ' ControlLight replaces it in the image list, which makes cut items look
                            ' greyed.
                            LSviewMenuSymbol.ListViewExplorer.LargeImageList.Images(imgIndx) = changeSymbolColor(CType(bmptest.Clone(), Bitmap), SystemColors.ControlLight)

                            ' The drawing name is the preview file name without extension; library
                            ' rows and model links are keyed by it.
                            Dim filename As String = LSviewMenuSymbol.GetSymbolImagePath(oLvile.Tag.ToString)
                            Dim dwgname As String = Path.GetFileNameWithoutExtension(filename)

                            ' Model links are captured now so paste can re-link the same model codes
                            ' to a new copy.
                            Dim dt1 As DataTable = DataComponent.GetModelDataLinkedToSymbol(dwgname, CInt(libID))

                            dwgsList.Add(dwgname)
                            SymbolDictionry.Add(filename, False)

                            copiedSymbolsGif.Add(filename, dt1)
                        Next
                        ' The selection is cleared after a cut so the greyed items are not left
                        ' highlighted.
                        LSviewMenuSymbol.ListViewExplorer.SelectedItems.Clear()
                    Finally
                        LSviewMenuSymbol.ListViewExplorer.EndUpdate()
                    End Try
                Else
                    ' Copy fills the same collections but leaves the thumbnails alone.
                    For Each oLvile As ListViewItem In LSviewMenuSymbol.ListViewExplorer.SelectedItems

                        Dim filename As String = LSviewMenuSymbol.GetSymbolImagePath(oLvile.Tag.ToString)
                        Dim dwgname As String = Path.GetFileNameWithoutExtension(filename)

                        Dim dt1 As DataTable = DataComponent.GetModelDataLinkedToSymbol(dwgname, CInt(libID))

                        dwgsList.Add(dwgname)
                        SymbolDictionry.Add(filename, False)

                        copiedSymbolsGif.Add(filename, dt1)
                    Next
                End If
            Else
                ' Empty selection: this runs after the mode was reassigned, so it sees the new
                ' mode. When that mode is copy and saved cut images exist, those items are
                ' reselected, using the saved keys as item indices.
                If cutSymbol = 0 Then
                    If Not itemIndxNImage Is Nothing Then
                        If itemIndxNImage.Count > 0 Then
                            LSviewMenuSymbol.ListViewExplorer.BeginUpdate()
                            For Each itm As Int32 In itemIndxNImage.Keys
                                Dim oLvile As ListViewItem = LSviewMenuSymbol.ListViewExplorer.Items(itm)
                                oLvile.Selected = True
                            Next
                            LSviewMenuSymbol.ListViewExplorer.EndUpdate()
                        End If
                    End If
                End If
            End If

            If (Not DataComponent Is Nothing) Then
                DataComponent.Dispose()
                DataComponent = Nothing
            End If

            If (Not HydGenData Is Nothing) Then
                HydGenData.Dispose()
                HydGenData = Nothing

            End If

            ' The Paste item is tagged with the library name current at cut/copy time and enabled;
            ' any exception above leaves it disabled instead.
            LSviewMenuSymbol.PasteSymbolToolStripMenuItem.Tag = ComLibrary.Text
            LSviewMenuSymbol.PasteSymbolToolStripMenuItem.Enabled = True

        Catch ex As Exception
            LSviewMenuSymbol.PasteSymbolToolStripMenuItem.Enabled = False
        Finally
            LSviewMenuSymbol.ListViewExplorer.Focus()
            Me.Cursor = Cursors.Default
        End Try


    End Sub

    ''' <summary>
    ''' Pastes the clipboard into the folder selected in the tree. A copy creates new files and
    ''' records at the drop position. A cut moves the existing records. The folder is then
    ''' repopulated and the pasted block reselected. Failures are swallowed.
    ''' </summary>
    Private Sub LSviewMenuSymbol_pasteclick() Handles LSviewMenuSymbol.pasteclick


        Dim FirstPastedGif As String
        Dim pastedSymbolName As String
        Dim idx As Int32 = -1
        Dim modelCode As Integer
        Dim CutPastedSuccess = False
        Dim partNumber As String
        Dim curSymbolGifName As String
        Dim selectedItemsCount As Int32
        Dim firstListItem As ListViewItem
        ' The last selected item is kept as the drop anchor before the selection is cleared; with
        ' no selection it stays Nothing and UpdateListViewItemsOrder falls back to the mouse
        ' position.
        selectedItemsCount = LSviewMenuSymbol.ListViewExplorer.SelectedItems.Count
        If (selectedItemsCount > 0) Then
            firstListItem = LSviewMenuSymbol.ListViewExplorer.SelectedItems.Item(selectedItemsCount - 1)
        End If
        If Not LSviewMenuSymbol.ListViewExplorer.SelectedItems Is Nothing Then
            LSviewMenuSymbol.ListViewExplorer.SelectedItems.Clear()
        End If

        ' Counts successful pastes: only the first one computes the insertion order, and later
        ' ones take idx + 1, so copies get consecutive display orders.
        Dim pastemm As Int32 = 0

        Try

            If Not copiedSymbolsGif Is Nothing Then

                If copiedSymbolsGif.Count > 0 Then
                    libMenuData = GetMenuData()
                    ' Library rows for every clipboard drawing; their Path, ApplicationID,
                    ' ComponentTypeID, IsStackable and ModifiedBy values are reused for the new
                    ' records.
                    Dim dt As DataTable = libMenuData.FetchDataTablebyDrawingNames(dwgsList)
                    Dim FirstDt As DataTable
                    Dim selectedNode As Int32
                    ' The selected tree node's Tag is the target folder id.
                    selectedNode = TreeViewComponent.SelectedNode.Tag
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        Dim libID As String
                        HydGenData = New HyDrawGenData
                        DataComponent = New TalvaBex.ComponentData
                        libID = HydGenData.GetLibraryID(ComLibrary.Text)

                        For Each ifile As String In copiedSymbolsGif.Keys
                            ' A per-symbol Try keeps one failure from stopping the rest, but it
                            ' resets CutPastedSuccess, so the flag reflects the later symbols.
                            Try
                                If Not String.IsNullOrWhiteSpace(ifile) Then
                                    curSymbolGifName = Path.GetFileNameWithoutExtension(ifile)

                                    ' Mode 0 copies files, mode 1 moves the record in the Else
                                    ' branch, and mode 2 (a cut already pasted) matches neither,
                                    ' so a repeated paste does nothing.
                                    If cutSymbol = 0 Then
                                        ' createCopy returns the new preview path, or an empty
                                        ' string on any failure, in which case this symbol is
                                        ' skipped.
                                        partNumber = createCopy(ifile, curSymbolGifName, libMenuData)
                                        If (Not partNumber.Equals(String.Empty)) Then
                                            pastedSymbolName = Path.GetFileNameWithoutExtension(partNumber)

                                            ' For the first copy, items from the drop position
                                            ' onward are shifted by the whole clipboard count. For
                                            ' example, with 3 symbols and a returned order of 5,
                                            ' the new records get 5, 6 and 7.
                                            If (pastemm = 0) Then
                                                FirstDt = libMenuData.GetPageData(selectedNode)

                                                idx = UpdateListViewItemsOrder(copiedSymbolsGif.Count, firstListItem, LSviewMenuSymbol, libMenuData, FirstDt)
                                                FirstPastedGif = partNumber
                                            Else
                                                idx = idx + 1
                                            End If
                                            ' -1 means no drop position was found, so no record is
                                            ' added.
                                            If (idx > -1) Then

                                                Dim foundArray() As DataRow
                                                ' foundArray(0) throws if the source drawing has no
                                                ' row; the per-symbol catch then skips it.
                                                foundArray = dt.Select("DrawingName = '" & curSymbolGifName & "'")
                                                Dim modifiedBy As String = String.Empty


                                                If (dt.Columns.Contains("ModifiedBy")) Then
                                                    modifiedBy = foundArray(0)("ModifiedBy").ToString()
                                                End If

                                                libMenuData.CheckMissingColumnAndInsertNew()

                                                ' The new record takes the GUID name, the target
                                                ' folder and idx as its display order, and copies
                                                ' the remaining fields from the source row.
                                                Dim pastedSucces = libMenuData.AddNewSymbolDataNew(pastedSymbolName, selectedNode, foundArray(0)("Path").ToString(), CInt(foundArray(0)("ApplicationID")), CInt(foundArray(0)("ComponentTypeID")), CBool(foundArray(0)("IsStackable")), System.DateTime.Now, System.DateTime.Now, idx, Date.Now, modifiedBy)
                                                If pastedSucces Then

                                                    ' Each model code linked to the source symbol is
                                                    ' linked to the new name under the same library id.
                                                    Dim tempDt As DataTable = (copiedSymbolsGif.Item(ifile))
                                                    If Not tempDt Is Nothing AndAlso tempDt.Rows.Count > 0 Then
                                                        For Each iDrow As DataRow In tempDt.Rows
                                                            modelCode = iDrow.Item("ModelCodeID")
                                                            DataComponent.LinkComponentToSymbol(pastedSymbolName, modelCode, libID)
                                                        Next
                                                    End If
                                                    pastemm = pastemm + 1


                                                    If (cutSymbol = 1) Then
                                                        Dim UpdateDTSuccess = libMenuData.UpdateSymbolFolder(curSymbolGifName, 0)

                                                        If (UpdateDTSuccess) Then
                                                            CutPastedSuccess = True
                                                            SymbolDictionry(ifile) = True

                                                            If Not tempDt Is Nothing AndAlso tempDt.Rows.Count > 0 Then

                                                                For Each iDrow As DataRow In tempDt.Rows
                                                                    DataComponent.DeleteModelCodeSymbolLink(curSymbolGifName, libID)
                                                                Next
                                                            End If
                                                        End If

                                                    End If
                                                End If

                                            End If
                                        End If
                                    Else
                                        ' A cut leaves files and name unchanged and only moves the
                                        ' library record to the target folder.
                                        If (cutSymbol = 1) Then
                                            libMenuData.UpdateSymbolFolder(curSymbolGifName, selectedNode)
                                            CutPastedSuccess = True

                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                CutPastedSuccess = False
                            End Try

                        Next

                        If (Not DataComponent Is Nothing) Then
                            DataComponent.Dispose()
                            DataComponent = Nothing
                        End If

                        If (Not HydGenData Is Nothing) Then
                            HydGenData.Dispose()
                            HydGenData = Nothing

                        End If
                    End If

                    ' Mode 2 after a successful cut keeps the same clipboard from being moved
                    ' again by a later paste.
                    If CutPastedSuccess Then

                        cutSymbol = 2

                    End If
                    ' The target folder is reloaded from fresh page data so the new display orders
                    ' take effect in the list.
                    Dim dtt1 As DataTable = libMenuData.GetPageData(selectedNode)
                    PopulateImagesWithDisplayOrder(selectedNode, dtt1, False, "")

                    ' For a cut, FirstPastedGif is never assigned, so SelectPastedItems selects
                    ' nothing.
                    SelectPastedItems(FirstPastedGif, LSviewMenuSymbol, False)
                End If
            End If

        Catch ex As Exception

        Finally
            LSviewMenuSymbol.ListViewExplorer.Focus()       ' give focus to listview 

        End Try


    End Sub

    ''' <summary>
    ''' Duplicates a symbol's preview and drawing under a fresh GUID name and returns the new
    ''' preview path, or an empty string if the drawing folder is missing or any step throws.
    ''' </summary>
    Private Function createCopy(oldGif As String, oldDwgName As String, libData As SymbolLibraryData) As String
        Dim newGuidId As String
        Dim oldNewGifPath As String
        Dim oldDwgPath As String
        Dim newDwgPath As String

        Try
            newGuidId = (Guid.NewGuid().ToString())

            Dim gifDir As String = Path.GetDirectoryName(oldGif)

            ' Check for both the directory and library table for duplicity
            If Directory.GetFiles(gifDir).Contains(newGuidId & ".gif") OrElse libData.GetCountByDrawingName(newGuidId) > 0 Then
                ' A GUID already present as a file or drawing name is retried with a new one by
                ' recursion.
                Return createCopy(oldGif, oldDwgName, libData)
            End If

            ' The drawing folder is the preview folder with its last three characters replaced by
            ' "dwg", e.g. ...\Symbols\gif becomes ...\Symbols\dwg.
            Dim dwgdir1 As String = gifDir.Remove(gifDir.Length - 3, 3) & "dwg"

            If Directory.Exists(dwgdir1) Then

                oldNewGifPath = gifDir & "\" & newGuidId & ".gif"
                ' The preview is copied before the drawing; an exception in either copy returns an
                ' empty string.
                File.Copy(oldGif, oldNewGifPath)

                oldDwgPath = (dwgdir1 & "\" & oldDwgName & ".dwg")
                newDwgPath = (dwgdir1 & "\" & newGuidId & ".dwg")
                File.Copy(oldDwgPath, newDwgPath)
                Return oldNewGifPath
            End If

            Return String.Empty
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Selects the pasted block: it finds the item whose preview path equals firstPastedGif and
    ''' selects that many consecutive items, counted from the matching clipboard dictionary.
    ''' </summary>
    Private Sub SelectPastedItems(firstPastedGif As String, ByRef LiStview As HyDrawSymbolListView, issubsystem As Boolean)
        Dim firstPastedIndx As Int32
        Dim lastPastedIndex As Int32

        If Not String.IsNullOrWhiteSpace(firstPastedGif) Then
            ' MultiSelect must be on for the whole block to be selected.
            LiStview.ListViewExplorer.MultiSelect = True
            For Each lt As ListViewItem In LiStview.ListViewExplorer.Items
                If LiStview.GetSymbolImagePath(lt.Tag.ToString) = firstPastedGif Then
                    ' If no item matches, firstPastedIndx stays 0 and the selection starts at the
                    ' first item.
                    firstPastedIndx = lt.Index
                    Exit For
                End If
            Next
            If issubsystem Then
                ' Example: first pasted at index 4 with 3 symbols gives 4 through 6; this holds
                ' because the reload places the pasted items contiguously by display order.
                lastPastedIndex = (firstPastedIndx - 1) + copiedSymbolsGifsubsys.Count
            Else
                lastPastedIndex = (firstPastedIndx - 1) + copiedSymbolsGif.Count
            End If


            For k = firstPastedIndx To lastPastedIndex
                LiStview.ListViewExplorer.Items(k).EnsureVisible()
                LiStview.ListViewExplorer.Items(k).Focused = True
                LiStview.ListViewExplorer.Items(k).Selected = True
            Next


        End If

    End Sub
    ''' <summary>
    ''' Finds the display order for the first pasted symbol from the anchor item or the pointer. It
    ''' then shifts every item from the insertion index onward by totalItemPasted and returns that
    ''' order, or -1 when no insertion index is found.
    ''' </summary>
    Private Function UpdateListViewItemsOrder(totalItemPasted As Int32, selectedItem As ListViewItem, ByRef LiStview As HyDrawSymbolListView, libData As SymbolLibraryData, menuDataTable1 As DataTable) As Integer
        Dim newDispOrder As Int32
        ' The pointer location held by the list view is compared with item positions to decide
        ' before or after.
        Dim pt1 As Point = LiStview.MousePointrLocn
        Dim itmlcnBnds As RectangleF
        ' Index of the last item; -1 means the list is empty.
        Dim btm As Integer = LiStview.ListViewExplorer.Items.Count - 1
        Dim idx As Int32
        Dim arrFoundRows() As DataRow

        If (btm > -1) Then
            ' With an anchor, the pointer in the anchor's left half inserts before it and the
            ' right half inserts after it.
            If Not selectedItem Is Nothing Then
                Dim img As Image = GetItemImage(selectedItem.Tag.ToString(), LiStview)

                If Not img Is Nothing Then
                    ' The thumbnail's size is used when available, otherwise the item's bounds.
                    itmlcnBnds = img.GetBounds(Drawing.GraphicsUnit.Display)
                Else
                    itmlcnBnds = selectedItem.Bounds
                End If
                ' arrFoundRows(0) throws if the anchor's drawing has no row in the page table.
                arrFoundRows = menuDataTable1.Select("DrawingName = '" & LiStview.GetSymbolName(selectedItem.Tag.ToString) & "'")

                ' Example: anchor DisplayOrder 5 gives 5 with idx at the anchor, so the anchor
                ' itself is shifted; in the right half it becomes 6 with idx one past the anchor.
                If Not String.IsNullOrWhiteSpace(arrFoundRows(0)("DisplayOrder").ToString) Then
                    newDispOrder = CInt(arrFoundRows(0)("DisplayOrder").ToString)
                Else
                    newDispOrder = selectedItem.Index
                End If
                idx = selectedItem.Index

                If (pt1.X >= selectedItem.Position.X + (itmlcnBnds.Width / 2)) Then
                    newDispOrder = newDispOrder + 1
                    idx = idx + 1
                End If


            Else


                ' Without an anchor, the last item gives the size reference and NearestIndex gives
                ' the insertion index.
                Dim firstListItem = LiStview.ListViewExplorer.Items(btm)

                idx = LiStview.ListViewExplorer.InsertionMark.NearestIndex(LiStview.MousePointrLocn)
                Dim img As Image = GetItemImage(firstListItem.Tag.ToString(), LiStview)

                If Not img Is Nothing Then
                    itmlcnBnds = img.GetBounds(Drawing.GraphicsUnit.Display)
                Else
                    itmlcnBnds = firstListItem.Bounds
                End If

                Dim txt As String
                Dim ldispOrder As Int32
                ' Base order is the last page-table row's DisplayOrder, or the last index when
                ' that is blank.
                If Not String.IsNullOrWhiteSpace(menuDataTable1.Rows(menuDataTable1.Rows.Count - 1)("DisplayOrder").ToString) Then
                    ldispOrder = CInt(menuDataTable1.Rows(menuDataTable1.Rows.Count - 1)("DisplayOrder").ToString)
                Else
                    ldispOrder = btm
                End If


                If (idx = btm) Then
                    ' Pointer below or right of the last item appends. For example, last order 9
                    ' gives 10, and idx is past the end, so nothing is shifted.
                    If (pt1.Y >= firstListItem.Bounds.Y + itmlcnBnds.Height) OrElse (pt1.X >= firstListItem.Position.X + (itmlcnBnds.Width)) Then
                        newDispOrder = ldispOrder + 1
                        idx = btm + 1
                    Else
                        ' Otherwise the paste goes just before the last item, which is the only
                        ' one shifted.
                        newDispOrder = ldispOrder
                        idx = btm
                    End If
                Else

                    If (pt1.Y >= firstListItem.Bounds.Y + itmlcnBnds.Height) OrElse (pt1.X >= firstListItem.Position.X + (itmlcnBnds.Width)) Then
                        newDispOrder = ldispOrder + 1
                        idx = btm + 1
                    Else
                        ' Near an inner item, the order is one more than that item's stored
                        ' DisplayOrder, or its index if blank; idx moves past the item when the
                        ' pointer is right of its left edge.
                        txt = LiStview.GetSymbolName(LiStview.ListViewExplorer.Items(idx).Tag.ToString)
                        arrFoundRows = menuDataTable1.Select("DrawingName = '" & txt & "'")
                        If String.IsNullOrWhiteSpace(arrFoundRows(0)("DisplayOrder").ToString) Then
                            newDispOrder = idx
                        Else

                            newDispOrder = CInt(arrFoundRows(0)("DisplayOrder").ToString) + 1

                        End If
                        If (pt1.X > LiStview.ListViewExplorer.Items(idx).Bounds.X) Then
                            idx = idx + 1
                        End If

                    End If
                End If

            End If
            ' -1 tells the paste handler no position exists.
            If idx = -1 Then
                Return -1

            End If
        Else
            ' An empty list gets order 0 and has nothing to shift.
            newDispOrder = 0
            idx = 0
        End If


        ' Each later item is written back with its stored order, or its index if blank, plus the
        ' paste count. For example, idx 2 with 3 pasted turns orders 3 and 4 into 6 and 7.
        For ij = idx To LiStview.ListViewExplorer.Items.Count - 1
            Dim pastedItmName1 As String = LiStview.GetSymbolImagePath(LiStview.ListViewExplorer.Items(ij).Tag.ToString())
            pastedItmName1 = Path.GetFileNameWithoutExtension(pastedItmName1)

            arrFoundRows = menuDataTable1.Select("DrawingName = '" & pastedItmName1 & "'")
            Dim newOrder As Int32
            If Not String.IsNullOrWhiteSpace(arrFoundRows(0)("DisplayOrder").ToString) Then
                newOrder = CInt(arrFoundRows(0)("DisplayOrder").ToString) + totalItemPasted
            Else
                newOrder = ij + totalItemPasted
            End If

            libData.UpdateDisplayOrder(newOrder, pastedItmName1)
        Next
        Return newDispOrder

    End Function
#Region "subsystem"

    ''' <summary>
    ''' Subsystem counterpart of the symbol cut/copy handler, with three differences. The library id
    ''' comes from the fixed name "SubSystems", the image list colour depth is not changed, and the
    ''' Paste item is still tagged with ComLibrary.Text.
    ''' </summary>
    Private Sub ListViewSusSystem_cutcopyclicksubsys(sender As Object) Handles ListViewSusSystem.cutcopyclicksubsys
        Try
            Dim selectedItemsCount As Int32
            selectedItemsCount = ListViewSusSystem.ListViewExplorer.SelectedItems.Count

            ' Changing folder drops the saved image indices, as in the symbol handler.
            If curNodeIdsubsys <> TreeViewSubSystem.SelectedNode.Tag Then
                itemIndxNImagesubsys = Nothing
            End If
            ' The originals of the last subsystem cut paste are removed before the subsystem
            ' collections are replaced.
            Call DeletePastedSymbolsAfterCutforsubsys()
            If cutSymbolsubsys = 1 Then
                If Not itemIndxNImagesubsys Is Nothing Then
                    If itemIndxNImagesubsys.Count > 0 Then
                        Call clearcutsymbol(ListViewSusSystem, True)
                    End If
                End If
            End If

            ' Only CutSubSysToolStripMenuItem gives mode 1; any other sender is treated as copy.
            If selectedItemsCount > 0 OrElse Not sender.Equals(ListViewSusSystem.CutSubSysToolStripMenuItem) Then
                cutSymbolsubsys = If(sender.Equals(ListViewSusSystem.CutSubSysToolStripMenuItem), 1, 0)
            End If
            curNodeIdsubsys = TreeViewSubSystem.SelectedNode.Tag

            If (Not ListViewSusSystem.ListViewExplorer.SelectedItems Is Nothing) AndAlso (selectedItemsCount > 0) Then
                HydGenData = New HyDrawGenData
                DataComponent = New ComponentData
                ' The data objects are created before the mode check, so they exist for both cut
                ' and copy and are disposed below.
                Dim LibID As String = HydGenData.GetLibraryID("SubSystems")

                itemIndxNImagesubsys = New Dictionary(Of Int32, Image)

                dwgsListsubsys = New Collection
                SymbolDictionrysubsys = New Dictionary(Of String, Boolean)

                copiedSymbolsGifsubsys = New Dictionary(Of String, DataTable)


                If (cutSymbolsubsys = 1) Then
                    ListViewSusSystem.ListViewExplorer.BeginUpdate()
                    Try
                        For Each oLvile As ListViewItem In ListViewSusSystem.ListViewExplorer.SelectedItems
                            Dim bmptest As Bitmap
                            Dim imgIndx As Int32 = oLvile.ImageIndex
                            bmptest = CType(ListViewSusSystem.ListViewExplorer.LargeImageList.Images(imgIndx), Bitmap)
                            itemIndxNImagesubsys.Add(imgIndx, bmptest)

                            ' The original bitmap stays in itemIndxNImagesubsys while a tinted clone
                            ' greys the thumbnail.
                            ListViewSusSystem.ListViewExplorer.LargeImageList.Images(imgIndx) = changeSymbolColor(CType(bmptest.Clone(), Bitmap), SystemColors.ControlLight)


                            Dim filename As String = ListViewSusSystem.GetSymbolImagePath(oLvile.Tag.ToString)
                            Dim dwgname As String = Path.GetFileNameWithoutExtension(filename)


                            ' CInt throws if the looked-up id is not numeric; the catch disables the
                            ' subsystem Paste item.
                            Dim dt1 As DataTable = DataComponent.GetModelDataLinkedToSymbol(dwgname, CInt(LibID))

                            dwgsListsubsys.Add(dwgname)
                            SymbolDictionrysubsys.Add(filename, False)

                            copiedSymbolsGifsubsys.Add(filename, dt1)
                        Next
                        ListViewSusSystem.ListViewExplorer.SelectedItems.Clear()
                    Finally
                        ListViewSusSystem.ListViewExplorer.EndUpdate()
                    End Try
                Else
                    For Each oLvile As ListViewItem In ListViewSusSystem.ListViewExplorer.SelectedItems

                        Dim filename As String = ListViewSusSystem.GetSymbolImagePath(oLvile.Tag.ToString)
                        Dim dwgname As String = Path.GetFileNameWithoutExtension(filename)

                        Dim dt1 As DataTable = DataComponent.GetModelDataLinkedToSymbol(dwgname, CInt(LibID))

                        dwgsListsubsys.Add(dwgname)
                        SymbolDictionrysubsys.Add(filename, False)

                        copiedSymbolsGifsubsys.Add(filename, dt1)
                    Next
                End If
            Else

                ' With an empty selection after the mode switched to copy, the saved cut items are
                ' reselected by their stored keys.
                If cutSymbolsubsys = 0 Then
                    If Not itemIndxNImagesubsys Is Nothing Then
                        If itemIndxNImagesubsys.Count > 0 Then
                            ListViewSusSystem.ListViewExplorer.BeginUpdate()
                            For Each itm As Int32 In itemIndxNImagesubsys.Keys
                                Dim oLvile As ListViewItem = ListViewSusSystem.ListViewExplorer.Items(itm)
                                oLvile.Selected = True
                            Next
                            ListViewSusSystem.ListViewExplorer.EndUpdate()
                        End If
                    End If
                End If
            End If
            If (Not DataComponent Is Nothing) Then
                DataComponent.Dispose()
                DataComponent = Nothing
            End If

            If (Not HydGenData Is Nothing) Then
                HydGenData.Dispose()
                HydGenData = Nothing

            End If

            ' The subsystem Paste item is enabled only when no exception occurred above.
            ListViewSusSystem.PasteSubSysToolStripMenuItem.Tag = ComLibrary.Text
            ListViewSusSystem.PasteSubSysToolStripMenuItem.Enabled = True

        Catch ex As Exception
            If (Not DataComponent Is Nothing) Then
                DataComponent.Dispose()
                DataComponent = Nothing
            End If
            If (Not HydGenData Is Nothing) Then
                HydGenData.Dispose()
                HydGenData = Nothing
            End If
            ListViewSusSystem.PasteSubSysToolStripMenuItem.Enabled = False
        Finally
            ListViewSusSystem.ListViewExplorer.Focus()
            Me.Cursor = Cursors.Default
        End Try


    End Sub

#End Region

End Class
