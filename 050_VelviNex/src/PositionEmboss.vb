''' <summary>
''' Moves each emboss label of a Manifold so it sits beside its cavity on that cavity's block face,
''' without leaving the face or overlapping other cavity envelopes or labels already placed.
''' CollectDataFromManifold must run first, because it builds the shared state: one inset rectangle
''' per face, a circle or rectangle envelope per cavity in unfolded 2D face coordinates, and an
''' empty list of placed labels. RepositionEmbossTexts or RepositionEmbossTextsV2 then tries each
''' label at rotations 0, 90, 180 and 270. At each rotation it calls placement routines that anchor
''' one corner of the label rectangle at candidate points and keep the first point
''' CheckTextForInterference accepts. A label's normal vector and Rotation must be set before any
''' corner setter or test runs, since they choose the face box and the shape of the label rectangle.
''' Each placed label joins collStampText so later labels avoid it, and a last pass converts every
''' label's 2D origin back to model coordinates through GetCenter3D.
''' </summary>
Public Class PositionEmboss
    ''' <summary>
    ''' Backing field of clearance. The placement routines read it directly as the distance between
    ''' a cavity's edge and the label, and also as the step size of their sideways sweeps.
    ''' </summary>
    Private varClearance As Double
    Public Property clearance() As Double
        Get
            Return varClearance
        End Get
        Set(ByVal Value As Double)
            varClearance = Value
        End Set
    End Property

    ''' <summary>
    ''' When False, RepositionEmbossTextsV2 overwrites every label's TextHeight with TextSize before
    ''' measuring it. RepositionEmbossTexts never reads this flag and keeps whatever height each
    ''' label already carries.
    ''' </summary>
    Public Property UseTextHeightSpecifiedinXML As Boolean
    ''' <summary>
    ''' Height written as text into TextHeight when UseTextHeightSpecifiedinXML is False. Every
    ''' label rectangle scales with it, since a label's length is this height times GetTextLength.
    ''' </summary>
    Public Property TextSize As Double

    ''' <summary>
    ''' Manifold of the current run, assigned by CollectDataFromManifold and read by the helpers for
    ''' block sizes and cavity lookups.
    ''' </summary>
    Private oManifold As Manifold
    ''' <summary>
    ''' Clearance less a small unit-dependent margin. It insets the face boxes and grows the cavity
    ''' envelopes, while the placement routines offset labels by the full clearance, so those
    ''' offsets exceed the envelope growth by exactly that margin.
    ''' </summary>
    Private modifiedClearance As Double
    ''' <summary>
    ''' Number of labels stored in collStampText. It doubles as the next free index for ReDim
    ''' Preserve and is reset to zero at the start of each run.
    ''' </summary>
    Private stampCount As Integer
    ''' <summary>
    ''' Labels already handled in this run, in placement order. CheckTextForInterference tests each
    ''' new candidate against them, and the array is Nothing until the first label is stored.
    ''' </summary>
    Private collStampText() As EmbossText

    ''' <summary>
    ''' One keep-out shape per non-footprint cavity (a circle) and per base footprint (a rectangle).
    ''' Each shape is in face coordinates and already grown by modifiedClearance.
    ''' </summary>
    Private collFPBoundingBox() As FPBoundingBox
    ''' <summary>
    ''' Usable area of each face, inset by modifiedClearance from the block edges. A and C span
    ''' BlockLength by BlockWidth, B and F span BlockLength by BlockHeight, and D and E span
    ''' BlockWidth by BlockHeight.
    ''' </summary>
    Private ManifoldBoundingBoxA As ManifoldBoundingBox
    Private ManifoldBoundingBoxB As ManifoldBoundingBox
    Private ManifoldBoundingBoxC As ManifoldBoundingBox
    Private ManifoldBoundingBoxD As ManifoldBoundingBox
    Private ManifoldBoundingBoxE As ManifoldBoundingBox
    Private ManifoldBoundingBoxF As ManifoldBoundingBox

    ''' <summary>
    ''' Position in one face's unfolded 2D frame, the frame GetCenter2D produces and all rectangles
    ''' and circles here use.
    ''' </summary>
    Public Structure Point2D
        Public X As Double
        Public Y As Double
    End Structure

    ''' <summary>
    ''' Model-space point produced by GetCenter3D when the final label origins are written back.
    ''' </summary>
    Public Structure Point3D
        Public x As Double
        Public y As Double
        Public z As Double
    End Structure

    ''' <summary>
    ''' Keep-out circle of a non-footprint cavity: its center comes from GetCenter2D and its radius
    ''' already includes modifiedClearance.
    ''' </summary>
    Private Structure Circle
        Public centerPoint As Point2D
        Public radius As Double
    End Structure

    ''' <summary>
    ''' Segment between two points. The intersection helpers limit it to the span of its end
    ''' coordinates rather than treating it as an infinite line.
    ''' </summary>
    Private Structure Line
        Public Point1 As Point2D
        Public Point2 As Point2D
    End Structure

    ''' <summary>
    ''' Axis-aligned box. The builders here put the smaller coordinates in minPoint, though the
    ''' containment tests go through IsInsideCloseRange and so also accept swapped corners.
    ''' </summary>
    Private Structure Rectangle
        Public minPoint As Point2D
        Public maxPoint As Point2D
    End Structure

    ''' <summary>
    ''' Usable area of one face; CheckTextForInterference reads only its rectangle.
    ''' </summary>
    Private Structure ManifoldBoundingBox
        Public rectangle As Rectangle
        Public FaceLocation As FaceLocation
    End Structure

    ''' <summary>
    ''' The six block faces. GetFaceLocation maps face letters onto these values, and
    ''' SetNormalVector and GetFaceFromVector convert them to and from a label's normal vector.
    ''' </summary>
    Private Enum FaceLocation
        A
        B
        C
        D
        E
        F
    End Enum

    Private Enum CurveType
        Circle
        Rectangle
    End Enum

    ''' <summary>
    ''' Keep-out shape for one cavity. curveType says whether Circle or Rectangle holds the shape,
    ''' and the other member keeps its default value.
    ''' </summary>
    Private Structure FPBoundingBox
        Public FPID As String
        Public FaceLocation As FaceLocation
        Public curveType As CurveType
        Public Circle As Circle
        Public Rectangle As Rectangle
    End Structure

    ''' <summary>
    ''' Cotangent of an angle in radians. It returns 0 for an input of exactly 0 instead of dividing
    ''' by zero, so in getDiaOnFace a zero step angle gives a zero-length taper, which the range
    ''' test there then skips.
    ''' </summary>
    Private Function cot(ByVal num As Double) As Double
        If (num = 0) Then
            cot = 0
        Else
            cot = 1 / Math.Tan(num)
        End If
    End Function

    ''' <summary>
    ''' Points on the edges count as inside. Because IsInsideCloseRange orders its bounds itself, a
    ''' rectangle with min and max swapped gives the same answer.
    ''' </summary>
    Private Function IsPointInsideRectangle(ByVal oPoint As Point2D, ByVal oRectangle As Rectangle) As Boolean
        ''***************************************************
        ''Function to check if a point is inside rectangle
        ''***************************************************
        If IsInsideCloseRange(oRectangle.maxPoint.X,
                              oRectangle.minPoint.X,
                              oPoint.X) = True _
            And
            IsInsideCloseRange(oRectangle.maxPoint.Y,
                               oRectangle.minPoint.Y,
                               oPoint.Y) = True Then
            IsPointInsideRectangle = True
        Else
            IsPointInsideRectangle = False
        End If
    End Function

    ''' <summary>
    ''' Distance and radius are both rounded to 5 decimals before comparing, so a point on the
    ''' boundary, or within rounding of it, counts as inside. For example, the point (3,4) against a
    ''' circle of radius 5 at the origin gives distance 5 and returns True.
    ''' </summary>
    Private Function IsPointInsideCircle(ByVal oPoint As Point2D, ByVal oCircle As Circle) As Boolean
        '***************************************************************************************************
        '                                                                   Point being checked
        '                                                                        X
        '                                                                         '
        '                                                                         '
        '                              O+/-T______________________________________'________________________
        '                              +/-T                                       '                       /
        '                                +\                                       '                      /
        '                                  \                                      '                    /
        '                         Mininum   \                                    '                   /
        '                        Distance    \          +/-P                      '  Circle Center /
        '                               from  \          /                        '        O     /
        '                             O+/-T     \        /                          '            /
        '                                +\     \      /                            '           /
        '                            Maximum\   centerPoint                           '         /
        '                             Distance\           \                           '        /
        '                                      \           \                          '       /
        '                                  Radius\           \                          '     /
        '                                       \           \                          '    /
        '                                        \           \                          '   /
        '                                         \           \                          '  /
        '                                          \           \                          ' /
        '                                           \           \                          '/
        '                                            \           \                          '
        '                                       Boundary \           \                          '
        '                                                 \           \                         '
        '                                                  \         Circle                 '
        '                                                   \                                  '
        '***************************************************************************************************

        Dim distance As Double
        distance = Math.Abs(((oPoint.X - oCircle.centerPoint.X) ^ 2) + ((oPoint.Y - oCircle.centerPoint.Y) ^ 2)) ^ 0.5
        If (Math.Round(distance, 5) <= Math.Round(oCircle.radius, 5)) Then
            IsPointInsideCircle = True
        Else
            IsPointInsideCircle = False
        End If
    End Function

    ''' <summary>
    ''' Tests the four corners of oRect1 against oRect2: min, max, (minX,maxY) and (maxX,minY).
    ''' Because oRect2 is an axis-aligned box, all four corners inside means all of oRect1 is
    ''' inside, with touching edges included.
    ''' </summary>
    Private Function IsRectangleInsideRectangle(ByVal oRect1 As Rectangle, ByVal oRect2 As Rectangle) As Boolean
        ''******************************************
        '                   +
        '           +-------------+
        '           | Rectangle_1 |
        '           |             |
        '           +-------------+
        '                   +
        ''******************************************
        Dim oPoint As New Point2D
        oPoint = oRect1.minPoint
        If IsPointInsideRectangle(oPoint, oRect2) = False Then
            Return False
        End If

        oPoint = oRect1.maxPoint
        If IsPointInsideRectangle(oPoint, oRect2) = False Then
            Return False
        End If

        oPoint = oRect1.minPoint
        oPoint.Y = oRect1.maxPoint.Y
        If IsPointInsideRectangle(oPoint, oRect2) = False Then
            Return False
        End If

        oPoint = oRect1.maxPoint
        oPoint.Y = oRect1.minPoint.Y
        If IsPointInsideRectangle(oPoint, oRect2) = False Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Same four-corner test against a circle. A circle is convex, so all four corners inside means
    ''' the whole rectangle lies inside it.
    ''' </summary>
    Private Function IsRectangleInsideCircle(ByVal oRect As Rectangle, ByVal oCircle As Circle) As Boolean
        Dim oPoint As New Point2D
        oPoint = oRect.minPoint
        If IsPointInsideCircle(oPoint, oCircle) = False Then
            Return False
        End If

        oPoint = oRect.maxPoint
        If IsPointInsideCircle(oPoint, oCircle) = False Then
            Return False
        End If

        oPoint = oRect.minPoint
        oPoint.Y = oRect.maxPoint.Y
        If IsPointInsideCircle(oPoint, oCircle) = False Then
            Return False
        End If

        oPoint = oRect.maxPoint
        oPoint.Y = oRect.minPoint.Y
        If IsPointInsideCircle(oPoint, oCircle) = False Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' True as soon as any corner lies in the circle, boundary included. A circle that crosses only
    ''' the middle of an edge has no corner inside, so CheckTextForInterference also calls
    ''' CircleToRectangleIntersection to catch that case.
    ''' </summary>
    Private Function IsRectanglePartiallyInsideCircle(ByVal oRect As Rectangle, ByVal oCircle As Circle) As Boolean
        Dim oPoint As New Point2D
        oPoint = oRect.minPoint
        If IsPointInsideCircle(oPoint, oCircle) = True Then
            Return True
        End If

        oPoint = oRect.maxPoint
        If IsPointInsideCircle(oPoint, oCircle) = True Then
            Return True
        End If

        oPoint = oRect.minPoint
        oPoint.Y = oRect.maxPoint.Y
        If IsPointInsideCircle(oPoint, oCircle) = True Then
            Return True
        End If

        oPoint = oRect.maxPoint
        oPoint.Y = oRect.minPoint.Y
        If IsPointInsideCircle(oPoint, oCircle) = True Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Touching counts as intersecting here, since every point and range test underneath includes
    ''' its bounds.
    ''' </summary>
    Private Function RectangleToRectangleIntersection(ByVal oRect1 As Rectangle, ByVal oRect2 As Rectangle) As Boolean
        '*****************************************************************
        'Function to check intersection of two rectangles

        'Case 1
        'Bottom  Top                                  RECTANGLE 1
        'Left - Right
        ' A____________________________________________+__________________________________D
        '  '            ' '                                  '              '               '
        '  '                ' '                                  '                  '           '
        '  '                   ' Bottom'_________________________'________Top         '        '
        '  '                        ' '          /                '          '            '       '
        '  '                             ' Left'/   Rectangle 2   'Right            '           '
        '  A                                     "/S            '             '             B
        'Edges of Rectangle 2 if inside the Rectangle 1 will only intersect with Rectangle 1 edges if any intersection is present
        'case 2

        'Function first checks if one rectangle is inside another

        If IsRectangleInsideRectangle(oRect1, oRect2) = True Or IsRectangleInsideRectangle(oRect2, oRect1) = True Then
            Return True
        End If

        ' Each of oRect1's four sides goes to LineToRectangleIntersection, which also reports a
        ' side with an endpoint inside oRect2. For example, with (0,0)-(4,4) and (2,2)-(6,6),
        ' neither box holds the other and the first two sides miss, but the side from (4,4) to
        ' (0,4) has (4,4) inside the second box, so the result is True.
        Dim Line As New Line
        'Create Top Line
        Line.Point1 = oRect1.minPoint
        Line.Point2.X = oRect1.maxPoint.X
        Line.Point2.Y = oRect1.minPoint.Y

        If LineToRectangleIntersection(Line, oRect2) = True Then
            Return True
        End If

        'Create Left Line
        Line.Point1 = oRect1.minPoint
        Line.Point2.X = oRect1.minPoint.X
        Line.Point2.Y = oRect1.maxPoint.Y

        If LineToRectangleIntersection(Line, oRect2) = True Then
            Return True
        End If

        'Create Bottom Line
        Line.Point1 = oRect1.maxPoint
        Line.Point2.X = oRect1.minPoint.X
        Line.Point2.Y = oRect1.maxPoint.Y

        If LineToRectangleIntersection(Line, oRect2) = True Then
            Return True
        End If

        'Create Right Line
        Line.Point1 = oRect1.maxPoint
        Line.Point2.X = oRect1.maxPoint.X
        Line.Point2.Y = oRect1.minPoint.Y

        If LineToRectangleIntersection(Line, oRect2) = True Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' A circle whose center lies in the rectangle intersects it at once. Otherwise each rectangle
    ''' side is solved against the circle by LineToCircleIntersection. A rectangle lying wholly
    ''' inside the circle crosses no side, and CheckTextForInterference covers that case with
    ''' IsRectanglePartiallyInsideCircle.
    ''' </summary>
    Private Function CircleToRectangleIntersection(ByVal ocircle As Circle, ByVal oRect As Rectangle) As Boolean
        If IsPointInsideRectangle(ocircle.centerPoint, oRect) = True Then
            Return True
        End If
        ''***************************************************************************************
        ''Function to find intersection between circle and rectangle
        'Case 1
        'Bottom  Top                                 RECTANGLE 1
        'Left - Right
        ' A___________________________________________+__________________________________D
        '  '           ' '                                  '               '               '
        '  '             ' '                               '                  '           '
        '  '                 ' '_____________________'_________                 '         '
        '  '                  ' '      /                 '          '             '       '
        '  '                            '/   Circle  '               '               '
        '  A                            '\        X       /                B
        'Edges of the circle will not intersect with the rectangle edges

        'Case 2
        'Bottom  Top                                RECTANGLE 1
        'Left - Right
        ' A_________________________________________+__________________________________D
        '  '              '' '                                  '            '            '
        '  '               ''  '                                  '              '           '
        '  '           Bottom    ''__'____________'_________           '         '        '
        '  '            '   Top    ' '      /       '  '          '           '       '
        '  '         Left        ' '/      CIRCLE  '     Right            '           '
        '  A                    ' '\        X    /   '              B
        'Edges of the circle will intersect with the rectangle

        Dim oLine As New Line
        'Check Intersection with the Line_1.Bottom - Line_1.Top
        oLine.Point1 = oRect.minPoint
        oLine.Point2.X = oRect.maxPoint.X
        oLine.Point2.Y = oRect.minPoint.Y
        If LineToCircleIntersection(oLine, ocircle) = True Then
            Return True
        End If

        'Check Intersection with the Line_1.Left - Line_1.Right
        oLine.Point1 = oRect.minPoint
        oLine.Point2.X = oRect.minPoint.X
        oLine.Point2.Y = oRect.maxPoint.Y
        If LineToCircleIntersection(oLine, ocircle) = True Then
            Return True
        End If

        'Check Intersection with the Line_1.Right - Line_1.Left
        oLine.Point1 = oRect.maxPoint
        oLine.Point2.X = oRect.minPoint.X
        oLine.Point2.Y = oRect.maxPoint.Y
        If LineToCircleIntersection(oLine, ocircle) = True Then
            Return True
        End If

        'Check Intersection with the Line_1.Top - Line_1.Bottom
        oLine.Point1 = oRect.maxPoint
        oLine.Point2.X = oRect.maxPoint.X
        oLine.Point2.Y = oRect.minPoint.Y
        If LineToCircleIntersection(oLine, ocircle) = True Then
            Return True
        End If

        Return False
        '*****************************************************************
    End Function

    ''' <summary>
    ''' Solves for the points where the segment meets the circle and reports True when one of them
    ''' lies on the segment itself. A segment lying wholly inside the circle has both solutions
    ''' beyond its ends and returns False.
    ''' </summary>
    Private Function LineToCircleIntersection(ByVal oLine As Line, ByVal oCircle As Circle) As Boolean
        '********************************************************************************************************************
        Dim delX As Double
        Dim delY As Double
        Dim a As Double
        Dim b As Double
        Dim c As Double
        Dim discriminant As Double
        Dim Root1 As Double
        Dim Root2 As Double
        Dim PositionRoot1X As Double
        Dim PositionRoot1Y As Double
        Dim PositionRoot2X As Double
        Dim PositionRoot2Y As Double

        delX = oLine.Point2.X - oLine.Point1.X
        delY = oLine.Point2.Y - oLine.Point1.Y

        ' Writing the segment as P1 + t*(P2 - P1) and substituting into the circle equation gives
        ' a*t^2 + b*t + c = 0. Here a is the squared segment length, b is twice the dot product of
        ' the direction with P1 minus the center, and c is P1's squared distance from the center
        ' minus the squared radius.
        a = (delX * delX) + (delY * delY)

        b = 2 * ((delX * (oLine.Point1.X - oCircle.centerPoint.X)) + (delY * (oLine.Point1.Y - oCircle.centerPoint.Y)))

        c = ((oLine.Point1.X - oCircle.centerPoint.X) * (oLine.Point1.X - oCircle.centerPoint.X)) + ((oLine.Point1.Y - oCircle.centerPoint.Y) * (oLine.Point1.Y - oCircle.centerPoint.Y)) - (oCircle.radius * oCircle.radius)

        discriminant = (b * b) - (4 * a * c)

        ' An a near zero means a zero-length segment, and a negative discriminant means even the
        ' infinite line misses the circle; both are reported as no intersection.
        If (a <= 0.0000001) Or (discriminant < 0) Then
            Return False
        End If

        ' A discriminant within 1e-7 of zero is treated as a tangent, so only the single touching
        ' point is checked.
        If (discriminant <= 0.0000001) Then
            'Only One Root
            Root1 = (-b) / (2 * a)

            PositionRoot1X = oLine.Point1.X + (Root1 * delX)
            PositionRoot1Y = oLine.Point1.Y + (Root1 * delY)

            ' Checking the root's X and Y against the segment's end coordinates is equivalent to 0
            ' <= t <= 1, so only touch points on the segment count.
            If IsInsideCloseRange(oLine.Point1.X, oLine.Point2.X, PositionRoot1X) = True And
               IsInsideCloseRange(oLine.Point1.Y, oLine.Point2.Y, PositionRoot1Y) = True Then
                'Root 1
                Return True
            Else
                Return False
            End If
        Else
            ' Worked example: segment (0,0)-(10,0) with a circle at (5,0) of radius 2 gives a=100,
            ' b=-100, c=21 and discriminant 1600. The roots are 0.7 and 0.3, the points (7,0) and
            ' (3,0), both on the segment, so the result is True.
            Root1 = (-b + Math.Sqrt(discriminant)) / (2 * a)
            PositionRoot1X = oLine.Point1.X + (Root1 * delX)
            PositionRoot1Y = oLine.Point1.Y + (Root1 * delY)

            Root2 = (-b - Math.Sqrt(discriminant)) / (2 * a)
            PositionRoot2X = oLine.Point1.X + (Root2 * delX)
            PositionRoot2Y = oLine.Point1.Y + (Root2 * delY)

            If IsInsideCloseRange(oLine.Point1.X, oLine.Point2.X, PositionRoot1X) = True And
               IsInsideCloseRange(oLine.Point1.Y, oLine.Point2.Y, PositionRoot1Y) = True Then
                'Root 1
                'Two roots
                Return True
            ElseIf IsInsideCloseRange(oLine.Point1.X, oLine.Point2.X, PositionRoot2X) = True And
                   IsInsideCloseRange(oLine.Point1.Y, oLine.Point2.Y, PositionRoot2Y) = True Then
                'Root 2
                'Two roots
                Return True
            Else
                Return False
            End If

        End If
    End Function

    ''' <summary>
    ''' Inclusive range test that accepts its bounds in either order, so (5, 1, 1) and (1, 5, 5)
    ''' both return True. A NaN CheckValue fails every comparison and returns False.
    ''' </summary>
    Private Function IsInsideCloseRange(ByVal R1 As Double, ByVal R2 As Double, ByVal CheckValue As Double) As Boolean
        If (R1 < R2) Then
            If R1 <= CheckValue And CheckValue <= R2 Then
                Return True
            Else
                Return False
            End If
        Else
            If R2 <= CheckValue And CheckValue <= R1 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Uses the slope form y = A*x - B for each segment, where A is the slope and B = A*x1 - y1.
    ''' Equating the two lines gives x = (B2 - B1)/(A2 - A1). For example, (0,0)-(4,4) gives A1=1,
    ''' B1=0 and (0,4)-(4,0) gives A2=-1, B2=-4, so x = (-4-0)/(-1-1) = 2. That lies inside both X
    ''' spans, so the result is True.
    ''' </summary>
    Private Function LineToLineIntersection(ByVal Line1 As Line, ByVal Line2 As Line) As Boolean
        '*****************************************************************
        Dim xintersection As Double
        Dim yintersection As Double
        Dim A1 As Double
        Dim B1 As Double
        Dim A2 As Double
        Dim B2 As Double

        A1 = (Line1.Point2.Y - Line1.Point1.Y) / (Line1.Point2.X - Line1.Point1.X)
        B1 = (A1 * Line1.Point1.X) - Line1.Point1.Y

        A2 = (Line2.Point2.Y - Line2.Point1.Y) / (Line2.Point2.X - Line2.Point1.X)
        B2 = (A2 * Line2.Point1.X) - Line2.Point1.Y

        ' Slopes within 1e-8 of each other are treated as parallel and reported as not crossing.
        ' This covers two horizontal rectangle sides, and also collinear segments that overlap.
        If Math.Abs(A1 - A2) < 0.00000001 Then
            Return False
        End If

        xintersection = (B2 - B1) / (A2 - A1)

        ' A vertical segment has a zero X difference, so its slope becomes infinite (or NaN for a
        ' zero-length segment) under Double division instead of raising an error. The crossing x
        ' can then come out NaN, and the branches below decide that case from the vertical
        ' segment's X.
        If Double.IsNaN(xintersection) Then
            'Lines are parallel
            If Double.IsInfinity(A1) Then
                'Line_1 is vertical
                If IsInsideCloseRange(Line2.Point1.X, Line2.Point2.X, Line1.Point1.X) = True And
                (IsInsideCloseRange(Line1.Point1.Y, Line1.Point2.Y, Line2.Point1.Y) = True Or
                 IsInsideCloseRange(Line1.Point1.Y, Line1.Point2.Y, Line2.Point1.Y) = True) Then
                    ' Reached when Line1 is vertical, its X lies within Line2's X span, and
                    ' Line2's first point has a Y within Line1's Y span. For a horizontal Line2,
                    ' that first point's Y is the whole line's Y.
                    Return True
                End If
            End If

            ' Same test with the roles swapped: Line2 vertical, its X within Line1's X span, and
            ' Line1's first Y within Line2's Y span.
            If Double.IsInfinity(A2) Then
                'Line_2 is vertical
                If IsInsideCloseRange(Line1.Point1.X, Line1.Point2.X, Line2.Point1.X) = True And
                (IsInsideCloseRange(Line2.Point1.Y, Line2.Point2.Y, Line1.Point1.Y) = True Or
                 IsInsideCloseRange(Line2.Point1.Y, Line2.Point2.Y, Line1.Point1.Y) = True) Then
                    Return True
                End If
            End If
        End If

        ' With a finite crossing x, the segments count as crossing when x lies within both X
        ' spans. A NaN x fails both range tests and ends in False.
        If IsInsideCloseRange(Line1.Point1.X, Line1.Point2.X, xintersection) = True And
            IsInsideCloseRange(Line2.Point1.X, Line2.Point2.X, xintersection) = True Then
            'Lines Intersect
            Return True
        Else
            'Lines don't Intersect
            Return False
        End If
        '*****************************************************************
    End Function

    ''' <summary>
    ''' A segment with either endpoint inside the rectangle, edges included, intersects it at once.
    ''' Otherwise it can only meet the rectangle by crossing a side, so each side is tested with
    ''' LineToLineIntersection, with the rectangle side passed as Line1 and the segment as Line2.
    ''' </summary>
    Private Function LineToRectangleIntersection(ByVal oLine As Line, ByVal oRect As Rectangle) As Boolean
        '**************************************************************************************************************************************
        '                                                                 RECTANGLE
        '                                                                       +
        '                                                             +---------------------+
        '                                                             |                     | +
        '                                                             |          A________________________B
        '                                                             | + 1"                |          |     |
        '                                                             |                     |          |     |
        '                         RECTANGLE                           +---------------------+ 4"       |     |
        '                               +                                  |                     |   3"  |     |
        '               +---------------------------------+                |                     |       |     |
        '               |              |                  |                |                     |       |     |
        '               |            Line1                |                |                     |       |     |
        ' C______________________________|E______________________D         |                     |       |     |
        '               |     2"       |   |              |                |                     |       |     |
        '               |              |   |              |                |                     |       |     |
        '               +--------------|---+--------------+                |                     |       |     |
        '                              |   |                               |                     |       |     |
        '                              |   |                               |                     |       |     |
        '                              |   |                               +---------------------+       |     |
        '                              |   |  5"                                            +           |     |
        '                              |   |                                           MIN(minPoint)    |     |
        '                              |   |                                                            |     |
        '                              |   |          6"                                                |     |
        '                              |   |_________________________                                   |     |
        '                              |   +                        |                                   |     |
        '                          Line1.Point1                Line1.Point2                              |     |
        '                           (Edge CE)                   (Edge ED)                                |     |
        '                                                                                                |     |
        '                      <------ 7"---------->                                                     |     |
        '                                                                                                |     |
        '                                                                                                |     |
        '                                                               15"               +              |     |
        '                                                    <-------------------->  MAX(maxPoint)        |     |
        '                                                                                                |     |
        '                                                                                                F_____________________G
        '                                                                                                     |              16"|
        '                                                                                                     +                 +
        '**************************************************************************************************************************************
        If IsPointInsideRectangle(oLine.Point1, oRect) = False And
          IsPointInsideRectangle(oLine.Point2, oRect) = False Then
            'Both ends are outside the rectangle, check the edges

            Dim Line As New Line
            'Create Top Line
            Line.Point1 = oRect.minPoint
            Line.Point2.X = oRect.maxPoint.X
            Line.Point2.Y = oRect.minPoint.Y

            If LineToLineIntersection(Line, oLine) = True Then
                Return True
            End If

            'Create Left Line
            Line.Point1 = oRect.minPoint
            Line.Point2.X = oRect.minPoint.X
            Line.Point2.Y = oRect.maxPoint.Y

            If LineToLineIntersection(Line, oLine) = True Then
                Return True
            End If

            'Create Bottom Line
            Line.Point1 = oRect.maxPoint
            Line.Point2.X = oRect.minPoint.X
            Line.Point2.Y = oRect.maxPoint.Y

            If LineToLineIntersection(Line, oLine) = True Then
                Return True
            End If

            'Create Right Line
            Line.Point1 = oRect.maxPoint
            Line.Point2.X = oRect.maxPoint.X
            Line.Point2.Y = oRect.minPoint.Y

            If LineToLineIntersection(Line, oLine) = True Then
                Return True
            End If

            Return False
        End If
        ' Reached only when at least one endpoint lies inside the rectangle.
        Return True
    End Function

    ''' <summary>
    ''' Uses only the distance between PivotPoint and PointToRotate, not the direction between them.
    ''' The result lies that distance from the pivot at Angle degrees, measured from straight below
    ''' the pivot and turning toward +X, so 0, 90, 180 and 270 give below, right, above and left.
    ''' Every caller passes a start point with the pivot's X, offset down by radius plus clearance.
    ''' For example, pivot (0,0) at distance 5 and 45 degrees gives about (3.5355, -3.5355).
    ''' </summary>
    Private Function RotatePoint(ByVal PivotPoint As Point2D, ByVal PointToRotate As Point2D, ByVal Angle As Double) As Point2D
        '******************************************************************************
        '                                                               PointToRotate
        '                                                                      o
        '                                                                     / \
        '                                                                    /   \
        '                                                                   /     \
        '                                                                  /       \
        '                                                D                /         \
        '                                            +-------+   Angle/  o PivotPoint
        '                                           +         + _______/__/         +
        '                                          +           / -----   /           +
        '                                       A +           /      /  /          + C
        '                                          +         / +   /  /          +
        '                                           +       /     /  / +        +
        '                                       B    +-----/-----/--/----+------+
        '                                                      /     /  Angle
        '                                                     /     /      +
        '                                                     +-----/------+
        '                                                           /       +
        '                                                          /        +
        '                                                         /         +
        '                                                        o     A ' = A - (PivotPoint)
        '                                                  PointToRotate    B ' = B - (PivotPoint)
        '                                                                   C ' = C - (PivotPoint)
        '                                                                   D ' = D - (PivotPoint)
        '******************************************************************************
        Dim TempPoint As New Point2D
        Dim AngleInRad As Double
        Dim RadialDistance As Double

        AngleInRad = Angle * Math.PI / 180
        RadialDistance = Math.Sqrt((PivotPoint.X - PointToRotate.X) ^ 2 + (PivotPoint.Y - PointToRotate.Y) ^ 2)

        TempPoint.X = PivotPoint.X + RadialDistance * Math.Sin(AngleInRad)
        TempPoint.Y = PivotPoint.Y - RadialDistance * Math.Cos(AngleInRad)

        Return TempPoint
    End Function

    ''' <summary>
    ''' Places labels in ascending order of their cavity center X, and with Prefer45degreePlacement
    ''' it tries the diagonal fan first for non-footprint cavities. Errors from
    ''' CollectDataFromManifold propagate to the caller. An error inside one label's placement is
    ''' swallowed, and that label is not stored in collStampText.
    ''' </summary>
    Public Sub RepositionEmbossTextsV2(ByRef objManifold As Manifold, Optional ByVal Prefer45degreePlacement As Boolean = False)
        Try
            'get data from manifold
            CollectDataFromManifold(objManifold)
        Catch ex As Exception
            Throw
        End Try
        'arrange emboss place in sorted list
        Dim sl As New SortedList(Of Double, Object)
        Try
            For i = 1 To objManifold.NumberOfEmbossText
                Dim objEmboss As EmbossText = objManifold.GetEmbossText(i)
                If UseTextHeightSpecifiedinXML = False Then
                    objEmboss.TextHeight = TextSize.ToString
                End If
                ' If the lookup gives Nothing, GetCenter2D throws on oCavity.FaceLocation, and the
                ' catch below then rebuilds the whole list.
                Dim oCavity As Cavity = objManifold.GetCavityByCavityID(objEmboss.AttachedCavityID)
                Dim oCenter As New Point2D
                oCenter = GetCenter2D(oCavity, oManifold)
                If Not sl.ContainsKey(oCenter.X) Then
                    sl.Add(oCenter.X, objEmboss)
                ElseIf Not sl.ContainsKey(oCenter.Y) Then
                    sl.Add(oCenter.Y, objEmboss)
                ElseIf Not sl.ContainsKey(oCenter.X + oCenter.Y) Then
                    sl.Add(oCenter.X + oCenter.Y, objEmboss)
                Else
                    'small offsets to get a unique key
                    For cnt As Double = 0.01 To 1 Step 0.05
                        If Not sl.ContainsKey(oCenter.X + cnt) Then
                            sl.Add(oCenter.X + cnt, objEmboss)

                            Exit For
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            ' Fallback ordering: any failure while building keys discards them all and keys each
            ' label by its 1-based index, so placement follows manifold order instead.
            sl = Nothing
            sl = New SortedList(Of Double, Object)

            For i = 1 To objManifold.NumberOfEmbossText
                Dim objEmboss As EmbossText = objManifold.GetEmbossText(i)
                sl.Add(i, objEmboss)
            Next
        End Try

        'evaluate every emboss position so that it doesn't overlap with other footprint
        For i = 0 To (sl.Values.Count - 1)
            Try
                ' Values come out in ascending key order, so this loop follows the ordering built
                ' above.
                Dim objEmboss As EmbossText = sl.Values(i)
                If UseTextHeightSpecifiedinXML = False Then
                    objEmboss.TextHeight = TextSize.ToString
                End If
                Dim objcavity As Cavity = objManifold.GetCavityByCavityID(objEmboss.AttachedCavityID)
                If objcavity Is Nothing Then
                    Continue For
                End If
                ' The normal must be set before any placement call, because GetFaceFromVector
                ' reads it to pick the face box and to compare faces with stored labels.
                SetNormalVector(objEmboss, GetFaceLocation(objcavity.FaceLocation))
                ' Tries the four rotations in turn. Each pass sets Rotation first, because the
                ' corner setters and GetEmbossTextRectangle branch on it. A failed pass resets the
                ' origin and rotation, so a label that fits at no rotation ends at origin (0,0)
                ' with rotation 0.
                For RotationCount As Integer = 1 To 4
                    Select Case RotationCount
                        Case 1
                            objEmboss.Rotation = "0"
                        Case 2
                            objEmboss.Rotation = "90"
                        Case 3
                            objEmboss.Rotation = "180"
                        Case 4
                            objEmboss.Rotation = "270"
                    End Select
                    ' Footprint cavities are placed around their rectangular envelope and other
                    ' cavities around their circle. The OrElse chains stop at the first routine
                    ' that finds a clear spot, so the order of the chain is the order of
                    ' preference.
                    If objcavity.IsFootPrint Then
                        If ProcessEmbossForFootprint(objcavity, objEmboss) = True Then
                            Exit For
                        Else
                            objEmboss.OriginX = 0
                            objEmboss.OriginY = 0
                            objEmboss.Rotation = "0"
                        End If
                    Else
                        'call the function to place text 45 degree from the center of the circle, which can increase text length
                        'If prefer45degree placement is set
                        'else
                        'follow the old procedure of placing the emboss text
                        If Prefer45degreePlacement = True Then
                            ' Preferred order: the fanned diagonals, then beside, below and above
                            ' the cavity, then the one-degree sweep.
                            If PlaceTextWith45degreeIncrementV2(objcavity, objEmboss) = True _
                        OrElse PlaceTexttoLeft_Right(objcavity, objEmboss) = True _
                        OrElse PlaceBelowCavity(objcavity, objEmboss) = True _
                        OrElse PlaceAboveCavity(objcavity, objEmboss) = True _
                        OrElse PlaceTextWith10degreeIncrement(objcavity, objEmboss) = True Then
                                Exit For
                            Else
                                objEmboss.OriginX = 0
                                objEmboss.OriginY = 0
                                objEmboss.Rotation = "0"
                            End If
                        Else
                            ' Default order: below, above, the four exact diagonals, beside, then
                            ' the one-degree sweep.
                            If PlaceBelowCavity(objcavity, objEmboss) = True _
                       OrElse PlaceAboveCavity(objcavity, objEmboss) = True _
                       OrElse PlaceTextWith45degreeIncrement(objcavity, objEmboss) = True _
                       OrElse PlaceTexttoLeft_Right(objcavity, objEmboss) = True OrElse PlaceTextWith10degreeIncrement(objcavity, objEmboss) = True Then
                                Exit For
                            Else
                                objEmboss.OriginX = 0
                                objEmboss.OriginY = 0
                                objEmboss.Rotation = "0"
                            End If
                        End If
                    End If
                Next
                ' Stored whether or not a clear spot was found, so later labels also avoid this
                ' label's final rectangle. ReDim Preserve grows the array by one slot each time.
                ReDim Preserve collStampText(stampCount)
                collStampText(stampCount) = objEmboss
                stampCount += 1

            Catch ex As Exception

            End Try
        Next

        'commit changes to the object
        For i = 1 To objManifold.NumberOfEmbossText
            Try
                Dim objEmboss As EmbossText = objManifold.GetEmbossText(i)
                Dim objCavity As Cavity = objManifold.GetCavityByCavityID(objEmboss.AttachedCavityID)
                If objCavity Is Nothing Then
                    Continue For
                End If

                ' GetCenter3D undoes GetCenter2D's unfolding for the face recorded in the normal
                ' vector, turning the face origin into model X, Y and Z. For example, on face B
                ' with BlockHeight 20, origin (10, 15) becomes (10, -5, 0).
                Dim pntCenter As Point3D = GetCenter3D(objEmboss)
                objEmboss.OriginX = pntCenter.x.ToString
                objEmboss.OriginY = pntCenter.y.ToString
                objEmboss.OriginZ = pntCenter.z.ToString
            Catch ex As Exception
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Same flow as RepositionEmbossTextsV2, except that labels are placed in manifold index order,
    ''' TextHeight is never overwritten, and non-footprint cavities always use the below-first
    ''' order.
    ''' </summary>
    Public Sub RepositionEmbossTexts(ByRef objManifold As Manifold)

        Try
            'get data from manifold
            CollectDataFromManifold(objManifold)
        Catch ex As Exception
            Throw
        End Try


        'evaluate every emboss position so that it doesn't overlap with other footprint
        For i = 1 To objManifold.NumberOfEmbossText
            Try
                ' Labels are handled in index order here, so lower-numbered labels claim space
                ' first and later ones must avoid them.
                Dim objEmboss As EmbossText = objManifold.GetEmbossText(i)
                Dim objcavity As Cavity = objManifold.GetCavityByCavityID(objEmboss.AttachedCavityID)
                If objcavity Is Nothing Then
                    Continue For
                End If
                SetNormalVector(objEmboss, GetFaceLocation(objcavity.FaceLocation))
                For RotationCount As Integer = 1 To 4
                    Select Case RotationCount
                        Case 1
                            objEmboss.Rotation = "0"
                        Case 2
                            objEmboss.Rotation = "90"
                        Case 3
                            objEmboss.Rotation = "180"
                        Case 4
                            objEmboss.Rotation = "270"
                    End Select
                    ' Same rotation and reset scheme as RepositionEmbossTextsV2, with the below,
                    ' above, diagonal, beside, sweep order fixed.
                    If objcavity.IsFootPrint Then
                        If ProcessEmbossForFootprint(objcavity, objEmboss) = True Then
                            Exit For
                        Else
                            objEmboss.OriginX = 0
                            objEmboss.OriginY = 0
                            objEmboss.Rotation = "0"
                        End If
                    Else
                        'call the function to place text 45 degree from the center of the circle, which can increase text length
                        If PlaceBelowCavity(objcavity, objEmboss) = True _
                            OrElse PlaceAboveCavity(objcavity, objEmboss) = True _
                            OrElse PlaceTextWith45degreeIncrement(objcavity, objEmboss) = True _
                            OrElse PlaceTexttoLeft_Right(objcavity, objEmboss) = True OrElse PlaceTextWith10degreeIncrement(objcavity, objEmboss) = True Then
                            Exit For
                        Else
                            objEmboss.OriginX = 0
                            objEmboss.OriginY = 0
                            objEmboss.Rotation = "0"
                        End If

                    End If
                Next
                ReDim Preserve collStampText(stampCount)
                collStampText(stampCount) = objEmboss
                stampCount += 1

            Catch ex As Exception

            End Try
        Next

        'commit changes to the object
        For i = 1 To objManifold.NumberOfEmbossText
            Try
                Dim objEmboss As EmbossText = objManifold.GetEmbossText(i)
                Dim objCavity As Cavity = objManifold.GetCavityByCavityID(objEmboss.AttachedCavityID)
                If objCavity Is Nothing Then
                    Continue For
                End If

                ' Converts back to model coordinates only after every label is placed, so all
                ' interference tests compare labels in the same 2D face frames.
                Dim pntCenter As Point3D = GetCenter3D(objEmboss)
                objEmboss.OriginX = pntCenter.x.ToString
                objEmboss.OriginY = pntCenter.y.ToString
                objEmboss.OriginZ = pntCenter.z.ToString
            Catch ex As Exception
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Tries spots on the four sides of the footprint's envelope rectangle in the order below,
    ''' above, left, right. On each side it starts centered, then tries against the midpoint from
    ''' either side, then sweeps outward in steps of one twentieth of that side's length. Each side
    ''' sits in its own Try, so an error on one side moves on to the next. The result is False when
    ''' no spot passes CheckTextForInterference.
    ''' </summary>
    Private Function ProcessEmbossForFootprint(ByVal oCavity As Cavity, ByVal oEmboss As EmbossText) As Boolean
        Dim oBoundingBox As FPBoundingBox

        'footprint id, find the footprint with the same id
        For cnt As Integer = LBound(collFPBoundingBox) To UBound(collFPBoundingBox)
            If oCavity.FootPrintID.Trim.ToUpper = collFPBoundingBox(cnt).FPID.Trim.ToUpper Then
                oBoundingBox = collFPBoundingBox(cnt)
                Exit For
            End If
        Next

        Dim oPoint As New Point2D
        Dim oNewPoint As New Point2D
        Dim increment As Double
        'Left Bottom
        Try
            ' Centered below: the label's upper-left corner goes at the envelope's mid-X less half
            ' the label width at the current rotation, on the envelope's lower edge, so the label
            ' hangs below it. For example, an envelope spanning X 0..40 with a label width of 10
            ' puts the corner at X 15.
            oPoint.X = oBoundingBox.Rectangle.minPoint.X + GetWidth(oBoundingBox.Rectangle) / 2 - GetWidth(GetEmbossTextRectangle(oEmboss)) / 2
            oPoint.Y = oBoundingBox.Rectangle.minPoint.Y

            'place the emboss after setting X and Y
            SetUpperLeftPoint(oEmboss, oPoint)
            'check new emboss position
            If CheckTextForInterference(oEmboss) = False Then
                Return True
            End If

            'Right bottom
            oPoint.X = oBoundingBox.Rectangle.minPoint.X + GetWidth(oBoundingBox.Rectangle) / 2

            'place the emboss after setting X and Y
            SetUpperRightPoint(oEmboss, oPoint)
            'check new emboss position
            If CheckTextForInterference(oEmboss) = False Then
                Return True
            End If

            'if not shifted to lower left corner
            SetUpperLeftPoint(oEmboss, oPoint)
            'check new emboss position
            If CheckTextForInterference(oEmboss) = False Then
                Return True
            End If

            ' Sweep along the lower edge: odd steps move left of mid-X with the label's
            ' upper-right corner anchored, and even steps move right with its upper-left corner
            ' anchored. A width of 40 gives an increment of 2 and offsets of -2, +4, -6, +8 up to
            ' -18.
            increment = GetWidth(oBoundingBox.Rectangle) / 20
            oPoint.X = oBoundingBox.Rectangle.minPoint.X + GetWidth(oBoundingBox.Rectangle) / 2
            oPoint.Y = oBoundingBox.Rectangle.minPoint.Y
            For i = 1 To 9
                If i Mod 2 = 0 Then
                    oNewPoint.X = oPoint.X + i * increment
                    oNewPoint.Y = oPoint.Y

                    'place the emboss after setting X and Y
                    SetUpperLeftPoint(oEmboss, oNewPoint)
                    'check new emboss position
                    If CheckTextForInterference(oEmboss) = False Then
                        Return True
                    End If
                Else
                    oNewPoint.X = oPoint.X - i * increment
                    oNewPoint.Y = oPoint.Y

                    'place the emboss after setting X and Y
                    SetUpperRightPoint(oEmboss, oNewPoint)
                    'check new emboss position
                    If CheckTextForInterference(oEmboss) = False Then
                        Return True
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        'top left 
        Try
            ' Centered above: the label's lower-left corner sits on the envelope's upper edge, so
            ' the label stands on top of the envelope.
            oPoint.X = oBoundingBox.Rectangle.minPoint.X + GetWidth(oBoundingBox.Rectangle) / 2 - GetWidth(GetEmbossTextRectangle(oEmboss)) / 2
            oPoint.Y = oBoundingBox.Rectangle.maxPoint.Y

            'place the emboss after setting X and Y
            SetLowerLeftPoint(oEmboss, oPoint)
            'check new emboss position
            If CheckTextForInterference(oEmboss) = False Then
                Return True
            End If

            'Right top
            oPoint.X = oBoundingBox.Rectangle.minPoint.X + GetWidth(oBoundingBox.Rectangle) / 2

            'place the emboss after setting X and Y
            SetLowerRightPoint(oEmboss, oPoint)
            'check new emboss position
            If CheckTextForInterference(oEmboss) = False Then
                Return True
            End If

            'if not shifted to upper left corner
            SetLowerLeftPoint(oEmboss, oPoint)
            'check new emboss position
            If CheckTextForInterference(oEmboss) = False Then
                Return True
            End If

            ' Same alternating sweep along the upper edge, but with ten steps. The last step is
            ' +10 increments, which at one twentieth of the width reaches the envelope's right
            ' end.
            increment = GetWidth(oBoundingBox.Rectangle) / 20
            oPoint.X = oBoundingBox.Rectangle.minPoint.X + GetWidth(oBoundingBox.Rectangle) / 2
            oPoint.Y = oBoundingBox.Rectangle.maxPoint.Y
            For i = 1 To 10
                If i Mod 2 = 0 Then
                    oNewPoint.X = oPoint.X + i * increment
                    oNewPoint.Y = oPoint.Y

                    'place the emboss after setting X and Y
                    SetLowerLeftPoint(oEmboss, oNewPoint)
                    'check new emboss position
                    If CheckTextForInterference(oEmboss) = False Then
                        Return True
                    End If
                Else
                    oNewPoint.X = oPoint.X - i * increment
                    oNewPoint.Y = oPoint.Y

                    'place the emboss after setting X and Y
                    SetLowerRightPoint(oEmboss, oNewPoint)
                    'check new emboss position
                    If CheckTextForInterference(oEmboss) = False Then
                        Return True
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

        'left side
        Try
            ' Centered on the left: the lower-right corner sits on the envelope's left edge, half
            ' a label height below mid-Y, so the label is vertically centered beside the envelope.
            oPoint.Y = oBoundingBox.Rectangle.minPoint.Y + GetHeight(oBoundingBox.Rectangle) / 2 - GetHeight(GetEmbossTextRectangle(oEmboss)) / 2
            oPoint.X = oBoundingBox.Rectangle.minPoint.X

            'place the emboss after setting X and Y
            SetLowerRightPoint(oEmboss, oPoint)
            'check new emboss position
            If CheckTextForInterference(oEmboss) = False Then
                Return True
            End If

            'middle of the side
            oPoint.Y = oBoundingBox.Rectangle.minPoint.Y + GetHeight(oBoundingBox.Rectangle) / 2

            'place the emboss after setting X and Y
            SetLowerRightPoint(oEmboss, oPoint)
            'check new emboss position
            If CheckTextForInterference(oEmboss) = False Then
                Return True
            End If

            'if not shifted to upper right corner
            SetUpperRightPoint(oEmboss, oPoint)
            'check new emboss position
            If CheckTextForInterference(oEmboss) = False Then
                Return True
            End If

            ' Vertical sweep on the left: even steps move up with the lower-right corner anchored,
            ' and odd steps move down with the upper-right corner anchored. The increment is one
            ' twentieth of the envelope height.
            increment = GetHeight(oBoundingBox.Rectangle) / 20
            oPoint.Y = oBoundingBox.Rectangle.minPoint.Y + GetHeight(oBoundingBox.Rectangle) / 2
            oPoint.X = oBoundingBox.Rectangle.minPoint.X
            For i = 1 To 10
                If i Mod 2 = 0 Then
                    oNewPoint.Y = oPoint.Y + i * increment
                    oNewPoint.X = oPoint.X

                    'place the emboss after setting X and Y
                    SetLowerRightPoint(oEmboss, oNewPoint)
                    'check new emboss position
                    If CheckTextForInterference(oEmboss) = False Then
                        Return True
                    End If
                Else
                    oNewPoint.Y = oPoint.Y - i * increment
                    oNewPoint.X = oPoint.X

                    'place the emboss after setting X and Y
                    SetUpperRightPoint(oEmboss, oNewPoint)
                    'check new emboss position
                    If CheckTextForInterference(oEmboss) = False Then
                        Return True
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

        'right side
        Try
            ' The right side mirrors the left: the label's left-hand corners sit on the envelope's
            ' right edge, and the same centered, midpoint and sweep candidates follow.
            oPoint.Y = oBoundingBox.Rectangle.minPoint.Y + GetHeight(oBoundingBox.Rectangle) / 2 - GetHeight(GetEmbossTextRectangle(oEmboss)) / 2
            oPoint.X = oBoundingBox.Rectangle.maxPoint.X

            'place the emboss after setting X and Y
            SetLowerLeftPoint(oEmboss, oPoint)
            'check new emboss position
            If CheckTextForInterference(oEmboss) = False Then
                Return True
            End If

            'middle of the side
            oPoint.Y = oBoundingBox.Rectangle.minPoint.Y + GetHeight(oBoundingBox.Rectangle) / 2

            'place the emboss after setting X and Y
            SetLowerLeftPoint(oEmboss, oPoint)
            'check new emboss position
            If CheckTextForInterference(oEmboss) = False Then
                Return True
            End If

            'if not shifted to upper left corner
            SetUpperLeftPoint(oEmboss, oPoint)
            'check new emboss position
            If CheckTextForInterference(oEmboss) = False Then
                Return True
            End If

            increment = GetHeight(oBoundingBox.Rectangle) / 20
            oPoint.Y = oBoundingBox.Rectangle.minPoint.Y + GetHeight(oBoundingBox.Rectangle) / 2
            oPoint.X = oBoundingBox.Rectangle.maxPoint.X
            For i = 1 To 10
                If i Mod 2 = 0 Then
                    oNewPoint.Y = oPoint.Y + i * increment
                    oNewPoint.X = oPoint.X

                    'place the emboss after setting X and Y
                    SetLowerLeftPoint(oEmboss, oNewPoint)
                    'check new emboss position
                    If CheckTextForInterference(oEmboss) = False Then
                        Return True
                    End If
                Else
                    oNewPoint.Y = oPoint.Y - i * increment
                    oNewPoint.X = oPoint.X

                    'place the emboss after setting X and Y
                    SetUpperLeftPoint(oEmboss, oNewPoint)
                    'check new emboss position
                    If CheckTextForInterference(oEmboss) = False Then
                        Return True
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

        'Return False; Emboss could not be placed in the space outside the footprint
        Return False
    End Function


    ''' <summary>
    ''' This must run before any placement. It sets oManifold, which every geometry helper reads,
    ''' resets stampCount and the stored labels, and rebuilds the face boxes and the envelope list that
    ''' CheckTextForInterference tests against.
    ''' </summary>
    Private Sub CollectDataFromManifold(ByVal objManifold As Manifold)


        oManifold = objManifold
        stampCount = 0
        collStampText = Nothing

        'This modified clearance is used to increase the envelop boundary of the footprint

        If objManifold.LengthUnit.Trim.ToUpper = "MM" Or objManifold.LengthUnit.Trim.ToUpper = "MILLIMETER" Or objManifold.LengthUnit.Trim.ToUpper = "MILLIMETERS" Then
            ' The margin removed depends on the unit. It is 0.0254 for a LengthUnit of MM,
            ' MILLIMETER or MILLIMETERS in any case, and 0.001 for any other unit. For example,
            ' clearance 1.5 in millimetres gives 1.4746.
            modifiedClearance = Math.Round(clearance - 0.0254, 4)
        Else
            modifiedClearance = Math.Round(clearance - 0.001, 4)
        End If
        ' Rounded only after modifiedClearance has been taken from the unrounded value. The
        ' placement routines then use this rounded value as their offset from a cavity's edge.
        clearance = Math.Round(clearance, 4)

        'Collect manifold Dimension
        Dim oRectangle As Rectangle

        ' Each face box runs from modifiedClearance to the face size less modifiedClearance, so a
        ' label must stay that far from every block edge. For example, BlockLength 100, BlockWidth
        ' 60 and modifiedClearance 1.4746 give face A the box (1.4746, 1.4746)-(98.5254, 58.5254).
        ManifoldBoundingBoxA = New ManifoldBoundingBox
        ManifoldBoundingBoxA.FaceLocation = FaceLocation.A
        oRectangle = New Rectangle
        oRectangle.minPoint = New Point2D
        oRectangle.minPoint.X = modifiedClearance
        oRectangle.minPoint.Y = modifiedClearance
        oRectangle.maxPoint = New Point2D
        oRectangle.maxPoint.X = EvaluateToDouble(objManifold.BlockLength) - modifiedClearance
        oRectangle.maxPoint.Y = EvaluateToDouble(objManifold.BlockWidth) - modifiedClearance

        ManifoldBoundingBoxA.rectangle = oRectangle

        ' B and F use BlockLength by BlockHeight. GetCenter2D adds BlockHeight to the model Y on
        ' these faces, which moves their centers into this box.
        ManifoldBoundingBoxB = New ManifoldBoundingBox
        ManifoldBoundingBoxB.FaceLocation = FaceLocation.B
        oRectangle = New Rectangle
        oRectangle.minPoint = New Point2D
        oRectangle.minPoint.X = modifiedClearance
        oRectangle.minPoint.Y = modifiedClearance
        oRectangle.maxPoint = New Point2D
        oRectangle.maxPoint.X = EvaluateToDouble(objManifold.BlockLength) - modifiedClearance
        oRectangle.maxPoint.Y = EvaluateToDouble(objManifold.BlockHeight) - modifiedClearance

        ManifoldBoundingBoxB.rectangle = oRectangle

        ManifoldBoundingBoxC = New ManifoldBoundingBox
        ManifoldBoundingBoxC.FaceLocation = FaceLocation.C
        oRectangle = New Rectangle
        oRectangle.minPoint = New Point2D
        oRectangle.minPoint.X = modifiedClearance
        oRectangle.minPoint.Y = modifiedClearance
        oRectangle.maxPoint = New Point2D
        oRectangle.maxPoint.X = EvaluateToDouble(objManifold.BlockLength) - modifiedClearance
        oRectangle.maxPoint.Y = EvaluateToDouble(objManifold.BlockWidth) - modifiedClearance

        ManifoldBoundingBoxC.rectangle = oRectangle

        ' D and E use BlockWidth by BlockHeight, matching GetCenter2D, which unfolds them with the
        ' cavity's model Z as the horizontal coordinate.
        ManifoldBoundingBoxD = New ManifoldBoundingBox
        ManifoldBoundingBoxD.FaceLocation = FaceLocation.D
        oRectangle = New Rectangle
        oRectangle.minPoint = New Point2D
        oRectangle.minPoint.X = modifiedClearance
        oRectangle.minPoint.Y = modifiedClearance
        oRectangle.maxPoint = New Point2D
        oRectangle.maxPoint.X = EvaluateToDouble(objManifold.BlockWidth) - modifiedClearance
        oRectangle.maxPoint.Y = EvaluateToDouble(objManifold.BlockHeight) - modifiedClearance

        ManifoldBoundingBoxD.rectangle = oRectangle

        ManifoldBoundingBoxE = New ManifoldBoundingBox
        ManifoldBoundingBoxE.FaceLocation = FaceLocation.E
        oRectangle = New Rectangle
        oRectangle.minPoint = New Point2D
        oRectangle.minPoint.X = modifiedClearance
        oRectangle.minPoint.Y = modifiedClearance
        oRectangle.maxPoint = New Point2D
        oRectangle.maxPoint.X = EvaluateToDouble(objManifold.BlockWidth) - modifiedClearance
        oRectangle.maxPoint.Y = EvaluateToDouble(objManifold.BlockHeight) - modifiedClearance

        ManifoldBoundingBoxE.rectangle = oRectangle

        ManifoldBoundingBoxF = New ManifoldBoundingBox
        ManifoldBoundingBoxF.FaceLocation = FaceLocation.F
        oRectangle = New Rectangle
        oRectangle.minPoint = New Point2D
        oRectangle.minPoint.X = modifiedClearance
        oRectangle.minPoint.Y = modifiedClearance
        oRectangle.maxPoint = New Point2D
        oRectangle.maxPoint.X = EvaluateToDouble(objManifold.BlockLength) - modifiedClearance
        oRectangle.maxPoint.Y = EvaluateToDouble(objManifold.BlockHeight) - modifiedClearance

        ManifoldBoundingBoxF.rectangle = oRectangle

        'Collect the Footprint Placement
        Dim counters As Integer
        ' Every non-footprint cavity adds a circle. A footprint cavity adds a rectangle only when
        ' its CavityID equals its FootPrintID, so the other cavities of a footprint add nothing.
        ' counters indexes the next free slot, and ReDim Preserve sizes the array to exactly the
        ' entries stored so far.
        For i As Integer = 1 To objManifold.NumberOfCavities
            Dim oCavity As Cavity
            oCavity = objManifold.GetCavity(i)
            If oCavity.IsFootPrint = False Then
                'Orifice Cavity Details are only collected below
                ReDim Preserve collFPBoundingBox(counters)
                collFPBoundingBox(counters).FPID = oCavity.CavityID
                collFPBoundingBox(counters).curveType = CurveType.Circle

                Dim oEnvelopCircle As New Circle
                oEnvelopCircle.centerPoint = GetCenter2D(oCavity, objManifold)
                ' Envelope radius is half the diameter from getDiaOnFace plus modifiedClearance.
                ' For example, diameter 12 with modifiedClearance 1.4746 gives 7.4746.
                oEnvelopCircle.radius = getDiaOnFace(oCavity) / 2 + modifiedClearance

                collFPBoundingBox(counters).Circle = oEnvelopCircle
                collFPBoundingBox(counters).FaceLocation = GetFaceLocation(oCavity.FaceLocation)
                counters += 1
            Else
                'Footprint
                'Collect footprint CavityID and FootPrintID and check if they are same i.e. make sure that Base footprint
                'is being accounted for
                If oCavity.CavityID.Trim.ToUpper = oCavity.FootPrintID.Trim.ToUpper Then

                    ReDim Preserve collFPBoundingBox(counters)
                    collFPBoundingBox(counters).FPID = oCavity.CavityID
                    collFPBoundingBox(counters).curveType = CurveType.Rectangle

                    Dim oEnvelopRect As New Rectangle
                    Dim minPoint As New Point2D
                    Dim maxPoint As New Point2D
                    ' getEnvelopeBoundingBox returns the envelope already rotated, moved to the
                    ' cavity's face position and grown by modifiedClearance on every side.
                    getEnvelopeBoundingBox(oCavity, minPoint, maxPoint)

                    oEnvelopRect.minPoint = minPoint
                    oEnvelopRect.maxPoint = maxPoint
                    collFPBoundingBox(counters).Rectangle = oEnvelopRect
                    collFPBoundingBox(counters).FaceLocation = GetFaceLocation(oCavity.FaceLocation)
                    counters += 1
                End If
            End If
            oCavity = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Reads EnvelopDimensions as ';'-separated tokens: 'A' followed by six numbers describes an
    ''' arc, and 'L' followed by four numbers describes a line. Any other token is passed over. The
    ''' extremes of all segments form a box in the footprint's own frame, which is then turned by
    ''' FPEnvelopeAngle, moved to the cavity center and grown by modifiedClearance. For a
    ''' non-footprint cavity, minPoint and maxPoint are left untouched.
    ''' </summary>
    Private Sub getEnvelopeBoundingBox(ByVal oCavityData As Cavity, ByRef minPoint As Point2D, ByRef maxPoint As Point2D)
        '**************************************************************************
        'since footprints always have envelop dimension, the function directly reads the envelop dimension
        'the function will return the min and max point of the envelop dimension bounding box
        If oCavityData.IsFootPrint = True Then
            Dim oArray() As String
            Dim CurvePts As Point2D
            Dim StartPt As Point2D
            Dim EndPt As Point2D

            Dim MaxX As Double
            Dim MinX As Double
            Dim MaxY As Double
            Dim MinY As Double

            Dim startPt1 As Point2D
            Dim endPt1 As Point2D
            Dim FirstPt As Boolean
            FirstPt = True
            oArray = Split(oCavityData.EnvelopDimensions, ";")

            For j As Integer = 0 To UBound(oArray)
                ' Token comparison is exact and case-sensitive. In this branch the numbers are
                ' converted to Double implicitly; the line branch uses CDbl.
                If oArray(j) = "A" Then
                    'Get Arc Data
                    'First Point
                    CurvePts = New Point2D
                    CurvePts.X = oArray(j + 1)
                    CurvePts.Y = oArray(j + 2)
                    'Start Point
                    StartPt = New Point2D
                    StartPt.X = oArray(j + 3)
                    StartPt.Y = oArray(j + 4)
                    'End Point
                    EndPt = New Point2D
                    EndPt.X = oArray(j + 5)
                    EndPt.Y = oArray(j + 6)
                    ' GetBoundingBoxOfCurve takes the center as its first argument, so the pair at
                    ' j+5, j+6 serves as the arc center, j+1, j+2 as its start and j+3, j+4 as its
                    ' end. The returned points are the arc's min and max corners.
                    GetBoundingBoxOfCurve(EndPt, CurvePts, StartPt, startPt1, endPt1)

                    ' The first segment, whether arc or line, seeds all four extremes, and later
                    ' segments can only widen them.
                    If FirstPt = True Then
                        MinX = startPt1.X
                        MaxX = endPt1.X
                        MinY = startPt1.Y
                        MaxY = endPt1.Y
                        FirstPt = False
                    Else
                        If MinX > startPt1.X Then
                            MinX = startPt1.X
                        End If

                        If MaxX < endPt1.X Then
                            MaxX = endPt1.X
                        End If

                        If MinY > startPt1.Y Then
                            MinY = startPt1.Y
                        End If

                        If MaxY < endPt1.Y Then
                            MaxY = endPt1.Y
                        End If

                    End If
                    ' Together with the loop's own step of one, this moves past the token and its
                    ' six numbers. The line branch skips its four numbers the same way.
                    j = j + 6
                ElseIf oArray(j) = "L" Then
                    'Get Line Data
                    If FirstPt = True Then
                        ' The larger of the two X values at j+1 and j+3 sets MaxX and the smaller
                        ' sets MinX. The Y values at j+2 and j+4 are handled alike.
                        If CDbl(oArray(j + 1)) > CDbl(oArray(j + 3)) Then
                            MinX = CDbl(oArray(j + 3))
                            MaxX = CDbl(oArray(j + 1))
                        Else
                            MinX = CDbl(oArray(j + 1))
                            MaxX = CDbl(oArray(j + 3))
                        End If


                        If CDbl(oArray(j + 2)) > CDbl(oArray(j + 4)) Then
                            MinY = CDbl(oArray(j + 4))
                            MaxY = CDbl(oArray(j + 2))
                        Else
                            MinY = CDbl(oArray(j + 2))
                            MaxY = CDbl(oArray(j + 4))
                        End If

                        FirstPt = False

                    Else

                        If CDbl(oArray(j + 1)) > CDbl(oArray(j + 3)) Then
                            If MinX > CDbl(oArray(j + 3)) Then
                                MinX = CDbl(oArray(j + 3))
                            End If

                            If MaxX < CDbl(oArray(j + 1)) Then
                                MaxX = CDbl(oArray(j + 1))
                            End If

                        Else
                            If MinX > CDbl(oArray(j + 1)) Then
                                MinX = CDbl(oArray(j + 1))
                            End If

                            If MaxX < CDbl(oArray(j + 3)) Then
                                MaxX = CDbl(oArray(j + 3))
                            End If
                        End If


                        If CDbl(oArray(j + 2)) > CDbl(oArray(j + 4)) Then
                            If MinY > CDbl(oArray(j + 4)) Then
                                MinY = CDbl(oArray(j + 4))
                            End If

                            If MaxY < CDbl(oArray(j + 2)) Then
                                MaxY = CDbl(oArray(j + 2))
                            End If
                        Else
                            If MinY > CDbl(oArray(j + 2)) Then
                                MinY = CDbl(oArray(j + 2))
                            End If

                            If MaxY < CDbl(oArray(j + 4)) Then
                                MaxY = CDbl(oArray(j + 4))
                            End If

                        End If

                    End If
                    j = j + 4
                End If
            Next
            ' The angle is rounded to an integer, and only 90, 180 and 270 rotate the box. 90 maps
            ' (x, y) to (-y, x), 270 maps it to (y, -x), and 180 negates both; any other value
            ' leaves the box as is. For example, a box (0,0)-(4,2) at 90 becomes (-2,0)-(0,4).
            Select Case CInt(oCavityData.FPEnvelopeAngle)
                Case 0
                    minPoint.X = MinX
                    minPoint.Y = MinY
                    maxPoint.X = MaxX
                    maxPoint.Y = MaxY
                Case 90
                    minPoint.X = -MaxY
                    minPoint.Y = MinX
                    maxPoint.X = -MinY
                    maxPoint.Y = MaxX
                Case 180
                    minPoint.X = -MaxX
                    minPoint.Y = -MaxY
                    maxPoint.X = -MinX
                    maxPoint.Y = -MinY
                Case 270
                    minPoint.X = MinY
                    minPoint.Y = -MaxX
                    maxPoint.X = MaxY
                    maxPoint.Y = -MinX
                Case Else
                    minPoint.X = MinX
                    minPoint.Y = MinY
                    maxPoint.X = MaxX
                    maxPoint.Y = MaxY
            End Select

            Dim oCenter As Point2D

            ' GetCenter2D reads oManifold, which CollectDataFromManifold assigns before calling
            ' this. If no segment was parsed, the extremes stay 0 and the result is a square of
            ' side twice modifiedClearance around the center.
            oCenter = GetCenter2D(oCavityData, oManifold)
            minPoint.X = oCenter.X + minPoint.X - modifiedClearance
            minPoint.Y = oCenter.Y + minPoint.Y - modifiedClearance
            maxPoint.X = oCenter.X + maxPoint.X + modifiedClearance
            maxPoint.Y = oCenter.Y + maxPoint.Y + modifiedClearance
        End If
    End Sub

    ''' <summary>
    ''' Bounding box of a circular arc. Both endpoints are included exactly, then the arc is sampled
    ''' every whole degree counter-clockwise from the start angle to the end angle, so extremes
    ''' between the endpoints are caught to within one-degree steps. The radius is the distance from
    ''' the center to the start point.
    ''' </summary>
    Private Sub GetBoundingBoxOfCurve(ByVal CenterPt As Point2D, ByVal StartPt As Point2D,
                                           ByVal EndPt As Point2D, ByRef MinPoint As Point2D,
                                           ByRef MaxPoint As Point2D)

        MinPoint = New Point2D
        MinPoint.X = Double.MaxValue
        MinPoint.Y = Double.MaxValue

        MaxPoint = New Point2D
        MaxPoint.X = Double.MinValue
        MaxPoint.Y = Double.MinValue

        Dim radius As Double
        radius = ((CenterPt.X - StartPt.X) ^ 2 + (CenterPt.Y - StartPt.Y) ^ 2) ^ 0.5

        Dim SAngle, EAngle As Double
        ' Atan2 returns -180 to 180 degrees here, and CInt rounds the result to a whole degree.
        SAngle = CInt(Math.Atan2(StartPt.Y - CenterPt.Y, StartPt.X - CenterPt.X) * 180 / Math.PI)
        EAngle = CInt(Math.Atan2(EndPt.Y - CenterPt.Y, EndPt.X - CenterPt.X) * 180 / Math.PI)

        'Incorporate the Start Cordinates in the Box

        If StartPt.X < MinPoint.X Then
            MinPoint.X = StartPt.X
        End If

        If StartPt.Y < MinPoint.Y Then
            MinPoint.Y = StartPt.Y
        End If

        If StartPt.X > MaxPoint.X Then
            MaxPoint.X = StartPt.X
        End If

        If StartPt.Y > MaxPoint.Y Then
            MaxPoint.Y = StartPt.Y
        End If

        'Incorporate the Arc End Cordinates in the Box

        If EndPt.X < MinPoint.X Then
            MinPoint.X = EndPt.X
        End If

        If EndPt.Y < MinPoint.Y Then
            MinPoint.Y = EndPt.Y
        End If

        If EndPt.X > MaxPoint.X Then
            MaxPoint.X = EndPt.X
        End If

        If EndPt.Y > MaxPoint.Y Then
            MaxPoint.Y = EndPt.Y
        End If


        Dim QuadrantStart, QuadrantEnd As Integer
        QuadrantStart = SAngle
        QuadrantEnd = EAngle

        ' Both angles are brought into 0..359, then the end is pushed a full turn ahead when it
        ' does not exceed the start, so the sweep runs counter-clockwise. Equal angles therefore
        ' sweep the whole circle. For example, a start of 300 and an end of 30 become 300 to 390.
        QuadrantStart = QuadrantStart Mod 360
        QuadrantEnd = QuadrantEnd Mod 360

        If QuadrantStart < 0 Then
            QuadrantStart += 360
        End If

        If QuadrantEnd < 0 Then
            QuadrantEnd += 360
        End If

        If QuadrantStart >= QuadrantEnd Then
            QuadrantEnd += 360
        End If


        ' Sweeps of one degree or less keep only the endpoints. For example, center (0,0) with
        ' start (1,0) and end (0,1) samples 0 to 90 degrees, giving the box (0,0)-(1,1).
        If Math.Abs(QuadrantEnd - QuadrantStart) > 1 Then
            For i = QuadrantStart To QuadrantEnd

                Dim CurrentX As Double
                Dim CurrentY As Double

                CurrentX = CenterPt.X + radius * Math.Cos(i * Math.PI / 180)
                CurrentY = CenterPt.Y + radius * Math.Sin(i * Math.PI / 180)

                If CurrentX < MinPoint.X Then
                    MinPoint.X = CurrentX
                End If

                If CurrentY < MinPoint.Y Then
                    MinPoint.Y = CurrentY
                End If

                If CurrentX > MaxPoint.X Then
                    MaxPoint.X = CurrentX
                End If

                If CurrentY > MaxPoint.Y Then
                    MaxPoint.Y = CurrentY
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' A cavity without IsSunCavity reports Circle0Dia. Otherwise the code walks the stepped
    ''' profile from step 0 up to and including LSCircleNumber, comparing OffsetDistance with each
    ''' step's depth. It returns that step's diameter, or inside a tapered section a value
    ''' interpolated between two diameters. Each pass also reads step iAsst + 1, and when no step
    ''' covers the offset the result stays 0.
    ''' </summary>
    Public Function getDiaOnFace(ByVal oCavity As Cavity) As Double
        '*********************************************************
        'Objective

        'This function is to determine the Cavity Diameter at the Free Face
        'Condition 1, Multiple Circle


        '                  B          A                                               '
        '                   +        +      Base Plate                                '
        '           Dia 1    +      +______ Thickness                                 '
        '           Angle 1 +  +    +     _   Dia 0                                    '
        '                  +     +    +  \ Angle 0                                    '
        '                           +    +                                            '
        '                           A`   B`                                           '
        ' In this scenario, Angle 1 would have been selected since it's dia 1 is      '
        ' larger than the Distance between the point and the Base Plate Thickness     '
        ' The selection criteria is "if a point includes the feasible line A-B"      '
        ' 1. for OD Angle 1 - Dia 1 > Angle 0 - Dia 0                                '
        'OD ID Angle 1 - Dia 1 <Angle 0 - Dia 0(Same as feasible line definition)
        'Dia on Free face = Dia 1
        '
        'Condition Offset Point

        '                                                       Offset Point        '
        '                                                            +              '
        '               A            B                               '              '
        ' Dia1  Angle1 +       Dia0  +                             Dia 2+           '
        ' Dia2  Angle2  +  Dia1 angle0+                         angle2 +           '
        '               + Dia2  angle1+                                    +   Dia3 '
        '              A`             B`                            Dia3     +  angle3 '
        'In this scenario the offset line is within the angle 2 - Dia 2
        'So Dia on the Offset point =  Dia 2
        'To find out depth correctly we need to make sure the Offset point intersects
        'a feasible line - the feasible line in this can be A`-B` or B`-Subsequent line
        '*********************************************************

        Dim dblReturnValue As Double

        If oCavity.IsSunCavity = False Then
            dblReturnValue = EvaluateToDouble(oCavity.Circle0Dia)
            Return dblReturnValue
        End If


        Dim noOfAttachments As Short
        noOfAttachments = oCavity.LSCircleNumber
        Dim CumRad As Double
        CumRad = oCavity.OffsetDistance


        Dim PreviousOffsetDepth, AngularThickness As Double
        Dim iAsst As Integer

        For iAsst = 0 To noOfAttachments


            ' Axial length of the taper between step iAsst and the next: half the diameter change
            ' times the cotangent of the step angle. The angle is divided by 57.29578 to turn
            ' degrees into radians for Math.Tan. For example, diameters 20 and 10 at 45 degrees
            ' give 5.
            AngularThickness = ((EvaluateToDouble(oCavity.GetCircleDia(iAsst)) -
                                    EvaluateToDouble(oCavity.GetCircleDia(iAsst + 1))) *
                                cot(EvaluateToDouble(oCavity.GetCircleAngle(iAsst)) / 57.29578)) / 2

            ' Step 0's depth is used as given, while later step depths are measured from
            ' Circle0Depth, so Circle0Depth is added to them.
            If iAsst = 0 Then
                PreviousOffsetDepth = CDbl(oCavity.GetCircleDepth(iAsst))
            Else
                PreviousOffsetDepth = CDbl(oCavity.GetCircleDepth(iAsst)) + CDbl(oCavity.Circle0Depth)
            End If

            ' Up to the step's depth the offset lies on the straight part of this step, so its
            ' full diameter applies.
            If CumRad <= PreviousOffsetDepth Then
                dblReturnValue = EvaluateToDouble(oCavity.GetCircleDia(iAsst))
                Exit For
            Else
                ' Within the taper the diameter falls linearly. For example, depth 8, taper 5,
                ' diameters 20 and 10 and offset 10 give 20 - (10-8)*10/5 = 16. A zero angle
                ' yields a zero taper through cot, so this test fails and the division below never
                ' sees zero.
                If CumRad < PreviousOffsetDepth + Math.Abs(AngularThickness) Then
                    dblReturnValue = (CumRad - PreviousOffsetDepth) * (EvaluateToDouble(oCavity.GetCircleDia(iAsst)) -
                                    EvaluateToDouble(oCavity.GetCircleDia(iAsst + 1))) / AngularThickness
                    dblReturnValue = EvaluateToDouble(oCavity.GetCircleDia(iAsst)) -
                                Math.Abs(dblReturnValue)

                    Exit For

                End If
            End If
        Next

        getDiaOnFace = dblReturnValue

    End Function

    ''' <summary>
    ''' For an orifice whose Free1 names a cavity that GetCavityByCavityID finds, the parent's
    ''' Circle0Dia is used. In every other case, including a blank Free1 or a failed lookup, the
    ''' cavity's own getDiaOnFace is returned.
    ''' </summary>
    Public Function getParentDiaForOrifice(ByVal oCavity As Cavity, ByVal oManifold As Manifold) As Double
        '*********************************************************

        If oCavity.IsOrifice = False Then
            Return getDiaOnFace(oCavity)
        End If

        If oCavity.Free1 Is Nothing Then
            Return getDiaOnFace(oCavity)
        End If

        If oCavity.Free1.Trim = String.Empty Then
            Return getDiaOnFace(oCavity)
        End If

        Dim oParent As Cavity = Nothing

        ' Lookup errors are swallowed so they end in the same fallback as a missing parent.
        Try
            oParent = oManifold.GetCavityByCavityID(oCavity.Free1)
        Catch ex As Exception
        End Try

        If oParent Is Nothing Then
            Return getDiaOnFace(oCavity)
        Else
            Return EvaluateToDouble(oParent.Circle0Dia)
        End If
    End Function


    ''' <summary>
    ''' Maps a trimmed face letter to the enum, ignoring case. Any other string matches no case, and
    ''' the function then returns the enum's default value, FaceLocation.A.
    ''' </summary>
    Private Function GetFaceLocation(ByVal Face As String) As FaceLocation
        Select Case Face.Trim.ToUpper
            Case "A"
                Return FaceLocation.A
            Case "B"
                Return FaceLocation.B
            Case "C"
                Return FaceLocation.C
            Case "D"
                Return FaceLocation.D
            Case "E"
                Return FaceLocation.E
            Case "F"
                Return FaceLocation.F
        End Select
    End Function

    ''' <summary>
    ''' Unfolds the cavity's model center onto its face's 2D frame, using the same sizes as the face
    ''' boxes. For example, face B keeps model X and adds BlockHeight to model Y, so a center at
    ''' (10, -5, z) on a block 20 high maps to (10, 15). GetCenter3D applies the inverse of each
    ''' case, and an unrecognized face leaves (0,0).
    ''' </summary>
    Private Function GetCenter2D(ByVal oCavity As Cavity, ByVal objManifold As Manifold) As Point2D
        Dim oPoint As New Point2D

        Select Case oCavity.FaceLocation.Trim.ToUpper
            Case "A"
                oPoint.X = oCavity.CavityCenterModelCord.X
                oPoint.Y = -oCavity.CavityCenterModelCord.Z
            Case "B"
                oPoint.X = oCavity.CavityCenterModelCord.X
                oPoint.Y = oCavity.CavityCenterModelCord.Y + EvaluateToDouble(objManifold.BlockHeight)
            Case "C"
                oPoint.X = oCavity.CavityCenterModelCord.X
                oPoint.Y = oCavity.CavityCenterModelCord.Z + EvaluateToDouble(objManifold.BlockWidth)
            Case "D"
                oPoint.X = oCavity.CavityCenterModelCord.Z + EvaluateToDouble(objManifold.BlockWidth)
                oPoint.Y = oCavity.CavityCenterModelCord.Y + EvaluateToDouble(objManifold.BlockHeight)
            Case "E"
                oPoint.X = -oCavity.CavityCenterModelCord.Z
                oPoint.Y = oCavity.CavityCenterModelCord.Y + EvaluateToDouble(objManifold.BlockHeight)
            Case "F"
                oPoint.X = -oCavity.CavityCenterModelCord.X + EvaluateToDouble(objManifold.BlockLength)
                oPoint.Y = oCavity.CavityCenterModelCord.Y + EvaluateToDouble(objManifold.BlockHeight)
        End Select

        Return oPoint
    End Function

    ''' <summary>
    ''' Inverse of GetCenter2D for a label origin. The face recorded in the normal vector picks the
    ''' case, and the two face coordinates go back into model axes. The third axis is fixed at that
    ''' face's plane: y 0 for A, z 0 for B, y -BlockHeight for C, x 0 for D, x BlockLength for E and
    ''' z -BlockWidth for F.
    ''' </summary>
    Private Function GetCenter3D(ByVal oEmboss As EmbossText) As Point3D
        Dim oPoint As New Point3D
        Select Case GetFaceFromVector(oEmboss)
            Case FaceLocation.A
                oPoint.x = EvaluateToDouble(oEmboss.OriginX)
                oPoint.y = 0
                oPoint.z = -EvaluateToDouble(oEmboss.OriginY)

            Case FaceLocation.B
                oPoint.x = EvaluateToDouble(oEmboss.OriginX)
                oPoint.y = Math.Round(EvaluateToDouble(oEmboss.OriginY) - EvaluateToDouble(oManifold.BlockHeight), 4)
                oPoint.z = 0

            Case FaceLocation.C
                oPoint.x = EvaluateToDouble(oEmboss.OriginX)
                oPoint.y = -EvaluateToDouble(oManifold.BlockHeight)
                oPoint.z = Math.Round(EvaluateToDouble(oEmboss.OriginY) - EvaluateToDouble(oManifold.BlockWidth), 4)

            Case FaceLocation.D
                oPoint.x = 0
                oPoint.y = Math.Round(EvaluateToDouble(oEmboss.OriginY) - EvaluateToDouble(oManifold.BlockHeight), 4)
                oPoint.z = Math.Round(EvaluateToDouble(oEmboss.OriginX) - EvaluateToDouble(oManifold.BlockWidth), 4)

            Case FaceLocation.E
                oPoint.x = EvaluateToDouble(oManifold.BlockLength)
                oPoint.y = Math.Round(EvaluateToDouble(oEmboss.OriginY) - EvaluateToDouble(oManifold.BlockHeight), 4)
                oPoint.z = -EvaluateToDouble(oEmboss.OriginX)

            Case FaceLocation.F
                oPoint.x = Math.Round(-EvaluateToDouble(oEmboss.OriginX) + EvaluateToDouble(oManifold.BlockLength), 4)
                oPoint.y = Math.Round(EvaluateToDouble(oEmboss.OriginY) - EvaluateToDouble(oManifold.BlockHeight), 4)
                oPoint.z = -EvaluateToDouble(oManifold.BlockWidth)

        End Select
        Return oPoint
    End Function

    ''' <summary>
    ''' Candidates lie one clearance below the cavity's edge, with the label's top edge on that
    ''' line. The first try centers the label under the cavity; the next two end the label at, then
    ''' start it at, the cavity's center X. Two sweeps then step sideways by multiples of the
    ''' clearance, with the anchored upper corner swapped between them. Orifices use the diameter
    ''' from getParentDiaForOrifice.
    ''' </summary>
    Private Function PlaceBelowCavity(ByVal oCavity As Cavity, ByVal oEmboss As EmbossText) As Boolean
        ''***************************************************
        Dim oPoint As New Point2D
        Dim dblRadius As Double
        If oCavity.IsOrifice = True Then
            dblRadius = getParentDiaForOrifice(oCavity, oManifold) / 2
        Else
            dblRadius = getDiaOnFace(oCavity) / 2
        End If

        oPoint = GetCenter2D(oCavity, oManifold)
        ' Half the label width at the current rotation, so anchoring the upper-right corner here
        ' centers the label under the cavity. For example, center X 50 with width 8 gives an
        ' upper-right X of 54.
        oPoint.X = oPoint.X + GetWidth(GetEmbossTextRectangle(oEmboss)) / 2

        oPoint.Y = oPoint.Y - dblRadius - varClearance
        SetUpperRightPoint(oEmboss, oPoint)
        If CheckTextForInterference(oEmboss) = False Then
            Return True
        End If

        oPoint = GetCenter2D(oCavity, oManifold)
        oPoint.Y = oPoint.Y - dblRadius - varClearance
        SetUpperRightPoint(oEmboss, oPoint)
        If CheckTextForInterference(oEmboss) = False Then
            Return True
        End If

        SetUpperLeftPoint(oEmboss, oPoint)
        If CheckTextForInterference(oEmboss) = False Then
            Return True
        End If


        'shift the coordinate
        Dim NewCoord As New Point2D
        ' First sweep: odd i anchors the upper-left corner i clearances right of center, and even
        ' i anchors the upper-right corner i clearances left. With clearance 1 the anchors fall at
        ' +1, -2, +3, -4 up to -10.
        For i As Integer = 1 To 10
            NewCoord.Y = oPoint.Y
            If i Mod 2 = 0 Then
                NewCoord.X = oPoint.X - i * varClearance
                SetUpperRightPoint(oEmboss, NewCoord)

                If CheckTextForInterference(oEmboss) = False Then
                    Return True
                End If
            Else
                NewCoord.X = oPoint.X + i * varClearance
                SetUpperLeftPoint(oEmboss, NewCoord)
                If CheckTextForInterference(oEmboss) = False Then
                    Return True
                End If
            End If
        Next

        ' The second sweep uses the same offsets with the corners swapped, so each label now
        ' extends back across the center line instead of away from it.
        For i As Integer = 1 To 10
            NewCoord.Y = oPoint.Y
            If i Mod 2 = 0 Then
                NewCoord.X = oPoint.X - i * varClearance
                SetUpperLeftPoint(oEmboss, NewCoord)

                If CheckTextForInterference(oEmboss) = False Then
                    Return True
                End If
            Else
                NewCoord.X = oPoint.X + i * varClearance
                SetUpperRightPoint(oEmboss, NewCoord)
                If CheckTextForInterference(oEmboss) = False Then
                    Return True
                End If
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Mirror of PlaceBelowCavity above the cavity. Candidates sit one clearance above the cavity's
    ''' edge with the label's bottom edge on that line, and the lower corners are anchored instead
    ''' of the upper ones.
    ''' </summary>
    Private Function PlaceAboveCavity(ByVal oCavity As Cavity, ByVal oEmboss As EmbossText) As Boolean

        Dim dblRadius As Double
        If oCavity.IsOrifice = True Then
            dblRadius = getParentDiaForOrifice(oCavity, oManifold) / 2
        Else
            dblRadius = getDiaOnFace(oCavity) / 2
        End If

        Dim oPoint As New Point2D
        oPoint = GetCenter2D(oCavity, oManifold)
        oPoint.X = oPoint.X - GetWidth(GetEmbossTextRectangle(oEmboss)) / 2
        oPoint.Y = oPoint.Y + dblRadius + varClearance
        SetLowerLeftPoint(oEmboss, oPoint)
        If CheckTextForInterference(oEmboss) = False Then
            Return True
        End If

        oPoint = GetCenter2D(oCavity, oManifold)
        oPoint.Y = oPoint.Y + dblRadius + varClearance
        SetLowerRightPoint(oEmboss, oPoint)
        If CheckTextForInterference(oEmboss) = False Then
            Return True
        End If

        SetLowerLeftPoint(oEmboss, oPoint)
        If CheckTextForInterference(oEmboss) = False Then
            Return True
        End If


        'shift the coordinate
        Dim NewCoord As New Point2D
        For i As Integer = 1 To 10
            NewCoord.Y = oPoint.Y
            If i Mod 2 = 0 Then
                NewCoord.X = oPoint.X - i * varClearance
                SetLowerRightPoint(oEmboss, NewCoord)
                If CheckTextForInterference(oEmboss) = False Then
                    Return True
                End If
            Else
                NewCoord.X = oPoint.X + i * varClearance
                SetLowerLeftPoint(oEmboss, NewCoord)
                If CheckTextForInterference(oEmboss) = False Then
                    Return True
                End If
            End If
        Next

        For i As Integer = 1 To 10
            NewCoord.Y = oPoint.Y
            If i Mod 2 = 0 Then
                NewCoord.X = oPoint.X - i * varClearance
                SetLowerLeftPoint(oEmboss, NewCoord)
                If CheckTextForInterference(oEmboss) = False Then
                    Return True
                End If
            Else
                NewCoord.X = oPoint.X + i * varClearance
                SetLowerRightPoint(oEmboss, NewCoord)
                If CheckTextForInterference(oEmboss) = False Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Six candidates, all one clearance outside the cavity's edge on the horizontal line through
    ''' its center. On the left, the label's right edge sits on that line: first vertically
    ''' centered, then hanging below the center line, then standing above it. The right side repeats
    ''' this with the label's left edge.
    ''' </summary>
    Private Function PlaceTexttoLeft_Right(ByVal oCavity As Cavity, ByVal oEmboss As EmbossText) As Boolean

        Dim dblRadius As Double
        If oCavity.IsOrifice = True Then
            dblRadius = getParentDiaForOrifice(oCavity, oManifold) / 2
        Else
            dblRadius = getDiaOnFace(oCavity) / 2
        End If

        Dim oPoint As New Point2D
        oPoint = GetCenter2D(oCavity, oManifold)
        oPoint.Y = oPoint.Y - GetHeight(GetEmbossTextRectangle(oEmboss)) / 2
        oPoint.X = oPoint.X - dblRadius - varClearance
        SetLowerRightPoint(oEmboss, oPoint)
        If CheckTextForInterference(oEmboss) = False Then
            Return True
        End If

        oPoint = GetCenter2D(oCavity, oManifold)
        oPoint.X = oPoint.X - dblRadius - varClearance
        SetUpperRightPoint(oEmboss, oPoint)
        If CheckTextForInterference(oEmboss) = False Then
            Return True
        End If

        SetLowerRightPoint(oEmboss, oPoint)
        If CheckTextForInterference(oEmboss) = False Then
            Return True
        End If

        oPoint = GetCenter2D(oCavity, oManifold)
        oPoint.Y = oPoint.Y - GetHeight(GetEmbossTextRectangle(oEmboss)) / 2
        oPoint.X = oPoint.X + dblRadius + varClearance
        SetLowerLeftPoint(oEmboss, oPoint)
        If CheckTextForInterference(oEmboss) = False Then
            Return True
        End If

        oPoint = GetCenter2D(oCavity, oManifold)
        oPoint.X = oPoint.X + dblRadius + varClearance
        SetUpperLeftPoint(oEmboss, oPoint)
        If CheckTextForInterference(oEmboss) = False Then
            Return True
        End If

        SetLowerLeftPoint(oEmboss, oPoint)
        If CheckTextForInterference(oEmboss) = False Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Tries the four diagonal points one clearance outside the cavity's edge at 45, 135, 225 and
    ''' 315 degrees in RotatePoint's sense: lower right, upper right, upper left and lower left. At
    ''' each point the label corner nearest the cavity is anchored, so the label extends away from
    ''' the cavity.
    ''' </summary>
    Private Function PlaceTextWith45degreeIncrement(ByVal oCavity As Cavity, ByVal oEmboss As EmbossText) As Boolean
        '**********************************************************************************************************
        '                                                          MODIFIED
        '                                                             D
        '                                                       +-----+-----+
        '                                                       |           |
        '                                                   O   |           |
        '                                            CENTER +   |  CAVITY   |
        '                                                            OD     +  TEXT_3
        '                                                E  +   |           |+
        '                                                       |           |
        '                                                       |           |
        '                                                       +-----+-----+
        '                                                             D
        '                                                   B      A      C
        '                                                TEXT1 TEXT2 TEXT4
        '**********************************************************************************************************
        Dim dblRadius As Double
        If oCavity.IsOrifice = True Then
            dblRadius = getParentDiaForOrifice(oCavity, oManifold) / 2
        Else
            dblRadius = getDiaOnFace(oCavity) / 2
        End If

        'Center of the circle
        Dim pntCenter As New Point2D
        Dim pntStart As New Point2D
        Dim pntEnd As New Point2D

        pntCenter = GetCenter2D(oCavity, oManifold)
        pntStart.X = pntCenter.X
        pntStart.Y = pntCenter.Y - dblRadius - varClearance
        ' For example, center (0,0), radius 5 and clearance 1 start at (0,-6), and the 45-degree
        ' point falls near (4.2426, -4.2426). The label's upper-left corner goes there, so the
        ' label lies below and to the right.
        pntEnd = RotatePoint(pntCenter, pntStart, 45)
        SetUpperLeftPoint(oEmboss, pntEnd)
        If CheckTextForInterference(oEmboss) = False Then
            Return True
        End If

        pntEnd = RotatePoint(pntCenter, pntStart, 135)
        SetLowerLeftPoint(oEmboss, pntEnd)
        If CheckTextForInterference(oEmboss) = False Then
            Return True
        End If

        pntEnd = RotatePoint(pntCenter, pntStart, 225)
        SetLowerRightPoint(oEmboss, pntEnd)
        If CheckTextForInterference(oEmboss) = False Then
            Return True
        End If

        pntEnd = RotatePoint(pntCenter, pntStart, 315)
        SetUpperRightPoint(oEmboss, pntEnd)
        If CheckTextForInterference(oEmboss) = False Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same four diagonals, but each is widened into a fan: the exact angle first, then 5, 10 and
    ''' 15 degrees to either side with the lower angle tried first. That gives 28 candidates in the
    ''' order 45, 40, 50, 35, 55, 30, 60, then the same around 135, 225 and 315.
    ''' SetAppropriateCornerPoint picks the anchored corner from the angle actually used.
    ''' </summary>
    Private Function PlaceTextWith45degreeIncrementV2(ByVal oCavity As Cavity, ByVal oEmboss As EmbossText) As Boolean
        '**********************************************************************************************************
        '                                                          MODIFIED
        '                                                             D
        '                                                       +-----+-----+
        '                                                       |           |
        '                                                   O   |           |
        '                                            CENTER +   |  CAVITY   |
        '                                                            OD     +  TEXT_3
        '                                                E  +   |           |+
        '                                                       |           |
        '                                                       |           |
        '                                                       +-----+-----+
        '                                                             D
        '                                                   B      A      C
        '                                                TEXT1 TEXT2 TEXT4
        '**********************************************************************************************************
        Dim dblRadius As Double
        If oCavity.IsOrifice = True Then
            dblRadius = getParentDiaForOrifice(oCavity, oManifold) / 2
        Else
            dblRadius = getDiaOnFace(oCavity) / 2
        End If

        'Center of the circle
        Dim pntCenter As New Point2D
        Dim pntStart As New Point2D
        Dim pntEnd As New Point2D

        pntCenter = GetCenter2D(oCavity, oManifold)
        pntStart.X = pntCenter.X
        pntStart.Y = pntCenter.Y - dblRadius - varClearance
        For i As Integer = 45 To 315 Step 90
            For j As Integer = 0 To 15 Step 5
                If j = 0 Then
                    pntEnd = RotatePoint(pntCenter, pntStart, i)
                    SetAppropriateCornerPoint(oEmboss, pntEnd, i)
                    If CheckTextForInterference(oEmboss) = False Then
                        Return True
                    End If
                Else
                    pntEnd = RotatePoint(pntCenter, pntStart, i - j)
                    SetAppropriateCornerPoint(oEmboss, pntEnd, i - j)
                    If CheckTextForInterference(oEmboss) = False Then
                        Return True
                    End If
                    pntEnd = RotatePoint(pntCenter, pntStart, i + j)
                    SetAppropriateCornerPoint(oEmboss, pntEnd, i + j)
                    If CheckTextForInterference(oEmboss) = False Then
                        Return True
                    End If
                End If
            Next
        Next

        Return False
    End Function
    ''' <summary>
    ''' The loop steps one degree at a time from 10 to 350 and anchors the label corner by quadrant:
    ''' upper-left below 90, lower-left below 180, lower-right below 270, and upper-right after
    ''' that. The points within 10 degrees of straight below are never tried.
    ''' </summary>
    Private Function PlaceTextWith10degreeIncrement(ByVal oCavity As Cavity, ByVal oEmboss As EmbossText) As Boolean
        '**********************************************************************************************************
        '                                                          MODIFIED
        '                                                             D
        '                                                       +-----+-----+
        '                                                       |           |
        '                                                   O   |           |
        '                                            CENTER +   |  CAVITY   |
        '                                                            OD     +  TEXT_3
        '                                                E  +   |           |+
        '                                                       |           |
        '                                                       |           |
        '                                                       +-----+-----+
        '                                                             D
        '                                                   B      A      C
        '                                                TEXT1 TEXT2 TEXT4
        '**********************************************************************************************************
        Dim dblRadius As Double
        If oCavity.IsOrifice = True Then
            dblRadius = getParentDiaForOrifice(oCavity, oManifold) / 2
        Else
            dblRadius = getDiaOnFace(oCavity) / 2
        End If

        'Center of the circle
        Dim pntCenter As New Point2D
        Dim pntStart As New Point2D
        Dim pntEnd As New Point2D

        pntCenter = GetCenter2D(oCavity, oManifold)
        pntStart.X = pntCenter.X
        pntStart.Y = pntCenter.Y - dblRadius - varClearance

        For i As Double = 10 To 350 Step 1
            ' Angles landing exactly on 90, 180 or 270 are skipped.
            If (CInt(i) <> 90) And (CInt(i) <> 180) And (CInt(i) <> 270) Then
                pntEnd = RotatePoint(pntCenter, pntStart, i)
                If i < 90 Then
                    SetUpperLeftPoint(oEmboss, pntEnd)
                    If CheckTextForInterference(oEmboss) = False Then
                        Return True
                    End If
                ElseIf i < 180 Then
                    SetLowerLeftPoint(oEmboss, pntEnd)
                    If CheckTextForInterference(oEmboss) = False Then
                        Return True
                    End If
                ElseIf i < 270 Then
                    SetLowerRightPoint(oEmboss, pntEnd)
                    If CheckTextForInterference(oEmboss) = False Then
                        Return True
                    End If
                Else
                    SetUpperRightPoint(oEmboss, pntEnd)
                    If CheckTextForInterference(oEmboss) = False Then
                        Return True
                    End If
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns True when the label at its current origin and rotation is not acceptable, and False
    ''' when the spot is clear. A spot is rejected when the label leaves its face box, overlaps a
    ''' same-face envelope whose FPID differs from its cavity's FootPrintID, or overlaps a stored
    ''' label on the same face. This is why every placement routine accepts a spot on False.
    ''' </summary>
    Private Function CheckTextForInterference(ByVal oEmboss As EmbossText) As Boolean
        CheckTextForInterference = False
        Dim oBoundingBox As ManifoldBoundingBox
        oBoundingBox = GetManifoldBoundingBox(GetFaceFromVector(oEmboss))

        ' The face box is already inset by modifiedClearance, and a label touching its edge still
        ' counts as inside.
        If IsRectangleInsideRectangle(GetEmbossTextRectangle(oEmboss), oBoundingBox.rectangle) = False Then
            'check if newly placed text is inside the boundary box
            Return True
        End If


        ' Each envelope is tested inside its own Try, so an error on one entry, such as a failed
        ' cavity lookup, only leaves that entry out of the decision.
        For i As Integer = LBound(collFPBoundingBox) To UBound(collFPBoundingBox)
            Try
                If collFPBoundingBox(i).FaceLocation = GetFaceFromVector(oEmboss) Then
                    'if the face of the footprint bounding box is same check if it conflicts with any existing footprints

                    If collFPBoundingBox(i).FPID.Trim.ToUpper <> (oManifold.GetCavityByCavityID(oEmboss.AttachedCavityID).FootPrintID.Trim.ToUpper) Then
                        'if footprint id in the bounding box is same as the emboss footprint id then,
                        'the bounding box of the footprint and emboss text might "touch"

                        If collFPBoundingBox(i).curveType = CurveType.Rectangle Then
                            'footprint with envelop dimensions
                            Dim oRect As Rectangle
                            ' Footprint envelopes are rectangles, so a rectangle overlap test
                            ' applies, and touching edges count as overlap.
                            oRect = collFPBoundingBox(i).Rectangle

                            'call function to check intersection of two rectangles
                            If RectangleToRectangleIntersection(GetEmbossTextRectangle(oEmboss), oRect) = True Then
                                Return True
                            End If
                        Else
                            'Condition when envelop dimensions are not specified

                            'Draw a circle of same diameter as of the footprint
                            Dim oCircle As Circle
                            ' A circle envelope meets the label rectangle in one of three ways:
                            ' the circle center lies in the rectangle, a rectangle side crosses
                            ' the circle, or a rectangle corner lies in the circle. The first two
                            ' are checked by CircleToRectangleIntersection and the third by
                            ' IsRectanglePartiallyInsideCircle.
                            oCircle = collFPBoundingBox(i).Circle

                            'call function to find intersection between circle and rectangle
                            If CircleToRectangleIntersection(oCircle, GetEmbossTextRectangle(oEmboss)) = True Or
                                IsRectanglePartiallyInsideCircle(GetEmbossTextRectangle(oEmboss), oCircle) = True Then
                                Return True
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try

        Next i

        ' The label under test is not stored until its placement ends, so it is never compared
        ' with itself.
        If collStampText Is Nothing Then
            Return False
        End If

        'loop between all the stamps that have been placed to ensure that new stamp will not override ( intersect with ) old stamp
        For i As Integer = LBound(collStampText) To UBound(collStampText)
            Try
                ' Labels on other faces live in other face frames and are not compared.
                If GetFaceFromVector(oEmboss) = GetFaceFromVector(collStampText(i)) Then
                    'if both text are on same face then check if bounding rectangle of stamp intersect each other
                    If RectangleToRectangleIntersection(GetEmbossTextRectangle(oEmboss), GetEmbossTextRectangle(collStampText(i))) Then
                        Return True
                    End If
                End If
            Catch ex As Exception
            End Try
        Next i

        Return False
    End Function

    ''' <summary>
    ''' Records the face as a unit normal on the label: A is +Y, B +Z, C -Y, D -X, E +X and F -Z,
    ''' matching the planes GetCenter3D puts each face on. A value matching no face leaves the
    ''' existing normal unchanged.
    ''' </summary>
    Private Sub SetNormalVector(ByRef oEmboss As EmbossText, ByVal Face As FaceLocation)

        Dim objTextVector As New EmbossText.TextVector
        Select Case Face
            Case FaceLocation.A
                objTextVector.X = 0
                objTextVector.Y = 1
                objTextVector.Z = 0
            Case FaceLocation.B
                objTextVector.X = 0
                objTextVector.Y = 0
                objTextVector.Z = 1
            Case FaceLocation.C
                objTextVector.X = 0
                objTextVector.Y = -1
                objTextVector.Z = 0
            Case FaceLocation.D
                objTextVector.X = -1
                objTextVector.Y = 0
                objTextVector.Z = 0
            Case FaceLocation.E
                objTextVector.X = 1
                objTextVector.Y = 0
                objTextVector.Z = 0
            Case FaceLocation.F
                objTextVector.X = 0
                objTextVector.Y = 0
                objTextVector.Z = -1
            Case Else
                Exit Sub
        End Select
        oEmboss.NormalVector = objTextVector
    End Sub

    ''' <summary>
    ''' Rounds each component with CInt and checks X, then Y, then Z, so the first axis whose
    ''' rounded value is 1 or -1 decides the face. A normal with no such component falls through and
    ''' returns the default, FaceLocation.A.
    ''' </summary>
    Private Function GetFaceFromVector(ByVal oEmboss As EmbossText) As FaceLocation
        If CInt(oEmboss.NormalVector.X) = 1 Then
            Return FaceLocation.E
        ElseIf CInt(oEmboss.NormalVector.X) = -1 Then
            Return FaceLocation.D
        ElseIf CInt(oEmboss.NormalVector.Y) = 1 Then
            Return FaceLocation.A
        ElseIf CInt(oEmboss.NormalVector.Y) = -1 Then
            Return FaceLocation.C
        ElseIf CInt(oEmboss.NormalVector.Z) = 1 Then
            Return FaceLocation.B
        ElseIf CInt(oEmboss.NormalVector.Z) = -1 Then
            Return FaceLocation.F
        End If
    End Function

    ''' <summary>
    ''' Returns the face box built by CollectDataFromManifold. The empty box in Case Else has a zero
    ''' rectangle, which no label of nonzero size fits inside.
    ''' </summary>
    Private Function GetManifoldBoundingBox(ByVal face As FaceLocation) As ManifoldBoundingBox
        Select Case face
            Case FaceLocation.A
                Return ManifoldBoundingBoxA
            Case FaceLocation.B
                Return ManifoldBoundingBoxB
            Case FaceLocation.C
                Return ManifoldBoundingBoxC
            Case FaceLocation.D
                Return ManifoldBoundingBoxD
            Case FaceLocation.E
                Return ManifoldBoundingBoxE
            Case FaceLocation.F
                Return ManifoldBoundingBoxF
            Case Else
                Return New ManifoldBoundingBox
        End Select
    End Function

    ''' <summary>
    ''' Rectangle the label covers on its face: TextHeight across, and TextHeight times
    ''' GetTextLength along the reading direction. The origin is the lower-left corner at 0,
    ''' lower-right at 90, upper-right at 180 and upper-left at 270. For example, origin (10,5),
    ''' height 2 and text ABCD (factor 3.25) give (10,5)-(16.5,7) at 0 and (8,5)-(10,11.5) at 90.
    ''' Any other rotation leaves both points at (0,0).
    ''' </summary>
    Private Function GetEmbossTextRectangle(ByVal oEmboss As EmbossText) As Rectangle
        Dim oRect As New Rectangle
        Dim Point1 As New Point2D
        Dim Point2 As New Point2D


        Select Case CShort(oEmboss.Rotation)
            Case (0)
                Point1.X = Math.Round(EvaluateToDouble(oEmboss.OriginX), 4)
                Point1.Y = Math.Round(EvaluateToDouble(oEmboss.OriginY), 4)
                Point2.X = Math.Round(EvaluateToDouble(oEmboss.OriginX) + EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
                Point2.Y = Math.Round(EvaluateToDouble(oEmboss.OriginY) + EvaluateToDouble(oEmboss.TextHeight), 4)
            Case (90)
                Point1.X = Math.Round(EvaluateToDouble(oEmboss.OriginX) - EvaluateToDouble(oEmboss.TextHeight), 4)
                Point1.Y = Math.Round(EvaluateToDouble(oEmboss.OriginY), 4)
                Point2.X = Math.Round(EvaluateToDouble(oEmboss.OriginX), 4)
                Point2.Y = Math.Round(EvaluateToDouble(oEmboss.OriginY) + EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
            Case (180)
                Point1.X = Math.Round(EvaluateToDouble(oEmboss.OriginX) - EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
                Point1.Y = Math.Round(EvaluateToDouble(oEmboss.OriginY) - EvaluateToDouble(oEmboss.TextHeight), 4)
                Point2.X = Math.Round(EvaluateToDouble(oEmboss.OriginX), 4)
                Point2.Y = Math.Round(EvaluateToDouble(oEmboss.OriginY), 4)
            Case (270)
                Point1.X = Math.Round(EvaluateToDouble(oEmboss.OriginX), 4)
                Point1.Y = Math.Round(EvaluateToDouble(oEmboss.OriginY) - EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
                Point2.X = Math.Round(EvaluateToDouble(oEmboss.OriginX) + EvaluateToDouble(oEmboss.TextHeight), 4)
                Point2.Y = Math.Round(EvaluateToDouble(oEmboss.OriginY), 4)
        End Select
        oRect.minPoint = Point1
        oRect.maxPoint = Point2
        Return oRect
    End Function

    ''' <summary>
    ''' Each Set...Point routine inverts GetEmbossTextRectangle: it writes the origin that puts the
    ''' named corner of the label at oPoint for the current rotation, so Rotation must be set first.
    ''' For example, at rotation 180 the origin is the upper-right corner, so it becomes oPoint plus
    ''' the label length in X and the height in Y.
    ''' </summary>
    Private Sub SetLowerLeftPoint(ByRef oEmboss As EmbossText, ByVal oPoint As Point2D)
        Select Case CShort(oEmboss.Rotation)
            Case (0)
                oEmboss.OriginX = oPoint.X.ToString
                oEmboss.OriginY = oPoint.Y.ToString
            Case (90)
                oEmboss.OriginX = Math.Round(oPoint.X + EvaluateToDouble(oEmboss.TextHeight), 4)
                oEmboss.OriginY = oPoint.Y.ToString
            Case (180)
                oEmboss.OriginY = Math.Round(oPoint.Y + EvaluateToDouble(oEmboss.TextHeight), 4)
                oEmboss.OriginX = Math.Round(oPoint.X + EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
            Case (270)
                oEmboss.OriginX = oPoint.X.ToString
                oEmboss.OriginY = Math.Round(oPoint.Y + EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
        End Select
    End Sub

    ''' <summary>
    ''' Maps a RotatePoint angle to the label corner nearest the cavity, and each boundary angle
    ''' belongs to the lower range. Up to 90 degrees the point is below-right of the cavity, so the
    ''' upper-left corner is anchored. Up to 180 it is above-right, so the lower-left corner is
    ''' anchored.
    ''' </summary>
    Private Sub SetAppropriateCornerPoint(ByRef oEmboss As EmbossText, ByVal oPoint As Point2D, ByVal PlacementAngle As Double)
        '**********************************************************************************************************
        'it figures out which corner of the text should a point be associated
        'e.g. lower left corner or lower right corner etc
        '                                              UPPER LEFT      UPPER RIGHT
        '                                                     +-----~-----+
        '                                                       |           |
        '                                                   O   |           |
        '                                            CENTER +   |  CAVITY   |
        '                                                       |    OD     +  TEXT_3
        '                                                E  +   |           |+
        '                                                       |           |
        '                                                       |           |
        '                                                       +-----~-----+
        '                                                             D  LOWER RIGHT
        '                                                   B   ` A ` C
        '                                                TEXT1 TEXT2 TEXT4
        '**********************************************************************************************************

        If PlacementAngle <= 90 Then
            'Upper left corner
            SetUpperLeftPoint(oEmboss, oPoint)
        ElseIf PlacementAngle <= 180 Then
            'lower left
            SetLowerLeftPoint(oEmboss, oPoint)
        ElseIf PlacementAngle <= 270 Then
            ' Between 180 and 270 degrees the point is above-left of the cavity, so the
            ' lower-right corner is anchored and the label extends up and to the left.
            SetLowerRightPoint(oEmboss, oPoint)
        Else
            'upper right corner
            SetUpperRightPoint(oEmboss, oPoint)
        End If
    End Sub

    ''' <summary>
    ''' At rotation 0 the origin is the lower-left corner, so oPoint (20,10) with height 2 gives
    ''' origin (20,8).
    ''' </summary>
    Private Sub SetUpperLeftPoint(ByRef oEmboss As EmbossText, ByVal oPoint As Point2D)
        Select Case CShort(oEmboss.Rotation)
            Case (0)
                oEmboss.OriginX = oPoint.X.ToString
                oEmboss.OriginY = Math.Round(oPoint.Y - EvaluateToDouble(oEmboss.TextHeight), 4)
            Case (90)
                oEmboss.OriginX = Math.Round(oPoint.X + EvaluateToDouble(oEmboss.TextHeight), 4)
                oEmboss.OriginY = Math.Round(oPoint.Y - EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
            Case (180)
                oEmboss.OriginY = oPoint.Y.ToString
                oEmboss.OriginX = Math.Round(oPoint.X + EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
            Case (270)
                oEmboss.OriginY = oPoint.Y.ToString
                oEmboss.OriginX = oPoint.X.ToString
        End Select
    End Sub

    ''' <summary>
    ''' At rotation 0 the origin moves left by the label length, so oPoint (20,10) with height 2 and
    ''' length factor 3.25 gives origin (13.5,10).
    ''' </summary>
    Private Sub SetLowerRightPoint(ByRef oEmboss As EmbossText, ByVal oPoint As Point2D)
        Select Case CShort(oEmboss.Rotation)
            Case (0)
                oEmboss.OriginX = Math.Round(oPoint.X - EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
                oEmboss.OriginY = oPoint.Y.ToString
            Case (90)
                oEmboss.OriginX = oPoint.X.ToString
                oEmboss.OriginY = oPoint.Y.ToString
            Case (180)
                oEmboss.OriginX = oPoint.X.ToString
                oEmboss.OriginY = Math.Round(oPoint.Y + EvaluateToDouble(oEmboss.TextHeight), 4)
            Case (270)
                oEmboss.OriginX = Math.Round(oPoint.X - EvaluateToDouble(oEmboss.TextHeight), 4)
                oEmboss.OriginY = Math.Round(oPoint.Y + EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
        End Select
    End Sub

    ''' <summary>
    ''' At rotation 180 the origin already is the upper-right corner, so oPoint is copied as is. At
    ''' rotation 0 the origin moves back by the length and down by the height.
    ''' </summary>
    Private Sub SetUpperRightPoint(ByRef oEmboss As EmbossText, ByVal oPoint As Point2D)
        Select Case CShort(oEmboss.Rotation)
            Case (0)
                oEmboss.OriginX = Math.Round(oPoint.X - EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
                oEmboss.OriginY = Math.Round(oPoint.Y - EvaluateToDouble(oEmboss.TextHeight), 4)
            Case (90)
                oEmboss.OriginX = oPoint.X.ToString
                oEmboss.OriginY = Math.Round(oPoint.Y - EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
            Case (270)
                oEmboss.OriginX = Math.Round(oPoint.X - EvaluateToDouble(oEmboss.TextHeight), 4)
                oEmboss.OriginY = oPoint.Y.ToString
            Case (180)
                oEmboss.OriginX = oPoint.X.ToString
                oEmboss.OriginY = oPoint.Y.ToString
        End Select
    End Sub

    ''' <summary>
    ''' Absolute difference, so a rectangle with its points swapped still reports a positive size.
    ''' </summary>
    Private Function GetWidth(ByVal oRect As Rectangle) As Double
        Return Math.Abs(oRect.minPoint.X - oRect.maxPoint.X)
    End Function

    Private Function GetHeight(ByVal oRect As Rectangle) As Double
        Return Math.Abs(oRect.minPoint.Y - oRect.maxPoint.Y)
    End Function

    Private Function GetTextLength(ByVal oEmboss As EmbossText) As Double
        If Len(Trim(oEmboss.Text)) > 9 Then
            'in case the text contains many I in it

            If oEmboss.Text.ToUpper.Contains("I") Then
                Dim CountI As Integer = 0
                Try
                    ' The Finally sets the result even if counting throws, using the count reached
                    ' so far, and Exit Function then returns it.
                    For i As Integer = 0 To Len(Trim(oEmboss.Text)) - 1
                        'same calculations as countI also defined in PlaceStamp.vb
                        If Trim(oEmboss.Text).ToUpper.Substring(i, 1) = "I" Then
                            CountI = CountI + 1
                        End If
                    Next
                Catch ex As Exception

                Finally
                    'no better way found to fit elements as text of varying length
                    'final formula found after experiment
                    GetTextLength = (Len(Trim(oEmboss.Text)) - 1.75 - (0.35 * CountI))
                End Try
                Exit Function

            End If

            Return Len(Trim(oEmboss.Text)) - 1.75
        ElseIf Len(Trim(oEmboss.Text)) > 5 Then
            Return Len(Trim(oEmboss.Text)) - 1.25
        ElseIf Len(Trim(oEmboss.Text)) > 3 Then
            Return Len(Trim(oEmboss.Text)) - 0.75
        ElseIf Len(Trim(oEmboss.Text)) > 2 Then
            Return Len(Trim(oEmboss.Text)) - 0.55
        Else
            Return Len(Trim(oEmboss.Text))
        End If
    End Function
End Class
