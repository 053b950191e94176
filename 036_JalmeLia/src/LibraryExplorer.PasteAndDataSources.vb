Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Runtime.InteropServices
Imports Acad = Autodesk.AutoCAD.Interop


Imports JalmeLia.VESTCheckComboBox
Imports System.Windows.Forms
Imports TalvaBex

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

#Region "Class Declarations"

    ' For Sub-System ListView
#End Region

    ''' <summary>
    ''' Pastes the clipboard symbols into the selected subsystem page. Each key is copied with
    ''' createCopy, given a display sequence, added to the database and linked again to its
    ''' model codes; for a cut, the original is also moved to folder 0 and loses its links. The
    ''' page is then reloaded and the first pasted item is selected.
    ''' </summary>
    Private Sub ListViewSusSystem_pasteclicksubsys() Handles ListViewSusSystem.pasteclicksubsys
        Dim FirstNewSeq As Integer = 0, newFileName As String, newImgName As String,
        newImgSeq As Integer = -1, IsSymbolPasted, FirstNewImageName As String, IsDelAllPaste As Boolean = False

        Dim SelItemTemp As ListViewItem
        ' This holds a count, not an index: the last selected item becomes the anchor for
        ' insertion, and SelItemTemp stays Nothing when nothing is selected.
        Dim SelIndex = ListViewSusSystem.ListViewExplorer.SelectedItems.Count
        If SelIndex > 0 Then
            SelItemTemp = ListViewSusSystem.ListViewExplorer.SelectedItems(SelIndex - 1)
        End If
        ' The selection is cleared so that only the pasted items end up selected by
        ' SelectPastedItems.
        If ListViewSusSystem.ListViewExplorer.SelectedItems IsNot Nothing Then ListViewSusSystem.ListViewExplorer.SelectedItems.Clear()

        Try
            Dim PastedDT As DataTable
            If copiedSymbolsGifsubsys IsNot Nothing AndAlso copiedSymbolsGifsubsys.Count > 0 Then
                libSubsystemMenuData = GetSubsystemMenuData()
                ' These rows supply the Path, ApplicationID, ComponentTypeID, IsStackable and
                ' ModifiedBy values that each pasted copy inherits.
                Dim dtAddNew As DataTable = libSubsystemMenuData.FetchDataTablebyDrawingNames(dwgsListsubsys) 'Fetch data for Pasted symbols
                ' The selected subsystem node's Tag is the page id; with no selected node this
                ' throws, and the outer Catch ends the paste.
                Dim pageId As Integer = TreeViewSubSystem.SelectedNode.Tag
                If dtAddNew IsNot Nothing AndAlso dtAddNew.Rows.Count > 0 Then
                    HydGenData = New HyDrawGenData
                    DataComponent = New ComponentData

                    Dim libID As String = HydGenData.GetLibraryID("SubSystems")

                    For Each key As String In copiedSymbolsGifsubsys.Keys
                        Try
                            If Not String.IsNullOrWhiteSpace(key) Then
                                newFileName = Path.GetFileNameWithoutExtension(key)
                                ' An empty name from createCopy skips this key, so it gets no
                                ' sequence and no database row.
                                newImgName = createCopy(key, newFileName, libSubsystemMenuData)
                                If Not newImgName.Equals(String.Empty) Then
                                    FirstNewImageName = Path.GetFileNameWithoutExtension(newImgName) ''GET NEW SYMBOL NAME
                                    ' FirstNewSeq counts symbols added so far. While it is 0,
                                    ' the starting sequence comes from
                                    ' UpdateListViewItemsOrder, given the clipboard count and
                                    ' the anchor item; if that returns 5 and three symbols
                                    ' paste, they get 5, 6 and 7. A failed add leaves it at 0,
                                    ' so the next key asks again.
                                    If FirstNewSeq = 0 Then
                                        'get new symbols sequence
                                        Dim newDt As DataTable = libSubsystemMenuData.GetPageData(pageId)
                                        newImgSeq = UpdateListViewItemsOrder(copiedSymbolsGifsubsys.Count, SelItemTemp, ListViewSusSystem, libSubsystemMenuData, newDt)
                                        ' Keeps the first new image name, extension included,
                                        ' so the selection step can find the first pasted
                                        ' item.
                                        IsSymbolPasted = newImgName 'Get first newImage name
                                    Else
                                        newImgSeq += 1
                                    End If


                                    ' A sequence of -1 means no slot was obtained, and the
                                    ' symbol is not added.
                                    If newImgSeq > -1 Then 'Add new symbol sequence
                                        ' Single quotes are doubled for the DataTable filter
                                        ' syntax, so O'Ring becomes 'O''Ring'. If no row
                                        ' matches, pasteRow(0) throws and the inner Catch
                                        ' skips this key.
                                        Dim pasteRow As DataRow() = dtAddNew.Select("DrawingName = '" & newFileName.Replace("'", "''") & "'")
                                        Dim ModifiedBy As String = String.Empty
                                        ' Older tables may lack the ModifiedBy column, and
                                        ' then the copy is stored with an empty ModifiedBy.
                                        If dtAddNew.Columns.Contains("ModifiedBy") Then
                                            ModifiedBy = pasteRow(0)("ModifiedBy").ToString()
                                        End If
                                        libSubsystemMenuData.CheckMissingColumnAndInsertNew()
                                        If libSubsystemMenuData.AddNewSymbolDataNew(FirstNewImageName, pageId, pasteRow(0)("Path").ToString(),
                                                                                     CInt(pasteRow(0)("ApplicationID").ToString()), CInt(pasteRow(0)("ComponentTypeID").ToString()),
                                                                                     CBool(pasteRow(0)("IsStackable").ToString()),
                                                                                     DateTime.Now, DateTime.Now, newImgSeq, Date.Now, ModifiedBy) Then
                                            ' Clipboard rows for this key; each ModelCodeID is
                                            ' linked to the new symbol name within the
                                            ' SubSystems library.
                                            Dim clipBoardData As DataTable = copiedSymbolsGifsubsys.Item(key)
                                            If clipBoardData IsNot Nothing AndAlso clipBoardData.Rows.Count > 0 Then

                                                For Each row As DataRow In clipBoardData.Rows
                                                    DataComponent.LinkComponentToSymbol(FirstNewImageName, row("ModelCodeID"), libID)
                                                Next
                                            End If
                                            ' Counted only after the database add succeeds, so
                                            ' later keys increment newImgSeq instead of asking
                                            ' for a new start.
                                            FirstNewSeq = FirstNewSeq + 1

                                            ' For a cut, the original is moved to folder 0,
                                            ' marked True for later file deletion, and its
                                            ' model-code links are dropped so that only the
                                            ' pasted copy keeps them.
                                            If cutSymbolsubsys = 1 Then
                                                If libSubsystemMenuData.UpdateSymbolFolder(newFileName, 0) Then
                                                    IsDelAllPaste = True
                                                    SymbolDictionrysubsys.Item(key) = True
                                                    If clipBoardData IsNot Nothing AndAlso clipBoardData.Rows.Count > 0 Then
                                                        For Each row As DataRow In clipBoardData.Rows
                                                            DataComponent.DeleteModelCodeSymbolLink(newFileName, libID)
                                                        Next
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ' A failure clears the flag, so a cut marks the paste as done only
                            ' if the last key that reached this point succeeded.
                            IsDelAllPaste = False
                        End Try
                    Next
                    ' Both helpers are created new for each paste, so they are disposed and
                    ' cleared here before the page is reloaded.
                    If DataComponent IsNot Nothing Then
                        DataComponent.Dispose()
                        DataComponent = Nothing
                    End If
                    If HydGenData IsNot Nothing Then
                        HydGenData.Dispose()
                        HydGenData = Nothing
                    End If

                End If
                ' State 2 enables DeletePastedSymbolsAfterCutforsubsys to remove the originals
                ' that were moved.
                If IsDelAllPaste Then
                    cutSymbolsubsys = 2
                End If
                ' The page is read again so that the list shows the new rows in their stored
                ' display order.
                PastedDT = libSubsystemMenuData.GetPageData(pageId) 'get Updated database 
                'Populate Images with Display Order Information
                PopulateImagesWithDisplayOrderInSubSys(pageId, PastedDT, False, "")
                SelectPastedItems(IsSymbolPasted, ListViewSusSystem, True)
            End If
        Catch ex As Exception

        Finally
            ' Runs even when errors were swallowed, so the list keeps keyboard focus for
            ' another paste.
            ListViewSusSystem.ListViewExplorer.Focus()
        End Try
    End Sub

    ''' <summary>
    ''' Scales an image by the screen DPI relative to 96, so 144 DPI gives a factor of 1.5. The
    ''' original image is returned when the result would exceed 256 pixels on either side, or
    ''' when anything fails.
    ''' </summary>
    Private Function ScaleImage(ByVal srcImage As Image) As Image
        Try
            ' The control's Graphics object is used only to read DpiX for the scale factor.
            Dim scaleFactor As Single
            Using graphicsObject As Graphics = Me.CreateGraphics()
                scaleFactor = graphicsObject.DpiX / 96.0F
            End Using

            Dim scaledSize As Size = ScaleSize(srcImage.Size, scaleFactor)

            ' Return the same image if the image dimensions exceed the maximum resolution that
            ' ImageList can handle. (ImageList cannot handle images with dimension > 256 pixels)

            If scaledSize.Width > 256 Or scaledSize.Height > 256 Then
                Return srcImage
            End If

            ' Scale the image to match the current DPI.

            Dim scaledImage As Bitmap = New Bitmap(scaledSize.Width, scaledSize.Height)

            Using g As Graphics = Graphics.FromImage(scaledImage)
                Dim interpMode As InterpolationMode = InterpolationMode.HighQualityBicubic

                ' At 192 DPI or more (factor 2.0 and up), nearest neighbour turns each source
                ' pixel into a sharp block instead of blurring thin symbol lines.
                If scaleFactor >= 2.0F Then
                    interpMode = InterpolationMode.NearestNeighbor
                End If

                g.InterpolationMode = interpMode
                ' The source is stretched over the whole target rectangle, so the aspect ratio
                ' follows scaledSize.
                g.DrawImage(srcImage, New Rectangle(New Point(0, 0), scaledSize))
            End Using

            Return scaledImage
        Catch ex As Exception
        End Try

        ' Reached only after an exception; the caller then gets the unscaled source.
        Return srcImage
    End Function
    ''' <summary>
    ''' Recolours the bitmap in place, replacing every pixel whose R, G and B are all above 200
    ''' with clr, and returns the same object. For example, (255,255,255) is replaced, but
    ''' (210,190,255) is kept because G is not above 200.
    ''' </summary>
    Private Function changeSymbolColor(ByVal img As Bitmap, ByVal clr As Color) As Bitmap

        Dim i As Integer
        Dim j As Integer
        Try
            For i = 0 To img.Width - 1
                For j = 0 To img.Height - 1
                    ' Each channel calls GetPixel again, so every pixel is read three times.
                    Dim R = img.GetPixel(i, j).R
                    Dim G = img.GetPixel(i, j).G
                    Dim B = img.GetPixel(i, j).B

                    If R > 200 And B > 200 And G > 200 Then
                        img.SetPixel(i, j, clr)
                    End If

                Next
            Next
        Catch ex As Exception
        End Try


        ' After an exception the bitmap is returned partly recoloured, up to the pixel that
        ' failed.
        Return img

    End Function

    ''' <summary>
    ''' Resolves the symbol's image path through the list view, decodes the file from a
    ''' read-only stream and returns the result of RemoveWhiteSpaceFromImage. It returns Nothing
    ''' when the file cannot be opened or decoded.
    ''' </summary>
    Private Function GetItemImage(ByVal imgPath As String, ByRef symListView As HyDrawSymbolListView) As System.Drawing.Bitmap

        imgPath = symListView.GetSymbolImagePath(imgPath)
        Dim InpBmp As Bitmap = Nothing, newImg As Bitmap = Nothing
        Dim fs As FileStream = Nothing

        Try
            fs = New System.IO.FileStream(imgPath, IO.FileMode.Open, FileAccess.Read)
            InpBmp = DirectCast(Bitmap.FromStream(fs), Bitmap)
            newImg = RemoveWhiteSpaceFromImage(InpBmp)
            fs.Close()
            fs.Dispose()

        Catch ex As Exception
            'Image could not be loaded, die gracefully.
        Finally
            If fs IsNot Nothing Then fs.Dispose()
            fs = Nothing
        End Try
        Return newImg

    End Function

    ''' <summary>
    ''' Finishes a cut in the component list: each key marked True loses its database row, its
    ''' image file and its matching drawing file. A failure on one key is swallowed so the rest
    ''' still go, the dictionary is cleared afterwards, and cutSymbol keeps its value.
    ''' </summary>
    Private Sub DeletePastedSymbolsAfterCut()
        If cutSymbol = 2 AndAlso SymbolDictionry IsNot Nothing AndAlso SymbolDictionry.Count > 0 Then

            For Each key As String In SymbolDictionry.Keys
                If SymbolDictionry.Item(key) Then
                    Try
                        Dim tempFileName As String = Path.GetFileNameWithoutExtension(key)
                        Dim DWGFilePath As String = Path.GetDirectoryName(key)
                        ' The drawing path replaces the last three characters of the image
                        ' folder with dwg, so C:\Lib\gif\Valve.gif maps to
                        ' C:\Lib\dwg\Valve.dwg.
                        DWGFilePath = DWGFilePath.Remove(DWGFilePath.Length - 3, 3) & "dwg\" & tempFileName & ".dwg"

                        libMenuData.DeleteSymbolDrawingName(tempFileName)
                        System.IO.File.Delete(key)
                        System.IO.File.Delete(DWGFilePath)
                    Catch ex As Exception
                    End Try
                End If
            Next
            SymbolDictionry.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Subsystem counterpart of DeletePastedSymbolsAfterCut, using the same path mapping. It
    ''' also resets cutSymbolsubsys to 0, so a second call does nothing until another cut paste
    ''' sets state 2.
    ''' </summary>
    Private Sub DeletePastedSymbolsAfterCutforsubsys()
        If cutSymbolsubsys = 2 AndAlso SymbolDictionrysubsys IsNot Nothing AndAlso SymbolDictionrysubsys.Count > 0 Then

            For Each key As String In SymbolDictionrysubsys.Keys
                If SymbolDictionrysubsys.Item(key) Then
                    Try
                        Dim tempFileName As String = Path.GetFileNameWithoutExtension(key)
                        Dim DWGFilePath As String = Path.GetDirectoryName(key)
                        DWGFilePath = DWGFilePath.Remove(DWGFilePath.Length - 3, 3) & "dwg\" & tempFileName & ".dwg"

                        libSubsystemMenuData.DeleteSymbolDrawingName(tempFileName)
                        System.IO.File.Delete(key)
                        System.IO.File.Delete(DWGFilePath)
                    Catch ex As Exception
                    End Try
                End If
            Next
            cutSymbolsubsys = 0
            SymbolDictionrysubsys.Clear()
        End If

    End Sub


    ''' <summary>
    ''' Puts back each stored image at its item index in the list's ImageList, removing the cut
    ''' marking. Every key must be a valid item index and the chosen dictionary must not be
    ''' Nothing. BeginUpdate and EndUpdate batch the repaint into one.
    ''' </summary>
    Private Sub clearcutsymbol(ByRef symListView As HyDrawSymbolListView, ByVal issubsystm As Boolean)
        symListView.ListViewExplorer.BeginUpdate()
        Dim itemId As Integer
        Dim ImgDict As Dictionary(Of Integer, Image)
        If (issubsystm) Then
            ImgDict = itemIndxNImagesubsys

        Else
            ImgDict = itemIndxNImage
        End If

        For Each itemId In ImgDict.Keys
            symListView.ListViewExplorer.Items.Item(itemId).ImageList.Images.Item(itemId) = ImgDict.Item(itemId)
        Next
        symListView.ListViewExplorer.EndUpdate()
    End Sub

    ''' <summary>
    ''' Restores the subsystem list's images only when the selected subsystem node differs from
    ''' curNodeId.
    ''' </summary>
    Private Sub ListViewSusSystem_clearcutsymbolsubsys() Handles ListViewSusSystem.clearcutsymbolsubsys
        If curNodeId = Me.TreeViewSubSystem.SelectedNode.Tag Then
            Exit Sub
        End If
        clearcutsymbol(ListViewSusSystem, True)
    End Sub
    ''' <summary>
    ''' Restores the component list's images only when the selected component node differs from
    ''' curNodeIdsubsys.
    ''' </summary>
    Private Sub LSviewMenuSymbol_clearcutsymbol() Handles LSviewMenuSymbol.clearcutsymbol
        If curNodeIdsubsys = Me.TreeViewComponent.SelectedNode.Tag Then
            Exit Sub
        End If
        clearcutsymbol(LSviewMenuSymbol, False)
    End Sub

    ''' <summary>
    ''' Stores the chosen index, reloads the component groups only when the manufacturer name
    ''' differs from the last one, and saves the shown text as LastSelectedManufacturer.
    ''' </summary>
    Private Sub OEMManufacturerCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OemManufacturerIndex = OEMManufacturerCombobox.SelectedIndex

        If OEMManufacturerCombobox IsNot Nothing AndAlso Not OEMLibList.GetOEMManufactureName(OEMManufacturerCombobox.SelectedIndex) = IsLastOEMmanufacturer Then
            PopulateComponentGroup(True)
        End If
        IsLastOEMmanufacturer = OEMLibList.GetOEMManufactureName(OEMManufacturerCombobox.SelectedIndex)

        If OEMManufacturerCombobox.Text <> "" Or OEMManufacturerCombobox.Text IsNot String.Empty Then
            My.Settings.LastSelectedManufacturer = OEMManufacturerCombobox.Text
            My.Settings.Save()
        End If
    End Sub

    'RBT OEM CHECKED CHANGED 
    Private Sub RbtOEM_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtOEM.CheckedChanged
        ' Selecting OEM clears the other two source buttons, then shows a single-choice
        ' manufacturer list in place of the checked list. It fixes the application filter,
        ' turns edit mode off, enables model-code search and saves OEM as the last source
        ' used.
        If RbtOEM.Checked Then
            rbLocalComponentData.Checked = False
            rbVESTOnlineData.Checked = False
            RbtOEM.Text = resManager.GetString("OEMCertified")

            'checked comboboxmanufacturer is invisible and panelmodelcode contains OEM manufacturer combobox
            If OEMManufacturerCombobox Is Nothing Then
                ' Created once and placed exactly over CheckedComboBoxManufacturer; later
                ' selections only switch which of the two is visible.
                OEMManufacturerCombobox = New System.Windows.Forms.ComboBox
                OEMManufacturerCombobox.Name = "cmbOEMManufacturer"
                OEMManufacturerCombobox.AccessibleName = "cmbOEMManufacturer"
                OEMManufacturerCombobox.Size = CheckedComboBoxManufacturer.Size
                OEMManufacturerCombobox.Location = CheckedComboBoxManufacturer.Location
                OEMManufacturerCombobox.Anchor = CheckedComboBoxManufacturer.Anchor
                OEMManufacturerCombobox.DropDownStyle = ComboBoxStyle.DropDownList
                OEMManufacturerCombobox.FormattingEnabled = True
                OEMManufacturerCombobox.Visible = True

                ' The handler is added only in this creation branch, so it is attached once
                ' and never fires twice.
                AddHandler OEMManufacturerCombobox.SelectedIndexChanged, AddressOf OEMManufacturerCombobox_SelectedIndexChanged

                CheckedComboBoxManufacturer.Visible = False
                PanelModelCode.Controls.Add(OEMManufacturerCombobox)
                OEMManufacturerCombobox.BringToFront()
            Else
                OEMManufacturerCombobox.Visible = True
                CheckedComboBoxManufacturer.Visible = False
            End If

            ' DoEvents processes pending window messages so the panel repaints between steps;
            ' queued events, including other handlers, can run at these points.
            System.Windows.Forms.Application.DoEvents()

            'Remove Application column.
            System.Windows.Forms.Application.DoEvents()
            ' Index 0 requires at least one item in cmbApplication, otherwise setting it
            ' throws.
            cmbApplication.SelectedIndex = 0
            cmbApplication.Enabled = False

            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()

            IsOEMAdvSearch = True

            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()

            ' An empty combo means the manufacturers are not loaded yet;
            ' PopulateManufacturerCombo fills it, otherwise the groups are reloaded for the
            ' current manufacturer.
            If OEMManufacturerCombobox.Items.Count > 0 Then
                PopulateComponentGroup(True)
            Else
                PopulateManufacturerCombo()
            End If

            System.Windows.Forms.Application.DoEvents()

            'Do not allow user to use node editing from OEM source.
            System.Windows.Forms.Application.DoEvents()
            ' Edit panels are collapsed and editing is disabled, while the context menu for
            ' opening and removing links stays available.
            If PanelEditControls.Visible Then
                ExpandedEditModeComponent(False, False)
                ExpandedEditPort(False)
                ExpandedEditModeSubsystem(False, False)
                HyDrawSymbolListView.ShowLinkedContextMenu = True 'Allow user to open/remove links
                HyDrawSymbolListView.IsEditEnabled = False
            End If

            'Allow model number search
            IsModelCodeSearch = True
            LblModelCode.Text = resManager.GetString("ModelCode")

            If BtnEditMode.Enabled Then
                BtnEditMode.Enabled = False
            End If

            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()

            ' Search becomes available only once a manufacturer is shown.
            If OEMManufacturerCombobox.Text <> "" Or OEMManufacturerCombobox.Text IsNot String.Empty Then
                BtnSearch.Enabled = True
            End If

            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()

            'Select last search Library
            My.Settings.IsSearchUsing = "OEM"
            My.Settings.Save()

        End If

    End Sub

    'RBT LOCAL DB 
    Private Sub RbtLocalDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtLocalDB.CheckedChanged
        ' Switches to the local library: it saves MCSelected as False, enables edit mode
        ' unless IsOpenINBE is true, clears the search box and points the navigator at the
        ' component tree. SetTreeView has no null check, so SearchAndNavigatorCompType must
        ' already exist.
        If RbtLocalDB.Checked Then
            My.Settings.MCSelected = False
            My.Settings.Save()

            Label4.Text = resManager.GetString("Library")
            If PanelInfo.Visible Then
                PanelInfo.Visible = False
            End If

            ShowInsertExplorer()
            If Not IsOpenINBE() Then BtnEditMode.Enabled = True

            System.Windows.Forms.Application.DoEvents()

            If SearchAndNavigatorCompType IsNot Nothing Then
                SearchAndNavigatorCompType.ClearTextBox()
            End If

            System.Windows.Forms.Application.DoEvents()

            RbtLocalDB.Text = resManager.GetString("MyLocalDatabase")

            System.Windows.Forms.Application.DoEvents()
            SearchAndNavigatorCompType.SetTreeView(Me.TreeViewComponent)
        End If
    End Sub

    'RBT MC CHECKED CHANGED 
    Private Sub RbtMC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtMC.CheckedChanged
        If RbtMC.Checked Then
            My.Settings.MCSelected = True
            My.Settings.Save()

            Label4.Text = resManager.GetString("Manufacturer")
            ' When the service was unavailable, a new OEMLibraryList is built to try the
            ' connection again before the explorer is shown.
            If OEMLibList.ServiceNotAvailable Then
                Dim errMsg As Boolean = False
                Dim isOnLoad As Boolean = False
                OEMLibList = New OEMLibraryList(errMsg, isOnLoad, False)
            End If

            ShowInsertExplorer()

            ' Editing is off for the manufacturer source; the two blocks below collapse the
            ' edit panels whether or not PanelEditControls is visible.
            BtnEditMode.Enabled = False

            If SearchAndNavigatorCompType IsNot Nothing Then
                SearchAndNavigatorCompType.ClearTextBox()
            End If

            'Do not allow user to use node editing from OEM source.

            If PanelEditControls.Visible = True Then
                ExpandedEditModeComponent(False, False)
                ExpandedEditPort(False)
                ExpandedEditModeSubsystem(False, False)
                HyDrawSymbolListView.ShowLinkedContextMenu = True 'Allow user to open/remove links
            End If

            If PanelEditControls.Visible = False Then
                ExpandedEditModeComponent(False, False)
                ExpandedEditPort(False)
                ExpandedEditModeSubsystem(False, False)
                HyDrawSymbolListView.ShowLinkedContextMenu = True 'Allow user to open/remove links
            End If

            HyDrawSymbolListView.IsEditEnabled = False

            System.Windows.Forms.Application.DoEvents()

            System.Windows.Forms.Application.DoEvents()

            RbtMC.Text = resManager.GetString("OEMCertified")
            ' As in the local branch, the navigator must already exist because it is used here
            ' without a check.
            SearchAndNavigatorCompType.SetTreeView(Me.TreeViewComponent)
            System.Windows.Forms.Application.DoEvents()

        End If
    End Sub

    ''' <summary>
    ''' After the palette reopens, edit mode is disabled when the source button for the current
    ''' layout is checked: RbtOEM with Panel2 collapsed, RbtMC otherwise. This method never
    ''' enables the button.
    ''' </summary>
    Public Sub CheckOEMAfterPalleteReOpen()

        If SplitContainerMain.Panel2Collapsed Then
            If Me.RbtOEM.Checked Then
                BtnEditMode.Enabled = False
            End If
        Else
            If Me.RbtMC.Checked Then
                BtnEditMode.Enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Subclassing AxHost gives access to its protected shared GetPictureFromIPictureDisp,
    ''' which turns a COM IPictureDisp into a GDI+ Image.
    ''' </summary>
    Private Class PictureDispConverterToImage
        Inherits System.Windows.Forms.AxHost

        Public Sub New()
            MyBase.New("{63109182-966B-4e3c-A8B2-8BC4A88D221C}")
        End Sub

        Public Function GetImageFromIPictureDisp(ByVal objImage As stdole.IPictureDisp) As Image
            Return AxHost.GetPictureFromIPictureDisp(objImage)
        End Function
    End Class

    ''' <summary>
    ''' A pair of coordinates in double precision.
    ''' </summary>
    Public Structure ControlXY
        Public X As Double
        Public Y As Double
    End Structure

    Public Delegate Sub EditLinkedSymbolClickedEventHandler()
    ''' <summary>
    ''' Carries the new edit-mode state to handlers.
    ''' </summary>
    Public Delegate Sub EditModeEventHandler(ByVal IsEditMode As Boolean)
    Public Delegate Sub ShowLinkedSymbolClickedEventHandler()

End Class

''' <summary>
''' If base painting throws, the exception is swallowed and the grid invalidates itself, so it
''' is painted again on a later pass instead of the error surfacing.
''' </summary>
Public Class SafeDataGridView
    Inherits DataGridView

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        Try

            MyBase.OnPaint(e)

        Catch ex As Exception

            MyBase.Invalidate()

        End Try

    End Sub

End Class

''' <summary>
''' With UserPaint set, OnPaint draws the border. The default colour is Transparent, so no
''' border shows until BorderColor is set.
''' </summary>
Public Class LightBorderPanel
    Inherits Panel

    Private colorBorder As Color = Color.Transparent

    Public Sub New()

        Me.SetStyle(ControlStyles.UserPaint, True)

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' The 2-pixel rectangle follows the panel's client area, whatever part is being
        ' repainted in this pass.
        Using borderPen As New Pen(colorBorder, 2)
            e.Graphics.DrawRectangle(borderPen, Me.ClientRectangle)
        End Using
    End Sub

    ''' <summary>
    ''' Setting the colour does not invalidate the panel, so the new border appears on its next
    ''' repaint.
    ''' </summary>
    Public Property BorderColor() As Color
        Get
            Return colorBorder
        End Get
        Set(ByVal Value As Color)
            colorBorder = Value
        End Set
    End Property

End Class
