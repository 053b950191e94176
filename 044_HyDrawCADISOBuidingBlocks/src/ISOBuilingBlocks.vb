Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD2024_Utility
Imports VestLocalization

Public Class ISOBuilingBlocks
    ''' <summary>
    ''' Created in the Load handler and used there only to read SymbolLibraryPath; GetSymbolName
    ''' sets it back to Nothing in its Finally block after each folder.
    ''' </summary>
    Private oUtility As CUtility
    Private MsgCaption As String
    Private oDocsManager As DocumentCollection
    ''' <summary>
    ''' Shared by all instances and read in the constructor, so SetResourceManager must be called
    ''' before the first instance is built.
    ''' </summary>
    Private Shared resManager As ResManager
    Public InsertStatusMsg As String
    Public InsertSelectedStatusMsg As String

    Public Shared Sub SetResourceManager(oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    Shared IsSelectionAddedHandler As Boolean = False

    Public Shared isInitialize As Boolean = False
    Private ErrorinConnection As Boolean = False
    ''' <summary>
    ''' Shared and reassigned for every subfolder in the Load handler, so it always refers to the
    ''' most recently created section; DisplaySymbols and ResizeView act only on that section.
    ''' </summary>
    Public Shared WithEvents ObjISOUC As ISOBuildingBlocksUserControl

    Public Sub New()

        ' This call is required by the designer.
        Try
            InitializeComponent()
            ' Add any initialization after the InitializeComponent() call.
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            isInitialize = False
        End Try
        If ErrorinConnection Then
            isInitialize = False
            Return
        End If
        ' Set only when the earlier block did not return; the shared flag reflects the last
        ' instance constructed.
        isInitialize = True

        oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oDocsManager = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        ' DocumentCreated shares the DocumentToBeActivated handler, so a newly created document is
        ' also recorded as the active one.
        AddHandler oDocsManager.DocumentCreated, New DocumentCollectionEventHandler(AddressOf oDocsManager_DocumentToBeActivated)
        AddHandler oDocsManager.DocumentDestroyed, New DocumentDestroyedEventHandler(AddressOf oDocsManager_DocumentToBeDestroyed)
        AddHandler oDocsManager.DocumentBecameCurrent, New DocumentCollectionEventHandler(AddressOf oDocsManager_BecameCurrent)
        AddHandler oDocsManager.DocumentToBeActivated, New DocumentCollectionEventHandler(AddressOf oDocsManager_DocumentToBeActivated)
        ' Both strings come from the shared resource manager; InsertStatusMsg is shown in LblHelp
        ' when the control loads.
        InsertStatusMsg = resManager.GetString("DoubleClickOrDragAndDropSymbolToInsert")
        MsgCaption = resManager.GetString("ISOBuildingBlock")
    End Sub

    ''' <summary>
    ''' Records the document that became current; a Nothing document leaves the previous value in
    ''' place.
    ''' </summary>
    Private Sub oDocsManager_BecameCurrent(sender As Object, e As DocumentCollectionEventArgs)
        Try
            If Not (e.Document Is Nothing) Then
                oActiveDocument = e.Document
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    Private Sub oDocsManager_DocumentToBeDeactivated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)

        Try
            If Not oActiveDocument Is Nothing Then
                If IsSelectionAddedHandler Then
                End If
            End If
        Catch
        End Try
    End Sub

    Private Sub oDocsManager_DocumentToBeDestroyed(ByVal sender As Object, ByVal e As DocumentDestroyedEventArgs)
        Try
            If Not oActiveDocument Is Nothing Then
                If IsSelectionAddedHandler Then
                End If
            End If
        Catch
        End Try
    End Sub

    Private Sub oDocsManager_DocumentToBeActivated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        Try
            If Not (e.Document Is Nothing) Then
                oActiveDocument = e.Document
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Each entry is "drawingPath@imagePath", and the last array element is always skipped because
    ''' GetSymbolName leaves one empty slot at the end. A first pass sizes the tiles and a second
    ''' pass draws the images and adds the items.
    ''' </summary>
    Public Sub DisplaySymbols(ByVal symbolsNames() As String)
        ObjISOUC.ListViewISOBuildingBlocks.Items.Clear()
        ' A one-element array holds only the trailing empty slot, so the section is left cleared.
        If symbolsNames.Length = 1 Then Return
        Dim ImageStream As FileStream
        Dim index As Integer = 0
        Dim ImageBrowser As New ImageList()
        Dim Width As Integer = 32
        Dim Height As Integer = 32
        Dim actWidth As Integer = 0
        Dim actHeight As Integer = 0
        Dim sProductName As String
        Dim sImagePath As String
        Dim asProd() As String
        Dim imgIcon As Image
        ImageBrowser.ColorDepth = ColorDepth.Depth32Bit
        ' The first pass trims each image and keeps its largest width and height, capped at 256
        ' and never below 32. For example, trimmed images of 40x20 and 300x100 give a 256x100 cell
        ' and a 266x110 tile.
        For index = 0 To symbolsNames.Length - 2
            asProd = symbolsNames(index).Split("@")
            If Not (asProd(0).Trim() = String.Empty) Then
                sProductName = asProd(0)
                sImagePath = asProd(1)
            End If
            If IO.File.Exists(sImagePath) Then
                ' The stream can be closed right after trimming because RemoveWhiteSpaceFromImage
                ' works on a new Bitmap copied from the loaded image.
                ImageStream = New FileStream(sImagePath, FileMode.Open, FileAccess.Read)
                Try
                    Using decodedImage As Image = Image.FromStream(ImageStream)
                        imgIcon = RemoveWhiteSpaceFromImage(decodedImage)
                    End Using
                Finally
                    ImageStream.Close()
                    ImageStream.Dispose()
                End Try
                actWidth = imgIcon.Width
                actHeight = imgIcon.Height
                imgIcon.Dispose()

                If actWidth > 256 Then
                    actWidth = 256
                End If
                If actHeight > 256 Then
                    actHeight = 256
                End If
                If actWidth > Width Then
                    Width = actWidth
                End If
                If actHeight > Height Then
                    Height = actHeight
                End If
            End If

        Next

        ObjISOUC.ListViewISOBuildingBlocks.View = View.Tile
        ' Each tile is 10 pixels larger than the image cell in both directions, which leaves a gap
        ' between symbols.
        ObjISOUC.ListViewISOBuildingBlocks.TileSize = New Size(Width + 10, Height + 10)
        ImageBrowser.ImageSize = New Size(Width, Height)
        Dim Img As Image
        For index = 0 To symbolsNames.Length - 2
            asProd = symbolsNames(index).Split("@")
            If Not (asProd(0).Trim() = String.Empty) Then
                sProductName = asProd(0)
                sImagePath = asProd(1)
            End If
            If IO.File.Exists(sImagePath) Then
                ImageStream = New FileStream(sImagePath, FileMode.Open, FileAccess.Read)
                Try
                    Using decodedImage As Image = Image.FromStream(ImageStream)
                        Img = RemoveWhiteSpaceFromImage(decodedImage)
                    End Using
                Finally
                    ImageStream.Close()
                    ImageStream.Dispose()
                End Try
                Dim bmp As New Bitmap(Width, Height)
                Dim g As Graphics = Graphics.FromImage(bmp)
                ' Images that fit the cell are centred at their own size; larger ones are drawn
                ' scaled instead.
                If Img.Width <= Width And Img.Height <= Height Then
                    g.DrawImage(Img, CInt(Width / 2 - Img.Width / 2), CInt(Height / 2 - Img.Height / 2))
                Else
                    ' The smaller of the two ratios keeps the aspect ratio. For 300x100 in a
                    ' 256x100 cell, the ratios are 0.853 and 1.0, so 0.853 is used and the image
                    ' is drawn at 255x84.
                    Dim Ratio As Double = Width / Img.Width
                    If (Ratio > Height / Img.Height) Then
                        Ratio = Height / Img.Height
                    End If
                    g.DrawImage(Img, CInt(Width / 2 - Img.Width * Ratio / 2), CInt(Height / 2 - Img.Height * Ratio / 2), CInt(Img.Width * Ratio) - 1, CInt(Img.Height * Ratio) - 1)
                End If
                g.Dispose()
                ImageBrowser.Images.Add(bmp)

                ' The item's image index is its position in symbolsNames. The Tag holds the
                ' drawing path, and the text is empty so only the picture shows.
                Dim lvItem As New ListViewItem("", index)
                lvItem.Tag = sProductName
                lvItem.Text = String.Empty
                ObjISOUC.ListViewISOBuildingBlocks.Items.Add(lvItem)

                ' The tooltip is taken from the image file name. If the name contains ";", only
                ' the part after the first ";" is used; then the extension is removed.
                Dim btokens As String() = sImagePath.Split("\".ToCharArray())
                If btokens((btokens.Length) - 1).Contains(";") Then
                    Dim subtokens = btokens((btokens.Length) - 1).Split(";".ToCharArray())
                    If subtokens(1).Contains(".gif") Then
                        ' A name with five or more space-separated words breaks after the fourth
                        ' word. For example, "Gate Valve Flanged End Type Class 150" becomes "Gate
                        ' Valve Flanged End" and "Type Class 150" on two lines.
                        Dim subsubStr = subtokens(1).Replace(".gif", "").Split(" ".ToCharArray(), 5)
                        If subsubStr.Length > 4 Then
                            lvItem.ToolTipText = subsubStr(0) + " " + subsubStr(1) + " " + subsubStr(2) + " " + subsubStr(3) + vbCr + subsubStr(4)
                        Else
                            lvItem.ToolTipText = subtokens(1).Replace(".gif", "")
                        End If
                    Else
                        Dim subsubStr = subtokens(1).Replace(".bmp", "").Split(" ".ToCharArray(), 5)
                        If subsubStr.Length > 4 Then
                            lvItem.ToolTipText = subsubStr(0) + " " + subsubStr(1) + " " + subsubStr(2) + " " + subsubStr(3) + vbCr + subsubStr(4)
                        Else
                            lvItem.ToolTipText = subtokens(1).Replace(".bmp", "")
                        End If
                    End If
                Else
                    Dim sSymbolName = btokens((btokens.Length) - 1)
                    If sSymbolName.Contains(".gif") Then
                        Dim subsubStr = sSymbolName.Replace(".gif", "").Split(" ".ToCharArray(), 5)

                        If subsubStr.Length > 4 Then
                            lvItem.ToolTipText = subsubStr(0) + " " + subsubStr(1) + " " + subsubStr(2) + " " + subsubStr(3) + vbCr + subsubStr(4)
                        Else
                            lvItem.ToolTipText = sSymbolName.Replace(".gif", "")
                        End If
                    Else
                        Dim subsubStr = sSymbolName.Replace(".bmp", "").Split(" ".ToCharArray(), 5)
                        If subsubStr.Length > 4 Then
                            lvItem.ToolTipText = subsubStr(0) + " " + subsubStr(1) + " " + subsubStr(2) + " " + subsubStr(3) + vbCr + subsubStr(4)
                        Else
                            lvItem.ToolTipText = sSymbolName.Replace(".bmp", "")
                        End If
                    End If
                End If

                Img.Dispose()
            End If
        Next

        ' The image list is attached only after every bitmap has been added.
        ObjISOUC.ListViewISOBuildingBlocks.LargeImageList = ImageBrowser

    End Sub

    ''' <summary>
    ''' The trimmed rectangle runs from the left and top edges up to, but not including, the right
    ''' and bottom edges. For a 100x50 image with ink in rows 10 to 39 and columns 5 to 94, the
    ''' margins are left 4, top 9, right 95 and bottom 40, which gives a 91x31 crop with one pixel
    ''' of white kept on each side.
    ''' </summary>
    Private Function RemoveWhiteSpaceFromImage(ByVal myImage As Image) As Bitmap
        Dim bmp As Bitmap = New Bitmap(myImage)
        Dim BottomMargin As Integer = GetNonWhitePixel(bmp, 3)
        Dim LeftMargin As Integer = GetNonWhitePixel(bmp, 2)
        Dim TopMargin As Integer = GetNonWhitePixel(bmp, 1)
        Dim RightMargin As Integer = GetNonWhitePixel(bmp, 4)
        Try
            Dim rect As Rectangle = New Rectangle(LeftMargin, TopMargin, RightMargin - LeftMargin, BottomMargin - TopMargin)
            Dim cropped As Bitmap = bmp.Clone(rect, bmp.PixelFormat)
            bmp.Dispose()
            Return cropped
        Catch generatedExceptionName As System.Exception
            Return bmp
        End Try
    End Function


    ''' <summary>
    ''' Side codes are 1 for top, 2 for left, 3 for bottom and 4 for right. Top and left return the
    ''' index just before the first non-white line. Bottom and right return one past the last
    ''' non-white line, which makes them exclusive bounds.
    ''' </summary>
    Public Function GetNonWhitePixel(ByVal objBmp As Bitmap, ByVal iPixelType As Integer) As Integer
        Dim iRows As Integer
        Dim iColumns As Integer
        Dim oPixelColor As Color

        Select Case iPixelType
            Case 1
                For iRows = 0 To objBmp.Height - 1
                    For iColumns = 0 To objBmp.Width - 1
                        oPixelColor = objBmp.GetPixel(iColumns, iRows)
                        ' Hex of 255 is "FF" and every other byte gives fewer or different
                        ' characters, so only pure white R, G and B match "FFFFFF"; alpha is
                        ' ignored.
                        If Hex(oPixelColor.R) & Hex(oPixelColor.G) & Hex(oPixelColor.B) <> "FFFFFF" Then
                            ' When ink touches the first row, no margin row is kept, so the result
                            ' never goes below 0.
                            If iRows = 0 Then
                                Return iRows
                            Else
                                Return iRows - 1
                            End If
                        End If
                    Next
                Next
                Exit Select
            Case 2
                For iColumns = 0 To objBmp.Width - 1
                    For iRows = 0 To objBmp.Height - 1
                        oPixelColor = objBmp.GetPixel(iColumns, iRows)
                        If Hex(oPixelColor.R) & Hex(oPixelColor.G) & Hex(oPixelColor.B) <> "FFFFFF" Then
                            If iColumns = 0 Then
                                Return iColumns
                            Else
                                Return iColumns - 1
                            End If
                        End If
                    Next
                Next
                Exit Select
            Case 3
                For iRows = objBmp.Height - 1 To 0 Step -1
                    For iColumns = 0 To objBmp.Width - 1
                        oPixelColor = objBmp.GetPixel(iColumns, iRows)
                        If Hex(oPixelColor.R) & Hex(oPixelColor.G) & Hex(oPixelColor.B) <> "FFFFFF" Then
                            If iRows = objBmp.Height - 1 Then
                                ' When ink touches the last row, the full height is returned,
                                ' which is still a valid exclusive bound.
                                Return objBmp.Height
                            Else
                                Return iRows + 1
                            End If
                        End If
                    Next
                Next
                Exit Select
            Case 4
                For iColumns = objBmp.Width - 1 To 0 Step -1
                    For iRows = 0 To objBmp.Height - 1
                        oPixelColor = objBmp.GetPixel(iColumns, iRows)
                        If Hex(oPixelColor.R) & Hex(oPixelColor.G) & Hex(oPixelColor.B) <> "FFFFFF" Then
                            If iColumns = objBmp.Width - 1 Then
                                Return objBmp.Width
                            Else
                                Return iColumns + 1
                            End If
                        End If
                    Next
                Next
                Exit Select
        End Select
        ' Reached when every pixel is white or the side code is not 1 to 4.
        Return 0
    End Function

    ''' <summary>
    ''' Scans the folder and all of its subfolders for drawings. A .gif beside a drawing is
    ''' preferred, then a .bmp, and drawings with neither are skipped. The pairs are passed to
    ''' DisplaySymbols only when at least one was found.
    ''' </summary>
    Public Sub GetSymbolName(ByVal Path As String)
        Try
            Dim dir As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Path)
            Dim fileList As FileInfo() = dir.GetFiles("*.dwg", System.IO.SearchOption.AllDirectories)

            Dim fil As FileInfo
            Dim strSymbolName As String
            Dim strImagePath As String
            Dim strPath() As String = Nothing
            Try
                If fileList.Length <> 0 Then
                    Dim iCounter As Integer = 0
                    For i = 0 To fileList.Length - 1
                        strSymbolName = fileList(i).FullName
                        ' Only the file extension is changed, whatever its letter case.
                        strImagePath = System.IO.Path.ChangeExtension(strSymbolName, ".gif")
                        If IO.File.Exists(strImagePath) Then
                            ' ReDim to iCounter + 1 always leaves one spare element at the end.
                            ' After n matches the array length is n + 1 and the last element is
                            ' Nothing, which DisplaySymbols relies on.
                            ReDim Preserve strPath(iCounter + 1)
                            strPath(iCounter) = strSymbolName + "@" + strImagePath
                            iCounter = iCounter + 1
                        Else
                            strImagePath = System.IO.Path.ChangeExtension(strSymbolName, ".bmp")
                            If IO.File.Exists(strImagePath) Then
                                ReDim Preserve strPath(iCounter + 1)
                                strPath(iCounter) = strSymbolName + "@" + strImagePath
                                iCounter = iCounter + 1
                            End If
                        End If
                    Next
                    If Not strPath Is Nothing Then
                        Me.DisplaySymbols(strPath)
                    End If
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Finally
                oUtility = Nothing
            End Try
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Builds one section per subfolder of the library's "HyDraw Building Blocks" folder. Each
    ''' section is labelled with its folder name, filled with symbols and then sized.
    ''' </summary>
    Private Sub ISOBuilingBlocks_Load(sender As Object, e As EventArgs) Handles Me.Load
        LblHelp.Text = InsertStatusMsg
        oUtility = New CUtility
        Dim tokens As String()
        ' The library path is read before the loop, so clearing oUtility inside GetSymbolName does
        ' not affect later folders.
        Dim dirpath = System.IO.Directory.GetDirectories(oUtility.SymbolLibraryPath + "\HyDraw Building Blocks")
        If dirpath.Length > 0 Then
            For index = 0 To dirpath.Length - 1
                tokens = dirpath(index).Split("\".ToCharArray())
                If tokens.Length > 0 Then
                    ' The new section must be assigned to ObjISOUC before GetSymbolName, because
                    ' DisplaySymbols fills whichever section ObjISOUC points to.
                    ObjISOUC = New ISOBuildingBlocksUserControl
                    PanelFill.Controls.Add(ObjISOUC)
                    ObjISOUC.Dock = DockStyle.Top
                    ' Top-docked controls at the front of the z-order are laid out last, so each
                    ' new section appears below the earlier ones and the sections follow folder
                    ' order.
                    ObjISOUC.BringToFront()
                    ObjISOUC.AutoSizeMode = AutoSizeMode.GrowAndShrink
                    ObjISOUC.LblISOBuildingBlock.Text = tokens(tokens.Length - 1)
                    GetSymbolName(dirpath(index))
                    ResizeView()
                End If
            Next
            ' The handler is attached only after all sections are sized, so layout changes during
            ' loading do not trigger palette resizing.
            AddHandler PanelFill.Resize, AddressOf PanelFill_Resize

        End If
    End Sub

    ''' <summary>
    ''' Detaches the palette resize handler and sets the current section's height to hold all its
    ''' tiles. A section with no items keeps its size.
    ''' </summary>
    Public Shared Sub ResizeView()
        RemoveHandler PanelFill.Resize, AddressOf PanelFill_Resize
        If ObjISOUC.ListViewISOBuildingBlocks.Items.Count = 0 Then Return
        Dim lvItem As ListViewItem = ObjISOUC.ListViewISOBuildingBlocks.Items(ObjISOUC.ListViewISOBuildingBlocks.Items.Count - 1)
        ' The height is the list's top, plus the last tile's bottom, plus 25 passed through
        ' CUtility.ChangeDimValueAccordingToDPI. With a list top of 30, a last-tile bottom of 220
        ' and 25 returned unchanged, the height is 275.
        ObjISOUC.ClientSize = New Size(ObjISOUC.ClientSize.Width, CInt(ObjISOUC.ListViewISOBuildingBlocks.Top + lvItem.Bounds.Bottom + CUtility.ChangeDimValueAccordingToDPI(25, ObjISOUC)))
    End Sub

    ''' <summary>
    ''' Runs on every PanelFill resize and recomputes the height of each section in control order,
    ''' using the same formula as ResizeView.
    ''' </summary>
    Public Shared Sub ResizeViewWhenPaletteResize()
        Dim index As Integer
        Dim ObjISOUCLocal As ISOBuildingBlocksUserControl
        For index = 0 To PanelFill.Controls.Count - 1
            ' Every child of PanelFill is expected to be a section control; Load adds nothing
            ' else.
            ObjISOUCLocal = PanelFill.Controls.Item(index)
            If ObjISOUCLocal.ListViewISOBuildingBlocks.Items.Count = 0 Then
                ' A section without items is skipped, and the following sections are still
                ' resized.
                Continue For
            End If
            ' Only sections whose label has image index 1 are resized; all others keep their
            ' current height.
            If ObjISOUCLocal.LblISOBuildingBlock.ImageIndex = 1 Then
                Dim lvItem As ListViewItem = ObjISOUCLocal.ListViewISOBuildingBlocks.Items(ObjISOUCLocal.ListViewISOBuildingBlocks.Items.Count - 1)
                ObjISOUCLocal.ClientSize = New Size(ObjISOUCLocal.ClientSize.Width, CInt(ObjISOUCLocal.ListViewISOBuildingBlocks.Top + lvItem.Bounds.Bottom + CUtility.ChangeDimValueAccordingToDPI(25, ObjISOUC)))
            End If
        Next
    End Sub

    Private Shared Sub PanelFill_Resize(sender As Object, e As EventArgs)
        ResizeViewWhenPaletteResize()
    End Sub

End Class
