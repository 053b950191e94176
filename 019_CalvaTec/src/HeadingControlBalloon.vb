Imports System.Drawing.Drawing2D
Imports VestLocalization

''' <summary>
''' BtnHeading.Tag is the one record of the chosen shape. The six shape click handlers write it, and
''' the button handler reads it when the panel reopens. Panel2's visibility decides the whole
''' control's size, so every path that shows or hides Panel2 calls ChangeSize afterwards.
''' </summary>
Public Class HeadingControlBalloon
    ''' <summary>
    ''' Supplies the localized text that BtnHeading shows when None is picked.
    ''' </summary>
    Dim oResManager As New ResManager
    Dim LblLocation As Point

    ''' <summary>
    ''' Toggles the shape panel from the main button. On opening, the radio that matches
    ''' BtnHeading.Tag is checked, which clears the other radios inside Panel2. On closing, only the
    ''' panel and the control's size change. In both cases ChangeSize must follow the visibility
    ''' change, because it reads Panel2.Visible to pick the size.
    ''' </summary>
    Private Sub SearchResults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnHeading.Click

        If Panel2.Visible = False Then
            BtnHeading.FlatStyle = Windows.Forms.FlatStyle.Standard
            Panel2.Visible = True
            Panel2.BringToFront()

            ' Tag is an Object compared late-bound with strings, so an unset Tag or any value
            ' other than these five names falls through to None.
            If BtnHeading.Tag = "Circle" Then

                RbtnCircle.Checked = True
                RbtnCircle.FlatStyle = Windows.Forms.FlatStyle.Standard

            ElseIf BtnHeading.Tag = "Oval" Then
                RbtnOval.Checked = True
                RbtnOval.FlatStyle = Windows.Forms.FlatStyle.Standard

            ElseIf BtnHeading.Tag = "Rectangle" Then
                RbtnRectangle.Checked = True
                RbtnRectangle.FlatStyle = Windows.Forms.FlatStyle.Standard

            ElseIf BtnHeading.Tag = "RoundedRectangle" Then
                RbtnRoundedRectangle.Checked = True
                RbtnRoundedRectangle.FlatStyle = Windows.Forms.FlatStyle.Standard

            ElseIf BtnHeading.Tag = "Hexagon" Then
                RbtnHexagon.Checked = True
                RbtnHexagon.FlatStyle = Windows.Forms.FlatStyle.Standard

            Else
                RbtnNone.Checked = True
                RbtnNone.FlatStyle = Windows.Forms.FlatStyle.Standard

            End If


            ' Grows the control to MaximumSize so the now visible Panel2, placed just below the
            ' 45-pixel-high button, is not clipped.
            ChangeSize()

            ' Restyles every shape button after Checked and FlatStyle are set, so the helper sees
            ' their final state.
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnCircle)
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnOval)
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRectangle)
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnHexagon)
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnNone)
            CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRoundedRectangle)

        ElseIf Panel2.Visible = True Then
            Panel2.Visible = False
            Panel2.BringToFront()
            ChangeSize()

            BtnHeading.FlatStyle = Windows.Forms.FlatStyle.Standard
        End If

        ' Runs in both branches to keep Panel2 on top of the z-order among the control's children.
        Panel2.BringToFront()

    End Sub

    ''' <summary>
    ''' Selects a shape from code by calling the matching click handler with Nothing arguments: 1
    ''' Circle, 2 Oval, 3 Rectangle, 4 RoundedRectangle, 5 Hexagon, 6 None. Any other index changes
    ''' nothing. The handler does not set Checked, so its FlatStyle block runs only if that radio is
    ''' already checked, while Tag, image and size are still updated. Declared without a type, the
    ''' function returns Object and always returns Nothing.
    ''' </summary>
    Public Function StateChanged(ByVal Index As Integer)
        If (Index = 1) Then
            RadioButton1_CheckedChanged(Nothing, Nothing)

        ElseIf (Index = 2) Then
            RadioButton2_CheckedChanged(Nothing, Nothing)

        ElseIf (Index = 3) Then
            RadioButton3_CheckedChanged(Nothing, Nothing)

        ElseIf (Index = 4) Then
            RadioButton4_CheckedChanged(Nothing, Nothing)

        ElseIf (Index = 5) Then
            RadioButton5_CheckedChanged(Nothing, Nothing)

        ElseIf (Index = 6) Then
            RadioButton6_CheckedChanged(Nothing, Nothing)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Replaces each shape button's background image with a copy resized for the current DPI. Every
    ''' call scales the image it finds, so a second call multiplies the factor again. RbtnNone has
    ''' no background image and stays at Nothing.
    ''' </summary>
    Public Sub ScaleControls()
        For Each Ctrl As Control In Panel2.Controls
            Ctrl.BackgroundImage = ScaleImage(Ctrl.BackgroundImage)
        Next
    End Sub

    ''' <summary>
    ''' Redraws the image into a new bitmap sized by DpiX / 96. Example: a 32 x 32 image at 144 DPI
    ''' gives factor 1.5 and a 48 x 48 bicubic copy. At 192 DPI the factor is 2, so nearest neighbor
    ''' is used and gives 64 x 64. A Nothing image, or any exception, leaves the function without a
    ''' Return, so it yields Nothing.
    ''' </summary>
    Private Function ScaleImage(ByVal image As Image) As Image
        If (Not image Is Nothing) Then

            Try
                Dim currentGraphics As Graphics = Me.CreateGraphics()
                Dim scaleFactor As Single = (CSng(currentGraphics.DpiX) / 96)
                currentGraphics.Dispose()
                Dim newSize As Size = Me.ScaleSize(image.Size, scaleFactor)
                Dim newbmp As New Bitmap(newSize.Width, newSize.Height)

                Using g As Graphics = Graphics.FromImage(newbmp)
                    Dim mode As InterpolationMode = InterpolationMode.HighQualityBicubic

                    ' From factor 2 upward each source pixel becomes a whole block of pixels, so
                    ' nearest neighbor keeps icon edges hard instead of blurring them.
                    If scaleFactor >= 2 Then
                        mode = InterpolationMode.NearestNeighbor
                    End If

                    g.InterpolationMode = mode
                    g.DrawImage(image, New Rectangle(New Point(0, 0), newSize))
                End Using

                Return newbmp
            Catch exception As Exception
            End Try
        End If
    End Function

    ''' <summary>
    ''' CInt rounds halves to even: a width of 35 at scale 1.5 gives 52.5, which becomes 52, while
    ''' 33 gives 49.5, which becomes 50.
    ''' </summary>
    Private Function ScaleSize(ByVal size As Size, ByVal scale As Single) As Size
        Return New Size(CInt((size.Width * scale)), CInt((size.Height * scale)))

    End Function

    ''' <summary>
    ''' Toggles the panel from the small arrow label. Unlike the button handler, it does not
    ''' pre-check the current shape or change the z-order, and it marks the open state with the
    ''' Popup style.
    ''' </summary>
    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDropDown.Click
        If Panel2.Visible = False Then
            BtnHeading.FlatStyle = Windows.Forms.FlatStyle.Popup
            Panel2.Visible = True
            ChangeSize()
        ElseIf Panel2.Visible = True Then
            Panel2.Visible = False
            ChangeSize()
            BtnHeading.FlatStyle = Windows.Forms.FlatStyle.Standard
        End If

    End Sub

    ''' <summary>
    ''' Handles Click rather than CheckedChanged, so it runs on every click, even on a button that
    ''' is already checked. It copies the shape image to BtnHeading, records the shape name in Tag,
    ''' closes the panel and shrinks the control. The checked button then gets the Popup style and
    ''' the others Flat. The five handlers below follow the same steps for their own shape.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnCircle.Click

        BtnHeading.Image = RbtnCircle.BackgroundImage
        BtnHeading.Text = ""
        BtnHeading.Tag = "Circle"
        Panel2.Visible = False
        ' BtnHeadingSize must run after Text is set, because it picks the button width from Text.
        ' ChangeSize then reads the new BtnHeading.Width to place the arrow.
        BtnHeadingSize()
        ChangeSize()
        BtnHeading.FlatStyle = Windows.Forms.FlatStyle.Standard

        If RbtnCircle.Checked = True Then
            RbtnCircle.FlatStyle = Windows.Forms.FlatStyle.Popup
            RbtnOval.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnRectangle.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnRoundedRectangle.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnHexagon.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnNone.FlatStyle = Windows.Forms.FlatStyle.Flat
        End If

        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnOval)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRectangle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnCircle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRoundedRectangle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnHexagon)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnNone)
    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnOval.Click
        BtnHeading.Image = RbtnOval.BackgroundImage
        BtnHeading.Text = ""
        BtnHeading.Tag = "Oval"
        Panel2.Visible = False
        BtnHeadingSize()
        ChangeSize()
        BtnHeading.FlatStyle = Windows.Forms.FlatStyle.Standard

        If RbtnOval.Checked = True Then
            RbtnCircle.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnOval.FlatStyle = Windows.Forms.FlatStyle.Popup
            RbtnRectangle.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnRoundedRectangle.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnHexagon.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnNone.FlatStyle = Windows.Forms.FlatStyle.Flat
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnOval)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRectangle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnCircle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRoundedRectangle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnHexagon)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnNone)
    End Sub

    Private Sub RadioButton3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnRectangle.Click

        BtnHeading.Image = RbtnRectangle.BackgroundImage
        BtnHeading.Text = ""
        BtnHeading.Tag = "Rectangle"
        Panel2.Visible = False
        BtnHeadingSize()
        ChangeSize()
        BtnHeading.FlatStyle = Windows.Forms.FlatStyle.Standard

        If RbtnRectangle.Checked = True Then
            RbtnCircle.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnOval.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnRectangle.FlatStyle = Windows.Forms.FlatStyle.Popup
            RbtnRoundedRectangle.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnHexagon.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnNone.FlatStyle = Windows.Forms.FlatStyle.Flat
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnOval)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRectangle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnCircle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRoundedRectangle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnHexagon)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnNone)
    End Sub

    Private Sub RadioButton4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnRoundedRectangle.Click

        BtnHeading.Image = RbtnRoundedRectangle.BackgroundImage
        BtnHeading.Text = ""
        BtnHeading.Tag = "RoundedRectangle"
        Panel2.Visible = False
        BtnHeadingSize()
        ChangeSize()
        BtnHeading.FlatStyle = Windows.Forms.FlatStyle.Standard

        If RbtnRoundedRectangle.Checked = True Then
            RbtnCircle.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnOval.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnRectangle.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnRoundedRectangle.FlatStyle = Windows.Forms.FlatStyle.Popup
            RbtnHexagon.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnNone.FlatStyle = Windows.Forms.FlatStyle.Flat
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnOval)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRectangle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnCircle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRoundedRectangle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnHexagon)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnNone)
    End Sub

    Private Sub RadioButton5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnHexagon.Click

        BtnHeading.Image = RbtnHexagon.BackgroundImage
        BtnHeading.Text = ""
        BtnHeading.Tag = "Hexagon"
        Panel2.Visible = False
        BtnHeadingSize()
        ChangeSize()
        BtnHeading.FlatStyle = Windows.Forms.FlatStyle.Standard

        If RbtnHexagon.Checked = True Then
            RbtnCircle.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnOval.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnRectangle.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnRoundedRectangle.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnHexagon.FlatStyle = Windows.Forms.FlatStyle.Popup
            RbtnNone.FlatStyle = Windows.Forms.FlatStyle.Flat
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnOval)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRectangle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnCircle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRoundedRectangle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnHexagon)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnNone)
    End Sub

    ''' <summary>
    ''' None has no background image, so BtnHeading shows localized text instead of a picture.
    ''' </summary>
    Private Sub RadioButton6_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnNone.Click

        BtnHeading.Image = RbtnNone.BackgroundImage
        ' Text must be set before BtnHeadingSize runs, because that method compares it with a
        ' fixed literal to choose a width of 65 instead of 50.
        BtnHeading.Text = oResManager.GetString("None")
        BtnHeading.Tag = "None"
        Panel2.Visible = False
        BtnHeadingSize()
        ChangeSize()
        BtnHeading.FlatStyle = Windows.Forms.FlatStyle.Standard

        If RbtnNone.Checked = True Then

            RbtnCircle.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnOval.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnRectangle.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnRoundedRectangle.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnHexagon.FlatStyle = Windows.Forms.FlatStyle.Flat
            RbtnNone.FlatStyle = Windows.Forms.FlatStyle.Popup
        End If
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnOval)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRectangle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnCircle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnRoundedRectangle)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnHexagon)
        CommonFunc.ChangeAppearanceOfCheckBoxForWin11ForBallon(RbtnNone)
    End Sub

    ''' <summary>
    ''' On hover exit, only unchecked buttons go back to the flat look. A checked button keeps
    ''' whatever style it has.
    ''' </summary>
    Private Sub RadioButton1_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnCircle.MouseLeave
        If RbtnCircle.Checked = False Then
            RbtnCircle.FlatStyle = Windows.Forms.FlatStyle.Flat
        End If
    End Sub

    Private Sub RadioButton2_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnOval.MouseLeave
        If RbtnOval.Checked = False Then
            RbtnOval.FlatStyle = Windows.Forms.FlatStyle.Flat
        End If
    End Sub

    Private Sub RadioButton3_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnRectangle.MouseLeave

        If RbtnRectangle.Checked = False Then
            RbtnRectangle.FlatStyle = Windows.Forms.FlatStyle.Flat
        End If
    End Sub

    Private Sub RadioButton4_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnRoundedRectangle.MouseLeave
        If RbtnRoundedRectangle.Checked = False Then
            RbtnRoundedRectangle.FlatStyle = Windows.Forms.FlatStyle.Flat
        End If
    End Sub

    Private Sub RadioButton5_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnHexagon.MouseLeave
        If RbtnHexagon.Checked = False Then
            RbtnHexagon.FlatStyle = Windows.Forms.FlatStyle.Flat
        End If
    End Sub

    Private Sub RadioButton6_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnNone.MouseLeave
        If RbtnNone.Checked = False Then
            RbtnNone.FlatStyle = Windows.Forms.FlatStyle.Flat

        End If
    End Sub
    ''' <summary>
    ''' Hovering any shape button raises it to the Standard style. The matching MouseLeave handler
    ''' lowers it again unless it is checked.
    ''' </summary>
    Private Sub RadioButton1_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnCircle.MouseEnter
        RbtnCircle.FlatStyle = Windows.Forms.FlatStyle.Standard
    End Sub

    Private Sub RadioButton2_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnOval.MouseEnter
        RbtnOval.FlatStyle = Windows.Forms.FlatStyle.Standard
    End Sub

    Private Sub RadioButton3_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnRectangle.MouseEnter
        RbtnRectangle.FlatStyle = Windows.Forms.FlatStyle.Standard
    End Sub

    Private Sub RadioButton4_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnRoundedRectangle.MouseEnter
        RbtnRoundedRectangle.FlatStyle = Windows.Forms.FlatStyle.Standard
    End Sub

    Private Sub RadioButton5_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnHexagon.MouseEnter
        RbtnHexagon.FlatStyle = Windows.Forms.FlatStyle.Standard
    End Sub

    Private Sub RadioButton6_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RbtnNone.MouseEnter
        RbtnNone.FlatStyle = Windows.Forms.FlatStyle.Standard
    End Sub

    ''' <summary>
    ''' Hover and leave both set the same transparent colors, so the label and button backgrounds
    ''' never change with the pointer.
    ''' </summary>
    Private Sub Label1_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDropDown.MouseHover
        BtnHeading.BackColor = Color.Transparent
        lblDropDown.BackColor = Color.Transparent

    End Sub
    Private Sub Label1_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDropDown.MouseLeave
        BtnHeading.BackColor = Color.Transparent
        lblDropDown.BackColor = Color.Transparent
    End Sub

    ''' <summary>
    ''' Sizes the control from Panel2.Visible: hidden gives MinimumSize (50 x 45), shown gives
    ''' MaximumSize (150 x 125), which fits the 145 x 80 panel at y = 45. It then moves the arrow
    ''' panel to near the button's horizontal midpoint.
    ''' </summary>
    Public Sub ChangeSize()
        If Panel2.Visible = False Then
            Me.Size = Me.MinimumSize
        Else
            Me.Size = Me.MaximumSize
        End If
        ' Example at 96 DPI with a 50-pixel button: x = 25 − 5 = 20 and y = 36. At 144 DPI with a
        ' 75-pixel button: x = 37.5 − 7.5 = 30 and y = 54. The Double values are converted to
        ' Integer when the Point is built.
        DropDownPanel.Location = New Point(BtnHeading.Width / 2 - ChangeDimValueAccordingToDPI(5, Me), ChangeDimValueAccordingToDPI(36, Me))
    End Sub


    ''' <summary>
    ''' Hovering the button or the arrow gives BtnHeading focus. The control then holds focus, so
    ''' its Leave event, which closes the panel, fires once focus moves to another control.
    ''' </summary>
    Private Sub SearchResults_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDropDown.MouseEnter, BtnHeading.MouseEnter
        BtnHeading.Focus()
    End Sub

    ''' <summary>
    ''' Closes the panel and shrinks the control whenever focus leaves it, so an open panel does not
    ''' stay behind.
    ''' </summary>
    Private Sub SearchResults_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        Panel2.Visible = False
        ChangeSize()
        BtnHeading.FlatStyle = Windows.Forms.FlatStyle.Standard
    End Sub

    Private Sub HeadingControlBalloon_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    End Sub
    ''' <summary>
    ''' Multiplies a pixel value by the given control's DpiX / 96, so 45 at 120 DPI gives 56.25. A
    ''' Nothing control returns the value unchanged. If an exception is thrown, the function returns
    ''' 0, the default Double.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI( _
    ByVal Value As Double, ByVal CurrentControl As Windows.Forms.Control _
    ) As Double
        Try
            If CurrentControl IsNot Nothing Then
                Dim currentGraphics As Graphics = CurrentControl.CreateGraphics()
                Dim scaleFactor As Double = currentGraphics.DpiX / 96
                ChangeDimValueAccordingToDPI = Value * scaleFactor
                currentGraphics.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Sets BtnHeading to 65 x 45 when its text is exactly the literal below, otherwise 50 x 45,
    ''' both scaled for DPI. At 144 DPI the sizes become 98 x 68 and 75 x 68, because CInt rounds
    ''' 97.5 and 67.5 to the even neighbor.
    ''' </summary>
    Private Sub BtnHeadingSize()
        ' String.Equals is ordinal and case-sensitive, so a resource string with any other text or
        ' casing leaves the button at the narrow 50-pixel width.
        If BtnHeading.Text.Equals("Nessuno") Then
            BtnHeading.Size = New Size(ChangeDimValueAccordingToDPI(65, BtnHeading), ChangeDimValueAccordingToDPI(45, BtnHeading))
        Else
            BtnHeading.Size = New Size(ChangeDimValueAccordingToDPI(50, BtnHeading), ChangeDimValueAccordingToDPI(45, BtnHeading))
        End If
    End Sub
End Class
