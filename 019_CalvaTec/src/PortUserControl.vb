Imports System.Data.OleDb
Public Class PortUserControl
    Private oResManager As New VestLocalization.ResManager
    Private LblLocation As Point
    Private oPortPath As String = ""
    ''' <summary>
    ''' Compared against each button's Tag, which is a file name with its extension, so the default
    ''' None matches a button only if an image file is named exactly None; otherwise the heading
    ''' keeps its designer image.
    ''' </summary>
    Private oSelectedValue As String = "None"
    ''' <summary>
    ''' Image file paths, one button per entry; this must be assigned through ImageList before
    ''' PopulatePorts runs, because the loop reads its Count and items directly.
    ''' </summary>
    Private imgList As List(Of String)

#Region "Public method"
    ''' <summary>
    ''' Snaps the control between its designer sizes: 80 by 75 when the list is hidden and 222 by
    ''' 170 when it is shown, so the open list has room below the heading button.
    ''' </summary>
    Public Sub ChangeSize()
        If Not PortPanel.Visible Then
            Me.Size = Me.MinimumSize
        Else
            Me.Size = Me.MaximumSize
        End If
    End Sub


#End Region

#Region "Public Functions"

    Public WriteOnly Property ImageList() As List(Of String)
        Set(ByVal value As List(Of String))
            imgList = value
        End Set
    End Property
    Public WriteOnly Property PortPath() As String
        Set(ByVal value As String)
            oPortPath = value
        End Set
    End Property

    Public WriteOnly Property SelectedValue() As String
        Set(ByVal value As String)
            oSelectedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Losing focus collapses the list and restores the heading style, so the list does not stay
    ''' open after the user moves to another control.
    ''' </summary>
    Private Sub SearchResults_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        PortPanel.Visible = False
        ChangeSize()
        BtnHeading.FlatStyle = FlatStyle.Standard
    End Sub

    Private Sub PortUserControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not oPortPath.Trim Is String.Empty Then
            PopulatePorts()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the drop-down from imgList: each image becomes a button-style radio button with its
    ''' DPI-scaled picture as background and its file name as Tag, placed in a two-row grid.
    ''' </summary>
    Public Sub PopulatePorts()
        Dim imageExtensions As String = ".jpg.jpeg.png.bmp.tiff.gif"
        For idx As Integer = PortPanel.Controls.Count - 1 To 0 Step -1
            Dim oldCtl As Control = PortPanel.Controls(idx)
            Dim oldImg As Image = oldCtl.BackgroundImage
            oldCtl.Dispose()
            If oldImg IsNot Nothing AndAlso oldImg IsNot BtnHeading.Image Then
                oldImg.Dispose()
            End If
        Next
        PortPanel.Controls.Clear()
        Dim iRadioButtonCount As Integer = 0
        For Each obj In PortPanel.Controls
            If TypeOf obj Is RadioButton Then
                iRadioButtonCount = iRadioButtonCount + 1
            End If


        Next
        For i As Integer = iRadioButtonCount To imgList.Count - 1

            Dim r1 As RadioButton = New RadioButton
            r1.Name = "RadioButton" & i
            ' Button size scales with the screen's DPI, for example 55 by 40 at 96 DPI and about
            ' 69 by 50 at 120 DPI, where the factor is 1.25.
            r1.Width = ChangeDimValueAccordingToDPI(55, BtnHeading)
            r1.Height = ChangeDimValueAccordingToDPI(40, BtnHeading)
            r1.AutoSize = False
            r1.Appearance = Appearance.Button
            r1.BackColor = System.Drawing.Color.Transparent

            r1.Checked = False
            r1.Enabled = True
            r1.FlatStyle = FlatStyle.Flat
            r1.ImageAlign = ContentAlignment.MiddleCenter
            r1.TabStop = True


            If Not i = imgList.Count Then
                Using srcImg As Image = Image.FromFile(imgList(i))
                    r1.BackgroundImage = ScaleImage(srcImg)
                End Using
                r1.BackgroundImageLayout = ImageLayout.Center
                r1.Text = ""
                Dim str As String
                str = System.IO.Path.GetFileName(imgList(i).ToString)
                ' Tag keeps the file name with its extension, such as Oval.png; GetIndexFromTag
                ' strips the extension when matching, while the selected-value test below compares
                ' the full name.
                r1.Tag = str
                r1.TextImageRelation = TextImageRelation.Overlay
            End If

            r1.FlatAppearance.BorderSize = 0

            r1.Visible = True
            r1.Enabled = True

            ' Even indexes fill the top row and odd ones the bottom row of the same column: at 96
            ' DPI index 4 sits at (110, 0) and index 5 at (110, 41), so each column is 55 pixels
            ' wide.
            If i Mod 2 = 0 Then
                r1.Location = (New Point(ChangeDimValueAccordingToDPI(55, BtnHeading) * (i / 2), 0))
            Else
                If i = 1 Then
                    r1.Location = (New Point(0, ChangeDimValueAccordingToDPI(41, BtnHeading)))
                Else
                    r1.Location = (New Point(ChangeDimValueAccordingToDPI(55, BtnHeading) * ((i - 1) / 2), ChangeDimValueAccordingToDPI(41, BtnHeading)))
                End If

            End If

            r1.BackColor = Color.Transparent
            PortPanel.Controls.Add(r1)


            AddHandler r1.MouseEnter, AddressOf RadioButton_MouseEnter
            AddHandler r1.CheckedChanged, AddressOf RadioButton_CheckedChanged
            AddHandler r1.MouseLeave, AddressOf RadioButton_MouseLeave

            If oSelectedValue = r1.Tag Then
                BtnHeading.Image = r1.BackgroundImage
                BtnHeading.Text = oSelectedValue
                BtnHeading.Tag = oSelectedValue
                BtnHeading.BackColor = Color.Transparent
            End If
        Next
        PortPanel.AutoScroll = True
        ' With only two rows the list grows sideways, so it scrolls horizontally and the vertical
        ' bar is hidden.
        PortPanel.VerticalScroll.Visible = False
    End Sub

    ''' <summary>
    ''' Rescales the current background of every button; each call applies the DPI factor again, so
    ''' two calls at 144 DPI turn a 40-pixel-wide image into 90 pixels.
    ''' </summary>
    Public Sub ScaleControls()
        For Each RadioBtn As Control In PortPanel.Controls
            Dim oldImg As Image = RadioBtn.BackgroundImage
            RadioBtn.BackgroundImage = ScaleImage(oldImg)
            If oldImg IsNot Nothing AndAlso oldImg IsNot BtnHeading.Image Then
                oldImg.Dispose()
            End If
        Next
    End Sub


    ''' <summary>
    ''' Draws the image onto a new bitmap enlarged by DpiX divided by 96; for example 40 by 30
    ''' becomes 60 by 45 at 144 DPI, and the source image is left as it was.
    ''' </summary>
    Private Function ScaleImage(ByVal image As Image) As Image
        Try
            ' scale the image
            Dim graphics As Graphics = Me.CreateGraphics()
            Dim scale As Single = graphics.DpiX / 96
            graphics.Dispose()
            Dim newSize As Size = ScaleSize(image.Size, scale)

            ' create bitmap
            Dim scaled As New Bitmap(newSize.Width, newSize.Height)

            ' draw the scaled image
            Using g As Graphics = Graphics.FromImage(scaled)
                Dim interpolationMode As Drawing2D.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                ' At a factor of 2 or more, nearest-neighbour sampling keeps edges sharp by
                ' repeating pixels; smaller factors use bicubic smoothing.
                If scale >= 2.0F Then
                    ' just pixel double
                    interpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                End If
                g.InterpolationMode = interpolationMode
                g.DrawImage(image, New Rectangle(New Point(), newSize))
            End Using

            ' return the new image
            Return scaled
        Catch ex As Exception

        End Try
    End Function

    Private Function ScaleSize(ByVal size As Size, ByVal scale As Single) As Size
        ' CInt rounds halves to the even value, so 55.5 becomes 56 and 68.75 becomes 69.
        Dim scaled As New Size(CInt((size.Width * scale)), CInt((size.Height * scale)))
        Return scaled
    End Function

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDropDown.Click
        ExpandPanel()
    End Sub

    ''' <summary>
    ''' Toggles the list; the Popup style marks the heading as open and Standard marks it as closed,
    ''' and ChangeSize follows the new visibility.
    ''' </summary>
    Private Sub ExpandPanel()
        If Not PortPanel.Visible Then
            BtnHeading.FlatStyle = FlatStyle.Popup
            PortPanel.Visible = True
            ChangeSize()

        Else
            PortPanel.Visible = False
            ChangeSize()
            BtnHeading.FlatStyle = FlatStyle.Standard
            PortPanel.BringToFront()
        End If
    End Sub
    ''' <summary>
    ''' Runs for the button losing its check as well as the one gaining it; both copy their picture,
    ''' text and Tag into the heading and close the list, but only the newly checked button sets
    ''' itself to Popup and returns the others to Flat.
    ''' </summary>
    Private Sub RadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' sender is used late bound, which works because only the radio buttons built in
        ' PopulatePorts are wired to this handler.
        BtnHeading.Image = sender.BackgroundImage
        BtnHeading.Text = sender.Text
        BtnHeading.Tag = sender.Tag.ToString
        PortPanel.Visible = False
        ChangeSize()
        BtnHeading.FlatStyle = FlatStyle.Standard
        If sender.Checked = True Then
            sender.FlatStyle = FlatStyle.Popup
            For Each ctl In PortPanel.Controls
                If Not ctl Is sender Then
                    ctl.flatstyle = FlatStyle.Flat
                End If
            Next
        End If
    End Sub

    Private Sub RadioButton_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        ' A checked button keeps its highlight when the pointer leaves; only unchecked ones drop
        ' back to Flat.
        If sender.Checked = False Then
            sender.FlatStyle = FlatStyle.Flat
        End If
    End Sub

    Private Sub RadioButton_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        sender.FlatStyle = FlatStyle.Standard
    End Sub

    ''' <summary>
    ''' Checking the button at Index raises CheckedChanged, which updates the heading and closes the
    ''' list; an empty panel is ignored, and Index must be below the button count.
    ''' </summary>
    Public Sub StateChanged(ByVal Index As Integer)
        If PortPanel.Controls.Count > 0 Then
            Dim obj As Object = PortPanel.Controls.Item((Index))
            If TypeOf obj Is RadioButton Then
                obj.Checked = True
            End If
        End If
    End Sub

    Public Sub StateChanged(ByVal Name As String)
        Dim iIndex As Integer = GetIndexFromTag(Name)
        StateChanged(iIndex)
    End Sub

    ''' <summary>
    ''' Matches Name against each Tag with its extension removed, so Oval finds Oval.png; when
    ''' nothing matches it returns 0, and StateChanged then selects the first button.
    ''' </summary>
    Private Function GetIndexFromTag(ByVal Name As String) As Integer
        Dim Str As String = ""
        For Each obj In PortPanel.Controls
            If TypeOf obj Is RadioButton Then
                Str = System.IO.Path.GetFileNameWithoutExtension(obj.tag)
                If Str = Name Then
                    Return PortPanel.Controls.IndexOf(obj)
                End If
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Multiplies Value by the control's horizontal DPI over 96, so 41 becomes 61.5 at 144 DPI; a
    ''' missing control returns Value unchanged.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentControl As System.Windows.Forms.Control) As Double
        Try
            If CurrentControl IsNot Nothing Then
                Dim graphics As Graphics = CurrentControl.CreateGraphics()
                Dim scale As Double = graphics.DpiX / 96
                Dim sngChangedValue As Double = Value * scale
                graphics.Dispose()
                Return sngChangedValue
            End If
            Return Value
        Catch ex As Exception

        End Try
    End Function
#End Region


    Private Sub BtnHeadingSize()
        If BtnHeading.Text.Equals("Nessuno") Then
            BtnHeading.Size = New System.Drawing.Size(ChangeDimValueAccordingToDPI(65, BtnHeading), ChangeDimValueAccordingToDPI(45, BtnHeading))
        Else
            BtnHeading.Size = New System.Drawing.Size(ChangeDimValueAccordingToDPI(50, BtnHeading), ChangeDimValueAccordingToDPI(45, BtnHeading))
        End If
    End Sub

    Private Sub SearchResults_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnHeading.MouseEnter, lblDropDown.MouseEnter
        ' Giving the heading focus on hover means the Leave handler can collapse the list later,
        ' when focus moves elsewhere.
        BtnHeading.Focus()
    End Sub

    Private Sub BtnHeading_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnHeading.Click
        ExpandPanel()
    End Sub
End Class
