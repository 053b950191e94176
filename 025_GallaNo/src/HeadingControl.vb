Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports VestLocalization

''' <summary>
''' Pairs with the designer part of HeadingControl. BtnHeading shows the current shape, Panel2 holds
''' six button-style radio buttons, and BtnHeading.Tag stores the chosen shape as a string. Opening
''' and closing the panel switches the control between its designer MinimumSize (50x45, button only)
''' and MaximumSize (150x125, button plus the panel placed at y=45).
''' </summary>
Public Class HeadingControl

    ''' <summary>
    ''' Used only to get the localized caption that the None handler puts on BtnHeading.
    ''' </summary>
    Private oResManager As New ResManager
    Private LblLocation As New Point
    ''' <summary>
    ''' Read once in the constructor and kept for the control's lifetime. It decides whether
    ''' ChangeAppearanceOfCheckBoxForWin11ForBallon restyles anything.
    ''' </summary>
    Dim CheckWindow11 As Boolean = False
    Public Sub New()
        InitializeComponent()
        ' InitializeComponent has to run first so the child controls exist. The registry is read
        ' here once so that styling calls later don't read it again.
        CheckWindow11 = CheckIfWindows11()
    End Sub
    ''' <summary>
    ''' Toggles the panel. When opening, it checks the radio button that matches BtnHeading.Tag
    ''' before restyling. Setting Checked in code does not run the selection handlers, because those
    ''' handle Click, not CheckedChanged.
    ''' </summary>
    Private Sub SearchResults_Click(sender As Object, e As EventArgs) Handles BtnHeading.Click
        If Not Panel2.Visible Then
            BtnHeading.FlatStyle = FlatStyle.Standard
            Panel2.Visible = True
            Panel2.BringToFront()
            ' Tag is an Object, so these are late-bound string compares. A Tag that matches none
            ' of the five names, including one that was never set, falls to the Else branch and
            ' checks None.
            If BtnHeading.Tag = "Circle" Then
                RbtnCircle.Checked = True
                RbtnCircle.FlatStyle = FlatStyle.Standard
            ElseIf BtnHeading.Tag = "Oval" Then
                RbtnOval.Checked = True
                RbtnOval.FlatStyle = FlatStyle.Standard
            ElseIf BtnHeading.Tag = "Rectangle" Then
                RbtnRectangle.Checked = True
                RbtnRectangle.FlatStyle = FlatStyle.Standard
            ElseIf BtnHeading.Tag = "RoundedRectangle" Then
                RbtnRoundedRectangle.Checked = True
                RbtnRoundedRectangle.FlatStyle = FlatStyle.Standard
            ElseIf BtnHeading.Tag = "Hexagon" Then
                RbtnHexagon.Checked = True
                RbtnHexagon.FlatStyle = FlatStyle.Standard
            Else
                RbtnNone.Checked = True
                RbtnNone.FlatStyle = FlatStyle.Standard
            End If
            ' Runs after Checked is set so the checked button gets the highlight colors. On
            ' Windows 11 this replaces the Standard style just set with Flat.
            ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnCircle)
            ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnOval)
            ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRectangle)
            ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnHexagon)
            ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnNone)
            ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRoundedRectangle)
            ' ChangeSize reads Panel2.Visible, so it must come after the visibility change.
            ChangeSize()
        Else
            Panel2.Visible = False
            ChangeSize()
            BtnHeading.FlatStyle = FlatStyle.Standard
        End If
    End Sub

    ''' <summary>
    ''' Applies a selection from code. Index 1 to 6 maps to Circle, Oval, Rectangle,
    ''' RoundedRectangle, Hexagon and None, and any other value does nothing. For example, 3 sets
    ''' the heading image and Tag to Rectangle. Checked is not changed here, so the next opening of
    ''' the panel syncs it from Tag. The handlers ignore sender and e, so passing Nothing is fine.
    ''' </summary>
    Public Function StateChanged(Index As Integer)
        If Index = 1 Then
            RadioButton1_CheckedChanged(Nothing, Nothing)
        ElseIf Index = 2 Then
            RadioButton2_CheckedChanged(Nothing, Nothing)
        ElseIf Index = 3 Then
            RadioButton3_CheckedChanged(Nothing, Nothing)
        ElseIf Index = 4 Then
            RadioButton4_CheckedChanged(Nothing, Nothing)
        ElseIf Index = 5 Then
            RadioButton5_CheckedChanged(Nothing, Nothing)
        ElseIf Index = 6 Then
            RadioButton6_CheckedChanged(Nothing, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Same open/close toggle as the heading button, but it opens with the Popup style. It does not
    ''' sync the checked radio button from Tag or restyle the buttons.
    ''' </summary>
    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles lblDropDown.Click
        If Not Panel2.Visible Then
            BtnHeading.FlatStyle = FlatStyle.Popup
            Panel2.Visible = True
            ChangeSize()
        Else
            Panel2.Visible = False
            ChangeSize()
            BtnHeading.FlatStyle = FlatStyle.Standard
        End If
    End Sub

    ''' <summary>
    ''' Returns a copy resized by the screen DPI divided by 96. At 144 DPI the factor is 1.5, so a
    ''' 32x32 icon becomes 48x48. If anything throws, the Catch falls through and the function
    ''' returns Nothing.
    ''' </summary>
    Private Function ScaleImage(sourceImage As Image) As Image
        Try
            Dim g As Graphics = Me.CreateGraphics()

            Dim dpi As Single = g.DpiX / 96.0F
            g.Dispose()
            If sourceImage IsNot Nothing Then
                Dim scaledSize As Size = ScaleSize(sourceImage.Size, dpi)
                ' A new bitmap is made on every call, so each call gives the caller a separate
                ' image.
                Dim scaledImage As New Bitmap(scaledSize.Width, scaledSize.Height)

                Using imageGraphics As Graphics = Graphics.FromImage(scaledImage)
                    Dim mode As Drawing2D.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                    ' At factor 2.0 or higher (192 DPI and up), nearest-neighbour keeps
                    ' whole-pixel edges sharp. Bicubic smoothing is used below that.
                    If dpi >= 2.0F Then
                        mode = Drawing2D.InterpolationMode.NearestNeighbor
                    End If

                    imageGraphics.InterpolationMode = mode
                    imageGraphics.DrawImage(sourceImage, New Rectangle(New Point(), scaledSize))
                End Using

                Return scaledImage
            End If

            ' A missing image, such as RbtnNone's, is passed back unchanged as Nothing.
            Return sourceImage
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' CInt rounds to the nearest integer, with halves going to the even neighbour. So 15 x 1.25 =
    ''' 18.75 becomes 19, and 25 x 1.5 = 37.5 becomes 38.
    ''' </summary>
    Private Function ScaleSize(sourceSize As Size, factor As Single) As Size
        Return New Size(CInt(sourceSize.Width * factor), CInt(sourceSize.Height * factor))
    End Function

    ''' <summary>
    ''' A CurrentBuild of "22631" gives True and "19045" gives False. A missing key returns False
    ''' directly. A missing or non-numeric value makes Integer.Parse throw, and the Catch turns that
    ''' into False.
    ''' </summary>
    Public Function CheckIfWindows11() As Boolean
        Try
            ' Open the registry key containing the Windows version information
            Using versionKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")

                ' Get the current build number from the registry
                If versionKey IsNot Nothing Then
                    Dim currentBuild As String = versionKey.GetValue("CurrentBuild")

                    ' Check if the build number corresponds to Windows 11
                    Dim buildNumber As Integer = Integer.Parse(currentBuild)
                    Return buildNumber >= 22000 ' Windows 11 starts from build 22000
                End If
            End Using
        Catch ex As Exception
            ' Ignore any errors while accessing the registry
        End Try

        Return False ' Return false by default or if any error occurs
    End Function
    ''' <summary>
    ''' Takes Object and uses late binding, so it works with both CheckBox and RadioButton. An
    ''' object without FlatStyle, Checked or FlatAppearance throws at run time. Off Windows 11 it
    ''' changes nothing.
    ''' </summary>
    Public Sub ChangeAppearanceOfCheckBoxForWin11ForBallon(oChkboxOrRadioBtn As Object)
        If CheckWindow11 = True Then
            ' Forcing Flat means, on Windows 11, the Popup and Standard styles set by callers are
            ' replaced. Those styles only show on other systems.
            oChkboxOrRadioBtn.FlatStyle = FlatStyle.Flat
            If oChkboxOrRadioBtn.Checked = True Then
                ' The checked button gets a light blue fill with a darker blue border.
                oChkboxOrRadioBtn.BackColor = Color.FromArgb(99, 184, 255)
                oChkboxOrRadioBtn.FlatAppearance.BorderColor = Color.FromArgb(65, 105, 225)
            Else

                ' Fill and border use the same color, so unchecked buttons show no outline.
                oChkboxOrRadioBtn.BackColor = Color.FromArgb(255, 245, 244, 221)
                oChkboxOrRadioBtn.FlatAppearance.BorderColor = Color.FromArgb(255, 245, 244, 221)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Click fires after the radio button auto-checks itself, so on a user click Checked is already
    ''' True. The steps are: copy the icon to the heading, set Tag, then collapse the panel before
    ''' resizing.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(sender As Object, e As EventArgs) Handles RbtnCircle.Click
        ' The heading shares the radio button's image object. After ScaleControls has run, it
        ' shows the scaled copy.
        BtnHeading.Image = RbtnCircle.BackgroundImage
        BtnHeading.Text = ""
        BtnHeading.Tag = "Circle"
        Panel2.Visible = False
        ChangeSize()
        BtnHeading.FlatStyle = FlatStyle.Standard
        ' The guard matters when StateChanged calls in without a click. If the button isn't
        ' checked, the styles are left as they were.
        If RbtnCircle.Checked Then
            RbtnCircle.FlatStyle = FlatStyle.Popup
            RbtnOval.FlatStyle = FlatStyle.Flat
            RbtnRectangle.FlatStyle = FlatStyle.Flat
            RbtnRoundedRectangle.FlatStyle = FlatStyle.Flat
            RbtnHexagon.FlatStyle = FlatStyle.Flat
            RbtnNone.FlatStyle = FlatStyle.Flat
        End If
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnCircle)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnOval)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRectangle)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnHexagon)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnNone)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRoundedRectangle)
    End Sub

    ''' <summary>
    ''' Same sequence as the circle handler. The Tag string must exactly match the one compared in
    ''' SearchResults_Click, or reopening selects None.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(sender As Object, e As EventArgs) Handles RbtnOval.Click
        BtnHeading.Image = RbtnOval.BackgroundImage
        BtnHeading.Text = ""
        BtnHeading.Tag = "Oval"
        Panel2.Visible = False
        ChangeSize()
        BtnHeading.FlatStyle = FlatStyle.Standard
        If RbtnOval.Checked Then
            RbtnCircle.FlatStyle = FlatStyle.Flat
            RbtnOval.FlatStyle = FlatStyle.Popup
            RbtnRectangle.FlatStyle = FlatStyle.Flat
            RbtnRoundedRectangle.FlatStyle = FlatStyle.Flat
            RbtnHexagon.FlatStyle = FlatStyle.Flat
            RbtnNone.FlatStyle = FlatStyle.Flat
        End If
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnCircle)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnOval)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRectangle)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnHexagon)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnNone)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRoundedRectangle)
    End Sub

    ''' <summary>
    ''' Rectangle version of the same sequence. Only the Popup target and Tag differ.
    ''' </summary>
    Private Sub RadioButton3_CheckedChanged(sender As Object, e As EventArgs) Handles RbtnRectangle.Click
        BtnHeading.Image = RbtnRectangle.BackgroundImage
        BtnHeading.Text = ""
        BtnHeading.Tag = "Rectangle"
        Panel2.Visible = False
        ChangeSize()
        BtnHeading.FlatStyle = FlatStyle.Standard
        If RbtnRectangle.Checked Then
            RbtnCircle.FlatStyle = FlatStyle.Flat
            RbtnOval.FlatStyle = FlatStyle.Flat
            RbtnRectangle.FlatStyle = FlatStyle.Popup
            RbtnRoundedRectangle.FlatStyle = FlatStyle.Flat
            RbtnHexagon.FlatStyle = FlatStyle.Flat
            RbtnNone.FlatStyle = FlatStyle.Flat
        End If
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnCircle)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnOval)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRectangle)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnHexagon)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnNone)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRoundedRectangle)
    End Sub

    ''' <summary>
    ''' The Tag here is "RoundedRectangle" with no space, which is the same spelling
    ''' SearchResults_Click tests.
    ''' </summary>
    Private Sub RadioButton4_CheckedChanged(sender As Object, e As EventArgs) Handles RbtnRoundedRectangle.Click
        BtnHeading.Image = RbtnRoundedRectangle.BackgroundImage
        BtnHeading.Text = ""
        BtnHeading.Tag = "RoundedRectangle"
        Panel2.Visible = False
        ChangeSize()
        BtnHeading.FlatStyle = FlatStyle.Standard
        If RbtnRoundedRectangle.Checked Then
            RbtnCircle.FlatStyle = FlatStyle.Flat
            RbtnOval.FlatStyle = FlatStyle.Flat
            RbtnRectangle.FlatStyle = FlatStyle.Flat
            RbtnRoundedRectangle.FlatStyle = FlatStyle.Popup
            RbtnHexagon.FlatStyle = FlatStyle.Flat
            RbtnNone.FlatStyle = FlatStyle.Flat
        End If
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnCircle)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnOval)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRectangle)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnHexagon)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnNone)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRoundedRectangle)
    End Sub

    ''' <summary>
    ''' Hexagon version. Its Tag "Hexagon" is what SearchResults_Click matches when the panel
    ''' reopens.
    ''' </summary>
    Private Sub RadioButton5_CheckedChanged(sender As Object, e As EventArgs) Handles RbtnHexagon.Click
        BtnHeading.Image = RbtnHexagon.BackgroundImage
        BtnHeading.Text = ""
        BtnHeading.Tag = "Hexagon"
        Panel2.Visible = False
        ChangeSize()
        BtnHeading.FlatStyle = FlatStyle.Standard
        If RbtnHexagon.Checked Then
            RbtnCircle.FlatStyle = FlatStyle.Flat
            RbtnOval.FlatStyle = FlatStyle.Flat
            RbtnRectangle.FlatStyle = FlatStyle.Flat
            RbtnRoundedRectangle.FlatStyle = FlatStyle.Flat
            RbtnHexagon.FlatStyle = FlatStyle.Popup
            RbtnNone.FlatStyle = FlatStyle.Flat
        End If
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnCircle)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnOval)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRectangle)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnHexagon)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnNone)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRoundedRectangle)
    End Sub

    ''' <summary>
    ''' RbtnNone has no background image in the designer. The heading image therefore becomes
    ''' Nothing, and the localized caption is the only thing shown.
    ''' </summary>
    Private Sub RadioButton6_CheckedChanged(sender As Object, e As EventArgs) Handles RbtnNone.Click
        BtnHeading.Image = RbtnNone.BackgroundImage
        BtnHeading.Text = oResManager.GetString("None")
        BtnHeading.Tag = "None"
        Panel2.Visible = False
        ChangeSize()
        BtnHeading.FlatStyle = FlatStyle.Standard
        If RbtnNone.Checked Then
            RbtnCircle.FlatStyle = FlatStyle.Flat
            RbtnOval.FlatStyle = FlatStyle.Flat
            RbtnRectangle.FlatStyle = FlatStyle.Flat
            RbtnRoundedRectangle.FlatStyle = FlatStyle.Flat
            RbtnHexagon.FlatStyle = FlatStyle.Flat
            RbtnNone.FlatStyle = FlatStyle.Popup
        End If
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnCircle)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnOval)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRectangle)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnHexagon)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnNone)
        ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRoundedRectangle)
    End Sub

    ''' <summary>
    ''' Going back to Flat on leave undoes the hover style. The checked button keeps its Popup or
    ''' Standard look so the selection stays marked.
    ''' </summary>
    Private Sub RadioButton1_MouseLeave(sender As Object, e As EventArgs) Handles RbtnCircle.MouseLeave
        If Not RbtnCircle.Checked Then
            RbtnCircle.FlatStyle = FlatStyle.Flat
        End If
    End Sub

    Private Sub RadioButton2_MouseLeave(sender As Object, e As EventArgs) Handles RbtnOval.MouseLeave
        If Not RbtnOval.Checked Then
            RbtnOval.FlatStyle = FlatStyle.Flat
        End If
    End Sub

    Private Sub RadioButton3_MouseLeave(sender As Object, e As EventArgs) Handles RbtnRectangle.MouseLeave
        If Not RbtnRectangle.Checked Then
            RbtnRectangle.FlatStyle = FlatStyle.Flat
        End If
    End Sub

    Private Sub RadioButton4_MouseLeave(sender As Object, e As EventArgs) Handles RbtnRoundedRectangle.MouseLeave
        If Not RbtnRoundedRectangle.Checked Then
            RbtnRoundedRectangle.FlatStyle = FlatStyle.Flat
        End If
    End Sub

    Private Sub RadioButton5_MouseLeave(sender As Object, e As EventArgs) Handles RbtnHexagon.MouseLeave
        If Not RbtnHexagon.Checked Then
            RbtnHexagon.FlatStyle = FlatStyle.Flat
        End If
    End Sub

    Private Sub RadioButton6_MouseLeave(sender As Object, e As EventArgs) Handles RbtnNone.MouseLeave
        If Not RbtnNone.Checked Then
            RbtnNone.FlatStyle = FlatStyle.Flat
        End If
    End Sub

    ''' <summary>
    ''' Standard gives a raised hover look. The MouseLeave handlers restore Flat.
    ''' </summary>
    Private Sub RadioButton1_MouseEnter(sender As Object, e As EventArgs) Handles RbtnCircle.MouseEnter
        RbtnCircle.FlatStyle = FlatStyle.Standard
    End Sub

    Private Sub RadioButton2_MouseEnter(sender As Object, e As EventArgs) Handles RbtnOval.MouseEnter
        RbtnOval.FlatStyle = FlatStyle.Standard
    End Sub

    Private Sub RadioButton3_MouseEnter(sender As Object, e As EventArgs) Handles RbtnRectangle.MouseEnter
        RbtnRectangle.FlatStyle = FlatStyle.Standard
    End Sub

    Private Sub RadioButton4_MouseEnter(sender As Object, e As EventArgs) Handles RbtnRoundedRectangle.MouseEnter
        RbtnRoundedRectangle.FlatStyle = FlatStyle.Standard
    End Sub

    Private Sub RadioButton5_MouseEnter(sender As Object, e As EventArgs) Handles RbtnHexagon.MouseEnter
        RbtnHexagon.FlatStyle = FlatStyle.Standard
    End Sub

    Private Sub RadioButton6_MouseEnter(sender As Object, e As EventArgs) Handles RbtnNone.MouseEnter
        RbtnNone.FlatStyle = FlatStyle.Standard
    End Sub

    ''' <summary>
    ''' Hover and leave both reset the label and button to transparent, so neither shows a hover
    ''' color.
    ''' </summary>
    Private Sub Label1_MouseHover(sender As Object, e As EventArgs) Handles lblDropDown.MouseHover
        BtnHeading.BackColor = Color.Transparent
        lblDropDown.BackColor = Color.Transparent
    End Sub

    Private Sub Label1_MouseLeave(sender As Object, e As EventArgs) Handles lblDropDown.MouseLeave
        BtnHeading.BackColor = Color.Transparent
        lblDropDown.BackColor = Color.Transparent
    End Sub
    ''' <summary>
    ''' Makes the control's outer size follow the panel. Without this, opening the panel would leave
    ''' it clipped inside the 50x45 area.
    ''' </summary>
    Public Sub ChangeSize()
        If Not Panel2.Visible Then
            Me.Size = Me.MinimumSize
        Else
            Me.Size = Me.MaximumSize
        End If
    End Sub

    Private Sub SearchResults_MouseEnter(sender As Object, e As EventArgs) Handles lblDropDown.MouseEnter, BtnHeading.MouseEnter
        ' Moving focus into the control on hover means its Leave event fires later, when focus
        ' goes elsewhere, and closes the panel.
        BtnHeading.Focus()
    End Sub

    ''' <summary>
    ''' Replaces each radio button's image in Panel2 with a DPI-scaled copy. Each call scales the
    ''' current image again, so two calls at 1.5 give 2.25 overall. BtnHeading keeps its old image
    ''' until the next selection.
    ''' </summary>
    Public Sub ScaleControls()
        For Each ctrl1 As Control In Panel2.Controls
            ctrl1.BackgroundImage = ScaleImage(ctrl1.BackgroundImage)
        Next
    End Sub

    ''' <summary>
    ''' Closes the panel and shrinks the control whenever focus moves outside it.
    ''' </summary>
    Private Sub SearchResults_Leave(sender As Object, e As EventArgs) Handles Me.Leave
        Panel2.Visible = False
        ChangeSize()
        BtnHeading.FlatStyle = FlatStyle.Standard
    End Sub

End Class
