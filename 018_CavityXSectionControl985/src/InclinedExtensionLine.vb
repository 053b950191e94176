' Moves its end point outward after Line.Draw puts it in canvas pixels: by 35 px on X for the Left
' and Right sides, and by 25 px on Y for Top and Bottom (negative toward Left or Top). Because
' this runs after the transform, the extension ignores scale.
Imports System.Windows

Public Class InclinedExtensionLine
    Inherits Line

    Private extensionLineSide As Dimension.Side
    Private Const horizontalDimensionOffset As Double = 35.0
    Private Const verticalDimensionOffset As Double = 25.0

    Public Sub New(ByVal startPoint As Point, ByVal endPoint As Point, ByVal extensionLineSide As Dimension.Side)

        MyBase.New(startPoint, endPoint)
        Me.extensionLineSide = extensionLineSide
        Me.SnapToDevicePixels = True

    End Sub

    Protected Overrides Sub AfterTransformation()

        Select Case extensionLineSide

            Case Dimension.Side.Left

                Me._endPoint.X -= horizontalDimensionOffset

            Case Dimension.Side.Right

                Me._endPoint.X += horizontalDimensionOffset

            Case Dimension.Side.Top

                Me._endPoint.Y -= verticalDimensionOffset

            Case Dimension.Side.Bottom

                Me._endPoint.Y += verticalDimensionOffset

        End Select

    End Sub


End Class
