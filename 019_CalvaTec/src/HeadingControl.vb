Imports System.Drawing.Drawing2D

Public Class HeadingControl

#Region "Heading Control Helper"

	''' <summary>
	''' Opens or closes the drop-down panel. On opening, it checks and raises the radio button that
	''' matches the stored tag, so the panel shows the current choice.
	''' </summary>
	Private Sub SearchResults_Click(sender As Object, e As EventArgs) Handles BtnHeading.Click
		If Not Panel2.Visible Then
			BtnHeading.FlatStyle = FlatStyle.Popup
			Panel2.Visible = True
			' Any tag other than Above or Below, including one never set, selects the no-heading
			' button.
			If BtnHeading.Tag = "Above" Then
				RbtnHeaderUp.Checked = True
				RbtnHeaderUp.FlatStyle = FlatStyle.Popup
			ElseIf BtnHeading.Tag = "Below" Then
				RbtnHeaderDown.Checked = True
				RbtnHeaderDown.FlatStyle = FlatStyle.Popup
			Else
				RbtnNoHeader.Checked = True
				RbtnNoHeader.FlatStyle = FlatStyle.Popup
			End If
			' The panel starts at y 45, below the collapsed height of 48, so the control must grow
			' after the panel is shown or the panel stays clipped.
			ChangeSize()
		Else
			Panel2.Visible = False
			ChangeSize()
			BtnHeading.FlatStyle = FlatStyle.Standard
		End If
	End Sub
	''' <summary>
	''' Replaces each panel button's background picture with a DPI-scaled copy. A second call scales
	''' the already scaled pictures again. A choice copies its picture onto the main button, so the
	''' main button also shows the scaled one.
	''' </summary>
	Public Sub ScaleControls()
		For Each ctrl As Control In Panel2.Controls
			ctrl.BackgroundImage = ScaleImage(ctrl.BackgroundImage)
		Next
	End Sub
	Private Function ScaleImage(image As Image) As Image
		Try
			Dim g As Graphics = CreateGraphics()
			' 96 DPI is the 100% baseline, so 120 DPI gives 1.25 and 192 DPI gives 2.
			Dim scale = g.DpiX / 96
			g.Dispose()
			Dim newSize = ScaleSize(image.Size, scale)
			Dim newImage As New Bitmap(newSize.Width, newSize.Height)
			Using g1 = Graphics.FromImage(newImage)
				Dim interMode = InterpolationMode.HighQualityBicubic
				' From double size up, nearest-neighbour repeats each pixel instead of blending,
				' which keeps edges hard.
				If scale >= 2 Then
					interMode = InterpolationMode.NearestNeighbor
				End If
				g1.InterpolationMode = interMode
				g1.DrawImage(image, New Rectangle(New Point(), newSize))
			End Using
			Return newImage
		Catch ex As Exception

		End Try
	End Function
	''' <summary>
	''' CInt rounds halves to even, so a 30x32 image at 1.25 becomes 38x40, with 37.5 rounding to
	''' 38.
	''' </summary>
	Private Function ScaleSize(size As Size, scale As Single) As Size
		Return New Size(CInt(size.Width * scale), CInt(size.Height * scale))
	End Function

	''' <summary>
	''' Opens or closes the panel like the main button, but leaves the radio buttons' checked state
	''' and highlight unchanged.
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

	' this will be for Header Up selection
	Private Sub RadioButton1_CheckedChanged(sender As Object, e As EventArgs) Handles RbtnHeaderUp.Click
		' Runs on Click. The main button takes this choice's picture and tag, and its own click
		' handler reads that tag back when the panel reopens.
		BtnHeading.Image = RbtnHeaderUp.BackgroundImage
		BtnHeading.Tag = "Above"
		Panel2.Visible = False
		ChangeSize()
		BtnHeading.FlatStyle = FlatStyle.Standard
		' Only the chosen button keeps the raised Popup style, and the other two go back to flat.
		If RbtnHeaderUp.Checked Then
			RbtnHeaderUp.FlatStyle = FlatStyle.Popup
			RbtnHeaderDown.FlatStyle = FlatStyle.Flat
			RbtnNoHeader.FlatStyle = FlatStyle.Flat
		End If
	End Sub
	' this will be for Header Down selection
	Private Sub RadioButton2_CheckedChanged(sender As Object, e As EventArgs) Handles RbtnHeaderDown.Click
		BtnHeading.Image = RbtnHeaderDown.BackgroundImage
		BtnHeading.Tag = "Below"
		Panel2.Visible = False
		ChangeSize()
		BtnHeading.FlatStyle = FlatStyle.Standard
		If RbtnHeaderDown.Checked Then
			RbtnHeaderUp.FlatStyle = FlatStyle.Flat
			RbtnHeaderDown.FlatStyle = FlatStyle.Popup
			RbtnNoHeader.FlatStyle = FlatStyle.Flat
		End If
	End Sub
	' this will be for No Header selection
	Private Sub RadioButton3_CheckedChanged(sender As Object, e As EventArgs) Handles RbtnNoHeader.Click
		BtnHeading.Image = RbtnNoHeader.BackgroundImage
		BtnHeading.Tag = "NoHeader"
		Panel2.Visible = False
		ChangeSize()
		BtnHeading.FlatStyle = FlatStyle.Standard
		If RbtnNoHeader.Checked Then
			RbtnHeaderUp.FlatStyle = FlatStyle.Flat
			RbtnHeaderDown.FlatStyle = FlatStyle.Flat
			RbtnNoHeader.FlatStyle = FlatStyle.Popup
		End If
	End Sub

	Private Sub RadioButton1_MouseLeave(sender As Object, e As EventArgs) Handles RbtnHeaderUp.MouseLeave
		' A checked button stays raised after the pointer leaves, so only an unchecked one returns
		' to flat.
		If Not RbtnHeaderUp.Checked Then
			RbtnHeaderUp.FlatStyle = FlatStyle.Flat
		End If
	End Sub
	Private Sub RadioButton2_MouseLeave(sender As Object, e As EventArgs) Handles RbtnHeaderDown.MouseLeave
		If Not RbtnHeaderDown.Checked Then
			RbtnHeaderDown.FlatStyle = FlatStyle.Flat
		End If
	End Sub
	Private Sub RadioButton3_MouseLeave(sender As Object, e As EventArgs) Handles RbtnNoHeader.MouseLeave
		If Not RbtnNoHeader.Checked Then
			RbtnNoHeader.FlatStyle = FlatStyle.Flat
		End If
	End Sub

	Private Sub RadioButton1_MouseEnter(sender As Object, e As EventArgs) Handles RbtnHeaderUp.MouseEnter
		RbtnHeaderUp.FlatStyle = FlatStyle.Popup
	End Sub
	Private Sub RadioButton2_MouseEnter(sender As Object, e As EventArgs) Handles RbtnHeaderDown.MouseEnter
		RbtnHeaderDown.FlatStyle = FlatStyle.Popup
	End Sub
	Private Sub RadioButton3_MouseEnter(sender As Object, e As EventArgs) Handles RbtnNoHeader.MouseEnter
		RbtnNoHeader.FlatStyle = FlatStyle.Popup
	End Sub


	Private Sub Label1_MouseHover(sender As Object, e As EventArgs) Handles lblDropDown.MouseHover
		' Hovering the arrow makes both parts transparent, and leaving it gives them the panel's
		' background colour.
		BtnHeading.BackColor = Color.Transparent
		lblDropDown.BackColor = Color.Transparent
	End Sub

	Private Sub Label1_MouseLeave(sender As Object, e As EventArgs) Handles lblDropDown.MouseLeave
		BtnHeading.BackColor = Panel2.BackColor
		lblDropDown.BackColor = Panel2.BackColor
	End Sub

	''' <summary>
	''' The collapsed size of 54x48 shows only the button. The expanded size of 54x183 also fits the
	''' 129-high panel. Call this after every change to the panel's visibility.
	''' </summary>
	Public Sub ChangeSize()
		If Panel2.Visible = False Then
			Me.Size = Me.MinimumSize
		Else
			Me.Size = Me.MaximumSize
		End If
	End Sub

	Private Sub SearchResults_MouseEnter(sender As Object, e As EventArgs) Handles BtnHeading.MouseEnter, lblDropDown.MouseEnter
		' Taking focus on hover lets the Leave handler below fire when focus moves away, which
		' closes an open panel.
		BtnHeading.Focus()
	End Sub


	Public Sub New()
		InitializeComponent()
	End Sub

	Private Sub SearchResults_Leave(sender As Object, e As EventArgs) Handles Me.Leave
		Panel2.Visible = False
		ChangeSize()
		BtnHeading.FlatStyle = FlatStyle.Standard
	End Sub

#End Region
End Class
