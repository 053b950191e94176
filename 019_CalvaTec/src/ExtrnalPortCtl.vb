Imports System.Text
Imports VestLocalization
Imports System.IO
''' <summary>
''' Holds the port-symbol toggles and a picker for the default external port. Each toggle change
''' rebuilds the picker and the port list, then raises PortChanged. LoadPortSettings applies the
''' saved choices through those same toggles.
''' </summary>
Public Class ExtrnalPortCtl
    Friend Const SelectedBackColor As Integer = &H69D5F9

    ''' <summary>
    ''' Created in the constructor and used there to fill in localized control text and tooltips.
    ''' </summary>
    Dim resManager As ResManager
    Dim msgCaption As String
    ''' <summary>
    ''' InitializeComponent must run first: the localization calls walk Me.Controls and
    ''' ToolTipSettings, and those are empty or Nothing until the designer code has built them.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        resManager = New ResManager
        resManager.UpdateFromResourceFile(Me.Controls, Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, ToolTipSettings)
        msgCaption = resManager.GetString("HyDrawOption")
    End Sub
    ''' <summary>
    ''' Returns a new bitmap shrunk by the screen DPI factor. At 96 DPI the scale is 1 and the size
    ''' is unchanged; at 144 DPI the scale is 1.5, so a 48x48 image becomes 32x32. If anything
    ''' throws, the result stays Nothing and the caller receives Nothing.
    ''' </summary>
    Private Function ScaleImageDown(image As Image) As Image
        ScaleImageDown = Nothing
        Try
            Dim dest As Graphics = CreateGraphics()
            Dim scale As Single = dest.DpiX / 96.0F
            dest.Dispose()
            Dim newSize As Size = ScaleSizeDown(image.Size, scale)
            Dim bitmap As New Bitmap(newSize.Width, newSize.Height)
            Using g As Graphics = Graphics.FromImage(bitmap)
                Dim interpolation As Drawing2D.InterpolationMode =
               Drawing2D.InterpolationMode.HighQualityBicubic
                ' At 200% scaling or more, nearest-neighbour sampling keeps hard pixel edges
                ' instead of the bicubic blur used below that.
                If scale >= 2.0F Then
                    interpolation = Drawing2D.InterpolationMode.NearestNeighbor
                End If
                g.InterpolationMode = interpolation
                g.DrawImage(image, New Rectangle(New Point(),
               newSize))
            End Using
            Return bitmap
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Dividing as Single and then converting to Integer rounds to the nearest value, with halves
    ''' going to the even number. For example, 50 / 1.25 gives 40, and 25 / 2 gives 12.5, which
    ''' becomes 12.
    ''' </summary>
    Private Function ScaleSizeDown(size As Size, scale As Single) As Size
        Return New Size(size.Width / scale,
               size.Height / scale)
    End Function
    ''' <summary>
    ''' Rebuilds the default-symbol picker and the port control from whichever toggles are checked.
    ''' Entries are added in a fixed order: circle, oval, rectangle, square, double line, then
    ''' custom GIFs. LstImage grows in step with the combo entries, so index n in one matches index
    ''' n in the other.
    ''' </summary>
    Public Sub PopulateDefaultPortImage()
        Dim strPortShapeName As String = String.Empty
        Dim LstImage As New System.Collections.Generic.List(Of String)
        ' The current heading Tag is captured before the rebuild so the same shape can be
        ' re-selected at the end.
        If ExternalPortUserControl.Controls.Count > 0 Then
            strPortShapeName = ExternalPortUserControl.BtnHeading.Tag
        End If
        ' Items cannot be added while a DataSource is bound, so the binding is cleared before the
        ' Items.Add calls below.
        If CmbDefaultExtPort.DataSource IsNot Nothing Then
            CmbDefaultExtPort.DataSource = Nothing
        End If
        Dim oUtil As New HyDrawCAD2024_Utility.CUtility

        Dim imag As Image
        Dim cbi As ComboImage
        Dim listb As New System.Collections.Generic.List(Of ComboImage)

        Dim bm As Bitmap

        ' Each entry is drawn onto a 48x48 canvas at its natural size. Anything larger is cropped
        ' to its top-left 48x48.
        Dim p1X As Integer = 48
        Dim p1Y As Integer = 48

        ' add images to combo box ....
        'add image list
        listb = New System.Collections.Generic.List(Of ComboImage)
        With CmbDefaultExtPort
            .DrawMode = DrawMode.OwnerDrawVariable
            ' A 50-pixel row height leaves room for the 48-pixel bitmaps.
            .ItemHeight = 50


            If chkCircle.Checked Then

                ' A built-in shape is offered only when its GIF exists in the symbol library. The
                ' picture shown, however, comes from the embedded resource, while the library path
                ' is what goes into LstImage.
                If IO.File.Exists(oUtil.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Circle.gif") Then

                    imag = My.Resources._00148Circle_modify


                    bm = New Bitmap(p1X, p1Y)


                    Dim grD As Graphics = Graphics.FromImage(bm)
                    grD.DrawImage(imag, New Point(0, 0))
                    grD.Dispose()
                    ' With no argument, MakeTransparent makes the colour of the bottom-left pixel
                    ' transparent throughout the bitmap.
                    bm.MakeTransparent()
                    cbi = New ComboImage("00148Circle", bm)
                    .Items.Add(cbi)
                    listb.Add(cbi)
                    LstImage.Add(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Circle.gif")
                End If
                ' The appearance call runs in both branches, so the toggle's look follows its
                ' checked state whether or not an entry was added.
                CommonFunc.ChangeAppearanceOfCheckBoxForWin11(chkCircle)
            Else
                CommonFunc.ChangeAppearanceOfCheckBoxForWin11(chkCircle)
            End If

            If chkOval.Checked Then

                If IO.File.Exists(oUtil.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Elipse.gif") Then

                    imag = My.Resources._00148DElipse_modify
                    bm = New Bitmap(p1X, p1Y)

                    Dim grD As Graphics = Graphics.FromImage(bm)
                    grD.DrawImage(imag, New Point(0, 0))
                    grD.Dispose()
                    bm.MakeTransparent()

                    cbi = New ComboImage("00148Elipse", bm)
                    .Items.Add(cbi)
                    listb.Add(cbi)

                    LstImage.Add(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Elipse.gif")
                End If
                CommonFunc.ChangeAppearanceOfCheckBoxForWin11(chkOval)
            Else
                CommonFunc.ChangeAppearanceOfCheckBoxForWin11(chkOval)
            End If

            If ChkRectangle.Checked Then


                If IO.File.Exists(oUtil.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Rectangle.gif") Then

                    imag = My.Resources._00148Rectangle_modify
                    bm = New Bitmap(p1X, p1Y)

                    Dim grD As Graphics = Graphics.FromImage(bm)
                    grD.DrawImage(imag, New Point(0, 0))
                    grD.Dispose()
                    bm.MakeTransparent()

                    cbi = New ComboImage("00148Rectangle", bm)
                    .Items.Add(cbi)
                    listb.Add(cbi)
                    LstImage.Add(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Rectangle.gif")
                End If
                CommonFunc.ChangeAppearanceOfCheckBoxForWin11(ChkRectangle)
            Else
                CommonFunc.ChangeAppearanceOfCheckBoxForWin11(ChkRectangle)
            End If

            If ChkSquare.Checked Then

                If IO.File.Exists(oUtil.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Square.gif") Then

                    imag = My.Resources._00148Square_modify

                    bm = New Bitmap(p1X, p1Y)

                    Dim grD As Graphics = Graphics.FromImage(bm)
                    grD.DrawImage(imag, New Point(0, 0))
                    grD.Dispose()
                    bm.MakeTransparent()

                    cbi = New ComboImage("00148Square", bm)
                    .Items.Add(cbi)
                    listb.Add(cbi)
                    LstImage.Add(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148Square.gif")
                End If
                CommonFunc.ChangeAppearanceOfCheckBoxForWin11(ChkSquare)
            Else
                CommonFunc.ChangeAppearanceOfCheckBoxForWin11(ChkSquare)
            End If

            If ChkDline.Checked Then

                If IO.File.Exists(oUtil.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148D Line.gif") Then

                    imag = My.Resources._00148D_Line_modify
                    bm = New Bitmap(p1X, p1Y)

                    Dim grD As Graphics = Graphics.FromImage(bm)
                    grD.DrawImage(imag, New Point(0, 0))
                    grD.Dispose()
                    bm.MakeTransparent()

                    cbi = New ComboImage("00148D Line", bm)
                    .Items.Add(cbi)
                    listb.Add(cbi)
                    LstImage.Add(CommonFunc.oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\gif\00148D Line.gif")
                End If
                CommonFunc.ChangeAppearanceOfCheckBoxForWin11(ChkDline)
            Else
                CommonFunc.ChangeAppearanceOfCheckBoxForWin11(ChkDline)
            End If

            If ChkCustom.Checked Then

                ' Every .gif in the custom folder becomes an entry, named by its file name with
                ' ".gif" removed. The file's full path goes into LstImage, at the same index as
                ' the entry.
                If System.IO.Directory.Exists(oUtil.SymbolLibraryPath & "\Miscellaneous Symbols\Custom\gif") Then
                    Dim di As IO.DirectoryInfo = New IO.DirectoryInfo(oUtil.SymbolLibraryPath & "\Miscellaneous Symbols\Custom\gif")
                    Dim aryFi As IO.FileInfo() = di.GetFiles("*.gif")
                    For i As Integer = 0 To aryFi.Length - 1

                        imag = System.Drawing.Image.FromFile(aryFi(i).FullName)
                        bm = New Bitmap(p1X, p1Y)

                        Dim grD As Graphics = Graphics.FromImage(bm)
                        grD.DrawImage(imag, New Point(0, 0))
                        grD.Dispose()
                        imag.Dispose()
                        bm.MakeTransparent()
                        cbi = New ComboImage(aryFi(i).Name.Replace(".gif", ""), bm)
                        .Items.Add(cbi)
                        listb.Add(cbi)
                        LstImage.Add(aryFi(i).FullName)
                    Next
                End If
                CommonFunc.ChangeAppearanceOfCheckBoxForWin11(ChkCustom)
            Else
                CommonFunc.ChangeAppearanceOfCheckBoxForWin11(ChkCustom)
            End If
            ' Binding to listb replaces the items with the same ComboImage objects in the same
            ' order. This keeps combo indexes aligned with LstImage.
            .DataSource = listb
            .DisplayMember = "Image"
            .ValueMember = "Text"


        End With
        ' ImageList must be set before PopulatePorts, which builds the ports from it.
        ExternalPortUserControl.ImageList = LstImage
        ExternalPortUserControl.PopulatePorts()
        PanelDefaultExtPort.Height = CmbDefaultExtPort.Height
        CmbDefaultExtPort.Dock = DockStyle.Fill
        ' Re-applies the shape captured at the start. If that throws, the first port is selected
        ' instead, but only when the control has child controls to select.
        Try
            ExternalPortUserControl.StateChanged(strPortShapeName)

        Catch ex As Exception
            If ExternalPortUserControl.Controls.Count > 0 Then
                ExternalPortUserControl.StateChanged(0)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Raised by every toggle handler after the rebuild, so subscribers see the updated list.
    ''' </summary>
    Public Event PortChanged()

    ''' <summary>
    ''' Index is -1 when there is no item to paint. Otherwise the bitmap is drawn 10 pixels in from
    ''' the left and 13 pixels down from the top of the row.
    ''' </summary>
    Private Sub CmbDefaultExtPort_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles CmbDefaultExtPort.DrawItem
        If e.Index > -1 Then
            Dim cbi As ComboImage = CmbDefaultExtPort.Items(e.Index)
            e.DrawBackground()
            e.Graphics.DrawImage(cbi.Image, e.Bounds.Left + 10, e.Bounds.Top + 13)
        End If
    End Sub

    ''' <summary>
    ''' Moves focus to the panel so the combo does not keep keyboard focus once the pointer leaves
    ''' it.
    ''' </summary>
    Private Sub CmbDefaultExtPort_MouseLeave(sender As Object, e As EventArgs) Handles CmbDefaultExtPort.MouseLeave
        PanelDefaultExtPort.Focus()
    End Sub

    ''' <summary>
    ''' Despite its name, this handles a committed selection on CmbOpenPort and moves focus off that
    ''' combo.
    ''' </summary>
    Private Sub CmbDefaultExtPort_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbOpenPort.SelectionChangeCommitted
        PanelDefaultExtPort.Focus()


    End Sub
    ''' <summary>
    ''' Every toggle handler does the same two steps in this order: rebuild the lists, then notify.
    ''' Setting Checked in code also runs these steps when the value actually changes.
    ''' </summary>
    Private Sub chkCircle_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCircle.CheckedChanged
        PopulateDefaultPortImage()
        RaiseEvent PortChanged()
    End Sub

    Private Sub chkOval_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOval.CheckedChanged
        PopulateDefaultPortImage()
        RaiseEvent PortChanged()

    End Sub
    Private Sub ChkRectangle_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkRectangle.CheckedChanged
        PopulateDefaultPortImage()
        RaiseEvent PortChanged()

    End Sub
    Private Sub ChkSquare_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkSquare.CheckedChanged
        PopulateDefaultPortImage()
        RaiseEvent PortChanged()

    End Sub
    Private Sub ChkDline_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkDline.CheckedChanged
        PopulateDefaultPortImage()
        RaiseEvent PortChanged()

    End Sub
    Private Sub ChkCustom_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkCustom.CheckedChanged
        PopulateDefaultPortImage()
        RaiseEvent PortChanged()

    End Sub
    ''' <summary>
    ''' Reads the saved symbols as a semicolon-separated list. Tokens must match exactly, including
    ''' case, and unknown or empty tokens are ignored. Boxes are only ever checked here, never
    ''' cleared, and duplicates are harmless. For example, "Circle;Square" checks two boxes, which
    ''' triggers two rebuilds and two PortChanged events. Any exception is swallowed, leaving
    ''' whatever state was reached before it.
    ''' </summary>
    Public Sub LoadPortSettings()
        Try
            Dim aryPortSymbol As String() = CommonFunc.oConfig.PortSymbol.Split(";")
            For j As Integer = 0 To aryPortSymbol.Length - 1
                Select Case aryPortSymbol(j).ToString
                    Case "Circle"
                        chkCircle.Checked = True
                    Case "Oval"
                        chkOval.Checked = True
                    Case "Rectangle"
                        ChkRectangle.Checked = True
                    Case "Square"
                        ChkSquare.Checked = True
                    Case "DoubleLine"
                        ChkDline.Checked = True
                    Case "Custom"
                        ChkCustom.Checked = True

                End Select
            Next
            ' Runs after all the toggles are set, so the saved default shape is looked up in the
            ' fully rebuilt port list.
            ExternalPortUserControl.StateChanged(CommonFunc.oConfig.DefaultPortShapeName)
            ' The scaling compounds on every call. At 144 DPI, a 48-pixel heading image becomes 32
            ' pixels on the first call and 21 on the second.
            ExternalPortUserControl.BtnHeading.Image = ScaleImageDown(ExternalPortUserControl.BtnHeading.Image)

        Catch ex As Exception

        End Try
    End Sub
End Class
