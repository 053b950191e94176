Imports TalvaBex
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports HyDrawCAD2024_Utility
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Collections.ObjectModel
Imports System.IO
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Partial Public Class ManagePort
    Inherits System.Windows.Forms.UserControl

    Public Sub PopulateManagePorts()
        Try
            ' Reloads the drawing settings from the document already held in oActiveDocument. This
            ' method does not assign oActiveDocument itself, so it must be set before the call;
            ' UpdateManagePorts assigns it from the active document.
            Control.CheckForIllegalCrossThreadCalls = False
            Me.ResizeRedraw = True

            'Gets the current Application
            Dim oMData As New HyDrawGenData
            DrawingSettings = CUtility.ReadData(oActiveDocument)
            oSymbolProperty = New ObvaRia.SymbolProperty(oActiveDocument)

            ' gph is created from this control's surface each time the panel is populated or
            ' updated.
            oApplication = DrawingSettings.Application
            If gph IsNot Nothing Then gph.Dispose()
            gph = Me.CreateGraphics()

            'Call ShowInsertExplorer to pouplate on the first execution of managesymbols
            Try
                ' SelectedLibraryName must be "Port" before the panel fills or reorders, because
                ' UpdateDispalyOrder uses it to find the library database and OnDropSymbol sets it
                ' again before inserting.
                SelectedLibraryName = "Port"
                ShowInsertExplorer()
                ' Builds the port list from the settings, then fills the tile view; with no
                ' arguments no tile is selected.
                PopulatePortImages()
            Catch oNullRef As NullReferenceException

            Catch oException As Autodesk.AutoCAD.Runtime.Exception

            Finally

            End Try

            ' The help label starts with InsertStatusMsg, the same text LblDropSymbol_DragLeave
            ' puts back after a drag leaves the drop label.
            LblHelpManage.Text = InsertStatusMsg
            Try
                Me.Show()
            Catch oException As Autodesk.AutoCAD.Runtime.Exception

            End Try
            Me.Visible = True

        Catch oException As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(oException.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Works like PopulateManagePorts, but first rebinds oActiveDocument to the MDI active
    ''' document, so the panel follows a switch between drawings.
    ''' </summary>
    Public Sub UpdateManagePorts()
        ''gets the current Application
        oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oStngs As HyDrawCAD2024_Utility.Settings
        oStngs = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)

        oSymbolProperty = New ObvaRia.SymbolProperty(oActiveDocument)

        ' Only the Application value is kept from the settings read here; PopulatePortImages reads
        ' the settings again itself.
        oApplication = oStngs.Application
        If gph IsNot Nothing Then gph.Dispose()
        gph = Me.CreateGraphics()
        Dim oUtil As CUtility

        'Call ShowInsertExplorer to pouplate on the first execution of ManagePorts     '
        Try

            oUtil = New CUtility
            SelectedLibraryName = "Port"
            oUtility = New CUtility
            ShowInsertExplorer()
            ' NullReference and AutoCAD exceptions from filling the list are caught and ignored,
            ' so the panel can stay partly filled or empty.
            PopulatePortImages()

        Catch oNullRef As NullReferenceException

        Catch oException As Autodesk.AutoCAD.Runtime.Exception

        Finally


        End Try

    End Sub

    ''' <summary>
    ''' Turns the semicolon-separated PortSymbol setting into "prefix@name@subfolder" tags and hands
    ''' them to DisplaySymbols. IsSelected marks a refresh after a symbol was added or edited: it
    ''' decides which tile gets selected and whether the Custom warning shows.
    ''' </summary>
    Sub PopulatePortImages(Optional ByVal IsSelected As Boolean = False, Optional ByVal SelectedDrawingName As String = "")


        Try
            Dim buile As New CUtility
            DrawingSettings = CUtility.ReadData(oActiveDocument)

            Dim oCol As New Collection(Of String)

            ' Each entry is compared without regard to case, so "circle;OVAL" adds four tags: two
            ' for Circle and two for Oval. Names that match none of the shapes add nothing.
            Dim scList As String() = DrawingSettings.PortSymbol.Split(";")
            If String.IsNullOrEmpty(scList(0)) Then scList(0) = "Circle"
            Try
                For i As Integer = 0 To scList.Length - 1
                    ' Each built-in shape adds two tags, the plain name and the name with "1"
                    ' appended. Both are looked up under "\Miscellaneous Symbols".
                    If (scList(i).ToUpper = "Circle".ToUpper()) Then
                        oCol.Add("@00148Circle@\Miscellaneous Symbols")
                        oCol.Add("@00148Circle1@\Miscellaneous Symbols")
                    ElseIf (scList(i).ToUpper = "DoubleLine".ToUpper()) Then

                        oCol.Add("@00148D Line@\Miscellaneous Symbols")
                        oCol.Add("@00148D Line1@\Miscellaneous Symbols")

                    ElseIf (scList(i).ToUpper = "Oval".ToUpper()) Then

                        oCol.Add("@00148Elipse@\Miscellaneous Symbols")
                        oCol.Add("@00148Elipse1@\Miscellaneous Symbols")
                    ElseIf (scList(i).ToUpper = "Rectangle".ToUpper()) Then

                        oCol.Add("@00148Rectangle@\Miscellaneous Symbols")
                        oCol.Add("@00148Rectangle1@\Miscellaneous Symbols")
                    ElseIf (scList(i).ToUpper = "Square".ToUpper()) Then

                        oCol.Add("@00148Square@\Miscellaneous Symbols")
                        oCol.Add("@00148Square1@\Miscellaneous Symbols")
                    ElseIf (scList(i).ToUpper = "Custom".ToUpper()) Then
                        ' Custom ports come from every drawing file in the Custom\dwg folder.
                        ' Their thumbnails are expected in the sibling Custom\gif folder, because
                        ' DisplaySymbols appends "\gif\" to the tag's subfolder.
                        Dim srtPort As String = buile.SymbolLibraryPath & "\Miscellaneous Symbols\Custom\dwg"
                        If System.IO.Directory.Exists(srtPort) Then
                            Dim objDir As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(srtPort)

                            Dim objFiles() As IO.FileInfo = objDir.GetFiles

                            For j As Integer = 0 To objFiles.Length - 1
                                ' The test is case-sensitive, so "Valve.dwg" becomes the tag
                                ' "@Valve@\Miscellaneous Symbols\Custom", but "VALVE.DWG" is
                                ' skipped.
                                If objFiles(j).Name.Contains(".dwg") Then oCol.Add("@" & objFiles(j).Name.Replace(objFiles(j).Extension(), "") & "@\Miscellaneous Symbols\Custom")
                            Next
                        End If
                    End If

                Next

                ' This warning appears only on a refresh after a change (IsSelected) when the
                ' settings leave out Custom, because the custom port just added has no tile.
                If (Not DrawingSettings.PortSymbol.ToUpper().Contains("CUSTOM")) And IsSelected Then

                    MsgBox(resManager.GetString("PortIsAddedSuccessfullyButItIsNotVisibleBecauseCustomIsNotCheckedInExternalPortTabInHydrawOptions"), MsgBoxStyle.Information, MsgCaption)
                End If
            Catch

            End Try

            ' In Visual Basic the bound is the upper index, so the array holds oCol.Count + 1
            ' slots and the last one stays Nothing. DisplaySymbols skips that slot by looping to
            ' Length - 2. An empty oCol therefore gives a length of 1, which DisplaySymbols treats
            ' as "no symbols".
            Dim PortSymbolList(oCol.Count) As String
            For i As Integer = 0 To oCol.Count - 1
                PortSymbolList(i) = oCol.Item(i)
            Next


            ' With no name given, DisplaySymbols selects the last tile; with a name, it selects
            ' the tile whose name matches.
            If IsSelected = False Then
                DisplaySymbols(buile.SymbolLibraryPath, PortSymbolList)
            Else
                If SelectedDrawingName.Equals("") Then
                    DisplaySymbols(buile.SymbolLibraryPath, PortSymbolList, True)
                Else
                    DisplaySymbols(buile.SymbolLibraryPath, PortSymbolList, True, SelectedDrawingName)

                End If

            End If
            buile = Nothing
        Catch oException As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(oException.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Check = False hides the add, edit and delete buttons and disables the matching menu items.
    ''' True shows and enables them again.
    ''' </summary>
    Private Sub DisableModification(ByVal Check As Boolean)
        ''disable the AddSymbol, EditSymbol, and DeleteSymbol buttons if User do have
        ''no permission for modify

        If Check = False Then
            Btn_AddPort.Visible = False
            Btn_DeletePort.Visible = False
            Btn_EditPort.Visible = False

            AddToolStripMenuItem.Enabled = False
            DeleteSymbolToolStripMenuItem.Enabled = False
            EditSymbolToolStripMenuItem.Enabled = False


        ElseIf Check = True Then
            Btn_AddPort.Visible = True
            Btn_DeletePort.Visible = True
            Btn_EditPort.Visible = True

            AddToolStripMenuItem.Enabled = True
            DeleteSymbolToolStripMenuItem.Enabled = True
            EditSymbolToolStripMenuItem.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' oUtility is created before the panel fills, because UpdateDispalyOrder later reads
    ''' oUtility.SymbolLibraryPath when tiles are reordered.
    ''' </summary>
    Private Sub HyDrawPropManager_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        oUtility = New CUtility
        PopulateManagePorts()
    End Sub

    Private Sub SaveSettings()
        Try
            My.Settings.Save()
        Catch oException As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Settings are read again here so the current ChangeSymbolColor flag applies. When the flag is
    ''' off, the inserted symbol is left as it is.
    ''' </summary>
    Private Sub SetSymbolColorPerSetting(ByVal SymbolID As ObjectId)
        Dim oLayerSetting As New LayerSettings
        DrawingSettings = CUtility.ReadData(oActiveDocument)
        If DrawingSettings.ChangeSymbolColor = True Then
            oLayerSetting.ChangeSymbolToNonColorForInsert(oActiveDocument, SymbolID)
        End If


    End Sub

    'Change the symbol color layer to bylayer when added in managesymbols

    Private Sub ChangeSymbolToNonColor(ByVal oDoc As Document)
        Dim oLayerSettings As New LayerSettings
        oLayerSettings.ChangeSymbolToNonColor(oDoc)
        oLayerSettings = Nothing
    End Sub

    'Change the symbol color layer to color as defined by the user when symbol is edited

    Private Sub ChangeSymbolTOColor()
        ' Restores each layer's colour from the value stored in that layer's XData, all in one
        ' transaction.
        Dim oTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        Try
            Dim oLayTbl As LayerTable
            oLayTbl = oTrans.GetObject(oActiveDocument.Database.LayerTableId, _
            OpenMode.ForRead)

            Dim oLayrTblRcd As LayerTableRecord
            Dim LayerSymbolColor As String = String.Empty
            Dim oLayerSettings As New LayerSettings
            For Each oLayrTblRcdId As ObjectId In oLayTbl
                ' Each layer is opened for write only long enough to set its colour, then dropped
                ' back to read access.
                oLayrTblRcd = oTrans.GetObject(oLayrTblRcdId, OpenMode.ForWrite)
                LayerSymbolColor = oLayerSettings.ReadLayerColorFromLayerXData(oActiveDocument, oTrans, oLayrTblRcd.Name)
                If LayerSymbolColor <> "" Then
                    ' The stored text must be a whole number that fits in Int16. Other text makes
                    ' Convert throw a non-AutoCAD exception; it is not caught here, and Finally
                    ' disposes the transaction without committing it.
                    Dim iLayerSymbolColor As Int16 = Convert.ToInt16(LayerSymbolColor)

                    oLayrTblRcd.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, iLayerSymbolColor)

                End If
                oLayrTblRcd.DowngradeOpen()
            Next
            oLayerSettings = Nothing
            ' Commit runs only after every layer is processed. An AutoCAD exception aborts all
            ' colour changes made in the loop.
            oTrans.Commit()
        Catch oException As Autodesk.AutoCAD.Runtime.Exception
            oTrans.Abort()
        Finally
            oTrans.Dispose()
        End Try
    End Sub

    Private Sub tsbEditSymbol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_EditPort.Click
        oUtility = New CUtility
        ' Nothing happens without write permission. With permission, the menu item is enabled
        ' first, because PerformClick on a disabled ToolStripItem does not raise its Click.
        If (oUtility.CheckDataWritePermission(False)) Then
            If (Not EditSymbolToolStripMenuItem.Enabled) Then
                EditSymbolToolStripMenuItem.Enabled = True
            End If
            EditSymbolToolStripMenuItem.PerformClick()
        End If


    End Sub
    Private Sub tsbDeleteSymbol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbDeleteSymbol.Click
        ''Call the Delete line menu
        DeleteSymbolToolStripMenuItem.PerformClick()
        ' Runs only after the delete handler raised by PerformClick has finished, since
        ' PerformClick calls it synchronously.
        ControlListViewClick(False, False, False)

    End Sub

    ''' <summary>
    ''' Scales a pixel value from the 96-DPI design basis to the control's horizontal DPI. For
    ''' example, at 120 DPI the factor is 120 / 96 = 1.25, so 100 becomes 125. A Nothing control
    ''' returns Value unchanged.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal oControl As System.Windows.Forms.Control) As Double
        Try

            If Not oControl Is Nothing Then
                Dim oGrafics As Graphics
                ' The cast requires oControl to be a SplitContainer. Any other control throws
                ' InvalidCastException, which the AutoCAD-only Catch does not handle.
                Dim oSplitContainer As SplitContainer = CType(oControl, SplitContainer)
                Dim m_graph As Drawing.Graphics = oSplitContainer.CreateGraphics()
                oGrafics = oControl.CreateGraphics()
                Dim dpiX As Double = oGrafics.DpiX / 96
                ChangeDimValueAccordingToDPI = Value * dpiX
                oGrafics.Dispose()
                m_graph.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ChangeDimValueAccordingToDPI = Value
        End Try

    End Function


    Private Sub Btn_DeleteSymbol_Clicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_DeletePort.Click
        ' SearchedFrom is set before the delete menu handler runs, because that handler is invoked
        ' synchronously below.
        SearchedFrom = "PORT"

        ' The item is enabled first so PerformClick raises its Click even if DisableModification
        ' turned it off.
        DeleteSymbolToolStripMenuItem.Enabled = True
        DeleteSymbolToolStripMenuItem.PerformClick()
        ControlListViewClick(False, False, False)
        ' Raised last, after the delete and the list update, so subscribers see the library
        ' already changed.
        RaiseEvent LibraryChangedEvent()
    End Sub


    Private Sub oActiveDocument_ImpliedSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles oActiveDocument.ImpliedSelectionChanged
        Dim oImpliedSelected As PromptSelectionResult
        ' Reads the drawing's pickfirst selection. If the status is not OK, SelectedEntities keeps
        ' its previous IDs.
        oImpliedSelected = oActiveDocument.Editor.SelectImplied()
        If (oImpliedSelected.Status = PromptStatus.OK) Then

            SelectedEntities = oImpliedSelected.Value.GetObjectIds()
        End If


    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    Private Sub PanelMain_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' The label shows a working message while AddSymbolDragDrop runs, then goes back to its
    ''' click-or-drop prompt.
    ''' </summary>
    Private Sub LblDropSymbol_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles LblDropSymbol.DragDrop

        LblDropSymbol.Text = "Adding Symbol to Library"

        AddSymbolDragDrop()

        LblDropSymbol.Text = "Drag And Drop" & vbNewLine & "Or" & vbNewLine & "Click Here" & vbNewLine & "To Add Symbol"
        LblHelpManage.Text = InsertStatusMsg

    End Sub

    Private Sub Label3_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles LblDropSymbol.DragEnter

        ' Without a non-None effect here, Windows Forms would not raise DragDrop on the label.
        e.Effect = DragDropEffects.Move
        LblDropSymbol.Text = "Drop It!"
        LblHelpManage.Text = "Drop the Symbol to add it to the Library"
    End Sub

    Private Sub LblDropSymbol_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LblDropSymbol.DragLeave

        LblDropSymbol.Text = "Drag And Drop Symbol" & vbNewLine & "Here to Add"

        LblHelpManage.Text = InsertStatusMsg


    End Sub


    Public Sub DisplaySymbols(ByVal LibrarayPath As String, ByVal symbolsNames() As String, Optional ByVal IsSelected As Boolean = False, Optional ByVal SelectedSymbolName As String = "")
        Dim selectedIndex As Integer = 0
        Dim sPath_GIF As String

        Me.TopLevelLibraryPath = LibrarayPath
        Me.ListViewPort.Items.Clear()
        ' A length of 1 means only the trailing Nothing slot is present, so there are no symbols
        ' and a single placeholder tile is shown.
        If symbolsNames.Length = 1 Then
            DisplayMissingImage(symbolsNames(0))

        Else

            Dim oImgList As New ImageList
            Dim g As Integer
            ' Tiles start at 32×32 and grow to fit the largest trimmed image, with each side
            ' capped at 256.
            Dim imgW As Integer = 32
            Dim imgH As Integer = 32
            Dim imgWidth As Integer = 0
            Dim imgHeight As Integer = 0
            oImgList.ColorDepth = ColorDepth.Depth32Bit
            For g = 0 To (symbolsNames.Length - 2)
                If Not symbolsNames(g) Is Nothing Then
                    Dim filetxt = symbolsNames(g)
                    Dim fileName() As String = filetxt.Split("@")
                    sPath_GIF = LibrarayPath & fileName(2).Trim
                    If fileName.Length > 3 Then
                        ' Only a fourth "@" field sets mvrFolderID. The three-field tags built by
                        ' PopulatePortImages never reach this line.
                        mvrFolderID = CInt(fileName(3))
                    End If

                    If fileName(0).Trim = String.Empty Then
                        ' An empty prefix puts the image in a plain "gif" folder. A prefix P
                        ' instead gives the path "\P\Pgif\".
                        sPath_GIF = sPath_GIF + "\gif\" + fileName(1) + ".gif"
                    Else
                        sPath_GIF = sPath_GIF + "\" + fileName(0) + "\" + fileName(0) + "gif\" + fileName(1) + ".gif"
                    End If
                    If File.Exists(sPath_GIF) Then
                        Dim img1 As Image
                        Using fs As New FileStream(sPath_GIF, FileMode.Open, FileAccess.Read)
                            Using srcImg1 As Image = Drawing.Image.FromStream(fs)
                                img1 = RemoveWhiteSpaceFromImage(srcImg1)
                            End Using
                        End Using
                        imgWidth = img1.Width
                        imgHeight = img1.Height
                        img1.Dispose()
                        ' For example, trimmed images of 40×20 and 300×80 give imgW = min(300,
                        ' 256) = 256 and imgH = 80.
                        If imgWidth > 256 Then
                            imgWidth = 256
                        End If
                        If imgHeight > 256 Then
                            imgHeight = 256
                        End If
                        If imgWidth > imgW Then
                            imgW = imgWidth
                        End If
                        If imgHeight > imgH Then
                            imgH = imgHeight
                        End If
                    End If
                End If
            Next
            ListViewPort.View = View.Tile
            ListViewPort.TileSize = New Size(imgW + 10, imgH + 10)

            oImgList.ImageSize = New Size(imgW, imgH)

            Dim i As Integer
            For i = 0 To (symbolsNames.Length - 2)
                If Not symbolsNames(i) Is Nothing Then
                    Dim filetxt = symbolsNames(i)
                    Dim fileName() As String = filetxt.Split("@")
                    ' Names are compared without regard to case. If nothing matches, selectedIndex
                    ' stays 0 and the first tile is selected.
                    If fileName(1).ToUpper().Equals(SelectedSymbolName.ToUpper()) Then
                        selectedIndex = i

                    End If
                    sPath_GIF = LibrarayPath & fileName(2).Trim
                    If fileName.Length > 3 Then

                        mvrFolderID = CInt(fileName(3))
                    End If


                    If fileName(0).Trim = String.Empty Then
                        sPath_GIF = sPath_GIF + "\gif\" + fileName(1) + ".gif"
                    Else
                        sPath_GIF = sPath_GIF + "\" + fileName(0) + "\" + fileName(0) + "gif\" + fileName(1) + ".gif"

                    End If

                    If System.IO.File.Exists(sPath_GIF) Then
                        Dim fs As New FileStream(sPath_GIF, FileMode.Open, FileAccess.Read)
                        Dim srcImg As Image = Drawing.Image.FromStream(fs)
                        Dim img As Image = RemoveWhiteSpaceFromImage(srcImg)
                        srcImg.Dispose()
                        fs.Close()
                        fs.Dispose()

                        Dim bmp As New Bitmap(imgW, imgH)
                        Dim g1 As Graphics = Graphics.FromImage(bmp)
                        ' Images that fit are drawn unscaled at the top-left corner. Larger ones
                        ' are scaled by the smaller of the two ratios to keep their aspect. For a
                        ' 300×80 image in a 256×80 tile, scale = min(256/300, 80/80) ≈ 0.853, so
                        ' it is drawn 255×67.
                        If (img.Width <= imgW And img.Height <= imgH) Then
                            g1.DrawImage(img, 0, 0)
                        Else
                            Dim scale As Double = imgW / img.Width
                            If scale > (imgH / img.Height) Then
                                scale = imgH / img.Height
                            End If
                            g1.DrawImage(img, 0, 0, CInt(img.Width * scale) - 1, CInt(img.Height * scale) - 1)
                        End If
                        g1.Dispose()

                        oImgList.Images.Add(bmp)
                        img.Dispose()
                        'Care should be taken here will be displaying images. Always put the image which is at
                        'a path symbolpaths composed of library path.
                        Dim oListItem As New ListViewItem("", i)

                        ' The full tag travels with the tile: UpdateDispalyOrder reads the name
                        ' from it, and OnDropSymbol resolves the drawing path from it.
                        oListItem.Tag = symbolsNames(i)
                        oListItem.Text = String.Empty
                        Me.ListViewPort.Items.Add(oListItem)

                    Else
                        ' When the GIF is missing, the MissingSymbol resource is drawn unscaled at
                        ' the origin. If it is larger than the tile, it is clipped to imgW×imgH.
                        Dim misImg As Image = My.Resources.MissingSymbol
                        Dim newbmp As New Bitmap(imgW, imgH)
                        Dim newG = Graphics.FromImage(newbmp)
                        newG.DrawImage(misImg, New Point(0, 0))
                        newG.Dispose()
                        oImgList.Images.Add(newbmp)
                        Dim oListItem As New ListViewItem("", i)
                        oListItem.Tag = symbolsNames(i)
                        oListItem.Text = String.Empty
                        Me.ListViewPort.Items.Add(oListItem)

                    End If

                End If

            Next
            ' The image list is attached only after all images are added.
            Me.ListViewPort.LargeImageList = oImgList

            If IsSelected = True Then

                Me.ListViewPort.Select()
                If SelectedSymbolName = "" Then

                    ' With no name given, the last tile is scrolled into view and selected.
                    Me.ListViewPort.EnsureVisible(Me.ListViewPort.Items.Count - 1)

                    Me.ListViewPort.Items(Me.ListViewPort.Items.Count - 1).Selected = True
                Else
                    Me.ListViewPort.EnsureVisible(selectedIndex)
                    Me.ListViewPort.Items.Item(selectedIndex).Focused = True
                    Me.ListViewPort.Items.Item(selectedIndex).Selected = True
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows one placeholder tile at 32×32. The tile has no Tag, so it carries no symbol name or
    ''' path.
    ''' </summary>
    Private Sub DisplayMissingImage(ByVal symbolsNames As String)

        Dim oImgList As New ImageList

        Dim imgW As Integer = 32
        Dim imgH As Integer = 32

        'Care should be taken here will be displaying images. Always put the image which is at
        'a path symbolpaths composed of library path.
        Dim misImg As Image = My.Resources.MissingSymbol
        Dim newbmp As New Bitmap(imgW, imgH)
        Dim newG = Graphics.FromImage(newbmp)
        newG.DrawImage(misImg, New Point(0, 0))
        oImgList.Images.Add(newbmp)
        Dim oListItem As New ListViewItem("", 0)
        oListItem.Text = String.Empty
        Me.ListViewPort.Items.Add(oListItem)
        Me.ListViewPort.LargeImageList = oImgList

    End Sub


    ''' <summary>
    ''' Crops an image to its non-white content and returns a new Bitmap; the input image is not
    ''' disposed here. For a 100×50 image whose drawing covers columns 10–59 and rows 5–44, the
    ''' edges are left 9, top 4, right 60 and bottom 45, giving a 51×41 crop with a one-pixel white
    ''' margin on the top and left.
    ''' </summary>
    Private Shared Function RemoveWhiteSpaceFromImage(ByVal myImage As System.Drawing.Image) As System.Drawing.Bitmap
        Dim bm As New System.Drawing.Bitmap(myImage)
        Dim bm2 As System.Drawing.Bitmap
        Dim intTop As Integer = GetNonWhitePixel(bm, 3)
        Dim intLeft As Integer = GetNonWhitePixel(bm, 2)
        Dim intTop2 As Integer = GetNonWhitePixel(bm, 1)
        Dim intRight As Integer = GetNonWhitePixel(bm, 4)
        Try
            ' For an all-white image every edge is 0, so the rectangle is empty and Clone throws.
            ' The Catch then returns the uncropped copy.
            Dim rect As System.Drawing.Rectangle = New System.Drawing.Rectangle(intLeft, intTop2, (intRight - intLeft), (intTop - intTop2))
            bm2 = bm.Clone(rect, bm.PixelFormat)
            bm.Dispose()
        Catch ex As Exception
            bm2 = bm
        End Try

        Return bm2
    End Function


    ''' <summary>
    ''' Returns one edge of the non-white content: 1 is top, 2 is left, 3 is bottom and 4 is right.
    ''' Top and left step back one pixel when they can. Bottom and right are exclusive, one past the
    ''' last non-white row or column. An all-white or empty bitmap returns 0.
    ''' </summary>
    Private Shared Function GetNonWhitePixel(ByVal objBmp As System.Drawing.Bitmap, ByVal iPixelType As Integer) As Integer
        Dim iRow As Integer
        Dim iCol As Integer
        Dim c As System.Drawing.Color
        Select Case iPixelType
            Case 1 'top
                For iRow = 0 To objBmp.Height - 1
                    For iCol = 0 To objBmp.Width - 1
                        c = objBmp.GetPixel(iCol, iRow)
                        ' Hex gives one or two digits per channel, so the six-character "FFFFFF"
                        ' matches only when R, G and B are all 255. Alpha is ignored, and any
                        ' other colour counts as content.
                        If (Hex(c.R) & Hex(c.G) & Hex(c.B)) <> "FFFFFF" Then
                            If iRow = 0 Then
                                Return iRow
                            Else
                                Return iRow - 1
                            End If
                        End If
                    Next
                Next
            Case 2 'left
                For iCol = 0 To objBmp.Width - 1
                    For iRow = 0 To objBmp.Height - 1
                        c = objBmp.GetPixel(iCol, iRow)
                        If (Hex(c.R) & Hex(c.G) & Hex(c.B)) <> "FFFFFF" Then
                            If (iCol) = 0 Then
                                Return iCol
                            Else
                                Return iCol - 1
                            End If
                        End If
                    Next
                Next
            Case 3 'bottom
                For iRow = objBmp.Height - 1 To 0 Step -1
                    For iCol = 0 To objBmp.Width - 1
                        c = objBmp.GetPixel(iCol, iRow)
                        If (Hex(c.R) & Hex(c.G) & Hex(c.B)) <> "FFFFFF" Then
                            If iRow = objBmp.Height - 1 Then
                                Return (objBmp.Height)
                            Else
                                Return iRow + 1
                            End If
                        End If
                    Next
                Next
            Case 4 'right
                For iCol = objBmp.Width - 1 To 0 Step -1
                    For iRow = 0 To objBmp.Height - 1
                        c = objBmp.GetPixel(iCol, iRow)
                        If (Hex(c.R) & Hex(c.G) & Hex(c.B)) <> "FFFFFF" Then
                            If iCol = objBmp.Width - 1 Then
                                Return objBmp.Width
                            Else
                                Return iCol + 1
                            End If
                        End If
                    Next
                Next
        End Select
        Return 0
    End Function

    Private Sub ListViewExplorer_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewPort.DragOver
        Dim targetPoint As Point = ListViewPort.PointToClient(New Point(e.X, e.Y))
        ' NearestIndex is -1 when no item is near. Assigning -1 below hides the insertion mark.
        Dim targetIndex As Integer = ListViewPort.InsertionMark.NearestIndex(targetPoint)
        If targetIndex > -1 Then
            Dim targetbounds As Rectangle = ListViewPort.GetItemRect(targetIndex)
            ' Pointing past the tile's horizontal middle puts the mark after the tile. For
            ' example, with Left 0 and Width 42, an X of 30 is past 21, so the mark appears after.
            If targetPoint.X > targetbounds.Left + (targetbounds.Width / 2) Then
                Me.ListViewPort.InsertionMark.AppearsAfterItem = True
            Else
                Me.ListViewPort.InsertionMark.AppearsAfterItem = False
            End If
        End If

        Me.ListViewPort.InsertionMark.Index = targetIndex
    End Sub

    Private Sub ListViewHyDwExplorer_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ListViewPort.ItemDrag

        ' Each drag gets a new MyDropTarget with its own handler. A drop on the drawing reaches
        ' OnDropSymbol; a drop back on the list goes to the DragDrop handler below.
        mDroptarget = New MyDropTarget()
        AddHandler mDroptarget.SymbolDropedinTheDrawing, AddressOf OnDropSymbol
        ' Only the first selected item is dragged, as the data object.
        Autodesk.AutoCAD.ApplicationServices.Application.DoDragDrop(Me, Me.ListViewPort.SelectedItems.Item(0), DragDropEffects.All, mDroptarget)
    End Sub

    Private Sub ListViewHyDwExplorer_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewPort.DragDrop

        ' Only positions shown by the insertion mark count. A drop while the mark is hidden does
        ' nothing.
        Dim targetIndex As Integer = Me.ListViewPort.InsertionMark.Index

        If targetIndex = -1 Then
            Return
        End If
        If ListViewPort.InsertionMark.AppearsAfterItem Then
            targetIndex += 1
        End If

        Dim draggedItem As ListViewItem = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)
        If draggedItem Is Nothing Then
            Return
        End If
        ' The clone is inserted before the original is removed. For example, with A, B, C and A
        ' dropped after B, the target is 2; the list becomes A, B, A', C and then B, A', C.
        Me.ListViewPort.Items.Insert(targetIndex, CType(draggedItem.Clone(), ListViewItem))
        Me.ListViewPort.Items.Remove(draggedItem)

        ' The new order is saved right away, so the database matches the tiles after every move.
        UpdateDispalyOrder()

    End Sub

    Private Sub ListViewHyDwExplorer_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewPort.DragEnter
        ' Accepts whatever effect the drag source offers, so DragDrop is raised for items dragged
        ' within the list.
        e.Effect = e.AllowedEffect
    End Sub

    Private Sub UpdateDispalyOrder()
        Dim SymbolPath As String = String.Empty
        Dim SymbolLibraryName As String = String.Empty

        ' The database path is oUtility.SymbolLibraryPath plus SymbolPath, as found for
        ' SelectedLibraryName ("Port").
        GetDatabaseNamebyLibraryName(SelectedLibraryName, SymbolLibraryName, SymbolPath)
        Dim strDBPath As String
        strDBPath = oUtility.SymbolLibraryPath + SymbolPath
        Dim oSymbolLibData As New SymbolLibraryData(strDBPath)

        ' Each tile's list position k becomes its display order, keyed by the name in the tag's
        ' second field. For example, "@Valve@\..." gives "Valve".
        For k As Integer = 0 To Me.ListViewPort.Items.Count - 1
            Dim oColl As String = CStr(Me.ListViewPort.Items.Item(k).Tag)
            Dim fileName() As String = oColl.Split("@")
            Dim symbolName As String = fileName(1)

            oSymbolLibData.UpdateDisplayOrder(k, symbolName)

        Next
        oSymbolLibData.Dispose()
        oSymbolLibData = Nothing


    End Sub


    Public Sub OnDropSymbol(ByVal e As System.Windows.Forms.DragEventArgs)

        ' Uses the editor of the currently active drawing, which may differ from oActiveDocument.
        Dim oEd As Editor = oDocsManager.MdiActiveDocument.Editor
        Dim pt As System.Windows.Point
        Dim pt3d As Point3d
        Try
            pt = New System.Windows.Point(e.X, e.Y)
            ' Converts the drop's screen coordinates to a world point in the viewport under the
            ' pointer. That point becomes the insertion point, so the user is not prompted for
            ' one.
            pt3d = oEd.PointToWorld(pt, oEd.GetViewportNumber(pt))
            Dim oListItem As ListViewItem
            oListItem = e.Data.GetData(GetType(System.Windows.Forms.ListViewItem))
            Dim sSymbolPath As String = GetSymbolPath(oListItem.Tag.ToString())

            ' The shared fields are set before SendCommand, because the InsertManagePort command
            ' reads them when it runs. The main window gets focus before the command is sent.
            If System.IO.File.Exists(sSymbolPath) Then
                SelectedLibraryName = "Port"
                SelectedSymbolName = sSymbolPath
                AskForSymbolInsertionPoint = False
                SymbolInsertionPoint = pt3d
                SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
                SendCommand("InsertManagePort")
            Else
                ' A missing drawing file only shows a message. Any exception during the drop ends
                ' it without a message.
                MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), MsgBoxStyle.OkOnly, MsgCaption)
            End If
        Catch
        End Try

    End Sub


End Class
