''' <summary>
''' Scales the images that forms and controls show to the screen's DPI, so that icons keep their
''' size against text on screens set above 96 DPI.
''' </summary>
Public Class HighDpiHelper

    ''' <summary>The control's DPI against 96, or Nothing when it cannot be read.</summary>
    Public Shared Function GetDpiScale(ByVal oControl As Control) As Single?
        ' Reading the DPI needs a Graphics from the control, and creating it can throw; the method
        ' then returns Nothing, and the callers skip scaling.
        Try
            Using gph As Graphics = oControl.CreateGraphics()
                ' For example, 144 DPI gives 1.5 and 120 DPI gives 1.25.
                Return gph.DpiX / 96.0F
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Sub AdjustControlImagesDpiScale(ByVal CurrentForm As Form)
        Dim scale As Single? = GetDpiScale(CurrentForm)
        If scale.HasValue Then AdjustControlImagesDpiScale(CurrentForm.Controls, scale.Value)
    End Sub

    Public Shared Sub AdjustControlImagesDpiScale(ByVal ControlCol As Control.ControlCollection)
        ' The DPI is read from the collection's owner, so a collection without one is left
        ' unscaled.
        If ControlCol Is Nothing OrElse ControlCol.Owner Is Nothing Then Return
        Dim scale As Single? = GetDpiScale(ControlCol.Owner)
        If scale.HasValue Then AdjustControlImagesDpiScale(ControlCol, scale.Value)
    End Sub

    Private Shared Sub AdjustControlImagesDpiScale(ByVal ControlCol As Control.ControlCollection, ByVal scale As Single)
        ' At 96 DPI or below the images stay as they are, and the recursion stops here.
        If scale <= 1.0F Then Return
        For Each oControl As Control In ControlCol
            If TypeOf oControl Is ButtonBase Then
                Dim oButton As ButtonBase = CType(oControl, ButtonBase)
                ' Each call scales the image the control holds at that moment, so a second call
                ' enlarges it again.
                oButton.Image = ScaleImage(oButton.Image, scale)
            ElseIf TypeOf oControl Is PictureBox Then
                Dim oPicture As PictureBox = CType(oControl, PictureBox)
                oPicture.Image = ScaleImage(oPicture.Image, scale)
            End If
            ' Nested controls, such as buttons inside panels, are scaled with the same factor.
            AdjustControlImagesDpiScale(oControl.Controls, scale)
        Next
    End Sub

    Private Shared Function ScaleImage(ByVal oImage As Image, ByVal scale As Single) As Image
        If oImage Is Nothing Then Return Nothing
        ' CInt rounds the product, so a 16-pixel icon at 1.25 becomes 20 pixels.
        Dim width As Integer = CInt(oImage.Width * scale)
        Dim height As Integer = CInt(oImage.Height * scale)
        Dim oScaled As New Bitmap(width, height)
        Using gph As Graphics = Graphics.FromImage(oScaled)
            gph.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            gph.DrawImage(oImage, 0, 0, width, height)
        End Using
        Return oScaled
    End Function
End Class
