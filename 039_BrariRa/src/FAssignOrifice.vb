Imports System.Data
Imports System.Data.OleDb
Imports HydrawControls
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD2024_LicenseCheck

''' <summary>
''' Keeps parallel arrays of drawing name, path and display order, indexed from 1; slot 0 is created
''' empty by the initializer and never filled, so valid indexes run from 1 to getCount().
''' </summary>
Class CDrawingData
    Private mvarDrawingName() As String
    Private mvarDrawingPath() As String
    Private mvarDrawingDispOrder() As Integer
    ''' <summary>
    ''' Number of entries added so far, which is also the highest valid index into the three arrays.
    ''' </summary>
    Private mvarCount As Short

    ''' <summary>
    ''' Sizes each array to one element (index 0) so that the first AddDrawingData call grows them
    ''' to two and writes at index 1.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCount = 0
        ReDim mvarDrawingName(mvarCount)
        ReDim mvarDrawingPath(mvarCount)
        ReDim mvarDrawingDispOrder(mvarCount)
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Grows all three arrays by one with ReDim Preserve and writes the new entry at the new last
    ''' index, keeping the arrays aligned; for example, the third call stores at index 3.
    ''' </summary>
    Public Sub AddDrawingData(ByVal oDrawingName As String, ByVal oPath As String, Optional ByVal oDispOrder As Integer = 0)
        mvarCount = mvarCount + 1
        ReDim Preserve mvarDrawingName(mvarCount)
        ReDim Preserve mvarDrawingPath(mvarCount)
        ReDim Preserve mvarDrawingDispOrder(mvarCount)
        mvarDrawingName(mvarCount) = oDrawingName
        mvarDrawingPath(mvarCount) = oPath
        mvarDrawingDispOrder(mvarCount) = oDispOrder
    End Sub
    Public Function getDrawingName(ByVal Index As Short) As String
        Return mvarDrawingName(Index)
    End Function
    Public Function getDrawingPath(ByVal Index As Short) As String
        Return mvarDrawingPath(Index)
    End Function
    ''' <summary>
    ''' The stored Integer is returned converted to a String.
    ''' </summary>
    Public Function getDisplayOrder(ByVal Index As Short) As String
        Return mvarDrawingDispOrder(Index)
    End Function
    Public Function getCount() As Short

        getCount = mvarCount
    End Function

End Class
''' <summary>
''' Dialog that lists orifice disc symbols as thumbnails and, on Assign, writes the chosen symbol's
''' drawing file name into the drawing settings and saves them to the document.
''' </summary>
Public Class FAssignOrifice
    Private DrawingSettings As HyDrawCAD2024_Utility.Settings
    Private AppName As String
    Private oDataInterface As TalvaBex.ComponentData
    Private oLibPath As String

    ''' <summary>
    ''' Symbol rows passed to the constructor, read once by the Load handler to fill the list; each
    ''' row needs "DrawingName" and "Path" columns.
    ''' </summary>
    Dim temp As DataTable
    Private mvarDoc As Document
    ''' <summary>
    ''' Picks which settings property receives the chosen symbol when the port-symbol branch is
    ''' taken in BtnAssign_Click.
    ''' </summary>
    Private IsPortShape As Boolean

    ''' <summary>
    ''' Shared by all instances, so SetResourceManager must be called before the first dialog is
    ''' constructed, because the constructor uses it to localize the controls.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Only stores its arguments and localizes the controls; reading the table and building the
    ''' thumbnails wait until the form loads.
    ''' </summary>
    Public Sub New(ByVal oDrawingSettings As HyDrawCAD2024_Utility.Settings, ByVal Dt As DataTable, ByVal acDoc As Document, ByVal oIsPortShape As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        DrawingSettings = oDrawingSettings

        temp = Dt
        mvarDoc = acDoc
        IsPortShape = oIsPortShape

        ' Add any initialization after the InitializeComponent() call. 'for localization purpose
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub
    ''' <summary>
    ''' Cancelling closes the dialog without changing DrawingSettings or saving anything.
    ''' </summary>
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub FAssignOrifice_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Scales the form size for the current screen DPI; at 120 DPI the width becomes 419 × 1.25
        ' = 523.75, which is rounded to 524 when assigned.
        Me.Width = ChangeDimValueAccordingToDPI(419, Me)
        Me.Height = ChangeDimValueAccordingToDPI(285, Me)
        ' Starting with no selection keeps Assign disabled, as set in the designer, until the user
        ' picks exactly one symbol.
        ListView1.SelectedItems.Clear()
        PopulateOrificeFromDB(temp)
    End Sub
    ''' <summary>
    ''' Copies the table rows into a CDrawingData, packs each one into a "path@name@subfolder"
    ''' string and hands the array to DisplaySymbols, which splits these strings back into their
    ''' three parts.
    ''' </summary>
    Private Sub PopulateOrificeFromDB(ByVal menuDataTable As DataTable)
        Dim oCUtility As HyDrawCAD2024_Utility.CUtility = New HyDrawCAD2024_Utility.CUtility()
        Dim oDrawingData As CDrawingData = New CDrawingData()

        ' A missing table leaves the count at zero, so no symbols are displayed.
        If (Not menuDataTable Is Nothing) Then
            For Row As Integer = 0 To menuDataTable.Rows.Count - 1
                oDrawingData.AddDrawingData(menuDataTable.Rows(Row).Item("DrawingName"), menuDataTable.Rows(Row).Item("Path"))
            Next Row
        End If
        menuDataTable = Nothing

        Dim clientFolder As String = oCUtility.SymbolLibraryPath + "\Hydraulic Symbols\Symbols"

        Dim pipeSymbolNames() As String
        Dim pipedrawingName As String
        Dim pipeNameIndex As Integer
        Dim oGenDBComp As TalvaBex.HyDrawGenData

        pipeSymbolNames = Nothing
        oGenDBComp = New TalvaBex.HyDrawGenData()
        Try
            ' CDrawingData indexes from 1, so the loop below runs from 1 to the count while the
            ' string array fills from 0.
            If oDrawingData.getCount() <> 0 Then
                Dim pipesymbolnameIndex As Integer = 0
                Dim pipeMaxCount As Integer = oDrawingData.getCount()

                For pipeNameIndex = 1 To pipeMaxCount
                    pipedrawingName = oDrawingData.getDrawingName(pipeNameIndex)
                    ' Each pass grows the array to one slot beyond the current entry, so the
                    ' finished array always ends with one unused Nothing element; DisplaySymbols
                    ' depends on this and stops at Length - 2.
                    ReDim Preserve pipeSymbolNames(pipesymbolnameIndex + 1)
                    ' The "@" separator means a path or name that itself contains "@" would shift
                    ' the fields that DisplaySymbols reads by position.
                    pipeSymbolNames(pipesymbolnameIndex) = oDrawingData.getDrawingPath(pipeNameIndex) & "@" & pipedrawingName & "@" & "\Hydraulic Symbols\Symbols"
                    pipesymbolnameIndex = pipesymbolnameIndex + 1
                Next
                Me.DisplaySymbols(oCUtility.SymbolLibraryPath, pipeSymbolNames)
            Else

            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        Finally
            ' Any exception raised while reading rows or drawing thumbnails is reported by the
            ' Catch, and the list shows whatever was added before the failure.
            If Not oGenDBComp Is Nothing Then
                oGenDBComp.Dispose()
                oGenDBComp = Nothing
            End If
        End Try

        oCUtility = Nothing
    End Sub
    ''' <summary>
    ''' Makes two passes over the packed names: the first finds one common thumbnail size from the
    ''' trimmed images, and the second draws every image into a bitmap of that size and adds one
    ''' list item per entry, with the symbol name as its Tag.
    ''' </summary>
    Private Sub DisplaySymbols(ByVal LibrarayPath As String, ByVal symbolsNames() As String)

        Dim imagepath As String
        Dim imagePath1 As String
        Dim fs As System.IO.FileStream
        Dim Col As System.Windows.Forms.ListViewItem
        Dim ImageNameSplit() As String

        ListView1.Items.Clear()
        ' A single-element array holds only the trailing unused slot, so there is nothing to show.
        If symbolsNames.Length = 1 Then
            Exit Sub
        End If
        Dim ImageList1 As ImageList
        ImageList1 = New ImageList()
        Dim i As Integer
        ' Thumbnails are never smaller than 48×48, even when every trimmed image is smaller.
        Dim maxWidth As Integer = 48
        Dim maxHeight As Integer = 48
        Dim actualWidth As Integer = 0
        Dim actualHeight As Integer = 0
        ImageList1.ColorDepth = ColorDepth.Depth32Bit

        'Setting image height and width of all images same
        For i = 0 To symbolsNames.Length - 2
            ' The last element is the unused slot left by the ReDim in PopulateOrificeFromDB,
            ' which is why the loop stops at Length - 2.
            If Not symbolsNames(i) Is Nothing Then
                ImageNameSplit = symbolsNames(i).Split("@")
                imagepath = LibrarayPath & ImageNameSplit(2).Trim

                ' With Path "P" and name "N" the file is <library>\Hydraulic
                ' Symbols\Symbols\P\Pgif\N.gif; with a blank Path it is <library>\Hydraulic
                ' Symbols\Symbols\gif\N.gif.
                If (ImageNameSplit(0).Trim <> String.Empty) Then
                    imagePath1 = imagepath & "\" & ImageNameSplit(0) & "\" & ImageNameSplit(0) & "gif\" & ImageNameSplit(1) & ".gif"
                Else
                    imagePath1 = imagepath & "\gif\" & ImageNameSplit(1) & ".gif"
                End If
                If (System.IO.File.Exists(imagePath1)) Then
                    fs = New System.IO.FileStream(imagePath1, System.IO.FileMode.Open, IO.FileAccess.Read)
                    Dim OrgImage As System.Drawing.Image = Image.FromStream(fs)
                    Dim img As System.Drawing.Image = RemoveWhiteSpaceFromImage(OrgImage)
                    fs.Close()
                    fs.Dispose()
                    OrgImage.Dispose()

                    actualWidth = img.Width
                    actualHeight = img.Height
                    ' Each dimension is capped at 256 because an ImageList does not accept an
                    ' ImageSize larger than 256.
                    If (actualWidth > 256) Then actualWidth = 256
                    If (actualHeight > 256) Then actualHeight = 256
                    If (actualWidth > maxWidth) Then maxWidth = actualWidth
                    If (actualHeight > maxHeight) Then maxHeight = actualHeight
                    img.Dispose()

                Else
                End If
            End If
        Next
        ' For example, trimmed images of 40×30 and 300×60 give a common size of 256×60.
        ImageList1.ImageSize = New Size(maxWidth, maxHeight)


        For i = 0 To symbolsNames.Length - 2
            If Not symbolsNames(i) Is Nothing Then
                ImageNameSplit = symbolsNames(i).Split("@")
                imagepath = LibrarayPath & ImageNameSplit(2).Trim
                If (ImageNameSplit(0).Trim <> String.Empty) Then
                    imagePath1 = imagepath & "\" & ImageNameSplit(0) & "\" & ImageNameSplit(0) & "gif\" & ImageNameSplit(1) & ".gif"
                Else
                    imagePath1 = imagepath & "\gif\" & ImageNameSplit(1) & ".gif"
                End If
                If (System.IO.File.Exists(imagePath1)) Then
                    fs = New System.IO.FileStream(imagePath1, System.IO.FileMode.Open, IO.FileAccess.Read)
                    Dim OrgImage As System.Drawing.Image = Image.FromStream(fs)
                    Dim img As System.Drawing.Image = RemoveWhiteSpaceFromImage(OrgImage)

                    fs.Close()
                    fs.Dispose()
                    OrgImage.Dispose()

                    'Creating fit bitmap and drawing resized image
                    Dim bitmap As New Bitmap(maxWidth, maxHeight)
                    Dim graphic As Graphics = Graphics.FromImage(bitmap)
                    ' An image that fits inside the common size is drawn unscaled at the top-left
                    ' corner, with the rest of the bitmap left blank.
                    If (img.Width <= maxWidth And img.Height <= maxHeight) Then
                        graphic.DrawImage(img, 0, 0)
                    Else
                        ' Uses the smaller of the two ratios so the aspect ratio is kept; a 300×60
                        ' image in a 256×48 cell gives factors 0.853 and 0.8, so it is drawn at
                        ' 239×47.
                        Dim factor As Double = maxWidth / img.Width
                        Dim factor2 As Double = maxHeight / img.Height
                        If factor > factor2 Then factor = factor2
                        graphic.DrawImage(img, 0, 0, CInt(img.Width * factor) - 1, CInt(img.Height * factor) - 1)
                    End If

                    graphic.Dispose()
                    ImageList1.Images.Add(bitmap)
                    img.Dispose()
                    ' The image index i matches the position of the bitmap just added, as long as
                    ' every earlier entry also added exactly one image.
                    Col = New System.Windows.Forms.ListViewItem("", i)
                    ' The Tag holds the bare symbol name, which BtnAssign_Click reads and turns
                    ' into "<name>.dwg".
                    Col.Tag = ImageNameSplit(1)
                    Col.Text = String.Empty
                    ListView1.Items.Add(Col)
                Else
                    Dim img As System.Drawing.Image
                    ' When the gif is missing, a placeholder image is shown at its natural size,
                    ' but the item still carries the symbol name, so it can still be assigned.
                    img = My.Resources.MissingSymbol
                    Dim bitmap As New Bitmap(maxWidth, maxHeight)
                    Dim graphic As Graphics = Graphics.FromImage(bitmap)
                    graphic.DrawImage(img, New Point(0, 0))
                    graphic.Dispose()

                    ImageList1.Images.Add(bitmap)
                    Col = New System.Windows.Forms.ListViewItem("", i)
                    Col.Tag = ImageNameSplit(1)
                    Col.Text = String.Empty
                    ListView1.Items.Add(Col)
                End If
            End If
        Next
        ListView1.LargeImageList = ImageList1
    End Sub
    ''' <summary>
    ''' Trims the border around the drawing by finding the first and last non-white row and column
    ''' on a copy of the image, then cloning that area.
    ''' </summary>
    Private Function RemoveWhiteSpaceFromImage(ByVal myImage As System.Drawing.Image) As System.Drawing.Bitmap
        Dim myNewBitmap As New Bitmap(myImage)

        ' Type 3 returns the bottom edge and type 1 the top edge, despite the variable names;
        ' types 2 and 4 give the left and right edges.
        Dim YTop As Integer = GetNonWhitePixel(myNewBitmap, 3)
        Dim XLeft As Integer = GetNonWhitePixel(myNewBitmap, 2)
        Dim XRight As Integer = GetNonWhitePixel(myNewBitmap, 1)
        Dim YBottom As Integer = GetNonWhitePixel(myNewBitmap, 4)
        Dim CropImage As System.Drawing.Rectangle
        Try
            ' X and Y are the left and top edges, and width and height are right minus left and
            ' bottom minus top; if the first non-white pixel is at column 10 and the last at
            ' column 30, x is 9 and the width is 22.
            CropImage = New Rectangle(XLeft, XRight, YBottom - XLeft, YTop - XRight)
            Dim CroppedImage As System.Drawing.Bitmap = myNewBitmap.Clone(CropImage, myNewBitmap.PixelFormat)
            myNewBitmap.Dispose()
            Return CroppedImage
        Catch ex As Exception
            ' An all-white image makes every scan return 0, which produces a zero-size rectangle;
            ' whenever Clone throws, the untrimmed copy is returned.
            Return myNewBitmap
        End Try
    End Function
    ''' <summary>
    ''' Returns an edge position for the side chosen by iPixelType: 1 is the top row, 2 the left
    ''' column, 3 the bottom row and 4 the right column; a bitmap with no non-white pixel returns 0.
    ''' </summary>
    Function GetNonWhitePixel(ByVal objBmp As Bitmap, ByVal iPixelType As Integer) As Integer

        Dim color As Color
        Dim irow As Integer
        Dim icolumn As Integer

        'Case 2 : 4 : Check from left and right
        'Case 1 : 3 : Check from top and bottom
        Select Case iPixelType
            Case 1
                For irow = 0 To objBmp.Height - 1
                    For icolumn = 0 To objBmp.Width - 1
                        color = objBmp.GetPixel(icolumn, irow)
                        ' Hex gives "FF" only for 255, so the text equals "FFFFFF" only when R, G
                        ' and B are all 255; alpha is ignored, so a transparent pixel counts as
                        ' white only if its RGB is white.
                        If ((Hex(color.R) & Hex(color.G) & Hex(color.B)) <> "FFFFFF") Then
                            If irow = 0 Then
                                Return irow
                            End If
                            ' Stepping one row back leaves a one-pixel margin above the content,
                            ' unless the content already starts on row 0.
                            Return irow - 1
                        End If
                    Next
                Next
            Case 2
                For icolumn = 0 To objBmp.Width - 1
                    For irow = 0 To objBmp.Height - 1
                        color = objBmp.GetPixel(icolumn, irow)
                        If ((Hex(color.R) & Hex(color.G) & Hex(color.B)) <> "FFFFFF") Then
                            If icolumn = 0 Then
                                Return icolumn
                            End If
                            Return icolumn - 1
                        End If
                    Next
                Next
            Case 3
                For irow = objBmp.Height - 1 To 0 Step -1
                    For icolumn = 0 To objBmp.Width - 1
                        color = objBmp.GetPixel(icolumn, irow)
                        If ((Hex(color.R) & Hex(color.G) & Hex(color.B)) <> "FFFFFF") Then
                            ' The value returned is one past the last non-white row, so that
                            ' subtracting the top edge gives a height that covers it; content
                            ' touching the last row returns Height.
                            If irow = objBmp.Height - 1 Then
                                Return objBmp.Height
                            End If
                            Return irow + 1
                        End If
                    Next
                Next
            Case 4
                For icolumn = objBmp.Width - 1 To 0 Step -1
                    For irow = 0 To objBmp.Height - 1
                        color = objBmp.GetPixel(icolumn, irow)
                        If ((Hex(color.R) & Hex(color.G) & Hex(color.B)) <> "FFFFFF") Then
                            If icolumn = objBmp.Width - 1 Then
                                Return objBmp.Width
                            End If
                            Return icolumn + 1
                        End If
                    Next
                Next
        End Select
        ' Also reached for any iPixelType other than 1 to 4.
        Return 0
    End Function
    ''' <summary>
    ''' Assign is enabled only while exactly one item is selected, which lets BtnAssign_Click read
    ''' SelectedItems(0) without checking.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        If (ListView1.SelectedItems.Count = 1) Then
            BtnAssign.Enabled = True
        Else
            BtnAssign.Enabled = False
        End If

    End Sub
    Private Sub BtnAssign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAssign.Click
        Dim mSymbolName As String
        Dim mShapeType As String


        mSymbolName = CType(ListView1.SelectedItems().Item(0).Tag, String)

        ' The port name is written only when InsertOrificeDisk.IsPortSymbol is true and the dialog
        ' was opened for the port shape; every other case sets the standard orifice disc name.
        If (InsertOrificeDisk.IsPortSymbol) Then
            If (IsPortShape) Then
                DrawingSettings.OrificePortDiscShapeName = mSymbolName & ".dwg"
            Else
                DrawingSettings.OrificeDiscShapeName = mSymbolName & ".dwg"
            End If
        Else
            DrawingSettings.OrificeDiscShapeName = mSymbolName & ".dwg"
        End If

        'save data
        HyDrawCAD2024_Utility.CUtility.SaveData(DrawingSettings, mvarDoc)

        ' Returns OK only after the settings have been saved to the document.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Multiplies a size by the form's horizontal DPI divided by 96; the same horizontal factor is
    ''' used for heights too.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentForm As System.Windows.Forms.Form) As Double
        Try
            If CurrentForm IsNot Nothing Then
                Dim oGraphics As Graphics = CurrentForm.CreateGraphics()
                Dim lfdpiX As Double = oGraphics.DpiX / 96
                ChangeDimValueAccordingToDPI = Value * lfdpiX
                oGraphics.Dispose()
            Else
                ' Without a form there is no DPI to read, so the value is returned unscaled.
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Exception

        End Try
    End Function

End Class
