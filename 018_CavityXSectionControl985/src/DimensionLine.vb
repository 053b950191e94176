Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' Represents a visual for dimension line in half-section cavity cross section drawing viewer.
''' </summary>
Public Class DimensionLine
    Inherits Shape

    Private _startPoint As Point
    Private _endPoint As Point
    Private dimensionLineSide As Dimension.Side
    Private value As Double
    Private Const decimalPlaces As Integer = 4
    ''' <summary>
    ''' The arrow head is 3.5 across its base and 10.5 from base to tip.
    ''' </summary>
    Private Const arrowHeadWidth As Double = 3.5
    Private Const arrowHeadHeight As Double = 10.5
    Private Const arrowTipRenderCorrectionOffset As Double = 2
    ''' <summary>
    ''' Sets the small/big threshold. A horizontal line shorter than 2*21+50 = 92, or a vertical one
    ''' shorter than 2*21+17 = 59, is drawn small, with arrows outside the ends and the value beyond
    ''' them.
    ''' </summary>
    Private Const minDistanceFromArrowHeadTipToValue As Double = 21
    Private Const dimensionValueWidth As Double = 50
    Private Const dimensionValueHeight As Double = 17
    ''' <summary>
    ''' horizontalDimensionOffset shifts Left and Right lines along X; verticalDimensionOffset
    ''' shifts Top and Bottom lines along Y.
    ''' </summary>
    Private Const horizontalDimensionOffset As Double = 30
    Private Const verticalDimensionOffset As Double = 20
    Private drawingSurface As Canvas
    Private readOnlyDimension As Boolean = True ' Indicates whether value of a dimension can be user-modified.
    Private focusLostHandler As System.Windows.Input.KeyboardFocusChangedEventHandler
    Private focusGainedHandler As System.Windows.Input.KeyboardFocusChangedEventHandler
    Private identifyingName As String


    ''' <summary>
    ''' The handlers are converted from Delegate on assignment, as in Dimension, and must be Nothing
    ''' or KeyboardFocusChangedEventHandler.
    ''' </summary>
    Sub New(ByVal startPoint As Point, ByVal endPoint As Point, ByVal dimensionLineSide As Dimension.Side, ByVal value As Double, ByVal readOnlyDimension As Boolean, ByVal identifyingName As String, ByVal focusLostHandler As System.Delegate, Optional ByVal focusGainedHandler As System.Delegate = Nothing)
        MyBase.New(0, 0, 1)
        _startPoint = startPoint
        _endPoint = endPoint
        Me.dimensionLineSide = dimensionLineSide
        Me.value = value
        Me.readOnlyDimension = readOnlyDimension
        Me.focusLostHandler = focusLostHandler
        Me.focusGainedHandler = focusGainedHandler
        Me.identifyingName = identifyingName
    End Sub

    ''' <summary>
    ''' Displaces the dimension line away from the object outline by a certain offset.
    ''' </summary>
    Private Sub OffsetDimensionLine()
        ' Moves both ends away from the outline. Canvas Y grows downward, so Top subtracts.
        ' Example: a Left line at X 100 moves to X 70.
        Select Case dimensionLineSide
            Case Dimension.Side.Left
                _startPoint.X -= horizontalDimensionOffset
                _endPoint.X -= horizontalDimensionOffset
            Case Dimension.Side.Right
                _startPoint.X += horizontalDimensionOffset
                _endPoint.X += horizontalDimensionOffset
            Case Dimension.Side.Top
                _startPoint.Y -= verticalDimensionOffset
                _endPoint.Y -= verticalDimensionOffset
            Case Dimension.Side.Bottom
                _startPoint.Y += verticalDimensionOffset
                _endPoint.Y += verticalDimensionOffset
        End Select
    End Sub

    ''' <summary>
    ''' Draws this dimension line on the drawing surface.
    ''' </summary>
    ''' <param name="drawingSurface">The Canvas element on which to draw the shape.</param>
    ''' <param name="parentTransform">Composite transform of all ancestor shapes.</param>
    Public Overrides Sub Draw(ByVal drawingSurface As Canvas, ByVal parentTransform As System.Windows.Media.Matrix)
        If drawingSurface Is Nothing Then Throw New ArgumentNullException("drawingSurface")

        Me.drawingSurface = drawingSurface

        ApplyLocalTransform(parentTransform)
        ' Draw overwrites the stored points with their transformed and offset values, so a second
        ' Draw on the same instance starts from points already moved.
        _startPoint = parentTransform.Transform(_startPoint)
        _endPoint = parentTransform.Transform(_endPoint)

        ' The offset runs after the transform, so the 20 and 30 are drawing-surface units whatever
        ' the scale.
        OffsetDimensionLine()

        ' The side decides orientation: Left and Right carry a vertical dimension, Top and Bottom
        ' a horizontal one.
        If dimensionLineSide = Dimension.Side.Left Or dimensionLineSide = Dimension.Side.Right Then
            DrawVerticalDimension()
        ElseIf dimensionLineSide = Dimension.Side.Top Or dimensionLineSide = Dimension.Side.Bottom Then
            DrawHorizontalDimension()
        End If
    End Sub

    ''' <summary>
    ''' Draws either a small or big horizontal dimension depending upon distance between the dimension line's start point and end point.
    ''' </summary>
    Private Sub DrawHorizontalDimension()

        ' Both ends were shifted by the same offset, so this length equals the length before
        ' offset.
        If Utility.DistanceBetween(_startPoint, _endPoint) < ((2 * minDistanceFromArrowHeadTipToValue) + dimensionValueWidth) Then
            DrawSmallHorizontalDimension()
        Else
            DrawBigHorizontalDimension()
        End If
    End Sub

    ''' <summary>
    ''' Draws either a small or big vertical dimension depending upon distance between the dimension line's start point and end point.
    ''' </summary>
    Private Sub DrawVerticalDimension()

        If Utility.DistanceBetween(_startPoint, _endPoint) < ((2 * minDistanceFromArrowHeadTipToValue) + dimensionValueHeight) Then
            DrawSmallVerticalDimension()
        Else
            DrawBigVerticalDimension()
        End If
    End Sub

    ''' <summary>
    ''' Draws a small vertical dimension for distance between the dimension line's start point and end point being less.
    ''' See remarks for shorthand "Before Offset" in DrawSmallHorizontalDimension to know what "being less" means.
    ''' </summary>
    ''' <remarks>
    ''' Below text includes a shorthand "Before Offset" which refers to the start and end of the distance between the dimension line's start point and end point
    ''' before offset of dimension line to one of the side of the object outline (Offset Side could be left, right, top, or bottom).
    ''' The dimension line gets displaced to an offset side before beginning of drawing.
    ''' </remarks>
    Private Sub DrawSmallVerticalDimension()
        Dim firstLine As System.Windows.Shapes.Line = New System.Windows.Shapes.Line()
        Dim secondLine As System.Windows.Shapes.Line = New System.Windows.Shapes.Line()
        Dim valueLocation As Point = New Point()

        ' Arrows sit outside both ends pointing in toward the span, each end with a 21-long stub
        ' outward. The value box is centered on X and starts 21 beyond the lower end. If both Y
        ' values are equal, neither branch runs: no arrows are drawn, and the stubs and value box
        ' stay at zero coordinates.
        If _startPoint.Y < _endPoint.Y Then 'Offset Top.
            firstLine.X1 = _startPoint.X
            firstLine.Y1 = _startPoint.Y
            firstLine.X2 = firstLine.X1
            firstLine.Y2 = firstLine.Y1 - minDistanceFromArrowHeadTipToValue
            DrawArrowHead(Dimension.Side.Bottom, _startPoint)
            secondLine.X1 = _endPoint.X
            secondLine.Y1 = _endPoint.Y
            secondLine.X2 = secondLine.X1
            secondLine.Y2 = secondLine.Y1 + minDistanceFromArrowHeadTipToValue
            DrawArrowHead(Dimension.Side.Top, _endPoint)
            valueLocation.X = _startPoint.X - (dimensionValueWidth / 2)
            valueLocation.Y = _endPoint.Y + minDistanceFromArrowHeadTipToValue
        ElseIf _startPoint.Y > _endPoint.Y Then 'Offset Bottom.
            firstLine.X1 = _startPoint.X
            firstLine.Y1 = _startPoint.Y
            firstLine.X2 = firstLine.X1
            firstLine.Y2 = firstLine.Y1 + minDistanceFromArrowHeadTipToValue
            DrawArrowHead(Dimension.Side.Top, _startPoint)
            secondLine.X1 = _endPoint.X
            secondLine.Y1 = _endPoint.Y
            secondLine.X2 = secondLine.X1
            secondLine.Y2 = secondLine.Y1 - minDistanceFromArrowHeadTipToValue
            DrawArrowHead(Dimension.Side.Bottom, _endPoint)
            valueLocation.X = _endPoint.X - (dimensionValueWidth / 2)
            valueLocation.Y = _startPoint.Y + minDistanceFromArrowHeadTipToValue
        End If
        firstLine.Stroke = Brushes.Black
        secondLine.Stroke = Brushes.Black
        firstLine.SnapsToDevicePixels = True
        secondLine.SnapsToDevicePixels = True
        drawingSurface.Children.Add(firstLine)
        drawingSurface.Children.Add(secondLine)
        DrawDimensionValue(valueLocation)
    End Sub

    ''' <summary>
    ''' Draws a big vertical dimension for distance between the dimension line's start point and end point being more or equal.
    ''' See remarks for shorthand "Before Offset" in DrawSmallHorizontalDimension to know what "being more or equal" means.
    ''' </summary>
    Private Sub DrawBigVerticalDimension()
        Dim mainLine As System.Windows.Shapes.Line = New System.Windows.Shapes.Line()
        Dim valueLocation As Point = New Point()

        ' Arrows sit just inside the ends pointing outward, and the value box is centered on the
        ' midpoint, covering the middle of the line. Example: Y 100 to 200 at X 40 puts the box at
        ' (15, 141.5).
        If _startPoint.Y < _endPoint.Y Then 'Offset Top.
            DrawArrowHead(Dimension.Side.Top, _startPoint)
            DrawArrowHead(Dimension.Side.Bottom, _endPoint)
            valueLocation.X = _startPoint.X - (dimensionValueWidth / 2)
            valueLocation.Y = _startPoint.Y + ((_endPoint.Y - _startPoint.Y) / 2) - (dimensionValueHeight / 2)
        ElseIf _startPoint.Y > _endPoint.Y Then 'Offset Bottom.
            DrawArrowHead(Dimension.Side.Bottom, _startPoint)
            DrawArrowHead(Dimension.Side.Top, _endPoint)
            valueLocation.X = _endPoint.X - (dimensionValueWidth / 2)
            valueLocation.Y = _endPoint.Y + ((_startPoint.Y - _endPoint.Y) / 2) - (dimensionValueHeight / 2)
        End If
        mainLine.X1 = _startPoint.X
        mainLine.Y1 = _startPoint.Y
        mainLine.X2 = _endPoint.X
        mainLine.Y2 = _endPoint.Y
        mainLine.Stroke = Brushes.Black
        mainLine.SnapsToDevicePixels = True
        drawingSurface.Children.Add(mainLine)
        DrawDimensionValue(valueLocation)
    End Sub

    ''' <summary>
    ''' Draws a small horizontal dimension for distance between the dimension line's start point and end point being less.
    ''' See remarks to know what "being less" means.
    ''' </summary>
    ''' <remarks>
    ''' Below text includes a shorthand "Before Offset" which refers to the start and end of the distance between the dimension line's start point and end point
    ''' before offset of dimension line to one of the side of the object outline (Offset Side could be left, right, top, or bottom).
    ''' The dimension line gets displaced to an offset side before beginning of drawing.
    ''' </remarks>
    Private Sub DrawSmallHorizontalDimension()
        Dim firstLine As System.Windows.Shapes.Line = New System.Windows.Shapes.Line()
        Dim secondLine As System.Windows.Shapes.Line = New System.Windows.Shapes.Line()
        Dim valueLocation As Point = New Point()

        ' Stubs of 21 run outward from each end, with arrows outside pointing in. The value box
        ' starts 21 right of the right end and is centered on the line's Y, 8.5 up. Equal X values
        ' leave everything at zero coordinates with no arrows.
        If _startPoint.X < _endPoint.X Then 'Offset Left.
            firstLine.X1 = _startPoint.X
            firstLine.Y1 = _startPoint.Y
            firstLine.X2 = firstLine.X1 - minDistanceFromArrowHeadTipToValue
            firstLine.Y2 = firstLine.Y1
            DrawArrowHead(Dimension.Side.Right, _startPoint)
            secondLine.X1 = _endPoint.X
            secondLine.Y1 = _endPoint.Y
            secondLine.X2 = secondLine.X1 + minDistanceFromArrowHeadTipToValue
            secondLine.Y2 = secondLine.Y1
            DrawArrowHead(Dimension.Side.Left, _endPoint)
            valueLocation.X = _endPoint.X + minDistanceFromArrowHeadTipToValue
            valueLocation.Y = _startPoint.Y - (dimensionValueHeight / 2)
        ElseIf _startPoint.X > _endPoint.X Then 'Offset Right.
            firstLine.X1 = _startPoint.X
            firstLine.Y1 = _startPoint.Y
            firstLine.X2 = firstLine.X1 + minDistanceFromArrowHeadTipToValue
            firstLine.Y2 = firstLine.Y1
            DrawArrowHead(Dimension.Side.Left, _startPoint)
            secondLine.X1 = _endPoint.X
            secondLine.Y1 = _endPoint.Y
            secondLine.X2 = secondLine.X1 - minDistanceFromArrowHeadTipToValue
            secondLine.Y2 = secondLine.Y1
            DrawArrowHead(Dimension.Side.Right, _endPoint)
            valueLocation.X = _startPoint.X + minDistanceFromArrowHeadTipToValue
            valueLocation.Y = _endPoint.Y - (dimensionValueHeight / 2)
        End If
        firstLine.Stroke = Brushes.Black
        secondLine.Stroke = Brushes.Black
        firstLine.SnapsToDevicePixels = True
        secondLine.SnapsToDevicePixels = True
        drawingSurface.Children.Add(firstLine)
        drawingSurface.Children.Add(secondLine)
        DrawDimensionValue(valueLocation)
    End Sub

    ''' <summary>
    ''' Draws a big horizontal dimension for distance between the dimension line's start point and end point being more or equal.
    ''' See remarks for shorthand in DrawSmallHorizontalDimension to know what "being more or equal" means.
    ''' </summary>
    Private Sub DrawBigHorizontalDimension()
        Dim mainLine As System.Windows.Shapes.Line = New System.Windows.Shapes.Line()
        Dim valueLocation As Point = New Point()

        ' Example: X 0 to 100 at Y 60 puts the box at (25, 51.5), centered over the line.
        If _startPoint.X < _endPoint.X Then 'Offset Left.
            DrawArrowHead(Dimension.Side.Left, _startPoint)
            DrawArrowHead(Dimension.Side.Right, _endPoint)
            valueLocation.X = _startPoint.X + ((_endPoint.X - _startPoint.X) / 2) - (dimensionValueWidth / 2)
            valueLocation.Y = _startPoint.Y - (dimensionValueHeight / 2)
        ElseIf _startPoint.X > _endPoint.X Then 'Offset Right.
            DrawArrowHead(Dimension.Side.Right, _startPoint)
            DrawArrowHead(Dimension.Side.Left, _endPoint)
            valueLocation.X = _endPoint.X + ((_startPoint.X - _endPoint.X) / 2) - (dimensionValueWidth / 2)
            valueLocation.Y = _startPoint.Y - (dimensionValueHeight / 2)
        End If
        mainLine.X1 = _startPoint.X
        mainLine.Y1 = _startPoint.Y
        mainLine.X2 = _endPoint.X
        mainLine.Y2 = _endPoint.Y
        mainLine.Stroke = Brushes.Black
        mainLine.SnapsToDevicePixels = True
        drawingSurface.Children.Add(mainLine)
        DrawDimensionValue(valueLocation)
    End Sub

    ''' <summary>
    ''' Draws dimension's textbox consisting value on the drawing surface.
    ''' </summary>
    ''' <param name="location">Location on drawing surface.</param>
    Private Sub DrawDimensionValue(ByVal location As Point)
        Dim valueTextBox As TextBox = New TextBox()

        valueTextBox = New TextBox()
        ' Double.ToString uses the current culture, so the decimal separator follows the user's
        ' settings.
        valueTextBox.Text = Me.value.ToString()
        valueTextBox.TextAlignment = TextAlignment.Center
        valueTextBox.Width = dimensionValueWidth
        valueTextBox.Height = dimensionValueHeight
        ' A read-only value loses its border and is disabled. It then cannot take keyboard focus,
        ' so the focus handlers never fire for it.
        If Me.readOnlyDimension = True Then
            valueTextBox.BorderThickness = New System.Windows.Thickness(0.0)
            valueTextBox.IsEnabled = False
        End If
        ' The focus handlers get this box as sender; Name and Tag are the values set on it that
        ' tie it to this dimension.
        valueTextBox.Name = identifyingName
        valueTextBox.Foreground = Brushes.Black
        valueTextBox.RenderTransform = New TranslateTransform(location.X, location.Y)
        drawingSurface.Children.Add(valueTextBox)
        If Me.focusLostHandler IsNot Nothing Then
            AddHandler valueTextBox.LostKeyboardFocus, Me.focusLostHandler
        End If
        If Me.focusGainedHandler IsNot Nothing Then
            AddHandler valueTextBox.GotKeyboardFocus, Me.focusGainedHandler
        End If
        ' Each drawn box takes the next value of the shared counter, so a redraw tags its boxes
        ' with new numbers.
        valueTextBox.Tag = Utility.dimensionValueID
        Utility.dimensionValueID += 1
    End Sub

    ''' <summary>
    ''' Draws arrow head at end of a dimension line on the drawing surface.
    ''' </summary>
    ''' <param name="arrowHeadPointingDirection">Direction in which arrow is pointing.</param>
    ''' <param name="location">Location of arrow head on drawing surface.</param>
    Private Sub DrawArrowHead(ByVal arrowHeadPointingDirection As Dimension.Side, ByVal location As Point)
        Dim arrowHead As System.Windows.Shapes.Polygon = New System.Windows.Shapes.Polygon()

        ' The direction is where the tip points, and the tip is moved 2 back toward the body.
        ' Example: Left at (100,50) gives the tip (102,50) and base corners (112.5,48.25) and
        ' (112.5,51.75).
        Select Case arrowHeadPointingDirection
            Case Dimension.Side.Left
                location.X += arrowTipRenderCorrectionOffset
                arrowHead.Points.Add(location)
                arrowHead.Points.Add(New Point(location.X + arrowHeadHeight, location.Y - (arrowHeadWidth / 2)))
                arrowHead.Points.Add(New Point(location.X + arrowHeadHeight, location.Y + (arrowHeadWidth / 2)))
            Case Dimension.Side.Right
                location.X -= arrowTipRenderCorrectionOffset
                arrowHead.Points.Add(location)
                arrowHead.Points.Add(New Point(location.X - arrowHeadHeight, location.Y - (arrowHeadWidth / 2)))
                arrowHead.Points.Add(New Point(location.X - arrowHeadHeight, location.Y + (arrowHeadWidth / 2)))
            Case Dimension.Side.Top
                location.Y += arrowTipRenderCorrectionOffset
                arrowHead.Points.Add(location)
                arrowHead.Points.Add(New Point(location.X - (arrowHeadWidth / 2), location.Y + arrowHeadHeight))
                arrowHead.Points.Add(New Point(location.X + (arrowHeadWidth / 2), location.Y + arrowHeadHeight))
            Case Dimension.Side.Bottom
                location.Y -= arrowTipRenderCorrectionOffset
                arrowHead.Points.Add(location)
                arrowHead.Points.Add(New Point(location.X - (arrowHeadWidth / 2), location.Y - arrowHeadHeight))
                arrowHead.Points.Add(New Point(location.X + (arrowHeadWidth / 2), location.Y - arrowHeadHeight))
        End Select

        arrowHead.Stroke = Brushes.Black
        arrowHead.Fill = Brushes.Black

        drawingSurface.Children.Add(arrowHead)
    End Sub

    ''' <summary>
    ''' Gets an axis-aligned bounding box for this dimension line.
    ''' </summary>
    ''' <returns>Axis-aligned bounding box.</returns>
    Public Overrides Function GetAxisAlignedBoundingBox() As AxisAlignedBoundingBox
        ' Built from the stored points, which are raw before Draw and transformed and offset after
        ' it, so the result depends on whether Draw has run. Only the two line ends count; arrows
        ' and the value box are left out.
        Dim bbox As AxisAlignedBoundingBox

        bbox.MinX = Double.MaxValue
        bbox.MaxX = Double.MinValue
        bbox.MinY = Double.MaxValue
        bbox.MaxY = Double.MinValue

        Dim endPoints As Point() = {_startPoint, _endPoint}
        ' The loop variable is a copy of each Point, so adding Location here leaves the stored
        ' points unchanged.
        For Each boundaryPoint As Point In endPoints
            boundaryPoint.X += Me.Location.X
            boundaryPoint.Y += Me.Location.Y

            If boundaryPoint.X < bbox.MinX Then
                bbox.MinX = boundaryPoint.X
            End If

            If boundaryPoint.X > bbox.MaxX Then
                bbox.MaxX = boundaryPoint.X
            End If

            If boundaryPoint.Y < bbox.MinY Then
                bbox.MinY = boundaryPoint.Y
            End If

            If boundaryPoint.Y > bbox.MaxY Then
                bbox.MaxY = boundaryPoint.Y
            End If
        Next

        Return bbox
    End Function

End Class
