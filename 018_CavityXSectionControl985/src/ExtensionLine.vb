' Extension line whose end point is moved outward once Line.Draw has mapped it into canvas
' coordinates. Left and Right move it 35 px along X, Top and Bottom 25 px along Y, so the added
' length stays the same at any scale.
Imports System.Windows

Public Class ExtensionLine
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
