' Renders a GroupLine on a shown form into a bitmap and checks pixels: dark caption pixels within
' the measured caption width, red at the right end at mid caption height, and not red at the left.
Imports HyDrawControls
Imports Xunit

Public Class GroupLineTests

    <Fact>
    Public Sub ShowsItsCaptionBeforeTheLineOnAForm()
        Using form As New Form(), line As New GroupLine()
            line.Caption = "Accessories"
            line.TextColor = Color.Black
            line.LineColor = Color.Red
            line.BackColor = Color.White
            line.Size = New Size(200, 19)
            form.Controls.Add(line)
            ' Show and DoEvents create the handle and finish layout before DrawToBitmap.
            form.Show()
            Application.DoEvents()
            Using image As New Bitmap(line.Width, line.Height)
                line.DrawToBitmap(image, New Rectangle(0, 0, line.Width, line.Height))
                Dim captionSize As Size = TextRenderer.MeasureText("Accessories", line.Font)
                Dim captionWidth As Integer = captionSize.Width
                ' Half the taller of text and font height, by integer division; a height of 15
                ' gives 7.
                Dim midY As Integer = Math.Max(captionSize.Height, line.Font.Height) \ 2
                Dim dark As Integer = 0
                For x As Integer = 0 To captionWidth - 1
                    For y As Integer = 0 To line.Height - 1
                        If image.GetPixel(x, y).GetBrightness() < 0.3 Then dark += 1
                    Next
                Next
                Assert.True(dark > 20, "caption drawn in its text colour")
                ' Width-2 is 198, near the right end, where the line must be drawn.
                Assert.Equal(Color.Red.ToArgb(), image.GetPixel(line.Width - 2, midY).ToArgb())
                Assert.NotEqual(Color.Red.ToArgb(), image.GetPixel(1, midY).ToArgb())
            End Using
        End Using
    End Sub

End Class
