Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports TalvaBex
Imports HyDrawCAD2024_Utility
Imports System.Drawing.Imaging

Public Class HyDrawSymbolListView

    ''' <summary>
    ''' Raised after clicks, mouse-ups and deletes. SymbolSelected is True only when an item is
    ''' selected and is not a built-in port shape. DWGSymbolExist comes from CheckFortheAutocadImage
    ''' in the library mode and is passed as True by the search, subsystem and delete paths.
    ''' </summary>
    Public Event ControlListViewClick(ByVal sender As Object, ByVal SymbolSelected As Boolean, ByVal DWGSymbolExist As Boolean)
    Public Event PortViewClick(sender As Object, SymbolSelected As Boolean, DWGSymbolExist As Boolean)
    ''' <summary>
    ''' Carries the drawing file path from GetSymbolPath and the drop point in world coordinates, as
    ''' computed in OnDropSymbol.
    ''' </summary>
    Public Event SymbolDroped(SymbolFileName As String, InsPoint As Autodesk.AutoCAD.Geometry.Point3d)
    Public Event SymbolDoubleClick(SymbolFileName As String)
    ''' <summary>
    ''' SymbolName receives the full drawing file path built in ShowLinkedSymbol, not the bare
    ''' drawing name. TempData holds the linked model rows, after the ModelCodeID column is removed
    ''' and any manufacturer filter is applied.
    ''' </summary>
    Public Event SymbolLinkedClick(SymbolName As String, TempData As System.Data.DataTable, FromList As Boolean)
    ''' <summary>
    ''' Carries the drawing names (part 1 of each Tag) in their new display order after an in-list
    ''' drag. The drag-drop handler always passes isSubsystem as False.
    ''' </summary>
    Public Event OrderChanged(DrawingName() As String, isSubsystem As Boolean)
    ''' <summary>
    ''' The sender is the Copy or the Cut menu item, so listeners tell the two operations apart by
    ''' the sender.
    ''' </summary>
    Public Event cutcopyclick(sender As Object)
    Public Event pasteclick()
    Public Event cutcopyclicksubsys(sender As Object)
    Public Event clearcutsymbol()
    Public Event clearcutsymbolsubsys()
    Public Event pasteclicksubsys()
    ''' <summary>
    ''' Client coordinates of the last mouse-up in the list. The library and subsystem context menus
    ''' are shown explicitly at this point.
    ''' </summary>
    Public MousePointrLocn As System.Drawing.Point
    Public Event Back()
    ''' <summary>
    ''' Size of one thumbnail cell, taken from the largest image seen by the last DisplaySymbols
    ''' call. It is at least 32x32 and at most 256x256.
    ''' </summary>
    Public cursize As Size
    Public Event StartDrag()
    Public Sub ShowHideAddSymbolsMenu(Show As Boolean)

    End Sub
    Public Sub ClearDisplayedItems()

        Me.ListViewExplorer.Items.Clear()
    End Sub
    ''' <summary>
    ''' Tracks whether Ctrl was held during the last key event. KeyDown sets MultiSelect from the
    ''' same flag, so multi-selection is possible only while Ctrl is down.
    ''' </summary>
    Private ctrlKeyDown As Boolean = False
    Private oDocs As Document

    Private LockedLayers As Collection
    Private ActiveLayers As Collection
    Private mvarReplaceSymbol As Boolean
    Private mvarExplode As Boolean
    ''' <summary>
    ''' Library root stored by DisplaySymbols. GetSymbolPath, GetSymbolImagePath,
    ''' CheckFortheAutocadImage and the delete handlers prefix Tag part 2 with it, so those calls
    ''' need DisplaySymbols to have run first.
    ''' </summary>
    Private TopLevelLibraryPath As String
    ''' <summary>
    ''' Zero makes CheckFortheAutocadImage report False outside the port mode. The delete handlers
    ''' and the model-link lookups use it as the current library key.
    ''' </summary>
    Private mvarLibraryID As Integer
    Private mvarOnline As Boolean = False
    ''' <summary>
    ''' A new drop target is created for every item drag and subscribed to OnDropSymbol before
    ''' AutoCAD's DoDragDrop starts.
    ''' </summary>
    Private mDroptarget As MyDropTarget
    ''' <summary>
    ''' Written by the FolderID property. DisplaySymbols overwrites it with part 3 of any Tag that
    ''' has more than three parts, so after a display it holds the value from the last such entry.
    ''' </summary>
    Private mvrFolderID As String
    ''' <summary>
    ''' Selects the mode for display, menus, keys and deletes. Most checks compare
    ''' case-insensitively against PORT, SEARCHCOMPONENT, SEARCHSUBSYSTEM, SUBSYSTEMMODEL or
    ''' BASEMODEL. Two checks are case-sensitive: the port selection branch in DisplaySymbols
    ''' compares to "Port" exactly, and several path builders test Contains("SubSystem").
    ''' </summary>
    Public SearchedFrom As String = ""
    Dim MsgCaption As String = "HyDraw Library Explorer"
    ''' <summary>
    ''' Supplies localized menu texts, prompts and the message caption. It is created in the
    ''' constructor, so every prompt in this class depends on that having run.
    ''' </summary>
    Private resManager As VestLocalization.ResManager
    Public Property ReplaceSymbol() As Boolean
        Get
            Return mvarReplaceSymbol
        End Get
        Set(Value As Boolean)
            mvarReplaceSymbol = Value
        End Set
    End Property
    Public Property ExplodeSystem() As Boolean
        Get
            Return mvarExplode
        End Get
        Set(Value As Boolean)
            mvarExplode = Value
        End Set
    End Property
    Private oUtility As CUtility
    ''' <summary>
    ''' Write-only library key, read by CheckFortheAutocadImage, the delete handlers and nothing
    ''' else shown.
    ''' </summary>
    WriteOnly Property LibraryID() As Integer

        Set(Value As Integer)
            mvarLibraryID = Value
        End Set
    End Property

    ''' <summary>
    ''' Together with IsOEMSearch, this picks which data source ShowLinkedSymbol queries for linked
    ''' models.
    ''' </summary>
    WriteOnly Property IsOnline() As Boolean
        Set(Value As Boolean)
            mvarOnline = Value
        End Set
    End Property

    ''' <summary>
    ''' The Integer is implicitly converted to text when it is stored in the String field.
    ''' </summary>
    WriteOnly Property FolderID As Integer
        Set(Value As Integer)
            mvrFolderID = Value
        End Set
    End Property

    WriteOnly Property IsOEMSearch As Boolean
        Set(Value As Boolean)
            mvarOEMSearch = Value
        End Set
    End Property
    Public Sub DisplaySymbols(ByVal LibrarayPath As String, Optional ByVal symbolsNames() As String = Nothing, _
                              Optional ByVal IsSelected As Boolean = False, Optional ByVal SelectedSymbolName As String = "", Optional ByVal isOEM As Boolean = False, _
                            Optional oemImageData As System.ComponentModel.BindingList(Of TalvaBex.HyDrawDataService.ImageData) = Nothing)
        ' Position of the entry whose drawing name matches SelectedSymbolName. It stays 0 when
        ' nothing matches, so the first item is then the one focused or moved.
        Dim SymbIndx As Integer = 0
        TopLevelLibraryPath = LibrarayPath

        ListViewExplorer.Items.Clear()

        If symbolsNames IsNot Nothing Then
            ' The last array slot is a terminator that the loops skip. A one-element array
            ' therefore holds no real entry, and a single missing-symbol tile is shown instead.
            If symbolsNames.Length = 1 And isOEM = False Then
                DisplayMissingImage(symbolsNames(0))
                Exit Sub
            End If
        End If
        Dim DirName As String

        'Set up a ImageList variable and specify the required functions 
        Dim iLASa As New ImageList()

        Dim loop1 As Integer
        ' Cells start at 32x32 and only grow, so even tiny symbols get at least a 32-pixel cell.
        Dim ImageWidth As Integer = 32
        Dim ImageHeight As Integer = 32


        Dim SymbWidth As Integer = 0
        Dim SymbHeight As Integer = 0
        Dim ImageFileName As String
        Dim DWGFileName As String
        Dim ListViewImagesList As List(Of TalvaBex.HyDrawDataService.ImageData) = New List(Of TalvaBex.HyDrawDataService.ImageData)
        ' 32-bit depth keeps the alpha channel of the drawn thumbnails. A lower depth would reduce
        ' colours and transparency.
        iLASa.ColorDepth = ColorDepth.Depth32Bit

        ' The library path needs two passes because every image in an ImageList shares one
        ' ImageSize, and that size must be known before any bitmap is added.
        If Not isOEM Then
            ' The loop stops at Length - 2 to skip the terminator slot. For example,
            ' PopulatePortImages passes 5 slots for 4 entries, and indexes 0 to 3 are read.
            For loop1 = 0 To (symbolsNames.Length - 2)
                If Not symbolsNames(loop1) Is Nothing Then
                    ' Splits the entry into part 0 (sub-folder, may be blank), part 1 (drawing
                    ' name), part 2 (sub-path appended to the library root) and an optional part 3
                    ' (folder id).
                    Dim SymbNames As String() = symbolsNames(loop1).Split("@")
                    ' The match is case-insensitive, so "v100" selects an entry named "V100".
                    If SymbNames(1).ToUpperInvariant().Equals(SelectedSymbolName.ToUpperInvariant()) Then
                        SymbIndx = loop1
                    End If
                    ' In a SubSystem search, the sizing pass reads images from the library root's
                    ' Symbols folder instead of root + part 2.
                    If SearchedFrom.Contains("SubSystem") Then
                        DirName = LibrarayPath & "\Symbols"
                    Else
                        DirName = LibrarayPath & SymbNames(2).Trim
                    End If
                    ' Only entries with more than three parts carry a folder id. Each such entry
                    ' overwrites the field, so the last one wins.
                    If SymbNames.Length > 3 Then
                        mvrFolderID = SymbNames(3)
                    End If
                    ' A blank part 0 means the gif and dwg sub-folders sit directly under DirName.
                    ' Otherwise they sit under DirName\part0\part0gif and part0dwg. For example,
                    ' "Valves@V1@\Hyd" gives root\Hyd\Valves\Valvesgif\V1.gif.
                    If Not SymbNames(0).Trim = String.Empty Then
                        ImageFileName = DirName + "\" + SymbNames(0) + "\" + SymbNames(0) + "gif\" + SymbNames(1) + ".gif"
                        DWGFileName = DirName + "\" + SymbNames(0) + "\" + SymbNames(0) + "dwg\" + SymbNames(1) + ".dwg"
                    Else
                        ImageFileName = DirName + "\gif\" + SymbNames(1) + ".gif"
                        DWGFileName = DirName + "\dwg\" + SymbNames(1) + ".dwg"
                    End If

                    ' Entries without a gif file do not affect the cell size. In the second pass
                    ' they get the missing-symbol placeholder.
                    If System.IO.File.Exists(ImageFileName) Then

                        Dim fs As FileStream = New System.IO.FileStream  _
                          (ImageFileName, IO.FileMode.Open, IO.FileAccess.Read)

                        ' The image is read through a stream that is closed right after use, so
                        ' the file is not held open while the list is shown.
                        Dim szImgShow As Image
                        Try
                            szImgShow = RemoveWhiteSpaceFromImage(Image.FromStream(fs))

                            szImgShow = ScaleImage(szImgShow)
                        Catch ex As Exception
                            szImgShow = My.Resources.MissingSymbol
                        Finally
                            fs.Close()
                            fs.Dispose()
                        End Try
                        SymbWidth = szImgShow.Width
                        SymbHeight = szImgShow.Height

                        'sets the image size 
                        If SymbWidth > 256 Then
                            ' Each dimension is capped at 256 on its own. A 300x80 image counts as
                            ' 256x80 when the cell size is chosen.
                            SymbWidth = 256
                        End If

                        If SymbHeight > 256 Then
                            SymbHeight = 256
                        End If

                        ' The cell grows to the widest and tallest capped image. For example,
                        ' images of 40x300 and 120x80 give a 120x256 cell.
                        If SymbWidth > ImageWidth Then
                            ImageWidth = SymbWidth
                        End If

                        If SymbHeight > ImageHeight Then
                            ImageHeight = SymbHeight
                        End If

                    End If
                End If

            Next
            'sets the image size 
            iLASa.ImageSize = New Size(ImageWidth, ImageHeight)
            ' Published so other code can read the current cell size. The tile is 10 pixels larger
            ' in each direction to leave a gap between thumbnails.
            cursize = New Size(ImageWidth, ImageHeight)
            ListViewExplorer.View = View.LargeIcon
            ListViewExplorer.TileSize = New Size(ImageWidth + 10, ImageHeight + 10)

            ' The second pass rebuilds the same paths and adds exactly one image and one item for
            ' each non-Nothing entry, in array order.
            For loop1 = 0 To (symbolsNames.Length - 2)
                If Not symbolsNames(loop1) Is Nothing Then
                    Dim SymbNames As String() = symbolsNames(loop1).Split("@")
                    If SearchedFrom.Contains("SubSystem") Then
                        DirName = LibrarayPath & "\Symbols"
                    Else
                        DirName = LibrarayPath & SymbNames(2).Trim
                    End If
                    If SymbNames.Length > 3 Then
                        mvrFolderID = SymbNames(3)
                    End If
                    If Not SymbNames(0).Trim = String.Empty Then
                        ImageFileName = DirName + "\" + SymbNames(0) + "\" + SymbNames(0) + "gif\" + SymbNames(1) + ".gif"
                        DWGFileName = DirName + "\" + SymbNames(0) + "\" + SymbNames(0) + "dwg\" + SymbNames(1) + ".dwg"
                    Else
                        ImageFileName = DirName + "\gif\" + SymbNames(1) + ".gif"
                        DWGFileName = DirName + "\dwg\" + SymbNames(1) + ".dwg"
                    End If


                    ' Same existence test as the sizing pass, so both passes classify every entry
                    ' the same way.
                    If System.IO.File.Exists(ImageFileName) Then

                        Dim fs As FileStream = New System.IO.FileStream  _
                          (ImageFileName, IO.FileMode.Open, IO.FileAccess.Read)

                        Dim szImgShow As Image
                        Try
                            szImgShow = RemoveWhiteSpaceFromImage(Image.FromStream(fs))
                            szImgShow = ScaleImage(szImgShow)
                        Catch ex As Exception
                            szImgShow = My.Resources.MissingSymbol
                        Finally
                            fs.Close()
                            fs.Dispose()
                        End Try

                        'Create a new bitmap image that will contain the scaled
                        'version of the original image.  Set the size of this
                        'bitmap image equal to the size of the bounding box 
                        'specified by the user.
                        Dim bmpSymb As Bitmap = New Bitmap(ImageWidth, ImageHeight)

                        'Create a new Graphics object using the bitmap object as
                        'the image on which to draw
                        Dim grSymb As Graphics = Graphics.FromImage(bmpSymb)

                        ' Images that fit are drawn unscaled at the top-left. Larger ones are
                        ' shrunk by the smaller of the two axis ratios so the aspect ratio is
                        ' kept.
                        If szImgShow.Width <= ImageWidth And szImgShow.Height <= ImageHeight Then
                            grSymb.DrawImage(szImgShow, 0, 0)
                        Else
                            ' For example, a 512x128 image in a 256x256 cell gives ratios 0.5 and
                            ' 2. The code keeps 0.5 and draws it as 255x63 (each scaled size minus
                            ' 1).
                            Dim ratio As Double = ImageWidth / szImgShow.Width
                            If ratio > (ImageHeight / szImgShow.Height) Then
                                ratio = ImageHeight / szImgShow.Height
                            End If
                            grSymb.DrawImage(szImgShow, 0, 0, CInt(szImgShow.Width * ratio) - 1, CInt(szImgShow.Height * ratio) - 1)
                        End If
                        grSymb.Dispose()

                        ' Each bitmap is added at the position that the item's image index refers
                        ' to.
                        iLASa.Images.Add(bmpSymb)
                        szImgShow.Dispose()
                        ' The image index is the array position. It matches the ImageList while
                        ' every earlier position has added exactly one image.
                        Dim LitvwItmSym As ListViewItem = New ListViewItem("", loop1)
                        ' The raw entry string is kept as the Tag. Every later path lookup,
                        ' delete, drag and reorder parses it again by splitting on @.
                        LitvwItmSym.Tag = symbolsNames(loop1)
                        LitvwItmSym.Text = String.Empty
                        'file name not with extension

                        ListViewExplorer.Items.Add(LitvwItmSym)
                    Else
                        ' Missing images are replaced by the placeholder resource, drawn unscaled
                        ' at the top-left of a full-size cell.
                        Dim Smbm As Bitmap = My.Resources.MissingSymbol

                        'Create a new bitmap image that will contain the scaled
                        'version of the original image.  Set the size of this
                        'bitmap image equal to the size of the bounding box 
                        'specified by the user.
                        Dim bmpSymb As Bitmap = New Bitmap(ImageWidth, ImageHeight)

                        'Create a new Graphics object using the bitmap object as
                        'the image on which to draw
                        Dim grSymb As Graphics = Graphics.FromImage(bmpSymb)
                        'Use the Graphics object to draw the resized 
                        'version of the original image on the bitmap object
                        'originals associated bounding box
                        grSymb.DrawImage(Smbm, New Point(0, 0))
                        grSymb.Dispose()

                        iLASa.Images.Add(bmpSymb)

                        Dim LitvwItmSym As ListViewItem = New ListViewItem("", loop1)
                        LitvwItmSym.Tag = symbolsNames(loop1)
                        LitvwItmSym.Text = String.Empty
                        ListViewExplorer.Items.Add(LitvwItmSym)
                    End If

                End If

            Next
            ' The list is attached only after all images are added, with the size fixed by the
            ' first pass.
            ListViewExplorer.LargeImageList = iLASa

            ' In port mode the matching port is moved to the end of the list, then the last item
            ' is scrolled into view and selected.
            If SearchedFrom = "Port" Then
                If IsSelected Then
                    ListViewExplorer.Select()

                    If SelectedSymbolName <> "" Then
                        ' Removing and re-adding the same item moves it to the end while keeping
                        ' its Tag and image index.
                        Dim tmpvar As ListViewItem = ListViewExplorer.Items(SymbIndx)
                        ListViewExplorer.Items(SymbIndx).Remove()
                        ListViewExplorer.Items.Add(tmpvar)
                    End If
                    Dim lastitem As Integer = ListViewExplorer.Items.Count - 1
                    ListViewExplorer.EnsureVisible(lastitem)
                    ListViewExplorer.Items.Item(lastitem).Selected = True
                End If
            Else
                ' In other modes, an empty SelectedSymbolName selects the last item. Otherwise the
                ' matching entry is scrolled to, focused and selected.
                If IsSelected Then
                    ListViewExplorer.Select()
                    If SelectedSymbolName = "" Then
                        Dim lastitem As Integer = ListViewExplorer.Items.Count - 1
                        ListViewExplorer.EnsureVisible(lastitem)
                        ListViewExplorer.Items(lastitem).Selected = True
                    Else
                        ListViewExplorer.EnsureVisible(SymbIndx)
                        ListViewExplorer.Items(SymbIndx).Focused = True
                        ListViewExplorer.Items(SymbIndx).Selected = True
                    End If
                End If
            End If

        ElseIf isOEM Then
            ' OEM images come as byte arrays. The first loop copies every entry into a local list
            ' and sizes the cells. Entries whose bytes fail to decode are skipped without a
            ' message.
            For Each imgobj In oemImageData
                ListViewImagesList.Add(imgobj)
                Try
                    Dim pic As Byte()
                    pic = imgobj.Image
                    Dim ms = New MemoryStream(pic)
                    Dim symbImage = Image.FromStream(ms)
                    ' OEM cells add 10 pixels of width and 50 of height to each image before the
                    ' 256 cap. For example, a 100x60 image asks for a 110x110 cell.
                    SymbWidth = symbImage.Width + 10
                    SymbHeight = symbImage.Height + 50
                    Dim sizsymbImage As Image = RemoveWhiteSpaceFromImage(symbImage)

                    If SymbWidth > 256 Then
                        SymbWidth = 256
                    End If

                    If SymbHeight > 256 Then
                        SymbHeight = 256
                    End If

                    If SymbWidth > ImageWidth Then
                        ImageWidth = SymbWidth
                    End If

                    If SymbHeight > ImageHeight Then
                        ImageHeight = SymbHeight
                    End If

                Catch ex As Exception

                End Try

            Next
            'sets the image size 
            iLASa.ImageSize = New Size(ImageWidth, ImageHeight)
            cursize = New Size(ImageWidth, ImageHeight)
            ListViewExplorer.View = View.LargeIcon
            ' OEM tiles use a 20-pixel gap instead of 10.
            ListViewExplorer.TileSize = New Size(ImageWidth + 20, ImageHeight + 20)
            loop1 = 0
            ' The display scale of this control (1.0 at 96 DPI) decides how OEM thumbnails are
            ' scaled.
            Dim scaleFactor As Single = HighDpiHelper.GetDpiScale(Me).Value
            For Each imgobj In ListViewImagesList

                Try
                    Dim pic As Byte()
                    pic = imgobj.Image
                    Dim ms = New MemoryStream(pic)
                    Dim symbImage = Image.FromStream(ms)
                    'Create a new bitmap image that will contain the scaled
                    'version of the original image.  Set the size of this
                    'bitmap image equal to the size of the bounding box 
                    'specified by the user.
                    Dim bmpSymb As Bitmap = New Bitmap(ImageWidth, ImageHeight)

                    'Create a new Graphics object using the bitmap object as
                    'the image on which to draw
                    Dim grSymb As Graphics = Graphics.FromImage(bmpSymb)

                    ' At scale 1 or below this follows the library rule: draw unscaled if the
                    ' image fits, otherwise shrink by the smaller ratio.
                    If scaleFactor <= 1 Then
                        If symbImage.Width <= ImageWidth And symbImage.Height <= ImageHeight Then
                            grSymb.DrawImage(symbImage, 0, 0)
                        Else
                            Dim ratio As Double = ImageWidth / symbImage.Width
                            If ratio > (ImageHeight / symbImage.Height) Then
                                ratio = ImageHeight / symbImage.Height
                            End If
                            grSymb.DrawImage(symbImage, 0, 0, CInt(symbImage.Width * ratio) - 1, CInt(symbImage.Height * ratio) - 1)
                        End If
                    ElseIf scaleFactor > 1 Then
                        ' Above scale 1 the image is always scaled. The ratio is the smallest of
                        ' the two fit ratios and the DPI scale. For example, a 100x60 image in a
                        ' 110x110 cell at 1.5 gets ratio 1.1 and is drawn as 109x65.
                        Dim ratio As Double = ImageWidth / symbImage.Width
                        If ratio > (ImageHeight / symbImage.Height) Then
                            ratio = ImageHeight / symbImage.Height
                        End If
                        If ratio > scaleFactor Then
                            ratio = scaleFactor
                        End If
                        grSymb.DrawImage(symbImage, 0, 0, CInt(symbImage.Width * ratio) - 1, CInt(symbImage.Height * ratio) - 1)

                    End If

                    iLASa.Images.Add(bmpSymb)

                    grSymb.Dispose()
                    Dim LitvwItmSym As ListViewItem = New ListViewItem("", loop1)
                    ' OEM Tags have five parts: Path@DrawingName@LibraryPath@NodeID@CompType.
                    ' GetSymbolPath treats a five-part Tag specially and uses part 2 as a complete
                    ' directory.
                    LitvwItmSym.Tag = (imgobj.Path + "@" + imgobj.DrawingName + "@" + LibrarayPath + "@" + imgobj.NodeID.ToString() + "@" + imgobj.CompType)
                    'file name not with extension

                    ListViewExplorer.Items.Add(LitvwItmSym)
                    ' The counter advances only after the image and the item are both added. An
                    ' entry that throws leaves no gap between image and item indexes.
                    loop1 = loop1 + 1


                Catch ex As Exception

                End Try

            Next
            ListViewExplorer.LargeImageList = iLASa

        End If

    End Sub
    ''' <summary>
    ''' Scales the image according to the screen DPI.
    ''' </summary>
    ''' <param name="image"></param>
    Private Function ScaleImage(image As Image) As Image
        ' Rescales an image by the control's DPI relative to 96. For example, at 144 DPI a 100x40
        ' image becomes 150x60. The original is returned when either scaled side would exceed 256
        ' or when anything throws.
        Try
            Dim scale As Single
            Using g As Graphics = CreateGraphics()
                'set the scale
                scale = g.DpiX / 96.0F
            End Using
            '
            ' Get the image's scaled size
            ''''''''''''''''''''''''''''''''''''''''''''''
            Dim newSize As Size = ScaleSize(image.Size, scale)
            If newSize.Width > 256 Or newSize.Height > 256 Then
                Return image
            End If
            ' Create a new image
            ''''''''''''''''''''
            Dim returnImage = New Bitmap(newSize.Width, newSize.Height)
            Using g2 = Graphics.FromImage(returnImage)
                Dim interpolation As Drawing2D.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                ' From twice the base DPI (192) upward, nearest-neighbour interpolation keeps
                ' pixel edges sharp. Smaller factors use high-quality bicubic.
                If scale >= 2 Then
                    interpolation = Drawing2D.InterpolationMode.NearestNeighbor
                End If
                g2.InterpolationMode = interpolation
                g2.DrawImage(image, New Rectangle(Point.Empty, newSize))
            End Using
            Return returnImage
        Catch ex As Exception
            Return image
        End Try
    End Function
    ''' <summary>
    ''' CInt rounds halves to the even integer. At scale 1.5, a 33-pixel side becomes 50 and a
    ''' 35-pixel side becomes 52.
    ''' </summary>
    Private Function ScaleSize(ByVal size As Drawing.Size, ByVal scale As Single) As Drawing.Size
        Return New Drawing.Size(CInt(size.Width * scale), CInt(size.Height * scale))
    End Function

    ''' <summary>
    ''' Shows one 32x32 missing-symbol tile in place of the whole list.
    ''' </summary>
    Private Sub DisplayMissingImage(ByVal symbolsNames As String)
        Dim iLASa As New ImageList()

        'Check if the image exists ot not
        Dim ImageWidth As Integer = 32
        Dim ImageHeight As Integer = 32


        Dim Smbm As Bitmap = My.Resources.MissingSymbol

        'Create a new bitmap image that will contain the scaled
        'version of the original image.  Set the size of this
        'bitmap image equal to the size of the bounding box 
        'specified by the user.
        Dim bmpSymb As Bitmap = New Bitmap(ImageWidth, ImageHeight)

        'Create a new Graphics object using the bitmap object as
        'the image on which to draw
        Dim grSymb As Graphics = Graphics.FromImage(bmpSymb)
        'Use the Graphics object to draw the resized 
        'version of the original image on the bitmap object
        'originals associated bounding box
        grSymb.DrawImage(Smbm, New Point(0, 0))
        grSymb.Dispose()

        iLASa.Images.Add(bmpSymb)

        ' The item has no Tag. The double-click handler skips it, but handlers that split the Tag
        ' without checking would fail on it.
        Dim LitvwItmSym As ListViewItem = New ListViewItem("", 0)
        LitvwItmSym.Text = String.Empty

        ListViewExplorer.Items.Add(LitvwItmSym)


        ListViewExplorer.LargeImageList = iLASa
    End Sub
    ''' <summary>
    ''' Scans a bitmap for the first row or column that holds a non-white pixel. It returns the
    ''' position one step back toward the edge it came from, clamped to the image bounds. A fully
    ''' white image, or an unknown iPixelType, gives 0.
    ''' </summary>
    Public Function GetNonWhitePixel(ByVal objBmp As System.Drawing.Bitmap, _
                       ByVal iPixelType As Integer) As Integer

        Dim xCnt As Integer
        Dim yCnt As Integer
        Dim objColor As System.Drawing.Color


        ' iPixeltype  - 1 for top, 2 for left, 3 for Bottom, 4 for Right

        Select Case iPixelType

            ' The hex concatenation equals "FFFFFF" only for R, G and B all 255. Alpha is ignored,
            ' so a fully transparent white pixel counts as white.
            Case 1
                'top
                For yCnt = 0 To objBmp.Height - 1
                    For xCnt = 0 To objBmp.Width - 1
                        '//get Color Value
                        objColor = objBmp.GetPixel(xCnt, yCnt)
                        '//find if white 
                        If Hex(objColor.R) + Hex(objColor.G) + Hex(objColor.B) <> "FFFFFF" Then
                            '//if top row then return 0
                            If yCnt = 0 Then
                                Return yCnt
                                '//else return previous row number
                            Else
                                Return yCnt - 1
                            End If

                        End If
                    Next
                Next
            ' Left: the scan goes column by column, so the first column holding any non-white
            ' pixel decides the result, one column earlier.
            Case 2
                'left
                For xCnt = 0 To objBmp.Width - 1
                    For yCnt = 0 To objBmp.Height - 1
                        '//get Color Value
                        objColor = objBmp.GetPixel(xCnt, yCnt)
                        '//find if white 
                        If Hex(objColor.R) + Hex(objColor.G) + Hex(objColor.B) <> "FFFFFF" Then
                            '//if Col is 0 then return 0
                            If xCnt = 0 Then
                                Return xCnt
                                '//else return previous col Number
                            Else
                                Return xCnt - 1
                            End If
                        End If
                    Next
                Next
            ' Bottom: the scan runs upward and returns the row after the last non-white row.
            ' Content in the last row returns the image height, an exclusive bound.
            Case 3
                'bottom
                For yCnt = objBmp.Height - 1 To 0 Step -1
                    For xCnt = 0 To objBmp.Width - 1
                        '//get Color Value
                        objColor = objBmp.GetPixel(xCnt, yCnt)
                        '//find if white 
                        If Hex(objColor.R) + Hex(objColor.G) + Hex(objColor.B) <> "FFFFFF" Then
                            '//if bottom Row then return height of image
                            If yCnt = objBmp.Height - 1 Then
                                Return objBmp.Height
                            Else
                                Return yCnt + 1
                            End If

                        End If
                    Next
                Next
            ' Right: the scan runs leftward and returns the column after the content, or the image
            ' width when content touches the last column.
            Case 4
                'right
                For xCnt = objBmp.Width - 1 To 0 Step -1
                    For yCnt = 0 To objBmp.Height - 1
                        '//get Color Value
                        objColor = objBmp.GetPixel(xCnt, yCnt)
                        '//find if white 
                        If Hex(objColor.R) + Hex(objColor.G) + Hex(objColor.B) <> "FFFFFF" Then
                            '//if Col is 0 then return Width of image
                            If xCnt = objBmp.Width - 1 Then
                                Return objBmp.Width
                            Else
                                Return xCnt + 1
                            End If
                        End If
                    Next
                Next
            Case Else
                Return 0


        End Select
        Return 0

    End Function

#Region " Symbol Library Explorer List Event Handelling"
    ''' <summary>
    ''' Listview click handle. This will work according to Alphanumeric and EZCAD Model search 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RaiseEventListViewExplorer_Click()

        ' The library-mode notifier. Built-in port shapes are reported as unselected. Other
        ' selections report whether CheckFortheAutocadImage accepts the first selected Tag.
        If ListViewExplorer.SelectedItems.Count = 0 Then

            RaiseEvent ControlListViewClick(Me, False, False)

        Else


            ' IsHyDrawPort reads the first selected item, so it is called only after the
            ' empty-selection check.
            If IsHyDrawPort() Then
                RaiseEvent ControlListViewClick(Me, False, False)
            Else
                If CheckFortheAutocadImage(Me.ListViewExplorer.SelectedItems.Item(0).Tag) Then
                    RaiseEvent ControlListViewClick(Me, True, True)
                Else
                    RaiseEvent ControlListViewClick(Me, True, False)
                End If
            End If

        End If


    End Sub
    ''' <summary>
    ''' This event is when delete subsystem menu is clicked and delete symbols are from model.
    ''' </summary>
    Private Sub RaiseEventListViewExplorerSubSys_Click()

        ' The subsystem-mode notifier. It enables the subsystem Delete item whenever something is
        ' selected and reports the drawing as present without checking files.
        If ListViewExplorer.SelectedItems.Count = 0 Then
            RaiseEvent ControlListViewClick(Me, False, False)
        Else

            DeleteSubSysToolStripMenuItem.Enabled = True
            If IsHyDrawPort() Then
                RaiseEvent ControlListViewClick(Me, False, False)
            Else
                RaiseEvent ControlListViewClick(Me, True, True)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Listview click handle. This is for Linked Model Symbol search 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RaiseEventListViewExpLinkedSysmbol_Click()
        ' Updates the linked-symbol menu for the selection state before notifying listeners. With
        ' no selection all three items are disabled.
        If ListViewExplorer.SelectedItems.Count = 0 Then
            EditToolStripMenuItem.Enabled = False
            LinkedSymbolMenuItem.Enabled = False
            DeleteToolStripMenuItem.Enabled = False
            RaiseEvent ControlListViewClick(Me, False, False)

        Else
            ' Subsystem search results hide the Show Linked Models item. Component search results
            ' show it.
            If SearchedFrom.ToUpperInvariant() = "SEARCHSUBSYSTEM" Then
                LinkedSymbolMenuItem.Visible = False
            Else
                LinkedSymbolMenuItem.Visible = True
            End If
            ' Edit and Delete are enabled only when IsContextMenuEnabled allows it. Show Linked
            ' Models stays enabled whenever something is selected.
            If IsContextMenuEnabled() = True Then
                EditToolStripMenuItem.Enabled = True
                EditSubSysToolStripMenuItem.Enabled = True
                DeleteToolStripMenuItem.Enabled = True

            Else
                EditToolStripMenuItem.Enabled = False
                EditSubSysToolStripMenuItem.Enabled = False
                DeleteToolStripMenuItem.Enabled = False

            End If
            LinkedSymbolMenuItem.Enabled = True

            RaiseEvent ControlListViewClick(Me, True, True)
        End If


    End Sub
#End Region

#Region " Symbol Library Explorer List Drag-Drop Handling "

    ''' <summary>
    ''' Starts dragging the first selected item into the AutoCAD drawing. The drop is reported back
    ''' through OnDropSymbol.
    ''' </summary>
    Private Sub ListViewHyDwExplorer_ItemDrag(ByVal sender As Object, _
                                              ByVal e As System.Windows.Forms.ItemDragEventArgs) _
                                              Handles ListViewExplorer.ItemDrag


        RaiseEvent StartDrag()


        ' A fresh target per drag means each drag has its own OnDropSymbol subscription.
        mDroptarget = New HyDrawSymbolListView.MyDropTarget

        AddHandler mDroptarget.SymbolDropedinTheDrawing, AddressOf OnDropSymbol

        ' AutoCAD's DoDragDrop carries the ListViewItem itself as data. OnDropSymbol reads it back
        ' by type and uses its Tag.
        Autodesk.AutoCAD.ApplicationServices.Application.DoDragDrop(Me, Me.ListViewExplorer.SelectedItems(0), DragDropEffects.All, _
                           mDroptarget)


    End Sub
    Dim oDocsManager As Autodesk.AutoCAD.ApplicationServices.DocumentCollection
    Dim oActiveDocument As Autodesk.AutoCAD.ApplicationServices.Document


    ''' <summary>
    ''' Converts the drop position to a drawing point and raises SymbolDroped with the item's
    ''' drawing path. Any failure, such as a missing item or Tag, drops silently.
    ''' </summary>
    Public Sub OnDropSymbol(e As System.Windows.Forms.DragEventArgs)
        Dim objEditor As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Try
            '//get Device Scale
            Dim scaleFactor As Double = 1
            ' The scale comes from the screen DC: at 144 DPI it is 1.5.
            Using graphics = Drawing.Graphics.FromHwnd(IntPtr.Zero)
                scaleFactor = graphics.DpiX / 96.0
            End Using
            ' Screen pixels are divided by the scale before PointToWorld. For example, a drop at
            ' (300,150) at 1.5 becomes (200,100).
            Dim pt As New System.Windows.Point(e.X / scaleFactor, e.Y / scaleFactor)
            Dim ptEditor As Autodesk.AutoCAD.Geometry.Point3d
            ptEditor = objEditor.PointToWorld(pt, objEditor.GetViewportNumber(pt))
            Dim itmMyList As ListViewItem = e.Data.GetData(GetType(ListViewItem))
            ' The drawing path is rebuilt from the Tag with the same rules used for double-click
            ' and edit.
            Dim SymbFileName As String = GetSymbolPath(itmMyList.Tag.ToString)
            RaiseEvent SymbolDroped(SymbFileName, ptEditor)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking with any button except right raises SymbolDoubleClick with the first
    ''' selected item's drawing path. Items without a Tag are ignored.
    ''' </summary>
    Private Sub ListViewExplorer_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewExplorer.MouseDoubleClick
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            Exit Sub
        End If
        If ListViewExplorer.SelectedItems.Count > 0 Then
            If Not ListViewExplorer.SelectedItems.Item(0).Tag Is Nothing Then
                Dim SymbFileName As String = GetSymbolPath(ListViewExplorer.SelectedItems.Item(0).Tag.ToString)
                RaiseEvent SymbolDoubleClick(SymbFileName)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the drawing file path of a symbol.
    ''' </summary>
    ''' <param name="SymbolPathInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSymbolPath(ByVal SymbolPathInfo As String) As String
        Dim ImageFileName As String
        Dim DWGFileName As String
        ' Tag parts: 0 = sub-folder (may be blank), 1 = drawing name, 2 = sub-path, or a full
        ' directory for five-part OEM Tags.
        Dim SymbNames As String() = SymbolPathInfo.Split("@")
        Dim DirName As String = String.Empty
        ' In a SubSystem search every drawing is resolved under the library root's Symbols folder,
        ' whatever part 2 says.
        If Me.SearchedFrom.Contains("SubSystem") Then
            DirName = TopLevelLibraryPath & "\Symbols"
        Else
            ' Five parts marks an OEM Tag, whose part 2 already holds a complete path. Other Tags
            ' append part 2 to the stored root.
            If SymbNames.Length = 5 Then
                DirName = SymbNames(2)
            Else
                DirName = TopLevelLibraryPath + SymbNames(2)
            End If
        End If

        ' For example, root "C:\Lib" and Tag "Valves@V100@\Hyd" give
        ' C:\Lib\Hyd\Valves\Valvesdwg\V100.dwg. Tag "@V100@\Misc" gives C:\Lib\Misc\dwg\V100.dwg.
        If Not SymbNames(0).Trim = String.Empty And SymbNames.Length < 5 Then
            DWGFileName = DirName + "\" + SymbNames(0) + "\" + SymbNames(0) + "dwg\" + SymbNames(1) + ".dwg"
            ImageFileName = DirName + "\" + SymbNames(0) + "\" + SymbNames(0) + "gif\" + SymbNames(1)
        ElseIf Not SymbNames(0).Trim = String.Empty And SymbNames.Length = 5 Then
            ' OEM result: DirName\Path\NodeID\DrawingName.dwg\CompType. The component type is
            ' appended after the .dwg segment.
            DWGFileName = DirName + "\" + SymbNames(0) + "\" + SymbNames(3) + "\" + SymbNames(1) + ".dwg" + "\" + SymbNames(4)
        Else
            DWGFileName = DirName + "\dwg\" + SymbNames(1) + ".dwg"
            ImageFileName = DirName + "\gif\" + SymbNames(1)
        End If



        Return DWGFileName

    End Function
    ''' <summary>
    ''' Returns the image file path of a symbol.
    ''' </summary>
    ''' <param name="SymbolPathInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSymbolImagePath(ByVal SymbolPathInfo As String) As String
        Dim ImageFileName As String
        Dim DWGFileName As String
        ' Uses the same directory and folder rules as GetSymbolPath but without the five-part OEM
        ' branch. A folder Tag such as "Valves@V100@\Hyd" yields
        ' root\Hyd\Valves\Valvesgif\V100.gif.
        Dim SymbNames As String() = SymbolPathInfo.Split("@")
        Dim DirName As String
        If Me.SearchedFrom.Contains("SubSystem") Then
            DirName = TopLevelLibraryPath & "\Symbols"
        Else
            DirName = TopLevelLibraryPath + SymbNames(2)
        End If
        If Not SymbNames(0).Trim = String.Empty Then
            DWGFileName = DirName + "\" + SymbNames(0) + "\" + SymbNames(0) + "dwg\" + SymbNames(1) + ".dwg"
            ImageFileName = DirName + "\" + SymbNames(0) + "\" + SymbNames(0) + "gif\" + SymbNames(1) + ".gif"
        Else
            DWGFileName = DirName + "\dwg\" + SymbNames(1) + ".dwg"
            ImageFileName = DirName + "\gif\" + SymbNames(1)
        End If

        Return ImageFileName
    End Function
    ''' <summary>
    ''' Returns the drawing name of a symbol.
    ''' </summary>
    ''' <param name="SymbolPathInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSymbolName(ByVal SymbolPathInfo As String) As String
        ' Both branches return part 1, so the result is always the drawing name whatever part 0
        ' holds.
        Dim SymbNames As String() = SymbolPathInfo.Split("@")
        Dim DirName As String
        If SymbNames(0).Trim = String.Empty Then
            DirName = SymbNames(1)
        Else
            DirName = SymbNames(1)
        End If
        Return DirName

    End Function


    ''' <summary>
    ''' True only when the shared IsEditEnabled flag is set and IsOpenINBE reports False. Every
    ''' edit, delete, paste and keyboard shortcut in this control is gated by it.
    ''' </summary>
    Private Function IsContextMenuEnabled() As Boolean
        If IsEditEnabled = True Then
            If IsOpenINBE() = True Then
                Return False
            Else
                Return True
            End If
        End If
        Return False
    End Function
#End Region
    ''' <summary>
    ''' Chooses and configures the context menu for the current mode, then notifies listeners of the
    ''' selection. Search modes use the linked-symbol menu, SUBSYSTEMMODEL uses the subsystem menu,
    ''' and every other mode uses the library menu.
    ''' </summary>
    Private Sub ListViewExplorer_Mouseup(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ListViewExplorer.MouseUp

        ' A new utility object is created on each mouse-up. The permission check below reads from
        ' it.
        oUtility = New CUtility

        MousePointrLocn = New Point(e.X, e.Y)
        ' Both search modes share the linked-symbol menu and differ only in the icons and in
        ' whether Show Linked Models is offered.
        If SearchedFrom.ToUpperInvariant() = "SEARCHCOMPONENT" Or SearchedFrom.ToUpperInvariant() = "SEARCHSUBSYSTEM" Then
            If SearchedFrom.ToUpperInvariant() = "SEARCHCOMPONENT" Then


                ' ShowLinkedSymbol clears this shared flag after it raises results. The next
                ' mouse-up in a component search then gets an empty menu, until EnableContextMenu
                ' sets the flag again.
                If ShowLinkedContextMenu Then
                    Me.ListViewExplorer.ContextMenuStrip = ContextMenuLinkedSymbol
                    EditToolStripMenuItem.Image = My.Resources.Edit_Symbol_16
                    DeleteToolStripMenuItem.Image = My.Resources.Delete_Symbol_16
                Else
                    ' An empty strip replaces the control's menu, so a right-click opens nothing.
                    Me.ListViewExplorer.ContextMenuStrip = New ContextMenuStrip
                End If
            Else
                Me.ListViewExplorer.ContextMenuStrip = ContextMenuLinkedSymbol
                EditToolStripMenuItem.Image = My.Resources.Edit_SubSystems_16
                DeleteToolStripMenuItem.Image = My.Resources.Delete_SubSystems_16
            End If

            ' Without local data permission or edit access, the menu keeps the items' previous
            ' states and only the selection handler below updates them.
            If oUtility.IsLocalDataPermission And IsContextMenuEnabled() Then
                If SearchedFrom.ToUpperInvariant() = "SEARCHSUBSYSTEM" Then
                    LinkedSymbolMenuItem.Visible = False
                    EditToolStripMenuItem.Enabled = False
                    DeleteToolStripMenuItem.Enabled = False
                Else
                    LinkedSymbolMenuItem.Visible = True
                    EditToolStripMenuItem.Enabled = True
                    DeleteToolStripMenuItem.Enabled = True
                End If
                ' Selection overrides the mode choice above. With an item selected, Edit and
                ' Delete become enabled even in subsystem search.
                If ListViewExplorer.SelectedItems.Count = 0 Then
                    LinkedSymbolMenuItem.Enabled = False
                    EditToolStripMenuItem.Enabled = False
                    DeleteToolStripMenuItem.Enabled = False
                Else
                    LinkedSymbolMenuItem.Enabled = True
                    EditToolStripMenuItem.Enabled = True
                    DeleteToolStripMenuItem.Enabled = True
                End If
            End If

            ' This raises ControlListViewClick, and the handler's final notifier raises it again,
            ' so search modes notify listeners twice per mouse-up, with the library-mode values
            ' last.
            RaiseEventListViewExpLinkedSysmbol_Click()
        ElseIf SearchedFrom.ToUpperInvariant() = "SUBSYSTEMMODEL" Then

            If oUtility.IsLocalDataPermission And IsContextMenuEnabled() Then
                If e.Button = System.Windows.Forms.MouseButtons.Right Then
                    Me.ListViewExplorer.ContextMenuStrip = ContextMenuSubSys
                    ' Paste is offered only while the shared subsystem clipboard list has entries.
                    If LibraryExplorer.copiedSymbolsGifsubsys.Count > 0 Then
                        PasteSubSysToolStripMenuItem.Enabled = True
                    Else
                        PasteSubSysToolStripMenuItem.Enabled = False


                    End If
                    If ListViewExplorer.SelectedItems.Count = 0 Then
                        EditSubSysToolStripMenuItem.Enabled = False
                        DeleteSubSysToolStripMenuItem.Enabled = False
                        CopySubSysToolStripMenuItem.Enabled = False
                        CutSubSysToolStripMenuItem.Enabled = False
                    Else
                        CopySubSysToolStripMenuItem.Enabled = True
                        CutSubSysToolStripMenuItem.Enabled = True
                        DeleteSubSysToolStripMenuItem.Enabled = True
                        EditSubSysToolStripMenuItem.Enabled = True
                    End If

                    ' The menu is both assigned and shown explicitly at the recorded mouse point,
                    ' so it appears on right-button release.
                    ContextMenuSubSys.Show(Me.ListViewExplorer, MousePointrLocn)
                End If
            Else
                ' Without permission or edit access an empty strip is assigned, so right-clicks
                ' show no menu in this mode.
                Me.ListViewExplorer.ContextMenuStrip = New ContextMenuStrip ' to remove unwanted context menu
            End If
            RaiseEventListViewExplorerSubSys_Click()
        Else
            ' Library mode. The menu is configured only on right-button release. Left clicks fall
            ' through to the final notifier.
            If oUtility.IsLocalDataPermission And IsContextMenuEnabled() Then

                If e.Button = System.Windows.Forms.MouseButtons.Right Then
                    Me.ListViewExplorer.ContextMenuStrip = ContextMenuLibrary

                    CutSymbolToolStripMenuItem.Visible = True
                    CopySymbolToolStripMenuItem.Visible = True
                    PasteSymbolToolStripMenuItem.Visible = True
                    ' Paste depends on the shared symbol clipboard list. The child-library rule
                    ' further down can still disable it.
                    If LibraryExplorer.copiedSymbolsGif.Count > 0 Then
                        PasteSymbolToolStripMenuItem.Enabled = True

                    Else
                        PasteSymbolToolStripMenuItem.Enabled = False

                    End If

                    'Menu disabled if ChildLibrary is true
                    If ListViewExplorer.SelectedItems.Count = 0 Then
                        DeleteSymbolToolStripMenuItem.Enabled = False
                        CopySymbolToolStripMenuItem.Enabled = False
                        CutSymbolToolStripMenuItem.Enabled = False
                        ' Add New is disabled inside a child library, and Delete, Copy, Cut and
                        ' Edit need a selection.
                        If LibraryExplorer.ChildLibrary Then
                            AddSymbolToolStripMenuItem.Enabled = False
                        Else
                            AddSymbolToolStripMenuItem.Enabled = True

                        End If

                        EditSymbolToolStripMenuItem.Enabled = False
                        ' Port mode hides clipboard items and Build New, and swaps in port icons
                        ' for Add, Edit and Delete.
                        If SearchedFrom.ToUpperInvariant() = "PORT" Then
                            BuildNewSymbolToolStripMenuItem.Visible = False
                            CutSymbolToolStripMenuItem.Visible = False
                            CopySymbolToolStripMenuItem.Visible = False
                            PasteSymbolToolStripMenuItem.Visible = False
                            AddSymbolToolStripMenuItem.Image = My.Resources.Add_port_32_24_161
                            EditSymbolToolStripMenuItem.Image = My.Resources.Edit_port_32_24_161
                            DeleteSymbolToolStripMenuItem.Image = My.Resources.Delete_port_32_24_161
                        End If
                    Else
                        ' In a child library only Add and Delete are turned off in this branch.
                        ' Copy and Cut are cleared by the shared check further down.
                        If LibraryExplorer.ChildLibrary Then
                            DeleteSymbolToolStripMenuItem.Enabled = False
                            AddSymbolToolStripMenuItem.Enabled = False

                        Else
                            DeleteSymbolToolStripMenuItem.Enabled = True
                            AddSymbolToolStripMenuItem.Enabled = True
                            CopySymbolToolStripMenuItem.Enabled = True
                            CutSymbolToolStripMenuItem.Enabled = True

                        End If
                        ' Edit is allowed only when CheckFortheAutocadImage accepts the selection.
                        ' It rejects, for example, a symbol whose gif exists without its dwg while
                        ' the library data still lists it.
                        If CheckFortheAutocadImage(Me.ListViewExplorer.SelectedItems.Item(0).Tag) Then

                            EditSymbolToolStripMenuItem.Enabled = True
                        Else

                            EditSymbolToolStripMenuItem.Enabled = False

                        End If
                        ' In port mode Add is always enabled. Edit and Delete depend on whether
                        ' the selection is a built-in shape.
                        If SearchedFrom.ToUpperInvariant() = "PORT" Then
                            CutSymbolToolStripMenuItem.Visible = False
                            CopySymbolToolStripMenuItem.Visible = False
                            PasteSymbolToolStripMenuItem.Visible = False
                            AddSymbolToolStripMenuItem.Enabled = True
                            BuildNewSymbolToolStripMenuItem.Visible = False
                            AddSymbolToolStripMenuItem.Image = My.Resources.Add_port_32_24_161
                            EditSymbolToolStripMenuItem.Image = My.Resources.Edit_port_32_24_161
                            DeleteSymbolToolStripMenuItem.Image = My.Resources.Delete_port_32_24_161
                            If Not Me.ListViewExplorer.SelectedItems.Item(0).Tag Is Nothing Then
                                Dim portArray As String() = Me.ListViewExplorer.SelectedItems.Item(0).Tag.ToString.Split("@")

                                ' Built-in shapes are recognised by substring, so any port name
                                ' containing CIRCLE, LINE, RECTANGLE, SQUARE or ELIPSE,
                                ' case-insensitively, also loses Edit and Delete.
                                If portArray(1).ToUpperInvariant.Contains("CIRCLE") Or portArray(1).ToUpperInvariant.Contains("LINE") Or portArray(1).ToUpperInvariant.Contains("RECTANGLE") Or portArray(1).ToUpperInvariant.Contains("SQUARE") Or portArray(1).ToUpperInvariant.Contains("ELIPSE") Then
                                    EditSymbolToolStripMenuItem.Enabled = False
                                    DeleteSymbolToolStripMenuItem.Enabled = False
                                Else
                                    EditSymbolToolStripMenuItem.Enabled = True
                                    DeleteSymbolToolStripMenuItem.Enabled = True
                                End If
                            End If

                        End If

                    End If
                    ' A child library never offers Copy, Cut or Paste, whatever was set above.
                    If LibraryExplorer.ChildLibrary Then
                        CopySymbolToolStripMenuItem.Enabled = False
                        CutSymbolToolStripMenuItem.Enabled = False
                        PasteSymbolToolStripMenuItem.Enabled = False
                    End If
                    ContextMenuLibrary.Show(Me.ListViewExplorer, MousePointrLocn)
                End If
            Else
                Me.ListViewExplorer.ContextMenuStrip = New ContextMenuStrip 'to remove unwanted Context Menu
            End If
        End If
        ' Runs for every mode and every button, so the library-mode notification is always the
        ' last one listeners receive.
        RaiseEventListViewExplorer_Click()
    End Sub

    ''' <summary>
    ''' True only in port mode when the first selected item's drawing name contains a built-in shape
    ''' word, the same test used for the port menu. The caller must make sure at least one item is
    ''' selected.
    ''' </summary>
    Private Function IsHyDrawPort() As Boolean
        If (SearchedFrom.ToUpperInvariant() = "PORT") Then
            If Not Me.ListViewExplorer.SelectedItems Is Nothing Then
                If Not Me.ListViewExplorer.SelectedItems.Item(0).Tag Is Nothing Then
                    Dim portArray As String() = Me.ListViewExplorer.SelectedItems.Item(0).Tag.ToString.Split("@")

                    If portArray(1).ToUpperInvariant.Contains("CIRCLE") Or portArray(1).ToUpperInvariant.Contains("LINE") Or portArray(1).ToUpperInvariant.Contains("RECTANGLE") Or portArray(1).ToUpperInvariant.Contains("SQUARE") Or portArray(1).ToUpperInvariant.Contains("ELIPSE") Then

                        Return True

                    End If
                End If
            End If

        End If
        Return False

    End Function
    ''' <summary>
    ''' Returns False outside port mode when no library id is set. Otherwise it builds the gif and
    ''' dwg paths from the Tag. It returns False only when the gif exists, the dwg is missing and
    ''' the library data still has a record for that drawing name. Any exception also gives False.
    ''' </summary>
    Private Function CheckFortheAutocadImage(ByVal SymbolPathInfo As String) As Boolean
        Try
            If SearchedFrom.ToUpperInvariant() <> "PORT" Then
                If mvarLibraryID = 0 Then
                    Return False

                End If
            End If
            Dim ImageFileName As String
            Dim DWGFileName As String
            Dim DirName As String
            Dim SymbNames As String() = SymbolPathInfo.Split("@")
            ' Unlike GetSymbolPath, the directory is always root + part 2, with no SubSystem or
            ' OEM variant.
            DirName = TopLevelLibraryPath + SymbNames(2)
            If Not SymbNames(0).Trim = String.Empty Then
                DWGFileName = DirName + "\" + SymbNames(0) + "\" + SymbNames(0) + "dwg\" + SymbNames(1) + ".dwg"
                ImageFileName = DirName + "\" + SymbNames(0) + "\" + SymbNames(0) + "gif\" + SymbNames(1) + ".gif"
            Else
                DWGFileName = DirName + "\dwg\" + SymbNames(1) + ".dwg"
                ImageFileName = DirName + "\gif\" + SymbNames(1) + ".gif"

            End If

            ' A missing gif, or a gif with its dwg present, skips the data lookup and falls
            ' through to True.
            If System.IO.File.Exists(ImageFileName) Then
                If Not System.IO.File.Exists(DWGFileName) Then

                    Dim tempDt As Data.DataTable
                    Dim tempPath As String
                    Dim oLibrayData As New TalvaBex.HyDrawGenData
                    tempDt = oLibrayData.GetLibraryDetail(mvarLibraryID)
                    If Not oLibrayData Is Nothing Then
                        oLibrayData.Dispose()
                        oLibrayData = Nothing
                    End If
                    ' The menu data file sits beside the Symbols tree. For example,
                    ' C:\Lib\Symbols\Hyd becomes C:\Lib\MenuData\Hyd, and column 2 of the first
                    ' library-detail row is appended to it.
                    tempPath = DirName.Replace("\Symbols", "\MenuData")
                    tempPath = tempPath & "\" & tempDt.Rows(0).Item(2)

                    Dim oSymbLib As New TalvaBex.SymbolLibraryData(tempPath)
                    tempDt = oSymbLib.GetSymbolDetailsByDrawingName(SymbNames(1))
                    If Not oSymbLib Is Nothing Then
                        oSymbLib.Dispose()
                        oSymbLib = Nothing
                    End If
                    ' A data record for a drawing whose dwg file is absent means the symbol cannot
                    ' be edited.
                    If tempDt.Rows.Count > 0 Then
                        Return False
                    End If

                End If
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Builds port entries from the semicolon-separated PortSymbol setting and shows them in port
    ''' mode. Each built-in keyword adds a base drawing and its "1" variant. Custom adds every .dwg
    ''' found in the Custom dwg folder. Any failure leaves the list unchanged.
    ''' </summary>
    Private Sub PopulatePortImages()
        Try
            Dim myProfile As HyDrawCAD2024_Utility.Settings = CUtility.ReadData(oDocs)

            Dim tmpclass As New System.Collections.ObjectModel.Collection(Of String)()
            Dim transportArray() As String
            Dim PortSymbol() As String
            ' Keywords are matched case-insensitively. Unknown words add nothing.
            PortSymbol = myProfile.PortSymbol.Split(";")
            If String.IsNullOrEmpty(PortSymbol(0)) Then
                PortSymbol(0) = "Circle"
            End If

            For pcnt = 0 To PortSymbol.Length - 1
                ' The entries have a blank part 0, so DisplaySymbols looks for the images directly
                ' under "\Miscellaneous Symbols\gif".
                If PortSymbol(pcnt).ToUpperInvariant() = "Circle".ToUpperInvariant() Then
                    tmpclass.Add("@00148Circle@\Miscellaneous Symbols")
                    tmpclass.Add("@00148Circle1@\Miscellaneous Symbols")
                ElseIf PortSymbol(pcnt).ToUpperInvariant = "DoubleLine".ToUpperInvariant() Then
                    tmpclass.Add("@00148D Line@\Miscellaneous Symbols")
                    tmpclass.Add("@00148D Line1@\Miscellaneous Symbols")
                ElseIf PortSymbol(pcnt).ToUpperInvariant = "Oval".ToUpperInvariant() Then
                    tmpclass.Add("@00148Elipse@\Miscellaneous Symbols")
                    tmpclass.Add("@00148Elipse1@\Miscellaneous Symbols")
                ElseIf PortSymbol(pcnt).ToUpperInvariant = "Rectangle".ToUpperInvariant() Then
                    tmpclass.Add("@00148Rectangle@\Miscellaneous Symbols")
                    tmpclass.Add("@00148Rectangle1@\Miscellaneous Symbols")
                ElseIf PortSymbol(pcnt).ToUpperInvariant = "Square".ToUpperInvariant() Then
                    tmpclass.Add("@00148Square@\Miscellaneous Symbols")
                    tmpclass.Add("@00148Square1@\Miscellaneous Symbols")
                ElseIf PortSymbol(pcnt).ToUpperInvariant = "Custom".ToUpperInvariant() Then

                    ' Only file names containing ".dwg" are listed, and the extension is stripped
                    ' to get the drawing name.
                    Dim instDwg As String
                    instDwg = oUtility.SymbolLibraryPath + "\Miscellaneous Symbols\Custom\dwg"
                    Dim srcDir As System.IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(instDwg)
                    Dim allFiles() As System.IO.FileInfo
                    allFiles = If(srcDir.Exists, srcDir.GetFiles(), New System.IO.FileInfo() {})
                    For cnt = 0 To allFiles.Length - 1
                        If allFiles(cnt).Name.Contains(".dwg") Then
                            tmpclass.Add("@" + allFiles(cnt).Name.Replace(allFiles(cnt).Extension, "") + "@\Miscellaneous Symbols\Custom")

                        End If
                    Next

                End If
            Next
            ' ReDim with Count makes Count + 1 slots, leaving the last one Nothing as the
            ' terminator that DisplaySymbols skips. For example, "Circle;Square" gives 4 entries
            ' in 5 slots.
            ReDim transportArray(tmpclass.Count)
            For cnt = 0 To tmpclass.Count - 1
                transportArray(cnt) = tmpclass(cnt)

            Next
            ' The mode is set before the display call so that DisplaySymbols takes the port
            ' selection branch.
            SearchedFrom = "Port"
            DisplaySymbols(oUtility.SymbolLibraryPath, transportArray, False)
        Catch ex As Exception

        End Try
    End Sub
#Region " Delete Symbol Menu Item "

    ''' <summary>
    ''' Handles both the library and the linked-symbol Delete items. A subsystem search is
    ''' redirected to the subsystem delete. Port mode deletes only the dwg and gif files. Otherwise
    ''' the library record, the model links and, where allowed, the files are removed, and the list
    ''' and its images are kept aligned.
    ''' </summary>
    Private Sub DeleteSymbolToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteSymbolToolStripMenuItem.Click, DeleteToolStripMenuItem.Click
        Dim DeleteListviewSymol As ListViewItem = Nothing
        Dim entCnt As Integer

        ' The subsystem item is enabled first because PerformClick raises Click only on an enabled
        ' item.
        If SearchedFrom.ToUpperInvariant().Equals("SEARCHSUBSYSTEM") Then
            DeleteSubSysToolStripMenuItem.Enabled = True
            DeleteSubSysToolStripMenuItem.PerformClick()
            Exit Sub
        End If


        If SearchedFrom.ToUpperInvariant() = "PORT" Then
            'Delete operartion
            If ListViewExplorer.SelectedItems.Count > 0 Then
                Dim ans As MsgBoxResult
                ans = MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheSelectedExternalPort"), MsgBoxStyle.YesNo, resManager.GetString("DeleteSymbol"))

                If ans = MsgBoxResult.Yes Then

                    Dim CntToDel As Integer = ListViewExplorer.SelectedItems.Count
                    ' The loop runs once per selected item but always takes the first selected
                    ' one, because each removal shrinks the selection.
                    For entCnt = 0 To CntToDel - 1
                        If Not Me.ListViewExplorer.SelectedItems.Item(0).Tag Is Nothing Then

                            DeleteListviewSymol = ListViewExplorer.SelectedItems.Item(0)
                            Dim portArray As String() = Me.ListViewExplorer.SelectedItems.Item(0).Tag.ToString.Split("@")
                            Dim DWGFileName = TopLevelLibraryPath + portArray(2) + "\" + portArray(0) + "\" + portArray(0) + "dwg\" + portArray(1) + ".dwg"
                            ' Replace changes every "dwg" in the path. For example,
                            ' root\Misc\dwg\Circle.dwg becomes root\Misc\gif\Circle.gif.
                            Dim imagFileName As String = DWGFileName.Replace("dwg", "gif")

                            Dim deletedSymbName As String = portArray(1)



                            Try

                                If System.IO.File.Exists(DWGFileName) Then
                                    System.IO.File.Delete(DWGFileName)

                                End If


                                If System.IO.File.Exists(imagFileName) Then
                                    System.IO.File.Delete(imagFileName)

                                End If

                            Catch ex As Exception

                                MsgBox(ex.Message, MsgBoxStyle.ApplicationModal, MsgCaption)
                                DeleteListviewSymol.Selected = False
                                Continue For
                            End Try


                            ListViewExplorer.Items.Remove(DeleteListviewSymol)
                            Me.ListViewExplorer.Refresh()

                        End If


                    Next
                End If
            End If
        Else
            'Delete operartion
            If ListViewExplorer.SelectedItems.Count > 0 Then
                Dim ans As MsgBoxResult
                ans = MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheSelectedSymbol"), MsgBoxStyle.YesNo, resManager.GetString("DeleteSymbol"))

                If ans = MsgBoxResult.Yes Then

                    Dim CntToDel As Integer = ListViewExplorer.SelectedItems.Count
                    ' The selection count is read once before the loop, and index 0 is taken each
                    ' time as items are removed.
                    For entCnt = 0 To CntToDel - 1

                        DeleteListviewSymol = ListViewExplorer.SelectedItems.Item(0)
                        Dim AddSymb As String() = Me.ListViewExplorer.SelectedItems.Item(0).Tag.ToString.Split("@")
                        ' The path is built from the utility's library root, not from the root
                        ' stored by DisplaySymbols, and always uses the folder layout.
                        Dim DWGFileName = oUtility.SymbolLibraryPath + AddSymb(2) + "\" + AddSymb(0) + "\" + AddSymb(0) + "dwg\" + AddSymb(1) + ".dwg"
                        Dim imagFileName As String = DWGFileName.Replace("dwg", "gif")

                        Dim deletedSymbName As String = AddSymb(1)

                        Dim objLibDataInterface As New TalvaBex.HyDrawGenData
                        Dim LibDt As System.Data.DataTable = objLibDataInterface.GetLibraryDetail(mvarLibraryID)
                        Dim tempLibraryID As Integer
                        Dim tempLibName As String
                        ' A library without a parent is treated as parent id 0.
                        If (LibDt Is Nothing) Or (IsDBNull((LibDt.Rows(0)("ParentLibraryID")))) Then
                            tempLibraryID = 0
                        Else
                            tempLibraryID = LibDt.Rows(0)("ParentLibraryID")
                        End If
                        ' The symbol database path is built from columns 1 and 2 of the library
                        ' row: root\col1\MenuData\col2. The record for the drawing name is deleted
                        ' there before any file is touched.
                        tempLibName = oUtility.SymbolLibraryPath & "\" & LibDt.Rows(0).Item(1) & "\MenuData\" & LibDt.Rows(0).Item(2)
                        Dim oSymbLib As New TalvaBex.SymbolLibraryData(tempLibName)
                        oSymbLib.DeleteSymbolDrawingName(deletedSymbName)
                        If Not oSymbLib Is Nothing Then
                            oSymbLib.Dispose()
                            oSymbLib = Nothing
                        End If
                        'Delete Model - symbol link
                        Dim ocomp As New TalvaBex.ComponentData
                        ' In component search, model links are deleted against the library that
                        ' owns the drawing's folder, found by its name in the path. Other modes
                        ' use the current library id.
                        If SearchedFrom.ToUpper.Equals("SEARCHCOMPONENT") Then
                            Dim dwgarray As String() = DWGFileName.Split("\")
                            ' The fifth segment from the end is the library folder. For example,
                            ' in …\A\B\P\Pdwg\X.dwg that segment is A.
                            Dim libname As String = dwgarray(dwgarray.Length - 5)
                            Dim databasename As String = ""
                            Dim databasetype As String = ""

                            deletedSymbName = oUtility.GetFileName(DWGFileName)
                            Dim tempdwgarr As String() = deletedSymbName.Split(".")
                            GetDatabaseNamebyLibraryName(libname, databasename, databasetype)
                            Dim DicDataT As DataTable
                            DicDataT = objLibDataInterface.GetLibraryDetails(databasename)

                            Dim Componentlibid As Integer

                            Componentlibid = DicDataT.Rows(0).Item("ID")

                            ocomp.DeleteModelCodeSymbolLink(deletedSymbName, Componentlibid)

                        Else
                            ocomp.DeleteModelCodeSymbolLink(deletedSymbName, mvarLibraryID)

                        End If
                        objLibDataInterface.Dispose()
                        objLibDataInterface = Nothing
                        If Not ocomp Is Nothing Then
                            ocomp.Dispose()
                            ocomp = Nothing
                        End If

                        ' Files are deleted only when the library has no parent or is its own
                        ' parent. Otherwise only the records and links are removed and the files
                        ' stay on disk.
                        If tempLibraryID = 0 Or (tempLibraryID = mvarLibraryID) Then


                            Try

                                If System.IO.File.Exists(DWGFileName) Then
                                    System.IO.File.Delete(DWGFileName)

                                End If


                                If System.IO.File.Exists(imagFileName) Then
                                    System.IO.File.Delete(imagFileName)

                                End If

                            Catch ex As Exception

                                MsgBox(ex.Message, MsgBoxStyle.ApplicationModal, MsgCaption)
                            End Try
                        End If


                        ' Explorer-level state is cleaned up while the item still has its index.
                        LibraryExplorer.ClearItemsAfterDelete(DeleteListviewSymol, deletedSymbName, imagFileName)

                        ' Removing an image shifts every later image down one slot, so later
                        ' items' indexes are lowered first. For example, deleting item 2 of 5
                        ' moves items 3 and 4 from images 3 and 4 to 2 and 3.
                        For i As Integer = DeleteListviewSymol.Index + 1 To ListViewExplorer.Items.Count - 1

                            ListViewExplorer.Items.Item(i).ImageIndex -= 1
                        Next

                        ' The image and the item are removed at the same position, which keeps one
                        ' image per item in order.
                        ListViewExplorer.LargeImageList.Images.RemoveAt(DeleteListviewSymol.Index)
                        ListViewExplorer.Items.RemoveAt(DeleteListviewSymol.Index)

                    Next
                End If

            End If
        End If

        ListViewExplorer.EndUpdate()
        ListViewExplorer.Invalidate()
        ListViewExplorer.Update()

        ' After a delete, listeners are told whether anything is still selected, with the drawing
        ' flag set to True.
        If ListViewExplorer.SelectedItems.Count > 0 Then
            RaiseEvent ControlListViewClick(sender, True, True)
        Else
            RaiseEvent ControlListViewClick(sender, False, True)
        End If


    End Sub
#End Region


#Region " Build New Symbol Menu Item "

    ''' <summary>
    ''' Hidden in the designer. It creates a BuildSymbol with a port or component type after the
    ''' open-check, the drawing-selection clear and the image-update subscription.
    ''' </summary>
    Private Sub BuildNewSymbolToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BuildNewSymbolToolStripMenuItem.Click

        If CheckAlreadyOpenINBE(True) = True Then Exit Sub
        ClearSelectionInDrawing() ' Removes selection of any symbol or subsystem in Drawing.
        AddImagePopulateHandler(True)
        LibraryExplorer.ImagePopulated = False
        Dim oBuildSymbol As New BuildSymbol
        If SearchedFrom.ToUpperInvariant().Equals("PORT") Then
            oBuildSymbol.LibraryType = "PORT"
        Else
            oBuildSymbol.LibraryType = "COMPONENT"
        End If
        oBuildSymbol.BuildSymbolInNewDoc()


    End Sub

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Sets up localization, scales three menu icons for the current DPI, and subscribes to the
    ''' explorer's shared linked-symbol Show and Edit events.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        oUtility = New CUtility
        resManager = New VestLocalization.ResManager
        ' Each of the three menus is passed to the resource manager.
        resManager.UpdateContexControls(ContextMenuLibrary)
        resManager.UpdateContexControls(ContextMenuLinkedSymbol)
        resManager.UpdateContexControls(ContextMenuSubSys)
        MsgCaption = resManager.GetString("HyDrawLibraryExplorer")
        CUtility.SetImageScaling(Me.Controls)

        ' Only these three icons are rescaled. The other menu icons keep their resource size.
        EditToolStripMenuItem.Image = ScaleImage(EditToolStripMenuItem.Image)
        LinkedSymbolMenuItem.Image = ScaleImage(LinkedSymbolMenuItem.Image)
        DeleteSymbolToolStripMenuItem.Image = ScaleImage(DeleteSymbolToolStripMenuItem.Image)

        ' Removing before adding keeps at most one subscription of each handler for this instance.
        RemoveHandler LibraryExplorer.ShowLinkedSymbolClicked, AddressOf LinkedSymbolClicked
        RemoveHandler LibraryExplorer.EditLinkedSymbolClicked, AddressOf EditSymbolClicked
        AddHandler LibraryExplorer.ShowLinkedSymbolClicked, AddressOf LinkedSymbolClicked
        AddHandler LibraryExplorer.EditLinkedSymbolClicked, AddressOf EditSymbolClicked
    End Sub
    Private Sub ScaleContextMenuImage(ByVal ContextM As ContextMenuStrip)
        For Each img As Image In ContextM.ImageList.Images
            img = ScaleImage(img)
        Next
    End Sub
    Private Sub CommandFailedOrCanceledHandler(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.CommandEventArgs)
        If e.GlobalCommandName.ToUpperInvariant = "SAVECHANGES" Or e.GlobalCommandName.ToUpperInvariant = "_COPY" Then
        End If
    End Sub
    Private Sub LinkedSymbolClicked()
        ShowLinkedSymbol()

    End Sub
    ''' <summary>
    ''' Marks the edit as coming from a search, then runs the normal symbol Edit handler, which
    ''' clears the mark when it finishes.
    ''' </summary>
    Private Sub EditSymbolClicked()
        IsSeachedSymbol = True
        EditSymbolToolStripMenuItem.PerformClick()

    End Sub

    ''' <summary>
    ''' Sets the shared edit permission read by IsContextMenuEnabled. It also restores the
    ''' linked-symbol menu that ShowLinkedSymbol turns off.
    ''' </summary>
    Private Sub EnableContextMenu(ByVal isEditMode As Boolean)
        If isEditMode Then
            IsEditEnabled = True
        Else
            IsEditEnabled = False
        End If
        ShowLinkedContextMenu = True
    End Sub


    ''' <summary>
    ''' Shared fields, so the values apply to every instance of this control at once.
    ''' </summary>
    Public Shared IsEditEnabled As Boolean = False
    Public Shared ShowLinkedContextMenu As Boolean = True
#End Region

    ''' <summary>
    ''' Opens the add-subsystem flow with the explorer's library and subsystem folder ids. It exits
    ''' early when CheckAlreadyOpenINBE reports an open session.
    ''' </summary>
    Private Sub AddSubSysToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddSubSysToolStripMenuItem.Click
        If CheckAlreadyOpenINBE(True) = True Then
            Exit Sub
        End If

        ' The image-update handler is re-subscribed so the explorer refreshes once when the add
        ' finishes.
        RemoveHandler AddSymbol.UpdateImageinLE, AddressOf UpdateImage
        AddHandler AddSymbol.UpdateImageinLE, AddressOf UpdateImage
        LibraryExplorer.ImagePopulated = False ' Adding image populate handler for add symbol
        ClearSelectionInDrawing()
        SetButtonState(False)
        Dim oAddSymbol As New AddSymbol(True)


        oAddSymbol.LibraryID = LibraryExplorer.oLibraryID
        oAddSymbol.FolderID = LibraryExplorer.mvrSubsystemFolderID

        oAddSymbol.AddValidSubsystem(False)
        SetButtonState(True)

    End Sub

    ''' <summary>
    ''' Enables or disables the add and build menu items, so that no second add starts while one
    ''' is running.
    ''' </summary>
    Private Sub SetButtonState(ByVal State As Boolean)
        AddSymbolToolStripMenuItem.Enabled = State
        BuildNewSymbolToolStripMenuItem.Enabled = State
        AddSubSysToolStripMenuItem.Enabled = State
        BuildNewSubSysToolStripMenuItem.Enabled = State
    End Sub

    ''' <summary>
    ''' Hidden in the designer. It runs the same flow as the symbol build with the SUBSYSTEM type.
    ''' </summary>
    Private Sub BuildNewSubSysToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BuildNewSubSysToolStripMenuItem.Click
        If CheckAlreadyOpenINBE(True) = True Then
            Exit Sub
        End If
        ClearSelectionInDrawing() 'Removes selection of any symbol or subsystem in Drawing.
        AddImagePopulateHandler(True)

        LibraryExplorer.ImagePopulated = False
        Dim oBuildSymbol As New BuildSymbol
        oBuildSymbol.LibraryType = "SUBSYSTEM"
        oBuildSymbol.BuildSymbolInNewDoc()
    End Sub

    ''' <summary>
    ''' Subsystem counterpart of the symbol delete. Records come from the subsystem data path. In
    ''' port mode only files are deleted and the final refresh and notification are skipped.
    ''' </summary>
    Private Sub DeleteSubSysToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteSubSysToolStripMenuItem.Click
        Dim DeleteListviewSymol As ListViewItem = Nothing
        Dim entCnt As Integer

        If SearchedFrom.ToUpperInvariant() = "PORT" Then
            'Delete operartion
            If ListViewExplorer.SelectedItems.Count > 0 Then
                Dim ans As MsgBoxResult
                ans = MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheSelectedExternalPort"), MsgBoxStyle.YesNo, resManager.GetString("DeleteSymbol"))
                If ans = MsgBoxResult.Yes Then

                    Dim CntToDel As Integer = ListViewExplorer.SelectedItems.Count

                    ' As in the symbol delete, index 0 of the shrinking selection is taken once
                    ' per originally selected item.
                    For entCnt = 0 To CntToDel - 1


                        If Not Me.ListViewExplorer.SelectedItems.Item(0).Tag Is Nothing Then

                            DeleteListviewSymol = ListViewExplorer.SelectedItems.Item(0)
                            Dim portArray As String() = Me.ListViewExplorer.SelectedItems.Item(0).Tag.ToString.Split("@")
                            Dim DWGFileName = TopLevelLibraryPath + portArray(2) + "\" + portArray(0) + "\" + portArray(0) + "dwg\" + portArray(1) + ".dwg"
                            Dim imagFileName As String = DWGFileName.Replace("dwg", "gif")

                            Dim deletedSymbName As String = portArray(1)

                            Try

                                If System.IO.File.Exists(DWGFileName) Then
                                    System.IO.File.Delete(DWGFileName)

                                End If


                                If System.IO.File.Exists(imagFileName) Then
                                    System.IO.File.Delete(imagFileName)

                                End If

                            Catch ex As Exception

                            End Try


                            ListViewExplorer.Items.Remove(DeleteListviewSymol)


                        End If


                    Next
                End If
            End If
        Else
            'Delete operartion
            If ListViewExplorer.SelectedItems.Count > 0 Then
                Dim ans As MsgBoxResult
                ans = MsgBox(resManager.GetString("AreYouSureYouWantToDeleteTheSelectedSubSystem"), MsgBoxStyle.YesNo, resManager.GetString("DeleteSymbol"))
                If ans = MsgBoxResult.Yes Then

                    Dim CntToDel As Integer = ListViewExplorer.SelectedItems.Count

                    For entCnt = 0 To CntToDel - 1
                        DeleteListviewSymol = ListViewExplorer.SelectedItems.Item(0)
                        Dim AddSymb As String() = Me.ListViewExplorer.SelectedItems.Item(0).Tag.ToString.Split("@")
                        ' Paths always use the stored root, part 2 and the folder layout, so Tags
                        ' with a blank part 0 resolve to a doubled slash.
                        Dim DWGFileName = TopLevelLibraryPath + AddSymb(2) + "\" + AddSymb(0) + "\" + AddSymb(0) + "dwg\" + AddSymb(1) + ".dwg"
                        Dim imagFileName As String = DWGFileName.Replace("dwg", "gif")
                        Dim deletedSymbName As String = AddSymb(1)
                        Dim objLibDataInterface As New TalvaBex.HyDrawGenData
                        Dim LibDt As System.Data.DataTable = objLibDataInterface.GetLibraryDetail(mvarLibraryID)
                        Dim tempLibraryID As Integer
                        If (LibDt Is Nothing) Or (IsDBNull((LibDt.Rows(0)("ParentLibraryID")))) Then
                            tempLibraryID = 0
                        Else
                            tempLibraryID = LibDt.Rows(0)("ParentLibraryID")
                        End If
                        objLibDataInterface.Dispose()
                        objLibDataInterface = Nothing
                        ' Subsystem records live under SubSystemDataPath\MenuData, using column 2
                        ' of the library row.
                        Dim tempLibName As String = oUtility.SubSystemDataPath & "\MenuData\" & LibDt.Rows(0).Item(2)

                        Dim oSymbLib As New TalvaBex.SymbolLibraryData(tempLibName)
                        oSymbLib.DeleteSymbolDrawingName(deletedSymbName)
                        If Not oSymbLib Is Nothing Then
                            oSymbLib.Dispose()
                            oSymbLib = Nothing
                        End If
                        'Delete Model - symbol link
                        Dim ocomp As New TalvaBex.ComponentData
                        ocomp.DeleteModelCodeSymbolLink(deletedSymbName, mvarLibraryID)
                        If Not ocomp Is Nothing Then
                            ocomp.Dispose()
                            ocomp = Nothing
                        End If
                        ' Files go only when the library has no parent or is its own parent.
                        ' Delete errors are shown to the user instead of being swallowed.
                        If tempLibraryID = 0 Or (tempLibraryID = mvarLibraryID) Then

                            Try
                                System.IO.File.Delete(DWGFileName)
                                System.IO.File.Delete(imagFileName)


                            Catch ex As Exception

                                MsgBox(ex.Message, MsgBoxStyle.ApplicationModal, MsgCaption)
                            End Try
                        End If


                        ' The index bookkeeping matches the symbol delete: later images shift
                        ' down, then the image and the item are removed at the same position.
                        LibraryExplorer.ClearItemsAfterDeleteSubsys(DeleteListviewSymol, deletedSymbName, imagFileName)
                        For i As Integer = DeleteListviewSymol.Index + 1 To ListViewExplorer.Items.Count - 1

                            ListViewExplorer.Items.Item(i).ImageIndex -= 1
                        Next
                        ListViewExplorer.LargeImageList.Images.RemoveAt(DeleteListviewSymol.Index)
                        ListViewExplorer.Items.RemoveAt(DeleteListviewSymol.Index)

                    Next
                End If

            End If

            ' Runs only outside port mode, after the confirmation and loop.
            ListViewExplorer.EndUpdate()
            ListViewExplorer.Invalidate()
            ListViewExplorer.Update()
            If ListViewExplorer.SelectedItems.Count > 0 Then
                RaiseEvent ControlListViewClick(sender, True, True)
            Else
                RaiseEvent ControlListViewClick(sender, False, True)
            End If

        End If

    End Sub


#Region " Edit Symbol Menu Item "
    ''' <summary>
    ''' Single edit option for either Local or Multi Model Family.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EditSubSysToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditSubSysToolStripMenuItem.Click
        ' Edits the first selected subsystem drawing when its dwg exists, and shows a message
        ' otherwise. It needs a selection, because Item(0) is read without a count check.
        If CheckAlreadyOpenINBE(True) = True Then
            Exit Sub
        End If
        AddImagePopulateHandler(False)

        'Allow edit option for both , when the ImagePopulated is set true then editing will be done from data ownwards and will not add imae again ,
        LibraryExplorer.ImagePopulated = False
        ClearSelectionInDrawing()

        ' The path comes from GetSymbolPath, so a SubSystem search resolves under the root's
        ' Symbols folder.
        Dim TobeEditedFile As String = ""
        If Not Me.ListViewExplorer.SelectedItems.Item(0).Tag Is Nothing Then
            Dim DWGFileName = GetSymbolPath(Me.ListViewExplorer.SelectedItems.Item(0).Tag.ToString)
            If System.IO.File.Exists(DWGFileName) Then
                TobeEditedFile = DWGFileName
                ' The second argument is always False here, whether or not the edit came from a
                ' search.
                Dim EditSbl As New EditSymbol(TobeEditedFile, False)
                EditSbl.LibraryType = "SUBSYSTEM"
                EditSbl.EditMasterSymbol()
            Else
                MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), MsgBoxStyle.ApplicationModal, MsgCaption)
            End If
        End If

    End Sub
#End Region

    Private Sub LinkedSymbolMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkedSymbolMenuItem.Click
        ShowLinkedSymbol()
    End Sub
    Private Sub ClearOtherSymbols()
        For Each Symbolitem As ListViewItem In ListViewExplorer.Items
            If Symbolitem.Selected = False Then
                Symbolitem.Remove()
            End If
        Next
    End Sub
    ''' <summary>
    ''' In component search only, it finds models linked to the first selected symbol. The list is
    ''' reduced to the selected items first, the result is filtered by the explorer's manufacturer
    ''' list, and SymbolLinkedClick is raised when rows remain. Every failure is swallowed.
    ''' </summary>
    Private Sub ShowLinkedSymbol()

        Try
            If ListViewExplorer.SelectedItems.Count > 0 Then

                Dim nodeArray As String() = ListViewExplorer.SelectedItems.Item(0).Tag.ToString.Split("@")
                ' Other modes do nothing apart from clearing ClickedFromList at the end.
                If SearchedFrom.ToUpperInvariant() = "SEARCHCOMPONENT" Then
                    Dim symbolName As String
                    symbolName = nodeArray(1)
                    Dim DWGFileName As String = ""
                    Dim isOpenDwg = False
                    DWGFileName = TopLevelLibraryPath + nodeArray(2).Trim() + "\" + nodeArray(0) + "\" + nodeArray(0) + "dwg\" + nodeArray(1) + ".dwg"
                    Dim objLibData As New TalvaBex.HyDrawGenData
                    Dim oTempdt As System.Data.DataTable
                    ' Unselected items are removed before the lookup, so the list then shows only
                    ' the symbol being examined.
                    ClearOtherSymbols()
                    oTempdt = Nothing
                    ' Three sources: online non-OEM queries the service with a fixed library name;
                    ' an OEM search queries the OEM service for the manufacturer at
                    ' OemManufacturerIndex; otherwise the local data for the library folder found
                    ' in the path is used.
                    If mvarOnline = True And mvarOEMSearch = False Then
                        Dim LibDt As System.Data.DataTable = objLibData.GetLibraryDetails("Hydraulic Symbols")
                        Dim componentlibid As Integer = LibDt.Rows(0).Item("ID")
                        Dim ocomp As New TalvaBex.HyDrawComponentDataService
                        oTempdt = ocomp.GetModelDataLinkedToSymbol(symbolName, componentlibid)
                        ocomp = Nothing

                    ElseIf mvarOEMSearch = True Then
                        Dim OEM As TalvaBex.OEMComponentDataService = LibraryExplorer.hydrawOEMServices
                        Dim oemlib As TalvaBex.OEMLibraryList = LibraryExplorer.OEMLibList
                        oTempdt = OEM.GetModelDataLinkedToSymbolOEM(oemlib.GetOEMDatabaseName(OemManufacturerIndex), symbolName, 41, oemlib.GetOEMManufactureName(OemManufacturerIndex))

                    Else
                        ' The library name is the fifth path segment from the end, the same rule
                        ' the symbol delete uses.
                        Dim tmpsymbarr = DWGFileName.Split("\")
                        Dim libname = tmpsymbarr(tmpsymbarr.Length - 5)
                        Dim LibDt As System.Data.DataTable = objLibData.GetLibraryDetails(libname)
                        Dim libid As Integer
                        libid = LibDt.Rows(0).Item("ID")
                        Dim ocomp As New TalvaBex.ComponentData
                        oTempdt = ocomp.GetModelDataLinkedToSymbolMultModelFamily(symbolName, libid, isOpenDwg)

                        If Not ocomp Is Nothing Then
                            ocomp.Dispose()
                            ocomp = Nothing
                        End If
                    End If

                    ' The ModelCodeID column is removed before the table leaves this class, so
                    ' listeners never see it.
                    If Not oTempdt Is Nothing AndAlso oTempdt.Columns.Count > 0 AndAlso oTempdt.Columns.Contains("ModelCodeID") Then
                        oTempdt.Columns.Remove("ModelCodeID")
                    End If
                    ' Without a manufacturer list, or with an empty one, all linked rows are kept.
                    Dim tmpArr As String() = LibraryExplorer.LinkedSymbolManufacturs

                    Dim filterRowTmp As String = ""
                    If tmpArr IsNot Nothing Then
                        If tmpArr.Length > 0 Then

                            For i As Integer = 0 To tmpArr.Length - 1
                                ' Quotes are doubled for the RowFilter syntax. For example,
                                ' {"A","B'C"} gives Manufacturer = 'A' OR Manufacturer = 'B''C'.
                                filterRowTmp = filterRowTmp & "Manufacturer = '" & Replace(tmpArr(i), "'", "''") & "' OR "

                            Next
                            ' Removes the trailing " OR ", which is 4 characters.
                            filterRowTmp = filterRowTmp.Remove(filterRowTmp.Length - 4, 4)
                            Dim dv As DataView = oTempdt.DefaultView
                            dv.RowFilter = filterRowTmp
                            oTempdt = dv.ToTable
                            tmpArr = Nothing
                            dv = Nothing
                        End If

                    End If

                    ' With no rows, a message appears only when the call did not come from the
                    ' list.
                    If oTempdt.Rows.Count > 0 Then

                        RaiseEvent SymbolLinkedClick(DWGFileName, oTempdt, ClickedFromList)
                        ' Clearing this shared flag makes the next component-search mouse-up show
                        ' an empty menu.
                        ShowLinkedContextMenu = False
                    Else
                        If Not ClickedFromList Then
                            MsgBox(resManager.GetString("ThereIsNoOtherModelLinkedToSymbol"), MsgBoxStyle.ApplicationModal, MsgCaption)
                        End If
                    End If

                    oTempdt = Nothing

                End If


            End If
        Catch ex As Exception

        End Try
        ' Reset on every path, so each call starts with ClickedFromList False.
        ClickedFromList = False
    End Sub
    ''' <summary>
    ''' Keeps only the first row for each BaseModel value. It copies four columns into a new table.
    ''' For example, rows with BaseModel X, X, Y give two rows. On any exception the input table is
    ''' returned unchanged.
    ''' </summary>
    Private Function DeleteMultipleModelFamily(ByRef tempDt As System.Data.DataTable)
        Dim baseModChk As New Collection
        Dim DtTemp As New System.Data.DataTable
        Try
            DtTemp.Columns.Add("ModelCode")
            DtTemp.Columns.Add("BaseModel")
            DtTemp.Columns.Add("Description")
            DtTemp.Columns.Add("Manufacturer")

            For i As Integer = 0 To tempDt.Rows.Count - 1
                ' The Collection is keyed by the BaseModel value, so Contains finds models seen
                ' earlier.
                If Not baseModChk.Contains(tempDt.Rows(i).Item("BaseModel")) Then
                    baseModChk.Add(i, tempDt.Rows(i).Item("BaseModel"))
                    DtTemp.Rows.Add(tempDt.Rows(i).Item("ModelCode"), tempDt.Rows(i).Item("BaseModel"), tempDt.Rows(i).Item("Description"), tempDt.Rows(i).Item("Manufacturer"))
                End If
            Next
            Return DtTemp
        Catch ex As Exception
            Return tempDt
        End Try

    End Function
    ''' <summary>
    ''' Drops are accepted only while the list has focus. LostFocus turns AllowDrop off again.
    ''' </summary>
    Private Sub ListViewExplorer_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewExplorer.GotFocus

        Me.ListViewExplorer.AllowDrop = True

    End Sub
    Private Sub ListViewExplorer_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewExplorer.LostFocus

        Me.ListViewExplorer.AllowDrop = False

    End Sub

    ''' <summary>
    ''' In component search, listeners are told whether anything is selected each time the selection
    ''' changes.
    ''' </summary>
    Private Sub ListViewExplorer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewExplorer.SelectedIndexChanged
        'Fixed so that add new and edit menu will work when any item is selected.
        If SearchedFrom.ToUpperInvariant() = "SEARCHCOMPONENT" Then
            If ListViewExplorer.SelectedItems.Count > 0 Then
                RaiseEvent LinkedSymbolSelected(True)
            Else
                RaiseEvent LinkedSymbolSelected(False)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens the add flow with the explorer's library and component folder ids. Port mode adds a
    ''' port, every other mode adds a symbol.
    ''' </summary>
    Private Sub AddSymbolToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddSymbolToolStripMenuItem.Click

        If CheckAlreadyOpenINBE(True) = True Then
            Exit Sub
        End If

        AddImagePopulateHandler(True)

        LibraryExplorer.ImagePopulated = False
        ClearSelectionInDrawing()
        Dim AddSymb As New AddSymbol(False)

        AddSymb.LibraryID = LibraryExplorer.oLibraryID

        AddSymb.FolderID = LibraryExplorer.mvrComponentFolderID
        If SearchedFrom.ToUpperInvariant().Equals("PORT") Then
            AddSymb.AddPort(False)
        Else
            AddSymb.AddValidSymbol(False)
        End If

        SetButtonState(True)
    End Sub

    Private Sub EditSymbolToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditSymbolToolStripMenuItem.Click
        ' Subsystem search results are edited by the subsystem handler. Its item is enabled first
        ' so that PerformClick raises Click.
        If SearchedFrom.ToUpperInvariant().Equals("SEARCHSUBSYSTEM") Then
            EditSubSysToolStripMenuItem.Enabled = True
            EditSubSysToolStripMenuItem.PerformClick()
            IsSeachedSymbol = False
            Exit Sub
        End If
        If CheckAlreadyOpenINBE(True) = True Then
            IsSeachedSymbol = False
            Exit Sub
        End If

        AddImagePopulateHandler(False)
        LibraryExplorer.ImagePopulated = False
        ClearSelectionInDrawing()
        Dim TobeEditedFile As String = ""

        If ListViewExplorer.SelectedItems.Count > 0 Then
            If Not Me.ListViewExplorer.SelectedItems.Item(0).Tag Is Nothing Then
                Dim DWGFileName = GetSymbolPath(Me.ListViewExplorer.SelectedItems.Item(0).Tag.ToString)
                If System.IO.File.Exists(DWGFileName) Then
                    TobeEditedFile = DWGFileName
                    ' IsSeachedSymbol is passed on so the edit knows whether it came from a
                    ' search.
                    Dim EditSbl As New EditSymbol(TobeEditedFile, IsSeachedSymbol)
                    If SearchedFrom.ToUpperInvariant().Equals("PORT") Then
                        EditSbl.LibraryType = "PORT"

                    Else
                        EditSbl.LibraryType = "COMPONENT"
                    End If
                    EditSbl.EditMasterSymbol()


                Else
                    MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), MsgBoxStyle.ApplicationModal, MsgCaption)
                End If
            End If
        End If

        ' Cleared after a normal run so the next edit does not inherit the search mark.
        IsSeachedSymbol = False
    End Sub

    ''' <summary>
    ''' Re-subscribes UpdateImage to the shared add-image event, plus the save-changes event for
    ''' edits. Removing first keeps one subscription however many menu clicks happen.
    ''' </summary>
    Private Sub AddImagePopulateHandler(ByVal IsAddSymbol As Boolean)
        RemoveHandler AddSymbol.UpdateImageinLE, AddressOf UpdateImage
        AddHandler AddSymbol.UpdateImageinLE, AddressOf UpdateImage
        If Not IsAddSymbol Then
            RemoveHandler SaveChangesInLibrary.UpdateImageInLE, AddressOf UpdateImage
            AddHandler SaveChangesInLibrary.UpdateImageInLE, AddressOf UpdateImage
        End If
    End Sub
    Public Shared AddNewSymbol As Boolean
    ''' <summary>
    ''' Shared event: the edit result from any instance reaches every listener.
    ''' </summary>
    Public Shared Event EditCommandEnded(SelectinLV As Boolean, SelectedDrawing As String, LibraryType As String, IsSearchedSymbol As Boolean)


    ''' <summary>
    ''' Forwards the add or edit completion to EditCommandEnded. Exceptions from listeners are
    ''' swallowed.
    ''' </summary>
    Private Sub UpdateImage(ByVal SelectInDrawing As Boolean, ByVal SelectedDrawing As String, ByVal LibraryType As String, ByVal IsSearched As Boolean)
        Try
            SetButtonState(True)
            RaiseEvent EditCommandEnded(SelectInDrawing, SelectedDrawing, LibraryType, IsSearched)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Handles reordering inside the list. The dragged item moves to the insertion-mark position,
    ''' and OrderChanged reports the new order of drawing names.
    ''' </summary>
    Private Sub ListViewHyDwExplorer_DragDrop(ByVal sender As Object, _
                                              ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewExplorer.DragDrop


        ' Get the index of the item the mouse is below.
        Dim indMark As Integer = ListViewExplorer.InsertionMark.Index

        ' No insertion mark means the drop was not over an item, so nothing moves.
        If indMark = -1 Then Exit Sub


        ' A mark after the item moves the target one slot on. For example, dragging item 0 with
        ' the mark after item 2 inserts at 3, and the item settles at 2 once the original is
        ' removed.
        If ListViewExplorer.InsertionMark.AppearsAfterItem Then indMark = indMark + 1

        ' Get the dragged item.
        Dim vObject As ListViewItem = _
            e.Data.GetData(GetType(System.Windows.Forms.ListViewItem))

        ' Insert a copy of the dragged item at the target index.
        ' A copy must be inserted before the original item is removed 
        ' to preserve item index values.
        ListViewExplorer.Items.Insert(indMark, vObject.Clone)

        ' Remove the original copy of the dragged item.
        ListViewExplorer.Items.Remove(vObject)

        ' Every item must have a Tag with at least two @-separated parts, because part 1 is read
        ' without checks.
        Dim DrawingNames(ListViewExplorer.Items.Count - 1) As String
        For idx As Integer = 0 To ListViewExplorer.Items.Count - 1
            Dim DrawingName1 As String = ListViewExplorer.Items(idx).Tag
            Dim splitDwgName As String() = DrawingName1.Split("@")
            Dim DrawingName2 As String = splitDwgName(1)
            DrawingNames(idx) = DrawingName2
        Next
        RaiseEvent OrderChanged(DrawingNames, False)
    End Sub

    ''' <summary>
    ''' Any offered effect is accepted, so DragOver and DragDrop run for every drag entering the
    ''' list.
    ''' </summary>
    Private Sub ListViewHyDwExplorer_DragEnter(ByVal sender As Object, _
                                               ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewExplorer.DragEnter

        ' Make sure that the type of data being dragged is allowed.
        e.Effect = e.AllowedEffect

    End Sub

    Private Sub ListViewExplorer_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewExplorer.DragLeave

        ' Remove the insertion mark from the ListView.
        ListViewExplorer.InsertionMark.Index = -1

    End Sub

    ''' <summary>
    ''' Places the insertion mark on the nearest item, before or after it depending on which half of
    ''' the item the cursor is over.
    ''' </summary>
    Private Sub ListViewExplorer_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewExplorer.DragOver
        ' The pos coordinates are used to
        ' calculate the position of the insertion mark.

        ' Get the index of the nearest item to the current
        ' mouse position.
        Dim pos As Point = ListViewExplorer.PointToClient(New Point(e.X, e.Y))
        Dim nearestIndex As Integer = ListViewExplorer.InsertionMark.NearestIndex(pos)

        ' Calculate whether the insertion mark needs to
        ' go before or after the nearest item.
        If nearestIndex > -1 Then
            Dim itemBounds As Rectangle = _
                ListViewExplorer.GetItemRect(nearestIndex)

            ' For example, for an item at Left 100 and Width 60 the midpoint is 130, so X = 135
            ' puts the mark after it.
            If pos.X > (itemBounds.Left + (itemBounds.Width / 2)) Then
                ListViewExplorer.InsertionMark.AppearsAfterItem = True
            Else
                ListViewExplorer.InsertionMark.AppearsAfterItem = False
            End If
        End If

        ' Display the insertion mark at the nearest index.
        ListViewExplorer.InsertionMark.Index = nearestIndex

    End Sub

#Region " Edit Symbol Menu Item"
    Public Event LinkedSymbolSelected(ByVal isSelected As Boolean)
    Public IsSeachedSymbol As Boolean = False         'Used to Identify if the od model is edited by search or linked simbol model search is done  
    ''' <summary>
    ''' Decides whether ShowLinkedSymbol shows its no-links message. It is reset to False at the end
    ''' of every ShowLinkedSymbol call.
    ''' </summary>
    Private ClickedFromList As Boolean = False
    ''' <summary>
    ''' Set through IsOEMSearch. ShowLinkedSymbol uses it to choose the OEM data source.
    ''' </summary>
    Private mvarOEMSearch As Boolean = False

    ''' <summary>
    ''' Linked-menu Edit always marks the edit as a search, then passes it to the subsystem or
    ''' symbol Edit handler by mode.
    ''' </summary>
    Private Sub EditToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditToolStripMenuItem.Click
        IsSeachedSymbol = True
        If SearchedFrom.ToUpperInvariant() = "SEARCHSUBSYSTEM" Then
            EditSubSysToolStripMenuItem.PerformClick()
        Else
            EditSymbolToolStripMenuItem.PerformClick()
        End If

    End Sub

    ''' <summary>
    ''' Copy and Cut share one handler and pass the clicked item on as the sender.
    ''' </summary>
    Private Sub CopySymbolToolStripMenuItem_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopySymbolToolStripMenuItem.Click, CutSymbolToolStripMenuItem.Click
        RaiseEvent cutcopyclick(sender)

    End Sub
    Private Sub tsbPasteSymbl_Click(sender As Object, e As EventArgs) Handles PasteSymbolToolStripMenuItem.Click
        RaiseEvent pasteclick()

    End Sub

    '' subsytem cutcopyclick

    Private Sub CopySubSysToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopySubSysToolStripMenuItem.Click, CutSubSysToolStripMenuItem.Click
        RaiseEvent cutcopyclicksubsys(sender)
    End Sub

    Private Sub PasteSubSysToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteSubSysToolStripMenuItem.Click
        RaiseEvent pasteclicksubsys()
    End Sub

#End Region

    ''' <summary>
    ''' Keyboard shortcuts: Ctrl+C, X, V and A, plus Delete. They work only in SUBSYSTEMMODEL and
    ''' BASEMODEL, and only when IsContextMenuEnabled allows it. They call the same menu handlers as
    ''' the mouse.
    ''' </summary>
    Private Sub ListViewExplorer_KeyDown(sender As Object, e As KeyEventArgs) Handles ListViewExplorer.KeyDown


        ctrlKeyDown = e.Control
        ' MultiSelect follows the Ctrl key, so pressing any key without Ctrl turns multi-selection
        ' off again.
        ListViewExplorer.MultiSelect = e.Control

        If IsContextMenuEnabled() Then
            If SearchedFrom.ToUpperInvariant = "SUBSYSTEMMODEL" Then
                If e.Control = True Then
                    Select Case e.KeyCode
                        Case Keys.C
                            CopySubSysToolStripMenuItem.PerformClick()
                            Exit Select
                        Case Keys.X
                            CutSubSysToolStripMenuItem.PerformClick()
                            Exit Select
                        Case Keys.V
                            If PasteSubSysToolStripMenuItem.Enabled Then
                                PasteSubSysToolStripMenuItem.PerformClick()
                            End If


                            Exit Select
                        Case Keys.A
                            For Each lvItem As ListViewItem In ListViewExplorer.Items
                                lvItem.Selected = True
                            Next
                            Exit Select

                    End Select
                End If
                If e.KeyCode = Keys.Delete AndAlso oUtility.IsLocalDataPermission Then
                    DeleteSubSysToolStripMenuItem_Click(DeleteSubSysToolStripMenuItem, Nothing)

                End If

            ElseIf SearchedFrom.ToUpperInvariant = "BASEMODEL" Then

                If e.Control = True Then
                    Select Case e.KeyCode
                        Case Keys.C
                            CopySymbolToolStripMenuItem.PerformClick()
                            Exit Select
                        Case Keys.X
                            CutSymbolToolStripMenuItem.PerformClick()
                            Exit Select
                        Case Keys.V
                            If PasteSymbolToolStripMenuItem.Enabled Then
                                PasteSymbolToolStripMenuItem.PerformClick()
                            End If

                            Exit Select
                        Case Keys.A
                            For Each lvItem As ListViewItem In ListViewExplorer.Items
                                lvItem.Selected = True
                            Next
                            Exit Select

                    End Select
                End If
                If e.KeyCode = Keys.Delete AndAlso oUtility.IsLocalDataPermission AndAlso Not LibraryExplorer.ChildLibrary Then
                    DeleteSymbolToolStripMenuItem_Click(DeleteSymbolToolStripMenuItem, Nothing)

                End If
            End If
        End If

    End Sub

    Private Sub ListViewExplorer_KeyUp(sender As Object, e As KeyEventArgs) Handles ListViewExplorer.KeyUp
        ctrlKeyDown = e.Control

        ' Escape clears pending cut marks. It raises the clear event for the mode only when the
        ' explorer's shared cut list for that mode has entries.
        If e.KeyCode = Keys.Escape Then
            If IsContextMenuEnabled() Then
                If SearchedFrom.ToUpperInvariant = "SUBSYSTEMMODEL" Then

                    If LibraryExplorer.itemIndxNImagesubsys IsNot Nothing AndAlso LibraryExplorer.itemIndxNImagesubsys.Count > 0 Then
                        RaiseEvent clearcutsymbolsubsys()

                    End If
                ElseIf SearchedFrom.ToUpperInvariant = "BASEMODEL" Then
                    If LibraryExplorer.itemIndxNImage IsNot Nothing AndAlso LibraryExplorer.itemIndxNImage.Count > 0 Then

                        RaiseEvent clearcutsymbol()

                    End If
                End If
            End If

        End If

    End Sub

    Private Sub LinkedSymbolMenuItem_DisplayStyleChanged(sender As Object, e As EventArgs) Handles LinkedSymbolMenuItem.DisplayStyleChanged

    End Sub
    ''' <summary>
    ''' AutoCAD drop target that redraws the editor and passes the drop arguments to its subscriber.
    ''' </summary>
    Private Class MyDropTarget
        Inherits Autodesk.AutoCAD.Windows.DropTarget
        Public Event SymbolDropedinTheDrawing(e As System.Windows.Forms.DragEventArgs)
        ''' <summary>
        ''' The screen is updated before the event is raised, so the drop handler works on a
        ''' refreshed view.
        ''' </summary>
        Public Overrides Sub OnDrop(ByVal e As System.Windows.Forms.DragEventArgs)

            ' Restore the view, 'UI' gets disabled elsewhere
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.UpdateScreen()

            RaiseEvent SymbolDropedinTheDrawing(e)


        End Sub

    End Class


End Class
