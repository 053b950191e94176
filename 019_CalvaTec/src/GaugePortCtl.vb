Imports HyDrawCAD2024_Utility
Imports VestLocalization
Imports System.IO
Imports System

''' <summary>
''' Lets the user choose gauge-port settings and fills itself from the shared configuration in
''' CommonFunc.oConfig. LoadGaugePortSettings is the entry point. It stores the settings, fills the
''' port-type list from the lazily created ExternalPortData object and builds the open and plugged
''' symbol lists. It then writes the stored distances, prefix, type and size back into the controls.
''' Choosing a type rebuilds the size list for that type and the drawing unit, so oSettings must be
''' set before any type is selected; the data object lives as long as the control and is disposed
''' with it.
''' </summary>
Public Class GaugePortCtl
    ''' <summary>
    ''' Set in the constructor; supplies the localized message shown when a distance box holds
    ''' non-numeric text.
    ''' </summary>
    Dim resManager As ResManager
    ''' <summary>
    ''' Created on first use by GetExternalPortDataObject and shared by the type and size lookups;
    ''' released in GaugePortCtl_Disposed.
    ''' </summary>
    Dim oPortData As TalvaBex.ExternalPortData
    ''' <summary>
    ''' Assigned at the start of LoadGaugePortSettings; the type-change handler reads its
    ''' DrawingUnit, so it must be set before the type combo's selection changes.
    ''' </summary>
    Public oSettings As HyDrawCAD2024_Utility.Settings

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Created only after InitializeComponent, so the Controls collection passed next already
        ' holds every designer control.
        resManager = New ResManager
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

        ' Add any initialization after the InitializeComponent() call.
    End Sub
    ''' <summary>
    ''' Lazy accessor: the first call creates the data object and later calls return the same one,
    ''' so the type and size lookups query one instance.
    ''' </summary>
    Private Function GetExternalPortDataObject() As TalvaBex.ExternalPortData
        If oPortData Is Nothing Then oPortData = New TalvaBex.ExternalPortData()
        Return oPortData
    End Function
    ''' <summary>
    ''' Clears and refills the type list from the first column of each row of the port-type table; a
    ''' Nothing table leaves the list empty.
    ''' </summary>
    Public Sub PopulatePortTypeList()
        cmbGaugePortType.Items.Clear()
        Dim dTable As DataTable = GetExternalPortDataObject.GetPortType

        If Not dTable Is Nothing Then
            For intVar As Integer = 0 To dTable.Rows.Count - 1
                cmbGaugePortType.Items.Add(dTable.Rows(intVar).Item(0))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the size list whenever the selected type changes, looking sizes up by the type's
    ''' text and oSettings.DrawingUnit, so the sizes follow the current unit system. Sizes are
    ''' stored as strings from the PortSize column, and when any sizes come back the first one is
    ''' selected so the size combo is not left blank.
    ''' </summary>
    Private Sub cmbGaugePortType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbGaugePortType.SelectedIndexChanged
        cmbGaugePortSize.Items.Clear()
        Dim oPort As TalvaBex.ExternalPortData
        oPort = GetExternalPortDataObject()
        Dim dTable As DataTable = GetExternalPortDataObject.GetPortSizeForPortType(cmbGaugePortType.Text, oSettings.DrawingUnit)

        If Not dTable Is Nothing Then
            For intVar As Integer = 0 To dTable.Rows.Count - 1
                cmbGaugePortSize.Items.Add(dTable.Rows(intVar)("PortSize").ToString)
            Next
            If cmbGaugePortSize.Items.Count > 0 Then cmbGaugePortSize.SelectedIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' Builds the open-port symbol list, then the plugged-port list, from the same shape keywords.
    ''' Each keyword is matched against CheckedPorts upper-cased, so case and order do not matter;
    ''' for example "circle,Square" enables both shapes. An entry is added only if its GIF exists in
    ''' the symbol library, but its preview is drawn from the embedded resource. Each path list is
    ''' kept in the same order as its combo's items and handed to the matching PortUserControl.
    ''' </summary>
    Public Sub PopulateGaugePortImage(ByVal CheckedPorts As String)
        Dim oUtility As CUtility = New CUtility
        Dim strPortPath As List(Of String) = New List(Of String)
        Dim NoteImage As ComboImage
        Dim timg As Image
        Dim bmp As Bitmap
        Dim g As Graphics
        ' Preview canvas size; images are drawn at their own size from the top-left corner, so
        ' anything larger than 48 pixels is cropped.
        Dim imgcopyWidth As Integer = 48
        Dim imgCopyHeight As Integer = 48
        With CmbOpenPort
            .Items.Clear()
            .DrawMode = DrawMode.OwnerDrawVariable
            ' Fixed row height for the 48-pixel previews; the DrawItem handlers place each image
            ' 13 pixels below the row top.
            .ItemHeight = 50
            If CheckedPorts.ToUpperInvariant.Contains("CIRCLE") Then
                If File.Exists(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Circle.gif") Then
                    timg = My.Resources._00148Circle_modify
                    bmp = New Bitmap(imgcopyWidth, imgCopyHeight)
                    g = Graphics.FromImage(bmp)
                    g.DrawImage(timg, New Point(0, 0))
                    g.Dispose()
                    bmp.MakeTransparent()
                    NoteImage = New ComboImage("00148Circle", bmp)
                    .Items.Add(NoteImage)
                    strPortPath.Add(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Circle.gif")
                End If
            End If

            If CheckedPorts.ToUpperInvariant.Contains("OVAL") Then
                If File.Exists(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Elipse.gif") Then
                    timg = My.Resources._00148DElipse_modify
                    bmp = New Bitmap(imgcopyWidth, imgCopyHeight)
                    g = Graphics.FromImage(bmp)
                    g.DrawImage(timg, New Point(0, 0))
                    g.Dispose()
                    bmp.MakeTransparent()
                    NoteImage = New ComboImage("00148Elipse", bmp)
                    .Items.Add(NoteImage)
                    strPortPath.Add(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Elipse.gif")
                End If
            End If

            If CheckedPorts.ToUpperInvariant.Contains("RECTANGLE") Then
                If File.Exists(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Rectangle.gif") Then
                    timg = My.Resources._00148Rectangle_modify
                    bmp = New Bitmap(imgcopyWidth, imgCopyHeight)
                    g = Graphics.FromImage(bmp)
                    g.DrawImage(timg, New Point(0, 0))
                    g.Dispose()
                    bmp.MakeTransparent()
                    NoteImage = New ComboImage("00148Rectangle", bmp)
                    .Items.Add(NoteImage)
                    strPortPath.Add(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Rectangle.gif")
                End If
            End If

            If CheckedPorts.ToUpperInvariant.Contains("SQUARE") Then
                If File.Exists(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Square.gif") Then
                    timg = My.Resources._00148Square_modify
                    bmp = New Bitmap(imgcopyWidth, imgCopyHeight)
                    g = Graphics.FromImage(bmp)
                    g.DrawImage(timg, New Point(0, 0))
                    g.Dispose()
                    bmp.MakeTransparent()
                    NoteImage = New ComboImage("00148Square", bmp)
                    .Items.Add(NoteImage)
                    strPortPath.Add(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Square.gif")
                End If
            End If
            If CheckedPorts.ToUpperInvariant.Contains("LINE") Then
                If File.Exists(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148D Line.gif") Then
                    timg = My.Resources._00148D_Line_modify
                    bmp = New Bitmap(imgcopyWidth, imgCopyHeight)
                    g = Graphics.FromImage(bmp)
                    g.DrawImage(timg, New Point(0, 0))
                    g.Dispose()
                    bmp.MakeTransparent()
                    NoteImage = New ComboImage("00148D Line", bmp)
                    .Items.Add(NoteImage)
                    strPortPath.Add(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148D Line.gif")
                End If
            End If
            ' Custom symbols come straight from the GIF files in the Custom\gif folder rather than
            ' from resources, one entry per file. The item name is the file name without ".gif",
            ' so "Valve.gif" becomes "Valve"; a missing folder adds nothing.
            If CheckedPorts.ToUpperInvariant.Contains("CUSTOM") Then
                Dim path As String = CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\Custom\gif"
                If Directory.Exists(path) Then
                    Dim di As DirectoryInfo = New DirectoryInfo(path)
                    Dim filearr() As System.IO.FileInfo = di.GetFiles("*.gif")
                    For i As Integer = 0 To filearr.Length - 1
                        timg = Image.FromFile(filearr(i).FullName)
                        bmp = New Bitmap(imgcopyWidth, imgCopyHeight)
                        g = Graphics.FromImage(bmp)
                        g.DrawImage(timg, New Point(0, 0))
                        g.Dispose()
                        timg.Dispose()
                        bmp.MakeTransparent()
                        ' Replace is case-sensitive, so a file named "Valve.GIF" keeps its
                        ' extension in the item name, while its full path is still recorded.
                        NoteImage = New ComboImage(filearr(i).Name.Replace(".gif", ""), bmp)
                        .Items.Add(NoteImage)
                        strPortPath.Add(filearr(i).FullName)
                    Next
                End If
            End If
            ' The DrawItem handlers below paint each item's Image themselves rather than any
            ' display text.
            .DisplayMember = "Image"
            .ValueMember = "Text"
        End With
        ' The panel takes the combo's current height before the combo is docked to fill it, so the
        ' two match.
        PanelOpen.Height = CmbOpenPort.Height
        CmbOpenPort.Dock = DockStyle.Fill
        ' ImageList is assigned before PopulatePorts is called, so the control already holds the
        ' paths in the same order as the combo items.
        OpenPortUserControl.ImageList = strPortPath
        OpenPortUserControl.PopulatePorts()

        'Close Port
        strPortPath = New List(Of String)
        ' A fresh path list is used for the plugged symbols, whose files carry a trailing 1 (for
        ' example 00148Circle1.gif), so the open list handed over above is left as it was.
        With CmbClosePort
            .Items.Clear()
            .DrawMode = DrawMode.OwnerDrawVariable
            .ItemHeight = 50
            If CheckedPorts.ToUpperInvariant.Contains("CIRCLE") Then
                If File.Exists(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Circle1.gif") Then
                    timg = My.Resources._00148Circle1_modify
                    bmp = New Bitmap(imgcopyWidth, imgCopyHeight)
                    g = Graphics.FromImage(bmp)
                    g.DrawImage(timg, New Point(0, 0))
                    g.Dispose()
                    bmp.MakeTransparent()
                    NoteImage = New ComboImage("00148Circle1", bmp)
                    .Items.Add(NoteImage)
                    strPortPath.Add(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Circle1.gif")
                End If
            End If
            If CheckedPorts.ToUpperInvariant.Contains("OVAL") Then
                If File.Exists(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Elipse1.gif") Then
                    timg = My.Resources._00148Elipse1_modify
                    bmp = New Bitmap(imgcopyWidth, imgCopyHeight)
                    g = Graphics.FromImage(bmp)
                    g.DrawImage(timg, New Point(0, 0))
                    g.Dispose()
                    bmp.MakeTransparent()
                    NoteImage = New ComboImage("00148Elipse1", bmp)
                    .Items.Add(NoteImage)
                    strPortPath.Add(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Elipse1.gif")
                End If
            End If
            If CheckedPorts.ToUpperInvariant.Contains("RECTANGLE") Then
                If File.Exists(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Rectangle1.gif") Then
                    timg = My.Resources._00148Rectangle1_modify
                    bmp = New Bitmap(imgcopyWidth, imgCopyHeight)
                    g = Graphics.FromImage(bmp)
                    g.DrawImage(timg, New Point(0, 0))
                    g.Dispose()
                    bmp.MakeTransparent()
                    NoteImage = New ComboImage("00148Rectangle1", bmp)
                    .Items.Add(NoteImage)
                    strPortPath.Add(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Rectangle1.gif")
                End If
            End If
            If CheckedPorts.ToUpperInvariant.Contains("SQUARE") Then
                If File.Exists(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Square1.gif") Then
                    timg = My.Resources._00148Square1_modify
                    bmp = New Bitmap(imgcopyWidth, imgCopyHeight)
                    g = Graphics.FromImage(bmp)
                    g.DrawImage(timg, New Point(0, 0))
                    g.Dispose()
                    bmp.MakeTransparent()
                    NoteImage = New ComboImage("00148Square1", bmp)
                    .Items.Add(NoteImage)
                    strPortPath.Add(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Square1.gif")
                End If
            End If
            If CheckedPorts.ToUpperInvariant.Contains("LINE") Then
                If File.Exists(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148D Line1.gif") Then
                    timg = My.Resources._00148D_Line1_modify
                    bmp = New Bitmap(imgcopyWidth, imgCopyHeight)
                    g = Graphics.FromImage(bmp)
                    g.DrawImage(timg, New Point(0, 0))
                    g.Dispose()
                    bmp.MakeTransparent()
                    NoteImage = New ComboImage("00148D Line1", bmp)
                    .Items.Add(NoteImage)
                    strPortPath.Add(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148D Line1.gif")
                End If
            End If
            ' Plugged custom entries reuse the same Custom\gif files as the open list, so each
            ' custom symbol appears in both lists.
            If CheckedPorts.ToUpperInvariant.Contains("CUSTOM") Then
                Dim path As String = CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\Custom\gif"
                If Directory.Exists(path) Then
                    Dim di As DirectoryInfo = New DirectoryInfo(path)
                    Dim filearr() As System.IO.FileInfo = di.GetFiles("*.gif")
                    For i As Integer = 0 To filearr.Length - 1
                        timg = Image.FromFile(filearr(i).FullName)
                        bmp = New Bitmap(imgcopyWidth, imgCopyHeight)
                        g = Graphics.FromImage(bmp)
                        g.DrawImage(timg, New Point(0, 0))
                        g.Dispose()
                        timg.Dispose()
                        bmp.MakeTransparent()
                        NoteImage = New ComboImage(filearr(i).Name.Replace(".gif", ""), bmp)
                        .Items.Add(NoteImage)
                        strPortPath.Add(filearr(i).FullName)
                    Next
                End If
            End If
            .DisplayMember = "Image"
            .ValueMember = "Text"
        End With
        PanelClose.Height = CmbClosePort.Height

        CmbClosePort.Dock = DockStyle.Fill
        ' Same order rule as the open list: the paths match the plugged combo's items index for
        ' index.
        ClosePortUserControl.ImageList = strPortPath
        ClosePortUserControl.PopulatePorts()
    End Sub
    ''' <summary>
    ''' Index is -1 when there is no item to draw, so only real items are painted; every item must
    ''' be a ComboImage or the cast throws. The image is drawn at its own size, 10 pixels right and
    ''' 13 down from the row corner, with no text.
    ''' </summary>
    Private Sub CmbOpenPort_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles CmbOpenPort.DrawItem
        If e.Index > -1 Then
            Dim imageAndTextItem As ComboImage = CType(CmbOpenPort.Items(e.Index), ComboImage)
            e.DrawBackground()
            e.Graphics.DrawImage(imageAndTextItem.Image, e.Bounds.Left + 10, e.Bounds.Top + 13)
        End If
    End Sub
    ''' <summary>
    ''' Same drawing as the open combo, reading from the plugged combo's items.
    ''' </summary>
    Private Sub CmbClosePort_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles CmbClosePort.DrawItem
        If e.Index > -1 Then
            Dim imageAndTextItem As ComboImage = CType(CmbClosePort.Items(e.Index), ComboImage)
            e.DrawBackground()
            e.Graphics.DrawImage(imageAndTextItem.Image, e.Bounds.Left + 10, e.Bounds.Top + 13)
        End If
    End Sub
    ''' <summary>
    ''' Moves focus off the combo onto the panel when the pointer leaves it.
    ''' </summary>
    Private Sub CmbOpenPort_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbOpenPort.MouseLeave
        PanelOpen.Focus()

    End Sub
    Private Sub CmbClosePort_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbClosePort.MouseLeave
        PanelClose.Focus()
    End Sub
    ''' <summary>
    ''' Despite its name, this handles SelectionChangeCommitted, which fires only when the user
    ''' commits a choice, not when code sets the selection; focus then moves to the panel.
    ''' </summary>
    Private Sub CmbOpenPort_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbOpenPort.SelectionChangeCommitted
        PanelOpen.Focus()
    End Sub
    ''' <summary>
    ''' Handles SelectionChangeCommitted like the open-port handler, moving focus to the plugged
    ''' panel.
    ''' </summary>
    Private Sub CmbClosePort_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbClosePort.SelectionChangeCommitted
        PanelClose.Focus()

    End Sub


    ''' <summary>
    ''' Clearing the field means a later GetExternalPortDataObject call would build a new object
    ''' rather than return the disposed one.
    ''' </summary>
    Private Sub GaugePortCtl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If oPortData IsNot Nothing Then oPortData.Dispose()
        oPortData = Nothing
    End Sub

    ''' <summary>
    ''' Runs on every change, including when LoadGaugePortSettings writes the stored value; empty
    ''' text is allowed so the box can be cleared. For example "2.5" passes, while "2.5x" shows the
    ''' message and selects the text so the next keystroke replaces it.
    ''' </summary>
    Private Sub TxtDstfrmPort_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtDstfrmPort.TextChanged
        If TxtDstfrmPort.Text <> String.Empty Then
            If Not IsNumeric(TxtDstfrmPort.Text) Then
                MsgBox(resManager.GetString("EnterNumericValue"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                TxtDstfrmPort.SelectAll()
                TxtDstfrmPort.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same check as the distance-from-port box: empty text passes, and non-numeric text shows the
    ''' localized message and reselects the text.
    ''' </summary>
    Private Sub TxtConnDist_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtConnDist.TextChanged
        If TxtConnDist.Text <> String.Empty Then
            If Not IsNumeric(TxtConnDist.Text) Then
                MsgBox(resManager.GetString("EnterNumericValue"), MsgBoxStyle.OkOnly, CommonFunc.msgCaption)
                TxtConnDist.SelectAll()
                TxtConnDist.Focus()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shrinks an image by the ratio of the screen DPI to 96. For example, at 144 DPI the ratio is
    ''' 1.5 and a 48 by 48 image becomes 32 by 32. If anything throws, the function ends without
    ''' returning a bitmap.
    ''' </summary>
    Private Function ScaleImageDown(ByVal image As Image) As Image
        Try
            Dim ratio As Single
            Using gDpi = Me.CreateGraphics()
                ratio = gDpi.DpiX / 96
            End Using
            Dim size = ScaleSizeDown(image.Size, ratio)
            Dim result As New Bitmap(size.Width, size.Height)
            Using g = Graphics.FromImage(result)
                Dim mode = Drawing2D.InterpolationMode.HighQualityBicubic
                ' At twice the base DPI or more, nearest-neighbour sampling copies source pixels
                ' without blending; below that, bicubic smoothing is used.
                If ratio >= 2 Then
                    mode = Drawing2D.InterpolationMode.NearestNeighbor
                End If
                g.InterpolationMode = mode
                g.DrawImage(image, New Rectangle(New Point(0, 0), size))
            End Using
            Return result
        Catch ex As Exception

        End Try
        
    End Function
    ''' <summary>
    ''' Divides each dimension and rounds with CInt, which rounds halves to even, so a width of 25
    ''' at scale 2 gives 12, not 13.
    ''' </summary>
    Private Function ScaleSizeDown(ByVal size As Size, ByVal scale As Single) As Size
        Return New Size(CInt(size.Width / scale), CInt(size.Height / scale))
    End Function

    ''' <summary>
    ''' Fills every control from CommonFunc.oConfig, and the order matters. oSettings is set before
    ''' the type list is filled and selected, because selecting a type runs the handler that reads
    ''' oSettings.DrawingUnit and rebuilds the size list. For the same reason the size is chosen
    ''' only after the type. Any exception ends the load at that point and is swallowed, leaving the
    ''' later controls unchanged.
    ''' </summary>
    Public Sub LoadGaugePortSettings(ByVal CheckedPorts As String, ByVal FirstTimeLoad As Boolean)
        Try
            oSettings = CommonFunc.oConfig
            Me.PopulatePortTypeList()

            ' The stored shape names are handed to the port controls before their symbol lists are
            ' built below.
            OpenPortUserControl.SelectedValue = CommonFunc.oConfig.GaugeOpenPortShapeName
            ClosePortUserControl.SelectedValue = CommonFunc.oConfig.GaugeClosePortShapeName

            PopulateGaugePortImage(CheckedPorts)

            ' US units show the inch values and labels; any other unit shows the millimetre
            ' values. Writing the text runs the numeric-check handlers.
            If CommonFunc.oConfig.DrawingUnit = Settings.EnumUnitType.kImperial Then
                TxtDstfrmPort.Text = CommonFunc.oConfig.PortDistanceIN
                TxtConnDist.Text = CommonFunc.oConfig.ConnectionDistanceIN
                LblUnitDstFrmPort.Text = "inch"
                LblUnitConnDst.Text = "inch"
            Else
                TxtDstfrmPort.Text = CommonFunc.oConfig.PortDistanceMM
                TxtConnDist.Text = CommonFunc.oConfig.ConnectionDistanceMM
                LblUnitDstFrmPort.Text = "mm"
                LblUnitConnDst.Text = "mm"
            End If

            TxtGaugePrefix.Text = CommonFunc.oConfig.GaugePortPrefix

            ' A stored type that is empty or not in the catalogue falls back to the first type;
            ' when the selection changes, the type handler refills the sizes.
            If CommonFunc.oConfig.GaugePortType <> String.Empty Then
                If cmbGaugePortType.Items.Contains(CommonFunc.oConfig.GaugePortType) Then
                    cmbGaugePortType.SelectedItem = CommonFunc.oConfig.GaugePortType
                Else
                    cmbGaugePortType.SelectedIndex = 0
                End If
            Else
                cmbGaugePortType.SelectedIndex = 0
            End If

            ' Same fallback for the size, matched against the sizes just loaded for the selected
            ' type, so a size saved under another type falls back to the first one.
            If CommonFunc.oConfig.GaugePortSize <> String.Empty Then
                If cmbGaugePortSize.Items.Contains(CommonFunc.oConfig.GaugePortSize) Then
                    cmbGaugePortSize.SelectedItem = CommonFunc.oConfig.GaugePortSize
                ElseIf cmbGaugePortSize.Items.Count > 0 Then
                    cmbGaugePortSize.SelectedIndex = 0
                End If
            ElseIf cmbGaugePortSize.Items.Count > 0 Then
                cmbGaugePortSize.SelectedIndex = 0
            End If

            ' Passes the stored shape names to the port controls after their symbol lists have
            ' been built.
            OpenPortUserControl.StateChanged(CommonFunc.oConfig.GaugeOpenPortShapeName)
            ClosePortUserControl.StateChanged(CommonFunc.oConfig.GaugeClosePortShapeName)
            ' Scaling only on the first load matters because each call divides the current image
            ' again: at ratio 1.5 a 48-pixel heading image would go to 32, then to 21 on a second
            ' load.
            If FirstTimeLoad Then
                OpenPortUserControl.BtnHeading.Image = ScaleImageDown(OpenPortUserControl.BtnHeading.Image)
                ClosePortUserControl.BtnHeading.Image = ScaleImageDown(ClosePortUserControl.BtnHeading.Image)
            End If

        Catch ex As Exception

        End Try
    End Sub

End Class
