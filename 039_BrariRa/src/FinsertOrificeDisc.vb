Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.EditorInput
Imports System
Imports System.IO
Imports System.Reflection
Imports VestLocalization
Imports TalvaBex
Imports HyDrawCAD2024_Utility
Imports HyDrawControls

Public Class FinsertOrificeDisc
    ''' <summary>
    ''' Used as the caption of the message box in GetOrifice; the constructor replaces it with the
    ''' "InsertOrificeDisc" resource string.
    ''' </summary>
    Private DialogCaption As String = "Insert Orifice Disc"
    ''' <summary>
    ''' Stays empty until OK is pressed with a grid row selected and a ModelCode column present;
    ''' Cancel sets it back to empty.
    ''' </summary>
    Private SelModelCode As String = String.Empty
    ''' <summary>
    ''' Holds the last model table loaded by Populatedata. PopulateCompList reads it, and
    ''' GetDatatable hands it out; it is Nothing until a symbol has been chosen.
    ''' </summary>
    Private tempTable As DataTable
    ''' <summary>
    ''' Holds the Tag of the selected symbol item. Populatedata strips ".dwg" from it in place, so
    ''' the name callers read back has no extension once models have loaded.
    ''' </summary>
    Private DrawingName As String
    Private DrawingSettings As Settings
    ''' <summary>
    ''' Set only in ButSave_Click, and only when the symbol lookup returns a row; otherwise it keeps
    ''' its previous value, which is Nothing the first time.
    ''' </summary>
    Private OrificeDiskShapePath As String
    Private AppID As Integer
    Private ComTypeID As Integer
    ''' <summary>
    ''' The constructor stores the instance the caller passes, but the Load handler replaces it with
    ''' a new ComponentData before any model query runs.
    ''' </summary>
    Private oDataInterface As ComponentData
    ''' <summary>
    ''' Shared across all instances, and read in the constructor and GetOrifice, so
    ''' SetResourceManager must be called before the form is created.
    ''' </summary>
    Private Shared resManager As ResManager
    Private oUtility As New CUtility
    ''' <summary>
    ''' Created in the Load handler from the symbol library database and queried again by
    ''' ButSave_Click to resolve the chosen drawing's folder.
    ''' </summary>
    Private cpageData As SymbolLibraryData
    ''' <summary>
    ''' Records whether the last grid load was for linked models. This lets the all-models branch in
    ''' ListViewSymbol_Click reload only once when it switches modes, because that list does not
    ''' depend on the chosen drawing.
    ''' </summary>
    Private linkedSymbol As Boolean = True

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from tempTable. A column is created only when its InternalName has a
    ''' non-blank DisplayName in the property table. Then, if any column was created, one grid row is added per table row,
    ''' copying only the non-blank values whose column exists. If tempTable has no rows, the grid is
    ''' left without columns.
    ''' </summary>
    Private Function PopulateCompList() As Boolean
        LVComp.Columns.Clear()

        Dim GetComCol As DataTable
        Dim ColNameColl As DataRow()
        Dim i As Integer
        Dim ColName As String
        Dim ColDisplayName As String

        GetComCol = oDataInterface.GetProperties()

        If tempTable.Rows.Count > 0 Then
            For i = 0 To tempTable.Columns.Count - 1
                ColName = tempTable.Columns(i).ColumnName
                ' The filter text is built from the column name; the first matching property row
                ' supplies the header text.
                ColNameColl = GetComCol.Select("InternalName='" + ColName + "'")

                If ColNameColl.Length > 0 Then
                    ColDisplayName = ColNameColl(0).Item("DisplayName")
                Else
                    ColDisplayName = String.Empty
                End If
                ' Columns with no display name are never added, so the Contains check in the copy
                ' loop drops their values. For example, with ModelCode mapped to "Model" and an
                ' unmapped internal column, the grid shows only "Model".
                If ColDisplayName.Trim() <> "" Then
                    LVComp.Columns.Add(ColName, ColDisplayName)
                End If
            Next

            Dim row As Integer
            Dim er As New Integer
            If LVComp.Columns.Count = 0 Then Return False

            For row = 0 To tempTable.Rows.Count - 1
                ' Rows.Add returns the new row's index, which addresses the cells filled below.
                er = LVComp.Rows.Add()
                Dim j As Integer
                For j = 0 To tempTable.Columns.Count - 1
                    ' Blank values are skipped and leave the cell as Nothing, which
                    ' DeleteBlankColumn later counts as empty.
                    If tempTable.Rows(row).Item(j) IsNot Nothing Then
                        If tempTable.Rows(row).Item(j).ToString.Trim() <> "" Then
                            If LVComp.Columns.Contains(tempTable.Columns.Item(j).ColumnName) Then
                                LVComp.Rows(er).Cells(tempTable.Columns.Item(j).ColumnName).Value = tempTable.Rows(row).Item(j)
                            End If
                        End If
                    End If

                Next
            Next
        End If
    End Function

    Public Function GetDatatable() As Object
        Return tempTable
    End Function

    Public Function SelectedModelCode() As String
        Return SelModelCode
    End Function

    'Return orifice shape name
    Public Function SelectedDrawingName() As String
        Return DrawingName
    End Function

    Public Function SelectedDrawingPath() As String
        Return OrificeDiskShapePath
    End Function

    ''' <summary>
    ''' InitializeComponent must run first, because the resource update walks Me.Controls to rename
    ''' the controls it has just created.
    ''' </summary>
    Public Sub New(ByVal oCompTypeID As Integer, ByVal oAppID As Integer, ByVal oDrawingSettings As Settings, ByVal oCompData As ComponentData)

        ' This call is required by the designer.
        InitializeComponent()

        DrawingSettings = oDrawingSettings
        ComTypeID = oCompTypeID
        oDataInterface = oCompData
        AppID = oAppID

        '---UPDATE THE FORM and ITS CONTROL NAMES---
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        DialogCaption = resManager.GetString("InsertOrificeDisc")

    End Sub

    Private Sub ButSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButSave.Click
        ' A symbol is always selected when items exist, because DisplaySymbols selects the first
        ' one, so DrawingName is set by the time OK is pressed.
        If ListViewSymbol.Items.Count > 0 Then
            If DrawingName.Trim <> "" Then
                Dim cName As String = DrawingName
                If cName.Contains(".dwg") Then
                    cName = DrawingName.Replace(".dwg", "")
                End If
                ' The lookup uses the name without its ".dwg" extension.
                Dim oResult As DataTable = cpageData.GetSymbolDetailsByDrawingName(cName)
                If oResult.Rows.Count > 0 Then
                    Dim folderPath As String
                    folderPath = oResult.Rows(0).Item("Path")
                    ' For a Path value "OD" this gives "<library>\Hydraulic
                    ' Symbols\Symbols\OD\ODdwg". That is the same folder layout DisplaySymbols
                    ' uses when it builds DWG file names.
                    OrificeDiskShapePath = oUtility.SymbolLibraryPath + "\Hydraulic Symbols\Symbols\" & folderPath & "\" & folderPath & "dwg"
                End If
            End If
        End If
        If LVComp.RowCount > 0 Then
            'Returns the selected rows collection  
            If LVComp.SelectedRows.Count > 0 Then
                Dim SelRow As Integer
                SelRow = LVComp.SelectedRows(0).Index
                ' A column hidden by DeleteBlankColumn still exists, so its value can still be
                ' read here. The code is read only when the property table gave ModelCode a
                ' display name.
                If LVComp.Columns.Contains("ModelCode") Then
                    SelModelCode = LVComp.Rows.Item(SelRow).Cells("ModelCode").Value
                End If
            End If
        End If


        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ButCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButCancel.Click
        ' Only the model code is cleared; the drawing name and path keep whatever they held.
        SelModelCode = String.Empty
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub FinsertOrificeDisc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        oDataInterface = New ComponentData
        ' The symbol library database always sits at this fixed place under
        ' CUtility.SymbolLibraryPath.
        Dim PartitionFilePath As String = oUtility.SymbolLibraryPath + "\Hydraulic Symbols\MenuData\HydraulicGenericData.mdb"
        cpageData = New SymbolLibraryData(PartitionFilePath)
        Dim dtSym As DataTable = cpageData.GetDwgNameandPathbyCompID(ComTypeID)
        lblModelresult.Visible = False
        ' Clearing the selection first means that selecting item 0 in DisplaySymbols raises
        ' SelectedIndexChanged. That loads the models and enables OK.
        ListViewSymbol.SelectedItems.Clear()
        ' With no symbols for the component type, both "nothing found" labels are shown. The list
        ' stays empty and OK stays disabled.
        If dtSym.Rows.Count = 0 Then
            LblSymbolResult.Visible = True
            lblModelresult.Visible = True
        Else
            LblSymbolResult.Visible = False
            PopulateOrificeFromDB(dtSym, oUtility.SymbolLibraryPath)
        End If
    End Sub

    ''' <summary>
    ''' Each row's DrawingName and Path go into CDrawingData, read back with indexes 1 to getCount.
    ''' They are then packed as "path@name@\Hydraulic Symbols\Symbols" strings for DisplaySymbols.
    ''' Any exception is swallowed and leaves the symbol list unfilled.
    ''' </summary>
    Private Sub PopulateOrificeFromDB(ByVal menuDataTable As DataTable, ByVal LibrarayPath As String)
        Dim objCDrawingData As New CDrawingData
        If menuDataTable IsNot Nothing Then
            For Count As Integer = 0 To menuDataTable.Rows.Count - 1
                objCDrawingData.AddDrawingData(menuDataTable.Rows(Count).Item("DrawingName"), menuDataTable.Rows(Count).Item("Path"), 0)
            Next
        End If
        Dim symbolsNames() As String = Nothing
        Try
            If objCDrawingData.getCount <> 0 Then
                Dim componentCount As Integer = 0

                For count As Integer = 1 To objCDrawingData.getCount
                    Dim cDrawingName As String = objCDrawingData.getDrawingName(count)
                    ' ReDim to componentCount + 1 always leaves one trailing Nothing slot. For
                    ' example, 3 drawings give an array of length 4 with index 3 unset, and
                    ' DisplaySymbols depends on that by stopping at Length - 2.
                    ReDim Preserve symbolsNames(componentCount + 1)
                    symbolsNames(componentCount) = objCDrawingData.getDrawingPath(count) + "@" + cDrawingName + "@" + "\Hydraulic Symbols\Symbols"
                    componentCount = componentCount + 1
                Next
                DisplaySymbols(LibrarayPath, symbolsNames)
            Else
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Works in two passes. The first pass finds one cell size that fits every cropped GIF, with a
    ''' minimum of 48 and a maximum of 256 pixels. The second pass draws each symbol into a bitmap
    ''' of that size. Each item's image index is its position in the array, which matches the order
    ''' the bitmaps are added.
    ''' </summary>
    Private Sub DisplaySymbols(ByVal LibrarayPath As String, ByVal symbolsNames() As String)
        ListViewSymbol.Items.Clear()
        ' A length of 1 means only the trailing empty slot exists, so there is nothing to show.
        If symbolsNames.Length = 1 Then
            Exit Sub
        End If

        Dim fileNameGIF, fileNameDWG, filePathName As String

        Dim oImageList As New ImageList
        Dim count As Integer
        Dim columnWidth As Integer = 48
        Dim columnHeight As Integer = 48
        Dim imageWidth As Integer = 0
        Dim imageHeight As Integer = 0

        oImageList.ColorDepth = ColorDepth.Depth32Bit
        For count = 0 To symbolsNames.Length - 2
            If symbolsNames(count) Is Nothing Then Continue For
            Dim fileName As String() = symbolsNames(count).Split("@"c)
            filePathName = LibrarayPath + fileName(2).Trim
            ' An empty folder gives "<library>\Hydraulic Symbols\Symbols\gif\name.gif". A folder P
            ' gives "...\Symbols\P\Pgif\name.gif".
            If (fileName(0).Trim = String.Empty) Then
                fileNameGIF = filePathName & "\gif\" & fileName(1) & ".gif"
                fileNameDWG = filePathName & "\dwg\" & fileName(1) & ".dwg"
            Else
                fileNameGIF = filePathName & "\" & fileName(0) & "\" & fileName(0) & "gif\" & fileName(1) & ".gif"
                fileNameDWG = filePathName & "\" & fileName(0) & "\" & fileName(0) & "dwg\" & fileName(1) & ".dwg"
            End If

            If IO.File.Exists(fileNameGIF) Then
                Dim loFileStream As New IO.FileStream(fileNameGIF, IO.FileMode.Open, IO.FileAccess.Read)
                Dim loStreamImage As System.Drawing.Image = Image.FromStream(loFileStream)
                Dim myImage As System.Drawing.Image = RemoveWhiteSpaceFromImage(loStreamImage)
                loStreamImage.Dispose()
                loFileStream.Close()
                loFileStream.Dispose()

                imageWidth = myImage.Width
                imageHeight = myImage.Height
                myImage.Dispose()
                ' ImageList accepts image sizes only up to 256, hence the cap. For example, crops
                ' of 30x20 and 300x60 give a cell size of 256x60.
                If imageWidth > 256 Then
                    imageWidth = 256
                End If
                If imageHeight > 256 Then
                    imageHeight = 256
                End If
                If imageWidth > columnWidth Then
                    columnWidth = imageWidth
                End If
                If imageHeight > columnHeight Then
                    columnHeight = imageHeight
                End If
            End If

        Next
        oImageList.ImageSize = New Size(columnWidth, columnHeight)

        For count = 0 To symbolsNames.Length - 2
            If symbolsNames(count) Is Nothing Then Continue For
            Dim fileName As String() = symbolsNames(count).Split("@"c)
            filePathName = LibrarayPath + fileName(2).Trim
            If (fileName(0).Trim = String.Empty) Then
                fileNameGIF = filePathName & "\gif\" & fileName(1) & ".gif"
                fileNameDWG = filePathName & "\dwg\" & fileName(1) & ".dwg"
            Else
                fileNameGIF = filePathName & "\" & fileName(0) & "\" & fileName(0) & "gif\" & fileName(1) & ".gif"
                fileNameDWG = filePathName & "\" & fileName(0) & "\" & fileName(0) & "dwg\" & fileName(1) & ".dwg"
            End If
            If IO.File.Exists(fileNameGIF) Then
                Dim loFileStream As New IO.FileStream(fileNameGIF, IO.FileMode.Open, IO.FileAccess.Read)
                Dim loStreamImage As System.Drawing.Image = Image.FromStream(loFileStream)
                Dim myOriginalImage As Image = RemoveWhiteSpaceFromImage(loStreamImage)
                loStreamImage.Dispose()
                loFileStream.Close()
                loFileStream.Dispose()

                imageWidth = myOriginalImage.Width
                imageHeight = myOriginalImage.Height

                Dim bmp As New Bitmap(columnWidth, columnHeight)
                Dim g As Graphics = Graphics.FromImage(bmp)
                Dim oListItem As ListViewItem

                ' Images that fit are drawn at their natural size in the top-left corner. Larger
                ' ones are scaled by the smaller of the two ratios. For example, 300x60 in a
                ' 256x60 cell gives a scale of 0.853 and a drawing size of 255x50.
                If imageWidth <= columnWidth And imageHeight <= columnHeight Then
                    g.DrawImage(myOriginalImage, 0, 0)
                Else
                    Dim scaleImage As Double
                    Dim scaleImageNoAspectRatio As Double
                    Dim scaleImageNoAspectRatioHeight As Double

                    scaleImageNoAspectRatio = columnWidth / imageWidth
                    scaleImageNoAspectRatioHeight = columnHeight / imageHeight
                    scaleImage = scaleImageNoAspectRatio
                    If scaleImageNoAspectRatio > scaleImageNoAspectRatioHeight Then
                        scaleImage = scaleImageNoAspectRatioHeight
                    End If

                    g.DrawImage(myOriginalImage, 0, 0, CInt(imageWidth * scaleImage) - 1, CInt(imageHeight * scaleImage) - 1)
                End If

                g.Dispose()
                oImageList.Images.Add(bmp)
                myOriginalImage.Dispose()

                oListItem = New ListViewItem("", count)
                ' The drawing name travels in the Tag; ListViewSymbol_Click copies it into
                ' DrawingName.
                oListItem.Tag = fileName(1)
                oListItem.Text = String.Empty
                ListViewSymbol.Items.Add(oListItem)
            Else
                ' When the GIF is missing, a placeholder picture is shown instead, so the symbol
                ' can still be selected and keeps its image index.
                Dim missSym As Image = My.Resources.MissingSymbol

                Dim bmp As New Bitmap(columnWidth, columnHeight)
                Dim g As Graphics = Graphics.FromImage(bmp)
                g.DrawImage((missSym), New Point(0, 0))
                g.Dispose()
                oImageList.Images.Add(bmp)
                Dim oListItem As ListViewItem
                oListItem = New ListViewItem("", count)
                oListItem.Tag = fileName(1)
                oListItem.Text = String.Empty
                ListViewSymbol.Items.Add(oListItem)
            End If
        Next

        ' The image list is attached only after all the bitmaps are added, at the size fixed by
        ' the first pass.
        ListViewSymbol.LargeImageList = oImageList
        If ListViewSymbol.Items.Count > 0 Then
            ListViewSymbol.Items.Item(0).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Crops the image to the box around its non-white pixels. The local names do not match their
    ''' contents: Width gets the bottom bound (type 3), Height the left bound (type 2), Left the top
    ''' bound (type 1) and Right the right bound (type 4). For content in rows 3–6 and columns 2–5,
    ''' the bounds are 7, 1, 2 and 6, which gives the rectangle (1, 2, 5, 5).
    ''' </summary>
    Private Function RemoveWhiteSpaceFromImage(ByVal myImage As System.Drawing.Image) As Bitmap
        Dim myBmp As New Bitmap(myImage)
        Dim Width As Integer = GetNonWhitePixel(myBmp, 3)
        Dim Height As Integer = GetNonWhitePixel(myBmp, 2)
        Dim Left As Integer = GetNonWhitePixel(myBmp, 1)
        Dim Right As Integer = GetNonWhitePixel(myBmp, 4)

        Try
            ' A fully white image yields all zeros and so a zero-size rectangle. The Clone then
            ' fails, and the uncropped copy is returned instead.
            Dim myRect As New Rectangle(Height, Left, Right - Height, Width - Left)
            Dim croppedImage As Image = myBmp.Clone(myRect, myBmp.PixelFormat)
            myBmp.Dispose()
            Return croppedImage
        Catch ex As Exception
            Return myBmp
        End Try

    End Function

    ''' <summary>
    ''' Scans pixel by pixel for the first non-white pixel in one of four directions. Types 1 and 2
    ''' return the row or column just before the content (0 at the edge). Types 3 and 4 return the
    ''' exclusive end row or column. An all-white bitmap or an unknown type returns 0.
    ''' </summary>
    Public Function GetNonWhitePixel(ByVal objBmp As Bitmap, ByVal iPixelType As Integer) As Integer
        Dim iHeightIndex As Integer
        Dim iWidthIndex As Integer
        Dim cColor As Color
        Dim sColorFullCode As String

        'Retrieves first not-white pixel
        Select Case iPixelType
            Case 1  '-----------TOP LEFT -> BOTTOM RIGHT   Hor Wise----------
                For iHeightIndex = 0 To objBmp.Height - 1
                    For iWidthIndex = 0 To objBmp.Width - 1
                        cColor = objBmp.GetPixel(iWidthIndex, iHeightIndex)
                        ' Only pure white gives "FFFFFF"; any channel below 255 changes the
                        ' string. Alpha is not part of the test.
                        sColorFullCode = Hex(cColor.R) + Hex(cColor.G) + Hex(cColor.B)
                        If sColorFullCode <> "FFFFFF" Then
                            If iHeightIndex = 0 Then
                                Return iHeightIndex
                            Else
                                Return (iHeightIndex - 1)
                            End If
                        End If
                    Next
                Next
            Case 2  '-----------TOP LEFT -> BOTTOM RIGTH   Ver Wise----------
                For iWidthIndex = 0 To objBmp.Width - 1
                    For iHeightIndex = 0 To objBmp.Height - 1
                        cColor = objBmp.GetPixel(iWidthIndex, iHeightIndex)
                        sColorFullCode = Hex(cColor.R) + Hex(cColor.G) + Hex(cColor.B)
                        If sColorFullCode <> "FFFFFF" Then
                            If iWidthIndex = 0 Then
                                Return iWidthIndex
                            Else
                                Return (iWidthIndex - 1)
                            End If
                        End If
                    Next
                Next
            Case 3  '--------BOTTOM RIGHT -> TOP LEFT   Hor Wise-------
                For iHeightIndex = objBmp.Height - 1 To 0 Step -1
                    For iWidthIndex = 0 To objBmp.Width - 1
                        cColor = objBmp.GetPixel(iWidthIndex, iHeightIndex)
                        sColorFullCode = Hex(cColor.R) + Hex(cColor.G) + Hex(cColor.B)
                        If sColorFullCode <> "FFFFFF" Then
                            If iHeightIndex = objBmp.Height - 1 Then
                                ' objBmp.Height equals iHeightIndex + 1 here, so both branches
                                ' give the exclusive bottom bound.
                                Return objBmp.Height
                            Else
                                Return (iHeightIndex + 1)
                            End If
                        End If
                    Next
                Next
            Case 4  '--------BOTTOM RIGHT -> TOP LEFT   Ver Wise-------
                For iWidthIndex = objBmp.Width - 1 To 0 Step -1
                    For iHeightIndex = 0 To objBmp.Height - 1
                        cColor = objBmp.GetPixel(iWidthIndex, iHeightIndex)
                        sColorFullCode = Hex(cColor.R) + Hex(cColor.G) + Hex(cColor.B)
                        If sColorFullCode <> "FFFFFF" Then
                            If iWidthIndex = objBmp.Width - 1 Then
                                Return objBmp.Width
                            Else
                                Return (iWidthIndex + 1)
                            End If
                        End If
                    Next
                Next
        End Select
        Return 0
    End Function

    Private Function Populatedata(ByVal IsLinkedData As Boolean) As Boolean
        ' With no symbol chosen it returns False and loads nothing. That lets the radio handlers
        ' fire before any selection without effect.
        If DrawingName Is Nothing Then
            Return 0
        Else
            If DrawingName.Contains(".dwg") Then
                DrawingName = DrawingName.Replace(".dwg", "")
            End If
        End If
        If IsLinkedData = False Then
            ' The all-models query depends only on the application, the component type and the
            ' drawing unit; the linked query adds the drawing name.
            tempTable = oDataInterface.SelectOrificeData(AppID, ComTypeID, DrawingSettings.DrawingUnit)
        Else
            tempTable = oDataInterface.GetLinkedCompData(ComTypeID, "", "", DrawingName, AppID, DrawingSettings.DrawingUnit)
        End If

        PopulateCompList()
        If LVComp.RowCount = 0 Then
            lblModelresult.Visible = True
        Else
            ' Columns are hidden only when there are rows to check; an empty result shows the "no
            ' model" label instead.
            DeleteBlankColumn()
            LVComp.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
            lblModelresult.Visible = False
        End If
    End Function

    ''' <summary>
    ''' Checks that a symbol exists for the given drawing name. If it does not, the user is told,
    ''' and FAssignOrifice is offered with every orifice symbol. After OK the name chosen (the port
    ''' shape for a port symbol, else the disc shape) is returned; otherwise the name passed in comes
    ''' back unchanged.
    ''' </summary>
    Private Function GetOrifice(ByVal DwgName As String) As String
        Dim oDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim oUtility As New CUtility
        Dim PartitionFilePath As String = oUtility.SymbolLibraryPath + "\Hydraulic Symbols\MenuData\HydraulicGenericData.mdb"
        Dim UnitNumber As Boolean
        Dim cpageData As New SymbolLibraryData(PartitionFilePath)
        Dim cName As String = DwgName
        If cName.Contains(".dwg") Then
            cName = DwgName.Replace(".dwg", "")
        End If
        Dim oResult As DataTable = cpageData.GetSymbolDetailsByDrawingName(cName)
        If oResult.Rows.Count = 0 Then
            MsgBox(resManager.GetString("CouldNotFindOrificeDiscSymbol"), MsgBoxStyle.OkOnly, DialogCaption)
            Dim noOrifice As DataTable = AddOrificeFromList(cpageData)
            ' Shares this form's resource manager with FAssignOrifice before creating it.
            ' A port symbol's disc is saved, and read back, as the port shape; any other as the disc shape.
            FAssignOrifice.SetResourceManager(resManager)
            Dim oAssignOrifice As New FAssignOrifice(DrawingSettings, noOrifice, oDoc, InsertOrificeDisk.IsPortSymbol)
            If oAssignOrifice.ShowDialog() = Windows.Forms.DialogResult.OK Then
                DwgName = If(InsertOrificeDisk.IsPortSymbol, DrawingSettings.OrificePortDiscShapeName, DrawingSettings.OrificeDiscShapeName)
                Return DwgName
            Else
                Return DwgName
            End If
        Else
            Return DwgName
        End If
    End Function


    ''' <summary>
    ''' Returns the ComponentTypeID of the first symbol row matching the name, as a boxed Integer.
    ''' Any failure, including no matching row at Rows(0), returns Nothing.
    ''' </summary>
    Private Function ReturnCompIdbyDWGName(ByVal Dn As String) As Object
        Dim oUtility As New CUtility
        Dim PartitionFilePath As String = oUtility.SymbolLibraryPath + "\Hydraulic Symbols\MenuData\HydraulicGenericData.mdb"
        Try
            Dim cpageData As New SymbolLibraryData(PartitionFilePath)
            Dim cName As String = Dn
            If cName.Contains(".dwg") Then
                cName = Dn.Replace(".dwg", "")
            End If
            Dim oResult As DataTable = cpageData.GetSymbolDetailsByDrawingName(cName)

            Return CInt(oResult.Rows(0).Item("ComponentTypeID"))

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    'Function returns the drawing names and paths of all orifice component types
    Private Function AddOrificeFromList(ByVal cpData As Object) As DataTable
        Try
            Dim oCompData As New ComponentData
            'Getting the Id for the orifice component type group
            Dim ID As Integer = oCompData.GetIdByComponentTypeGroupInternalName("Orifice")
            Dim Oridata As DataTable = oCompData.GetCompTypeIdByCompTypeGroupId(ID)
            Dim oCollection As New Collection
            For Count As Integer = 0 To Oridata.Rows.Count - 1
                oCollection.Add(Oridata.Rows(Count).Item("ComponentTypeID"))
            Next
            Dim oCompTable As DataTable = cpData.GetDwgNameandPathbyCompID(oCollection)
            oCompData.Dispose()
            oCompData = Nothing
            Return oCompTable
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Both radio buttons are hidden, so these handlers fire only when Checked changes in code.
    ''' Each switch raises both handlers, and each reloads the grid.
    ''' </summary>
    Private Sub rbLinkedModels_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbLinkedModels.CheckedChanged
        Populatedata(True)
    End Sub

    Private Sub rbAllModels_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAllModels.CheckedChanged
        Populatedata(False)
    End Sub

    ''' <summary>
    ''' Hides, without removing, every column whose cells in all rows are Nothing, DBNull or the
    ''' empty string. For example, a column blank in all 3 rows gets a count of 3 and is hidden. The
    ''' count is reset for each column.
    ''' </summary>
    Private Sub DeleteBlankColumn()
        Dim blankCount As Integer = 0
        For col As Integer = LVComp.Columns.Count - 1 To 0 Step -1
            For row As Integer = 0 To LVComp.RowCount - 1
                If LVComp.Rows(row).Cells(col).Value Is Nothing OrElse LVComp.Rows(row).Cells(col).Value Is DBNull.Value _
                        OrElse LVComp.Rows(row).Cells(col).Value Is String.Empty Then
                    blankCount = blankCount + 1
                End If
            Next
            If blankCount = LVComp.RowCount Then
                LVComp.Columns(col).Visible = False
            End If
            blankCount = 0
        Next
    End Sub

    Private Sub ListViewSymbol_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewSymbol.SelectedIndexChanged
        ' Only a gain of selection reacts; losing the selection leaves the grid and the enabled OK
        ' button as they were.
        If ListViewSymbol.SelectedItems.Count > 0 Then
            ListViewSymbol_Click(Nothing, Nothing)
            ButSave.Enabled = True
        End If
    End Sub

    Private Sub ListViewSymbol_Click(sender As Object, e As EventArgs) Handles ListViewSymbol.Click
        Dim selItem As ListViewItem

        Try
            ' The Click event can fire with nothing selected, and the Catch turns that into an
            ' early exit.
            selItem = ListViewSymbol.SelectedItems.Item(0)
        Catch
            selItem = Nothing
        End Try

        If selItem Is Nothing Then
            Exit Sub
        Else
            DrawingName = CStr(ListViewSymbol.SelectedItems.Item(0).Tag)
            ' Linked mode reloads on every symbol change. All-models mode reloads only when coming
            ' from a linked load, because that list is the same for every symbol.
            If rbLinkedModels.Checked = True Then
                Populatedata(True)
                linkedSymbol = True
            Else
                If (linkedSymbol = True) Then
                    Populatedata(False)
                End If
                linkedSymbol = False
            End If
        End If

    End Sub
End Class
