' Builds a dimension annotation as a composite of an extension-line shape and a dimension-line
' shape. The constructor stores the value, orientation, two measured points, an outer bounding box
' and a side. It then checks that the side fits the orientation and calls one of two preparation
' routines. The ordinary routine moves the dimension line to the matching bounding-box edge and
' joins each measured point to that edge with its own extension line. The inclined routine uses a
' single extension line, and for Bottom and Right it runs the dimension line along the measured
' points themselves. All of these parts are only created as children here; they are drawn later
' through CompositeShape.Draw.
Imports System.Windows

''' <summary>
''' Represents a visual for dimension in half-section cavity cross section drawing viewer.
''' </summary>
Public Class Dimension
    Inherits CompositeShape

    ''' <summary>
    ''' Used only when rounding values for the names listed in the constructor.
    ''' </summary>
    Private Const decimalPlaces As Integer = 4

    Private value As Double
    Private type As DimensionType
    Private startPoint As Point
    Private endPoint As Point
    Private outsideBoundingBox As AxisAlignedBoundingBox
    Private dimensionSide As Side
    Private Const distanceOfDimensionFromBoundingBox As Double = 0.2
    Private readOnlyDimension As Boolean
    Private focusLostHandler As System.Windows.Input.KeyboardFocusChangedEventHandler
    Private focusGainedHandler As System.Windows.Input.KeyboardFocusChangedEventHandler
    Private identifyingName As String

    Enum DimensionType
        Horizontal
        Vertical
    End Enum

    Enum Side
        Left
        Right
        Top
        Bottom
    End Enum

    Sub New(ByVal value As Double, ByVal type As DimensionType, ByVal startPoint As Point, ByVal endPoint As Point, ByVal outsideBoundingBox As AxisAlignedBoundingBox, ByVal dimensionSide As Side, ByVal readOnlyDimension As Boolean, ByVal identifyingName As String, Optional ByVal focusLostHandler As System.Delegate = Nothing, Optional ByVal focusGainedHandler As System.Delegate = Nothing, Optional ByVal IsInclinedDimension As Boolean = False)
        ' Only these six names are rounded to four places, so 1.234567 is stored as 1.2346; all
        ' other values are kept exactly as given.
        If identifyingName = "LSDepth" Or identifyingName = "UndercutDepthFromLS" Or identifyingName = "UndercutDepth" _
          Or identifyingName = "UndercutHeight" Or identifyingName = "UndercutOffset" Or identifyingName = "UndercutDiameter" Then
            Me.value = System.Math.Round(value, decimalPlaces)
        Else
            Me.value = value
        End If
        Me.type = type
        Me.startPoint = startPoint
        Me.endPoint = endPoint
        Me.outsideBoundingBox = outsideBoundingBox
        Me.dimensionSide = dimensionSide
        Me.readOnlyDimension = readOnlyDimension
        Me.identifyingName = identifyingName
        Me.focusLostHandler = focusLostHandler
        Me.focusGainedHandler = focusGainedHandler

        ' Horizontal dimensions accept only Top or Bottom and vertical ones only Left or Right. An
        ' invalid pair throws before any child is built, although the fields have already been
        ' set.
        If (dimensionSide = Side.Left Or dimensionSide = Side.Right) And type = DimensionType.Horizontal Then
            Throw New ArgumentOutOfRangeException("dimensionSide", "For a horizontal dimension, possible side values are top and bottom.")
        ElseIf (dimensionSide = Side.Top Or dimensionSide = Side.Bottom) And type = DimensionType.Vertical Then
            Throw New ArgumentOutOfRangeException("dimensionSide", "For a vertical dimension, possible side values are left and right.")
        End If

        ' Selects the inclined or the ordinary layout; the default is the ordinary one.
        If IsInclinedDimension = True Then
            PrepareInclinedDimensionForDrawing()
        Else
            PrepareDimensionForDrawing()
        End If

    End Sub

    ''' <summary>
    ''' Add DimensionLine and Extension lines to the composite shape.
    ''' </summary>
    Private Sub PrepareDimensionForDrawing()
        ' The measured points keep one coordinate and take the other from the box edge. For
        ' example, a horizontal Top dimension with points (2, 8) and (6, 8) and box MinY 0 gets
        ' the dimension line (2, 0) to (6, 0) and the extension lines (2, 8) to (2, 0) and (6, 8)
        ' to (6, 0).
        Dim startPointOfDimensionLine As Point = New Point()
        Dim endPointOfDimensionLine As Point = New Point()
        Dim dimensionLine As DimensionLine
        Dim extensionLine1 As ExtensionLine
        Dim extensionLine2 As ExtensionLine

        If Me.type = DimensionType.Horizontal Then
            'startpoint, end point, dimension side are parameters to the Dimension consructor.

            If dimensionSide = Side.Top Then
                startPointOfDimensionLine.X = startPoint.X
                startPointOfDimensionLine.Y = outsideBoundingBox.MinY

                endPointOfDimensionLine.X = endPoint.X
                endPointOfDimensionLine.Y = outsideBoundingBox.MinY
                dimensionLine = New DimensionLine(startPointOfDimensionLine, endPointOfDimensionLine, Side.Top, Me.value, Me.readOnlyDimension, Me.identifyingName, Me.focusLostHandler, Me.focusGainedHandler)
                extensionLine1 = New ExtensionLine(startPoint, startPointOfDimensionLine, Side.Top)
                extensionLine2 = New ExtensionLine(endPoint, endPointOfDimensionLine, Side.Top)
            ElseIf dimensionSide = Side.Bottom Then
                startPointOfDimensionLine.X = startPoint.X
                startPointOfDimensionLine.Y = outsideBoundingBox.MaxY

                endPointOfDimensionLine.X = endPoint.X
                endPointOfDimensionLine.Y = outsideBoundingBox.MaxY
                dimensionLine = New DimensionLine(startPointOfDimensionLine, endPointOfDimensionLine, Side.Bottom, Me.value, Me.readOnlyDimension, Me.identifyingName, Me.focusLostHandler, Me.focusGainedHandler)
                extensionLine1 = New ExtensionLine(startPoint, startPointOfDimensionLine, Side.Bottom)
                extensionLine2 = New ExtensionLine(endPoint, endPointOfDimensionLine, Side.Bottom)
            End If
        ElseIf Me.type = DimensionType.Vertical Then

            If dimensionSide = Side.Left Then
                startPointOfDimensionLine.X = outsideBoundingBox.MinX
                startPointOfDimensionLine.Y = startPoint.Y

                endPointOfDimensionLine.X = outsideBoundingBox.MinX
                endPointOfDimensionLine.Y = endPoint.Y
                dimensionLine = New DimensionLine(startPointOfDimensionLine, endPointOfDimensionLine, Side.Left, Me.value, Me.readOnlyDimension, Me.identifyingName, Me.focusLostHandler, Me.focusGainedHandler)
                extensionLine1 = New ExtensionLine(startPoint, startPointOfDimensionLine, Side.Left)
                extensionLine2 = New ExtensionLine(endPoint, endPointOfDimensionLine, Side.Left)
            ElseIf dimensionSide = Side.Right Then
                startPointOfDimensionLine.X = outsideBoundingBox.MaxX
                startPointOfDimensionLine.Y = startPoint.Y

                endPointOfDimensionLine.X = outsideBoundingBox.MaxX
                endPointOfDimensionLine.Y = endPoint.Y
                dimensionLine = New DimensionLine(startPointOfDimensionLine, endPointOfDimensionLine, Side.Right, Me.value, Me.readOnlyDimension, Me.identifyingName, Me.focusLostHandler, Me.focusGainedHandler)
                extensionLine1 = New ExtensionLine(startPoint, startPointOfDimensionLine, Side.Right)
                extensionLine2 = New ExtensionLine(endPoint, endPointOfDimensionLine, Side.Right)
            End If
        End If

        ' The children are drawn in this order, so the dimension line, with its arrows and value
        ' box, is added to the canvas after both extension lines.
        Me.AddChild(extensionLine1)
        Me.AddChild(extensionLine2)
        Me.AddChild(dimensionLine)
    End Sub

    ''' <summary>
    ''' Add DimensionLine and InclinedExtension lines to the composite shape.
    ''' </summary>
    Private Sub PrepareInclinedDimensionForDrawing()
        Dim startPointOfDimensionLine As Point = New Point()
        Dim endPointOfDimensionLine As Point = New Point()
        Dim dimensionLine As InclinedDimensionLine
        Dim inclinedExtensionLine As InclinedExtensionLine

        ' Top and Left still place the dimension line on the box edge, but only the end point gets
        ' an extension line.
        If Me.type = DimensionType.Horizontal Then

            If dimensionSide = Side.Top Then
                startPointOfDimensionLine.X = startPoint.X
                startPointOfDimensionLine.Y = outsideBoundingBox.MinY

                endPointOfDimensionLine.X = endPoint.X
                endPointOfDimensionLine.Y = outsideBoundingBox.MinY
                dimensionLine = New InclinedDimensionLine(startPointOfDimensionLine, endPointOfDimensionLine, Side.Top, Me.value, Me.readOnlyDimension, Me.identifyingName, Me.focusLostHandler, Me.focusGainedHandler)
                inclinedExtensionLine = New InclinedExtensionLine(endPoint, endPointOfDimensionLine, Side.Top)
            ElseIf dimensionSide = Side.Bottom Then
                startPointOfDimensionLine.X = startPoint.X
                startPointOfDimensionLine.Y = startPoint.Y

                endPointOfDimensionLine.X = endPoint.X
                endPointOfDimensionLine.Y = endPoint.Y
                dimensionLine = New InclinedDimensionLine(startPointOfDimensionLine, endPointOfDimensionLine, Side.Bottom, Me.value, Me.readOnlyDimension, Me.identifyingName, Me.focusLostHandler, Me.focusGainedHandler)
                inclinedExtensionLine = New InclinedExtensionLine(endPoint, endPointOfDimensionLine, Side.Bottom)
            End If
        ElseIf Me.type = DimensionType.Vertical Then

            If dimensionSide = Side.Left Then
                startPointOfDimensionLine.X = outsideBoundingBox.MinX
                startPointOfDimensionLine.Y = startPoint.Y

                endPointOfDimensionLine.X = outsideBoundingBox.MinX
                endPointOfDimensionLine.Y = endPoint.Y
                dimensionLine = New InclinedDimensionLine(startPointOfDimensionLine, endPointOfDimensionLine, Side.Left, Me.value, Me.readOnlyDimension, Me.identifyingName, Me.focusLostHandler, Me.focusGainedHandler)
                inclinedExtensionLine = New InclinedExtensionLine(endPoint, endPointOfDimensionLine, Side.Left)
            ElseIf dimensionSide = Side.Right Then
                ' The dimension line follows the measured points as given, for example from (3, 1)
                ' to (3, 6).
                startPointOfDimensionLine.X = startPoint.X
                startPointOfDimensionLine.Y = startPoint.Y

                endPointOfDimensionLine.X = endPoint.X
                endPointOfDimensionLine.Y = endPoint.Y
                dimensionLine = New InclinedDimensionLine(startPointOfDimensionLine, endPointOfDimensionLine, Side.Right, Me.value, Me.readOnlyDimension, Me.identifyingName, Me.focusLostHandler, Me.focusGainedHandler)

                ' endPointOfDimensionLine is reused after the dimension line is built, so the
                ' extension runs level from the start point to the box's right edge, for example
                ' from (3, 1) to (9, 1) when MaxX is 9.
                endPointOfDimensionLine.X = outsideBoundingBox.MaxX
                endPointOfDimensionLine.Y = startPointOfDimensionLine.Y
                inclinedExtensionLine = New InclinedExtensionLine(startPointOfDimensionLine, endPointOfDimensionLine, Side.Right)
            End If
        End If

        ' The extension line is added before the dimension line, so the dimension line is drawn on
        ' top.
        Me.AddChild(inclinedExtensionLine)
        Me.AddChild(dimensionLine)
    End Sub
End Class
