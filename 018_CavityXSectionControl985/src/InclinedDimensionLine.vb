' Draws a dimension onto a WPF canvas: a black line or two outside leader lines, arrowheads turned
' by a fixed inclination, and a TextBox showing the rounded value. Draw first maps both stored
' points through the parent matrix combined with this shape's own scale and Location. It then
' picks a layout by side: Left and Right always use the full vertical layout, while Top and Bottom
' choose the small or full horizontal layout by length. Every helper adds elements to the canvas
' saved by Draw, so they only work after Draw has stored it. Each value box takes the next number
' from the shared Utility counter as its Tag, and gets the caller's focus handlers when they are
' supplied.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class InclinedDimensionLine
    Inherits Shape

    ''' <summary>
    ''' Draw overwrites these with canvas coordinates, and GetAxisAlignedBoundingBox reads whatever
    ''' they hold at the time.
    ''' </summary>
    Private _startPoint As Point
    Private _endPoint As Point

    ''' <summary>
    ''' Selects the layout in Draw; a value other than Left, Right, Top or Bottom draws nothing.
    ''' </summary>
    Private dimensionLineSide As Dimension.Side
    Private value As Double

    ''' <summary>
    ''' Digits kept when the value is shown, e.g. 2.718281 shows as 2.7183.
    ''' </summary>
    Private Const decimalPlaces As Integer = 4
    Private Const arrowHeadWidth As Double = 3.5
    Private Const arrowHeadHeight As Double = 10.5
    ''' <summary>
    ''' Pixels the arrow tip is pulled back from the dimension point toward the arrow's base in
    ''' DrawArrowHead.
    ''' </summary>
    Private Const arrowTipRenderCorrectionOffset As Double = 2
    ''' <summary>
    ''' Length in pixels of each outside leader in the small layouts, and the gap between a leader's
    ''' origin and the value box.
    ''' </summary>
    Private Const minDistanceFromArrowHeadTipToValue As Double = 21.0
    Private Const dimensionValueWidth As Double = 50.0
    Private Const dimensionValueHeight As Double = 17.0
    Private Const horizontalDimensionOffset As Double = 30.0
    Private Const verticalDimensionOffset As Double = 20.0
    ''' <summary>
    ''' Set by Draw and used by every helper that adds elements; Nothing until the first Draw.
    ''' </summary>
    Private drawingSurface As Canvas
    ''' <summary>
    ''' When True the value box is borderless and disabled, so it shows the number but cannot be
    ''' edited.
    ''' </summary>
    Private readOnlyDimension As Boolean = True
    Private focusLostHandler As KeyboardFocusChangedEventHandler
    Private focusGainedHandler As KeyboardFocusChangedEventHandler
    Private identifyingName As String
    ''' <summary>
    ''' Degrees given to RotateTransform for each arrowhead; WPF turns positive angles clockwise on
    ''' screen, and only the arrowheads are turned, not the line or the value box.
    ''' </summary>
    Private InclinationAngle As Double = 45

    ''' <summary>
    ''' The handlers arrive as plain Delegate and are cast with DirectCast, so anything other than a
    ''' KeyboardFocusChangedEventHandler or Nothing throws InvalidCastException here rather than at
    ''' draw time.
    ''' </summary>
    Public Sub New(ByVal startPoint As Point, ByVal endPoint As Point, ByVal dimensionLineSide As Dimension.Side, ByVal value As Double, ByVal readOnlyDimension As Boolean, ByVal identifyingName As String, ByVal focusLostHandler As [Delegate], Optional ByVal focusGainedHandler As [Delegate] = Nothing)

        MyBase.New()
        _startPoint = startPoint
        _endPoint = endPoint

        Me.dimensionLineSide = dimensionLineSide
        Me.value = value
        Me.readOnlyDimension = readOnlyDimension

        Me.focusLostHandler = DirectCast(focusLostHandler, KeyboardFocusChangedEventHandler)
        Me.focusGainedHandler = DirectCast(focusGainedHandler, KeyboardFocusChangedEventHandler)
        Me.identifyingName = identifyingName
    End Sub


    Private Sub OffsetDimensionLine()

    End Sub

    Public Overrides Sub Draw(ByVal drawingSurface As Canvas, ByVal parentTransform As Windows.Media.Matrix)

        If drawingSurface Is Nothing Then
            Throw New ArgumentNullException("drawingSurface")
        End If

        Me.drawingSurface = drawingSurface
        ' ApplyLocalTransform changes this ByVal copy of the matrix, so the next two lines map
        ' each point by this shape's scale, then its Location, then the parent.
        Call ApplyLocalTransform(parentTransform)

        _startPoint = parentTransform.Transform(Me._startPoint)
        _endPoint = parentTransform.Transform(Me._endPoint)


        Call OffsetDimensionLine()

        ' Left and Right go straight to the full vertical layout with no length check; Top and
        ' Bottom go through DrawHorizontalDimension, which may pick the small layout.
        If Me.dimensionLineSide = Dimension.Side.Left Or Me.dimensionLineSide = Dimension.Side.Right Then
            ' vertical line
            '
            '     |
            '     |^ START
            '     |
            '  760|
            '     |
            '     |v END
            '     |
            '
            Call DrawBigVerticalDimension()
        ElseIf Me.dimensionLineSide = Dimension.Side.Top Or Me.dimensionLineSide = Dimension.Side.Bottom Then
            ' horizontal line
            '
            '           <-   20   ->
            '           ^         v
            '             START   END
            '
            Call DrawHorizontalDimension()
        End If


    End Sub

    Private Sub DrawHorizontalDimension()

        ' Canvas distance under 92 px (twice 46) uses the small layout with the value outside the
        ' span; e.g. points 80 px apart draw small, 120 px apart draw big.
        If Utility.DistanceBetween(Me._startPoint, Me._endPoint) < 46 * 2 Then
            'Draw small horizontal dimension
            Call DrawSmallHorizontalDimension()
        Else

            'Draw big horizontal dimension
            Call DrawBigHorizontalDimension()

        End If


    End Sub

    ''' <summary>
    ''' Vertical dimensions have no length check here: this always picks the full layout.
    ''' </summary>
    Private Sub DrawVerticalDimension()

        Call DrawBigVerticalDimension()

    End Sub

    ''' <summary>
    ''' Small vertical layout: an arrow at each point pointing inward, a 21 px leader running
    ''' outward from each point, and the value box centred on the line's X just past the lower
    ''' leader. If both points share one Y neither branch runs, so both leaders stay at (0,0) and
    ''' the value box lands at the canvas origin.
    ''' </summary>
    Private Sub DrawSmallVerticalDimension()

        Dim line1 As New Windows.Shapes.Line
        Dim line2 As New Windows.Shapes.Line
        Dim dimensionValuePosition As New Point

        ' Canvas Y grows downward, so this is the start point above the end; e.g. start (100,50),
        ' end (100,80): leaders 50→29 and 80→101, value box at (75,101).
        If Me._startPoint.Y < Me._endPoint.Y Then
            'draw line from startpoint 21 pixels in the negative Y direction
            line1.X1 = Me._startPoint.X
            line1.Y1 = Me._startPoint.Y
            line1.X2 = line1.X1
            line1.Y2 = line1.Y1 - minDistanceFromArrowHeadTipToValue
            Call DrawArrowHead(Dimension.Side.Bottom, Me._startPoint)


            'draw line from endpoint 21 pixels in the positive Y direction
            line2.X1 = Me._endPoint.X
            line2.Y1 = Me._endPoint.Y
            line2.X2 = line2.X1
            line2.Y2 = line2.Y1 + minDistanceFromArrowHeadTipToValue
            Call DrawArrowHead(Dimension.Side.Top, Me._endPoint)

            dimensionValuePosition.X = Me._startPoint.X - dimensionValueWidth / 2
            dimensionValuePosition.Y = Me._endPoint.Y + minDistanceFromArrowHeadTipToValue

        ElseIf Me._startPoint.Y > Me._endPoint.Y Then

            line1.X1 = Me._startPoint.X
            line1.Y1 = Me._startPoint.Y
            line1.X2 = line1.X1
            line1.Y2 = line1.Y1 + minDistanceFromArrowHeadTipToValue
            Call DrawArrowHead(Dimension.Side.Top, Me._startPoint)

            line2.X1 = Me._endPoint.X
            line2.Y1 = Me._endPoint.Y
            line2.X2 = line2.X1
            line2.Y2 = line2.Y1 - minDistanceFromArrowHeadTipToValue
            Call DrawArrowHead(Dimension.Side.Bottom, Me._endPoint)

            dimensionValuePosition.X = Me._endPoint.X - dimensionValueWidth / 2
            dimensionValuePosition.Y = Me._startPoint.Y + minDistanceFromArrowHeadTipToValue

        End If

        line1.Stroke = Brushes.Black
        line2.Stroke = Brushes.Black
        line1.SnapsToDevicePixels = True
        line2.SnapsToDevicePixels = True

        Call drawingSurface.Children.Add(line1)
        Call drawingSurface.Children.Add(line2)

        Call DrawDimensionValue(dimensionValuePosition)


    End Sub

    ''' <summary>
    ''' Full vertical layout: one line between the points, an outward-pointing arrow at each end,
    ''' and the value box beside the upper point. With equal Y values no arrows are drawn and the
    ''' value box goes to the canvas origin, but the line is still added.
    ''' </summary>
    Private Sub DrawBigVerticalDimension()

        Dim dimensionLine As New Windows.Shapes.Line
        Dim dimensionValuePosition As New Point

        If Me._startPoint.Y < Me._endPoint.Y Then

            Call DrawArrowHead(Dimension.Side.Top, Me._startPoint)
            Call DrawArrowHead(Dimension.Side.Bottom, Me._endPoint)

            'displace dimension value to the right of the start point
            dimensionValuePosition.X = Me._startPoint.X + dimensionValueWidth / 2 + 5.0
            dimensionValuePosition.Y = Me._startPoint.Y - dimensionValueHeight / 2

        ElseIf Me._startPoint.Y > Me._endPoint.Y Then

            Call DrawArrowHead(Dimension.Side.Bottom, Me._startPoint)
            Call DrawArrowHead(Dimension.Side.Top, Me._endPoint)

            'displace dimension value to the right of the end point
            dimensionValuePosition.X = Me._endPoint.X + dimensionValueWidth / 2 + 5.0
            dimensionValuePosition.Y = Me._endPoint.Y - dimensionValueHeight / 2

        End If

        dimensionLine.X1 = Me._startPoint.X
        dimensionLine.Y1 = Me._startPoint.Y
        dimensionLine.X2 = Me._endPoint.X
        dimensionLine.Y2 = Me._endPoint.Y

        dimensionLine.Stroke = Brushes.Black
        dimensionLine.SnapsToDevicePixels = True
        Call drawingSurface.Children.Add(dimensionLine)

        Call DrawDimensionValue(dimensionValuePosition)


    End Sub

    ''' <summary>
    ''' Small horizontal layout: inward-pointing arrows at the points, a 21 px leader running
    ''' outward from each, and the value box starting at the outer end of the right-hand leader,
    ''' centred on the line's Y. With equal X values both leaders stay at (0,0) and the box goes to
    ''' the origin.
    ''' </summary>
    Private Sub DrawSmallHorizontalDimension()

        Dim line1 As New Windows.Shapes.Line
        Dim line2 As New Windows.Shapes.Line
        Dim dimensionValuePosition As New Point

        If Me._startPoint.X < Me._endPoint.X Then

            'draw line from startpoint to 21 pixels left of startpoint
            line1.X1 = Me._startPoint.X
            line1.Y1 = Me._startPoint.Y
            line1.X2 = line1.X1 - minDistanceFromArrowHeadTipToValue
            line1.Y2 = line1.Y1
            Call DrawArrowHead(Dimension.Side.Right, Me._startPoint)

            'draw line from endpoint to 21 pixels right of endpoint
            line2.X1 = Me._endPoint.X
            line2.Y1 = Me._endPoint.Y
            line2.X2 = line2.X1 + minDistanceFromArrowHeadTipToValue
            line2.Y2 = line2.Y1
            Call DrawArrowHead(Dimension.Side.Left, Me._endPoint)

            'displace dimension value to the right of the end point
            dimensionValuePosition.X = Me._endPoint.X + minDistanceFromArrowHeadTipToValue
            dimensionValuePosition.Y = Me._startPoint.Y - dimensionValueHeight / 2

        ElseIf Me._startPoint.X > Me._endPoint.X Then

            line1.X1 = Me._startPoint.X
            line1.Y1 = Me._startPoint.Y
            line1.X2 = line1.X1 + minDistanceFromArrowHeadTipToValue
            line1.Y2 = line1.Y1
            Call DrawArrowHead(Dimension.Side.Left, Me._startPoint)

            line2.X1 = Me._endPoint.X
            line2.Y1 = Me._endPoint.Y
            line2.X2 = line2.X1 - minDistanceFromArrowHeadTipToValue
            line2.Y2 = line2.Y1
            Call DrawArrowHead(Dimension.Side.Right, Me._endPoint)

            'displace dimension value to the right of the start point
            dimensionValuePosition.X = Me._startPoint.X + minDistanceFromArrowHeadTipToValue
            dimensionValuePosition.Y = Me._endPoint.Y - dimensionValueHeight / 2

        End If

        line1.Stroke = Brushes.Black
        line2.Stroke = Brushes.Black
        line1.SnapsToDevicePixels = True
        line2.SnapsToDevicePixels = True
        Call drawingSurface.Children.Add(line1)
        Call drawingSurface.Children.Add(line2)

        Call DrawDimensionValue(dimensionValuePosition)

    End Sub

    ''' <summary>
    ''' Full horizontal layout: one line with outward-pointing arrows and the value box centred over
    ''' the midpoint, so the box covers the middle of the line.
    ''' </summary>
    Private Sub DrawBigHorizontalDimension()

        Dim dimensionLine As New Windows.Shapes.Line
        Dim dimensionValuePosition As New Point

        If Me._startPoint.X < Me._endPoint.X Then

            Call DrawArrowHead(Dimension.Side.Left, Me._startPoint)
            Call DrawArrowHead(Dimension.Side.Right, Me._endPoint)


            'center dimension value between the start point and the end point
            dimensionValuePosition.X = Me._startPoint.X + (Me._endPoint.X - Me._startPoint.X) / 2 - dimensionValueWidth / 2
            dimensionValuePosition.Y = Me._startPoint.Y - dimensionValueHeight / 2

        ElseIf Me._startPoint.X > Me._endPoint.X Then

            Call DrawArrowHead(Dimension.Side.Right, Me._startPoint)
            Call DrawArrowHead(Dimension.Side.Left, Me._endPoint)

            'center dimension value between the end point and the start point
            dimensionValuePosition.X = Me._endPoint.X + (Me._startPoint.X - Me._endPoint.X) / 2 - dimensionValueWidth / 2
            dimensionValuePosition.Y = Me._startPoint.Y - dimensionValueHeight / 2

        End If

        dimensionLine.X1 = Me._startPoint.X
        dimensionLine.Y1 = Me._startPoint.Y
        dimensionLine.X2 = Me._endPoint.X
        dimensionLine.Y2 = Me._endPoint.Y

        dimensionLine.Stroke = Brushes.Black
        dimensionLine.SnapsToDevicePixels = True
        Call drawingSurface.Children.Add(dimensionLine)

        Call DrawDimensionValue(dimensionValuePosition)

    End Sub

    ''' <summary>
    ''' Draw dimension value text box at the specified location.
    ''' </summary>
    ''' <param name="location">Location at which the value (text box) should be displayed at.</param>
    ''' <remarks></remarks>
    Private Sub DrawDimensionValue(ByVal location As Point)

        Dim valuetextBox As New TextBox

        valuetextBox = New TextBox
        ' Rounded to four places, then formatted with the current culture, e.g. 12.345678 shows as
        ' 12.3457, or 12,3457 where a comma is the decimal separator.
        valuetextBox.Text = Math.Round(value, decimalPlaces).ToString
        valuetextBox.TextAlignment = TextAlignment.Center
        valuetextBox.Width = dimensionValueWidth
        valuetextBox.Height = dimensionValueHeight

        ' A disabled WPF control cannot take keyboard focus, so for read-only values the focus
        ' handlers below never fire.
        If readOnlyDimension = True Then
            valuetextBox.BorderThickness = New Thickness(0)
            valuetextBox.IsEnabled = False
        End If


        ' Every box drawn by this instance gets this same Name.
        valuetextBox.Name = identifyingName
        valuetextBox.Foreground = Brushes.Black
        ' Placed only by a render transform from the canvas origin, not by Canvas.Left or
        ' Canvas.Top, so location is the box's top-left corner in canvas pixels.
        valuetextBox.RenderTransform = New TranslateTransform(location.X, location.Y)
        Call drawingSurface.Children.Add(valuetextBox)

        If focusLostHandler IsNot Nothing Then
            AddHandler valuetextBox.LostKeyboardFocus, focusLostHandler
        End If

        If focusGainedHandler IsNot Nothing Then
            AddHandler valuetextBox.GotKeyboardFocus, focusGainedHandler
        End If

        ' The counter is shared by all instances: each box drawn, across all dimensions, takes the
        ' current number and advances it, so a redraw hands out new numbers.
        valuetextBox.Tag = Utility.dimensionValueID
        Utility.dimensionValueID += 1 ' increment the dimension value id

    End Sub

    ''' <summary>
    ''' Draws an arrow head at the specified location.
    ''' </summary>
    ''' <param name="arrowHeadPointingDirection">Specifies the direction to which the arrow head will be
    '''  drawn from the location using local cordinate axes i.e. Top, Left, Right, Bottom </param>
    ''' <param name="location">Location at which the arrow head will be drawn and points its tip to</param>
    ''' <remarks></remarks>
    Private Sub DrawArrowHead(ByVal arrowHeadPointingDirection As Dimension.Side, ByVal location As Point)

        ' create a polygon arrow head with necessary points
        Dim arrowHead As New Windows.Shapes.Polygon
        ' The rotation is built before the tip correction below moves location, so the arrow turns
        ' about the original dimension point. location is a ByVal structure, so the caller's point
        ' is unchanged.
        arrowHead.RenderTransform = New RotateTransform(Me.InclinationAngle, location.X, location.Y)

        Select Case arrowHeadPointingDirection

            Case Dimension.Side.Left

                ' with a left pointing arrow head the point has to be corrected a bit by 2 pixels
                ' so that it corresponds to the mathematical point
                ' otherwise dimensioning on numbers taken from drawing might be erroneous for the current revision
                ' of the software
                location.X = location.X + arrowTipRenderCorrectionOffset
                arrowHead.Points.Add(location)

                ' e.g. location (100,50): tip (102,50), base corners (112.5,48.25) and
                ' (112.5,51.75), before the 45° turn about (100,50).
                arrowHead.Points.Add(New Point(location.X + arrowHeadHeight, location.Y - (arrowHeadWidth / 2)))
                arrowHead.Points.Add(New Point(location.X + arrowHeadHeight, location.Y + (arrowHeadWidth / 2)))


            Case Dimension.Side.Right

                ' Each case pulls the tip 2 px back toward its base, which lies 10.5 px behind the
                ' tip and is 3.5 px wide; Right mirrors Left, and Top and Bottom do the same along
                ' Y.
                location.X = location.X - arrowTipRenderCorrectionOffset
                arrowHead.Points.Add(location)

                arrowHead.Points.Add(New Point(location.X - arrowHeadHeight, location.Y - (arrowHeadWidth / 2)))
                arrowHead.Points.Add(New Point(location.X - arrowHeadHeight, location.Y + (arrowHeadWidth / 2)))

            Case Dimension.Side.Top

                location.Y = location.Y + arrowTipRenderCorrectionOffset
                arrowHead.Points.Add(location)

                arrowHead.Points.Add(New Point(location.X - (arrowHeadWidth / 2), location.Y + arrowHeadHeight))
                arrowHead.Points.Add(New Point(location.X + (arrowHeadWidth / 2), location.Y + arrowHeadHeight))


            Case Dimension.Side.Bottom

                location.Y = location.Y - arrowTipRenderCorrectionOffset
                arrowHead.Points.Add(location)

                arrowHead.Points.Add(New Point(location.X - (arrowHeadWidth / 2), location.Y - arrowHeadHeight))
                arrowHead.Points.Add(New Point(location.X + (arrowHeadWidth / 2), location.Y - arrowHeadHeight))

        End Select

        arrowHead.Stroke = Brushes.Black
        arrowHead.Fill = Brushes.Black
        Call drawingSurface.Children.Add(arrowHead)

    End Sub

    ''' <summary>
    ''' Divides by 180/π, e.g. 45 gives π/4 ≈ 0.7854.
    ''' </summary>
    Private Function DegreesToRadians(ByVal degrees As Double) As Double
        DegreesToRadians = degrees / (180 / Math.PI)
    End Function

    ''' <summary>
    ''' Bounds of the two stored points offset by Location: before any Draw these are the
    ''' constructor's points, after Draw the transformed canvas points.
    ''' </summary>
    Public Overrides Function GetAxisAlignedBoundingBox() As AxisAlignedBoundingBox

        Dim aabb As AxisAlignedBoundingBox
        Dim point As Windows.Point

        ' Seeds that the first point replaces; with two points the loop always sets all four
        ' limits.
        aabb.MinX = Double.MaxValue
        aabb.MaxX = Double.MinValue
        aabb.MinY = Double.MaxValue
        aabb.MaxY = Double.MinValue

        ' Point is a structure, so shifting the loop copy leaves the stored points untouched; e.g.
        ' (10,40) and (30,20) with Location (5,5) give X 15 to 35 and Y 25 to 45.
        For Each point In {Me._startPoint, Me._endPoint}

            point.X += Me.Location.X
            point.Y += Me.Location.Y

            If point.X < aabb.MinX Then
                aabb.MinX = point.X
            End If

            If point.X > aabb.MaxX Then
                aabb.MaxX = point.X
            End If

            If point.Y < aabb.MinY Then
                aabb.MinY = point.Y
            End If

            If point.Y > aabb.MaxY Then
                aabb.MaxY = point.Y
            End If

        Next

        Return aabb

    End Function

End Class
