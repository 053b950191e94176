' Positions emboss text labels on the six faces of a manifold block so each label sits beside its
' cavity without leaving the face or overlapping keep-out areas or labels already placed.
' CollectDataFromManifold must run first: it stores the manifold, derives modifiedClearance, and
' builds one inset rectangle per face plus a keep-out circle or rectangle per cavity or footprint.
' The reposition routines then try rotations 0, 90, 180 and 270 and a fixed series of candidate
' spots, asking CheckTextForInterference about each. Each processed label is appended to
' collStampText so later labels avoid it. Finally every origin is mapped from the face's flat
' layout back to 3D model coordinates.
Option Strict Off
Public Class PositionEmboss
    ''' <summary>
    ''' Clearance between a cavity's rim and its label. The placement routines read this field
    ''' directly. CollectDataFromManifold derives modifiedClearance from it and then rounds it to
    ''' four decimals.
    ''' </summary>
    Private varClearance As Double
    Public Property clearance() As Double
        Get
            Return varClearance
        End Get
        Set(ByVal value As Double)
            varClearance = value
        End Set
    End Property
    ''' <summary>
    ''' Manifold captured by CollectDataFromManifold. GetCenter2D, GetCenter3D, the Place routines
    ''' and CheckTextForInterference read it, so it must be set before any placement call.
    ''' </summary>
    Private oManifold As Manifold
    ''' <summary>
    ''' Equals clearance minus 0.001, or minus 0.0254 (0.001 × 25.4) when LengthUnit names
    ''' millimetres, rounded to four places. It insets the face rectangles and pads the keep-out
    ''' shapes. Because it is slightly smaller than clearance, a label placed exactly clearance from
    ''' a cavity rim lies just outside that cavity's keep-out circle (e.g. a 0.1 gap against a 0.099
    ''' pad). Without that margin the inclusive boundary tests would count the label as touching.
    ''' </summary>
    Private modifiedClearance As Double
    ''' <summary>
    ''' Number of labels stored in collStampText and also the next index to fill.
    ''' CollectDataFromManifold resets it to zero, so ReDim Preserve restarts from index 0 on each
    ''' run.
    ''' </summary>
    Private stampCount As Integer
    ''' <summary>
    ''' Labels already processed in the current run, grown one slot at a time.
    ''' CheckTextForInterference rejects any candidate that overlaps one of these on the same face,
    ''' so processing order decides which labels get the preferred spots.
    ''' </summary>
    Private collStampText As EmbossText()
    ''' <summary>
    ''' Keep-out shapes built by CollectDataFromManifold: a padded circle for each non-footprint
    ''' cavity and a padded envelope rectangle for each footprint's own cavity. Each entry is tagged
    ''' with its face and FPID.
    ''' </summary>
    Private collFPBoundingBox As FPBoundingBox()

    ''' <summary>
    ''' Only RepositionEmbossTextsV2 reads this. When False, every label's TextHeight is overwritten
    ''' with TextSize as a string before any size-dependent placement.
    ''' </summary>
    Public Property UseTextHeightSpecifiedinXML() As Boolean
    Public Property TextSize() As Double

    ''' <summary>
    ''' Cotangent of an angle in radians. A zero input returns 0 instead of dividing by zero. In
    ''' getDiaOnFace that makes the step length 0, so the interpolation branch is never taken for
    ''' that step.
    ''' </summary>
    Private Function cot(ByVal num As Double) As Double
        If num = 0 Then
            Return 0
        End If
        Return 1 / System.Math.Tan(num)
    End Function

#Region "Geometry Functions"
    Public Structure Point3D
        Public x As Double
        Public y As Double
        Public z As Double
    End Structure
    ''' <summary>
    ''' Point on a face's flat layout, where larger Y counts as upper for the corner-setting
    ''' routines and for the text box.
    ''' </summary>
    Public Structure Point2D
        Public X As Double
        Public Y As Double
    End Structure
    ''' <summary>
    ''' Segment between two points; the intersection helpers treat it as bounded by its endpoints,
    ''' not as an infinite line.
    ''' </summary>
    Private Structure Line
        Public Point1 As Point2D
        Public Point2 As Point2D
    End Structure

    Private Structure Circle
        Public centerPoint As Point2D
        Public radius As Double
    End Structure

    ''' <summary>
    ''' Axis-aligned box. Most helpers accept min and max in either order because
    ''' IsInsideCloseRange, GetWidth and GetHeight ignore their order.
    ''' </summary>
    Private Structure Rectangle
        Public minPoint As Point2D
        Public maxPoint As Point2D
    End Structure

    ''' <summary>
    ''' Inclusive on all four edges, so a point on the boundary counts as inside; the range test
    ''' lets the corners be given in either order.
    ''' </summary>
    Private Function IsPointInsideRectangle(ByVal oPoint As Point2D, ByVal oRectangle As Rectangle) As Boolean
        If IsInsideCloseRange(oRectangle.maxPoint.X, oRectangle.minPoint.X, oPoint.X) And _
        IsInsideCloseRange(oRectangle.maxPoint.Y, oRectangle.minPoint.Y, oPoint.Y) Then
            Return True
        End If
        Return False
    End Function

    Private Function IsPointInsideCircle(ByVal oPoint As Point2D, ByVal oCircle As Circle) As Boolean
        Dim dist As Double
        dist = Math.Abs(((oPoint.X - oCircle.centerPoint.X) ^ 2) + ((oPoint.Y - oCircle.centerPoint.Y) ^ 2))
        dist = dist ^ (1 / 2)
        ' Distance and radius are both rounded to five places so a point on the rim within
        ' floating error counts as inside. Example: (3, 4) against radius 5 at the origin gives
        ' distance 5, which is inside.
        If Math.Round(dist, 5) <= Math.Round(oCircle.radius, 5) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Tests all four corners of oRect1 against oRect2. Because both boxes are axis-aligned, four
    ''' inside corners mean the whole box is inside. CheckTextForInterference uses this to keep a
    ''' label within the inset face rectangle.
    ''' </summary>
    Private Function IsRectangleInsideRectangle(ByVal oRect1 As Rectangle, ByVal oRect2 As Rectangle) As Boolean
        Dim oPoint As New Point2D
        oPoint = oRect1.minPoint
        If Not IsPointInsideRectangle(oPoint, oRect2) Then
            Return False
        End If
        oPoint = oRect1.maxPoint
        If Not IsPointInsideRectangle(oPoint, oRect2) Then
            Return False
        End If
        oPoint = oRect1.minPoint
        oPoint.Y = oRect1.maxPoint.Y
        If Not IsPointInsideRectangle(oPoint, oRect2) Then
            Return False
        End If
        oPoint = oRect1.maxPoint
        oPoint.Y = oRect1.minPoint.Y
        If Not IsPointInsideRectangle(oPoint, oRect2) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same four-corner test against a circle. A disc is convex, so having all corners inside means
    ''' the whole rectangle is inside.
    ''' </summary>
    Private Function IsRectangleInsideCircle(ByVal oRect As Rectangle, ByVal oCircle As Circle) As Boolean
        Dim oPoint As New Point2D
        oPoint = oRect.minPoint
        If Not IsPointInsideCircle(oPoint, oCircle) Then
            Return False
        End If
        oPoint = oRect.maxPoint
        If Not IsPointInsideCircle(oPoint, oCircle) Then
            Return False
        End If
        oPoint = oRect.minPoint
        oPoint.Y = oRect.maxPoint.Y
        If Not IsPointInsideCircle(oPoint, oCircle) Then
            Return False
        End If
        oPoint = oRect.maxPoint
        oPoint.Y = oRect.minPoint.Y
        If Not IsPointInsideCircle(oPoint, oCircle) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' True if any corner lies in the circle. A circle that cuts across one edge without covering a
    ''' corner is missed here, which is why CheckTextForInterference also calls
    ''' CircleToRectangleIntersection.
    ''' </summary>
    Private Function IsRectanglePartiallyInsideCircle(ByVal oRect As Rectangle, ByVal oCircle As Circle) As Boolean
        Dim oPoint As New Point2D
        oPoint = oRect.minPoint
        If IsPointInsideCircle(oPoint, oCircle) Then
            Return True
        End If
        oPoint = oRect.maxPoint
        If IsPointInsideCircle(oPoint, oCircle) Then
            Return True
        End If
        oPoint = oRect.minPoint
        oPoint.Y = oRect.maxPoint.Y
        If IsPointInsideCircle(oPoint, oCircle) Then
            Return True
        End If
        oPoint = oRect.maxPoint
        oPoint.Y = oRect.minPoint.Y
        If IsPointInsideCircle(oPoint, oCircle) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Overlap test for two axis-aligned boxes. Containment in either direction covers the case
    ''' where no edges cross. Then each edge of oRect1 (low-Y, low-X, high-Y, high-X) is tested
    ''' against oRect2. Touching edges count as overlap because every sub-test is inclusive.
    ''' </summary>
    Private Function RectangleToRectangleIntersection(ByVal oRect1 As Rectangle, ByVal oRect2 As Rectangle) As Boolean
        If IsRectangleInsideRectangle(oRect1, oRect2) Or IsRectangleInsideRectangle(oRect2, oRect1) Then
            Return True
        End If
        Dim oLine As New Line
        oLine.Point1 = oRect1.minPoint
        oLine.Point2.X = oRect1.maxPoint.X
        oLine.Point2.Y = oRect1.minPoint.Y
        If LineToRectangleIntersection(oLine, oRect2) Then
            Return True
        End If
        oLine.Point1 = oRect1.minPoint
        oLine.Point2.X = oRect1.minPoint.X
        oLine.Point2.Y = oRect1.maxPoint.Y
        If LineToRectangleIntersection(oLine, oRect2) Then
            Return True
        End If
        oLine.Point1 = oRect1.maxPoint
        oLine.Point2.X = oRect1.minPoint.X
        oLine.Point2.Y = oRect1.maxPoint.Y
        If LineToRectangleIntersection(oLine, oRect2) Then
            Return True
        End If
        oLine.Point1 = oRect1.maxPoint
        oLine.Point2.X = oRect1.maxPoint.X
        oLine.Point2.Y = oRect1.minPoint.Y
        If LineToRectangleIntersection(oLine, oRect2) Then
            Return True
        End If


        Return False
    End Function

    ''' <summary>
    ''' True when the circle's center lies in the rectangle or any rectangle edge crosses the rim. A
    ''' rectangle wholly inside the circle crosses no edge and may not contain the center, so
    ''' callers pair this with IsRectanglePartiallyInsideCircle.
    ''' </summary>
    Private Function CircleToRectangleIntersection(ByVal ocircle As Circle, ByVal oRect As Rectangle) As Boolean
        If IsPointInsideRectangle(ocircle.centerPoint, oRect) Then
            Return True
        End If
        Dim oLine As New Line
        oLine.Point1 = oRect.minPoint
        oLine.Point2.X = oRect.maxPoint.X
        oLine.Point2.Y = oRect.minPoint.Y
        If LineToCircleIntersection(oLine, ocircle) Then
            Return True
        End If
        oLine.Point1 = oRect.minPoint
        oLine.Point2.X = oRect.minPoint.X
        oLine.Point2.Y = oRect.maxPoint.Y
        If LineToCircleIntersection(oLine, ocircle) Then
            Return True
        End If
        oLine.Point1 = oRect.maxPoint
        oLine.Point2.X = oRect.minPoint.X
        oLine.Point2.Y = oRect.maxPoint.Y
        If LineToCircleIntersection(oLine, ocircle) Then
            Return True
        End If
        oLine.Point1 = oRect.maxPoint
        oLine.Point2.X = oRect.maxPoint.X
        oLine.Point2.Y = oRect.minPoint.Y
        If LineToCircleIntersection(oLine, ocircle) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Solves |P1 + u·(P2 − P1) − C|² = r² as a·u² + b·u + c = 0 and reports whether a root point
    ''' lies on the segment. Example: segment (0,0)–(10,0), center (5,3), r 5 gives a = 100, b =
    ''' −100, c = 9, d = 6400. The roots are u = 0.9 and 0.1, at x = 9 and x = 1, both on the
    ''' segment, so the result is True.
    ''' </summary>
    Private Function LineToCircleIntersection(ByVal oLine As Line, ByVal oCircle As Circle) As Boolean
        Dim a, b, c, d As Double
        Dim dx As Double = (oLine.Point2.X - oLine.Point1.X)
        Dim dy As Double = (oLine.Point2.Y - oLine.Point1.Y)
        Dim u1, u2, ix1, ix2, iy1, iy2 As Double
        a = dx * dx + dy * dy
        b = 2 * (dx * (oLine.Point1.X - oCircle.centerPoint.X) + dy * (oLine.Point1.Y - oCircle.centerPoint.Y))
        c = (oLine.Point1.X - oCircle.centerPoint.X) * (oLine.Point1.X - oCircle.centerPoint.X) + (oLine.Point1.Y - oCircle.centerPoint.Y) _
                  * (oLine.Point1.Y - oCircle.centerPoint.Y) - oCircle.radius * oCircle.radius
        d = b * b - 4 * a * c
        ' A near-zero a means the segment has no length; a negative discriminant means even the
        ' infinite line misses the circle.
        If a <= 0.0000001 Or d < 0 Then
            Return False
        End If
        ' A discriminant close to zero is treated as tangency with a single root.
        If d <= 0.0000001 Then
            u1 = (-b) / (2 * a)
            ix1 = oLine.Point1.X + u1 * (dx)
            iy1 = oLine.Point1.Y + u1 * (dy)
            If IsInsideCloseRange(oLine.Point1.X, oLine.Point2.X, ix1) And IsInsideCloseRange(oLine.Point1.Y, oLine.Point2.Y, iy1) Then
                Return True
            End If
            Return False
        Else
            u1 = (-b + Math.Sqrt(d)) / (2 * a)
            ix1 = oLine.Point1.X + u1 * (dx)
            iy1 = oLine.Point1.Y + u1 * (dy)

            u2 = (-b - Math.Sqrt(d)) / (2 * a)
            ix2 = oLine.Point1.X + u2 * (dx)
            iy2 = oLine.Point1.Y + u2 * (dy)

            ' Root points are checked against the segment's x and y spans, which for a straight
            ' segment matches 0 ≤ u ≤ 1. A segment lying entirely inside the circle has both roots
            ' outside that span and returns False.
            If IsInsideCloseRange(oLine.Point1.X, oLine.Point2.X, ix1) And IsInsideCloseRange(oLine.Point1.Y, oLine.Point2.Y, iy1) Then
                Return True
            End If
            If IsInsideCloseRange(oLine.Point1.X, oLine.Point2.X, ix2) And IsInsideCloseRange(oLine.Point1.Y, oLine.Point2.Y, iy2) Then
                Return True
            End If
            Return False
        End If
    End Function
    ''' <summary>
    ''' Inclusive test that accepts the bounds in either order. Example: bounds 5 and 2 with value 3
    ''' returns True, and a value equal to either bound also returns True.
    ''' </summary>
    Private Function IsInsideCloseRange(ByVal R1 As Double, ByVal R2 As Double, ByVal CheckValue As Double) As Boolean
        If R1 < R2 Then
            If (R1 <= CheckValue) And (CheckValue <= R2) Then
                Return True
            Else
                Return False
            End If
        Else
            If (R2 <= CheckValue) And (CheckValue <= R1) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Uses slope-intercept form with c = m·x1 − y1, so x = (c2 − c1)/(m2 − m1) is where the two
    ''' lines meet. Only axis-aligned rectangle edges reach this function. Two horizontal edges
    ''' share slope 0 and return False as parallel. A vertical edge gives an infinite or NaN slope,
    ''' which makes x NaN and sends the decision to the NaN branch.
    ''' </summary>
    Private Function LineToLineIntersection(ByVal Line1 As Line, ByVal Line2 As Line) As Boolean
        Dim m1, c1, m2, c2, x, y As Double
        m1 = (Line1.Point2.Y - Line1.Point1.Y) / (Line1.Point2.X - Line1.Point1.X)
        c1 = m1 * Line1.Point1.X - Line1.Point1.Y

        m2 = (Line2.Point2.Y - Line2.Point1.Y) / (Line2.Point2.X - Line2.Point1.X)
        c2 = m2 * Line2.Point1.X - Line2.Point1.Y

        ' Equal finite slopes mean parallel segments, and collinear overlap is left to the
        ' callers' containment and endpoint checks. Two infinite slopes give a NaN or infinite
        ' difference, which fails this test and falls through.
        If Math.Abs(m1 - m2) < 0.00000001 Then
            Return False
        End If

        ' With a vertical segment the intercept is infinite or NaN, so x comes out NaN. The NaN
        ' branch below then decides instead.
        x = (c2 - c1) / (m2 - m1)
        If Double.IsNaN(x) Then
            ' For a vertical Line1, its x must lie in Line2's x span and Line2's first-point y
            ' must lie in Line1's y span. With a horizontal Line2, that first-point y is the whole
            ' line's y, so this is an exact crossing test.
            If Double.IsInfinity(m1) Then
                If IsInsideCloseRange(Line2.Point1.X, Line2.Point2.X, Line1.Point1.X) And (IsInsideCloseRange(Line1.Point1.Y, Line1.Point2.Y, Line2.Point1.Y) Or IsInsideCloseRange(Line1.Point1.Y, Line1.Point2.Y, Line2.Point1.Y)) Then
                    Return True
                End If
            End If
            ' Same check with the roles swapped, for a vertical Line2.
            If Double.IsInfinity(m2) Then
                If IsInsideCloseRange(Line1.Point1.X, Line1.Point2.X, Line2.Point1.X) And (IsInsideCloseRange(Line2.Point1.Y, Line2.Point2.Y, Line1.Point1.Y) Or IsInsideCloseRange(Line2.Point1.Y, Line2.Point2.Y, Line1.Point1.Y)) Then
                    Return True
                End If
            End If
        End If
        ' Ordinary case: the meeting x must fall within both segments' x spans. A NaN x fails
        ' every comparison here, so unresolved vertical cases end as False.
        If IsInsideCloseRange(Line1.Point1.X, Line1.Point2.X, x) And IsInsideCloseRange(Line2.Point1.X, Line2.Point2.X, x) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' A segment meets the box if either endpoint is inside it or it crosses one of the four edges.
    ''' A segment lying wholly inside is caught by the endpoint test.
    ''' </summary>
    Private Function LineToRectangleIntersection(ByVal oLine As Line, ByVal oRect As Rectangle) As Boolean
        If IsPointInsideRectangle(oLine.Point1, oRect) Or IsPointInsideRectangle(oLine.Point2, oRect) Then
            Return True
        End If
        Dim objLine As New Line
        objLine.Point1 = oRect.minPoint
        objLine.Point2.X = oRect.maxPoint.X
        objLine.Point2.Y = oRect.minPoint.Y
        If LineToLineIntersection(objLine, oLine) Then
            Return True
        End If
        objLine.Point1 = oRect.minPoint
        objLine.Point2.X = oRect.minPoint.X
        objLine.Point2.Y = oRect.maxPoint.Y
        If LineToLineIntersection(objLine, oLine) Then
            Return True
        End If
        objLine.Point1 = oRect.maxPoint
        objLine.Point2.X = oRect.minPoint.X
        objLine.Point2.Y = oRect.maxPoint.Y
        If LineToLineIntersection(objLine, oLine) Then
            Return True
        End If
        objLine.Point1 = oRect.maxPoint
        objLine.Point2.X = oRect.maxPoint.X
        objLine.Point2.Y = oRect.minPoint.Y
        If LineToLineIntersection(objLine, oLine) Then
            Return True
        End If
        Return False

    End Function
    ''' <summary>
    ''' The result depends only on the distance from the pivot to PointToRotate. It lies that far
    ''' from the pivot at Angle degrees measured from straight down toward +X: 0 is below, 90 right,
    ''' 180 above and 270 left. Example: pivot (0,0), point (0,−5), angle 45 gives (3.5355,
    ''' −3.5355).
    ''' </summary>
    Private Function RotatePoint(ByVal PivotPoint As Point2D, ByVal PointToRotate As Point2D, ByVal Angle As Double) As Point2D
        Dim dblRadians, dblLength As Double
        Dim oPoint As New Point2D
        dblRadians = Angle * Math.PI / 180
        dblLength = Math.Sqrt(((PivotPoint.X - PointToRotate.X) ^ 2) + ((PivotPoint.Y - PointToRotate.Y) ^ 2))
        oPoint.X = PivotPoint.X + (dblLength * Math.Sin(dblRadians))
        oPoint.Y = PivotPoint.Y - (dblLength * Math.Cos(dblRadians))
        Return oPoint
    End Function
#End Region

    ''' <summary>
    ''' Runs three passes over the labels: order them, place them, then convert origins to 3D.
    ''' Labels are ordered by their cavity's layout position before placement, so collStampText
    ''' fills in a predictable sweep. Prefer45degreePlacement changes the candidate sequence for
    ''' non-footprint cavities so that it starts with the widened diagonal search.
    ''' </summary>
    Public Sub RepositionEmbossTextsV2(ByRef objManifold As Manifold, Optional ByVal Prefer45degreePlacement As Boolean = False)

        ' The Catch only rethrows, so a failure while collecting manifold data aborts the call
        ' before any label moves.
        Try
            CollectDataFromManifold(objManifold)
        Catch ex As Exception
            Throw
        End Try

        Dim oCavity As Cavity
        Dim oEmboss As EmbossText
        Dim i As Integer
        ' Keys are sorted ascending, and that order fixes the sequence in which labels claim
        ' space.
        Dim objSortedList As New SortedList(Of Double, Object)
        Dim oPoint2d As New Point2D
        Dim tempPt As Point2D
        Dim oPoint3d As Point3D
        Try

            For i = 1 To objManifold.NumberOfEmbossText
                oEmboss = objManifold.GetEmbossText(i)
                ' Height is overwritten here and again in the placement pass; the second
                ' assignment also covers labels keyed by the fallback list, whose loop does not
                ' set it.
                If Not UseTextHeightSpecifiedinXML Then
                    oEmboss.TextHeight = TextSize.ToString()
                End If
                oCavity = objManifold.GetCavityByCavityID(oEmboss.AttachedCavityID)
                oPoint2d = New Point2D
                tempPt = New Point2D
                tempPt = New Point2D
                ' Uses the field oManifold, which CollectDataFromManifold has just set to
                ' objManifold.
                oPoint2d = GetCenter2D(oCavity, oManifold)
                ' When the center X is already taken as a key, the code tries the center Y, then X
                ' + Y, then X plus 0.01, 0.06 and so on up to 0.96 (twenty tries). A label that
                ' finds no free key is left out of the list and gets no placement pass, though the
                ' final pass still converts its origin. Because X and Y keys share one list, the
                ' order is only roughly left to right.
                If Not objSortedList.ContainsKey(oPoint2d.X) Then
                    objSortedList.Add(oPoint2d.X, oEmboss)
                Else
                    If Not objSortedList.ContainsKey(oPoint2d.Y) Then
                        objSortedList.Add(oPoint2d.Y, oEmboss)
                    Else
                        If Not objSortedList.ContainsKey((oPoint2d.X + oPoint2d.Y)) Then
                            objSortedList.Add((oPoint2d.X + oPoint2d.Y), oEmboss)
                        Else
                            Dim offset As Double
                            offset = 0.01
                            Do
                                If Not objSortedList.ContainsKey(oPoint2d.X + offset) Then
                                    objSortedList.Add(oPoint2d.X + offset, oEmboss)
                                    Exit Do
                                End If
                                offset = offset + 0.05
                            Loop While (offset <= 1)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any failure while ordering discards the partial list. Every label is then keyed by
            ' its 1-based index, which places them in manifold order.
            objSortedList = Nothing
            objSortedList = New SortedList(Of Double, Object)
            For i = 1 To objManifold.NumberOfEmbossText
                oEmboss = objManifold.GetEmbossText(i)
                objSortedList.Add(i, oEmboss)
            Next
        End Try

        ' For each label, rotations 0, 90, 180 and 270 are tried in turn. Within a rotation the
        ' strategies run in sequence until one returns True, which exits the rotation loop and
        ' keeps that position.
        For i = 0 To objSortedList.Values.Count - 1
            Try
                oEmboss = objSortedList.Values(i)
                If Not UseTextHeightSpecifiedinXML Then
                    oEmboss.TextHeight = TextSize.ToString()
                End If
                oCavity = objManifold.GetCavityByCavityID(oEmboss.AttachedCavityID)
                ' Labels whose cavity is missing are skipped here and in the conversion pass, so
                ' their origins stay as they were.
                If oCavity Is Nothing Then
                    Continue For
                End If
                ' The normal must be set before any placement call, because GetFaceFromVector
                ' reads it to pick the face rectangle and to filter keep-outs and placed labels.
                SetNormalVector(oEmboss, GetFaceLocation(oCavity.FaceLocation))
                Dim Rotation_Counter As Integer
                For Rotation_Counter = 1 To 4
                    ' Rotation is stored as text and parsed with CShort by the corner and box
                    ' routines, so only these four values produce a non-degenerate box.
                    Select Case Rotation_Counter
                        Case 1
                            oEmboss.Rotation = "0"
                        Case 2
                            oEmboss.Rotation = "90"
                        Case 3
                            oEmboss.Rotation = "180"
                        Case 4
                            oEmboss.Rotation = "270"
                    End Select

                    ' Footprint cavities are placed only around their envelope rectangle. On
                    ' failure the origin and rotation are reset and the next rotation is tried.
                    If oCavity.IsFootPrint Then
                        If ProcessEmbossForFootprint(oCavity, oEmboss) Then
                            Exit For
                        Else
                            oEmboss.OriginX = 0
                            oEmboss.OriginY = 0
                            oEmboss.Rotation = "0"
                        End If
                    Else
                        ' With Prefer45degreePlacement, the widened diagonal search and the side
                        ' placements run before below and above. Otherwise the order matches
                        ' RepositionEmbossTexts.
                        If Prefer45degreePlacement Then
                            If PlaceTextWith45degreeIncrementV2(oCavity, oEmboss) Then
                                Exit For
                            End If
                            If PlaceTexttoLeft_Right(oCavity, oEmboss) Then
                                Exit For
                            End If
                            If PlaceBelowCavity(oCavity, oEmboss) Then
                                Exit For
                            End If
                            If PlaceAboveCavity(oCavity, oEmboss) Then
                                Exit For
                            End If
                            If PlaceTextWith10degreeIncrement(oCavity, oEmboss) Then
                                Exit For
                            End If
                            ' Every strategy failed at this rotation, so the label is parked at
                            ' (0,0) with rotation 0 and the loop moves on. After the fourth
                            ' rotation fails, it stays parked there.
                            oEmboss.OriginX = 0
                            oEmboss.OriginY = 0
                            oEmboss.Rotation = "0"
                        Else
                            If PlaceBelowCavity(oCavity, oEmboss) Then
                                Exit For
                            End If
                            If PlaceAboveCavity(oCavity, oEmboss) Then
                                Exit For
                            End If
                            If PlaceTextWith45degreeIncrement(oCavity, oEmboss) Then
                                Exit For
                            End If
                            If PlaceTexttoLeft_Right(oCavity, oEmboss) Then
                                Exit For
                            End If
                            If PlaceTextWith10degreeIncrement(oCavity, oEmboss) Then
                                Exit For
                            End If
                            oEmboss.OriginX = 0
                            oEmboss.OriginY = 0
                            oEmboss.Rotation = "0"
                        End If
                    End If
                Next
                ' Every label that reaches this point is recorded, including one left parked at
                ' (0,0), so later candidates are also tested against that parked box. An exception
                ' earlier in the iteration skips the recording.
                ReDim Preserve collStampText(stampCount)
                collStampText(stampCount) = oEmboss
                stampCount = stampCount + 1
            Catch ex As Exception

            End Try
        Next

        ' Conversion pass in manifold order. Origins computed in the face's 2D layout become model
        ' coordinates through GetCenter3D, which relies on the normal set during placement.
        For i = 1 To objManifold.NumberOfEmbossText
            Try
                oEmboss = objManifold.GetEmbossText(i)
                oCavity = objManifold.GetCavityByCavityID(oEmboss.AttachedCavityID)
                If oCavity Is Nothing Then
                    Continue For
                End If
                oPoint3d = GetCenter3D(oEmboss)

                oEmboss.OriginX = oPoint3d.x.ToString()
                oEmboss.OriginY = oPoint3d.y.ToString()
                oEmboss.OriginZ = oPoint3d.z.ToString()
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same flow as RepositionEmbossTextsV2, with four differences: labels are processed in
    ''' manifold order, TextHeight is left as given, errors from CollectDataFromManifold are
    ''' swallowed, and non-footprint cavities always use the below, above, 45°, sides, fine-sweep
    ''' sequence.
    ''' </summary>
    Public Sub RepositionEmbossTexts(ByRef objManifold As Manifold)
        Try
            ' A failure here is swallowed, so placement then proceeds with whatever shared state
            ' is already present.
            CollectDataFromManifold(objManifold)
        Catch ex As Exception

        End Try

        Dim oCavity As Cavity
        Dim oEmboss As EmbossText
        Dim i As Integer

        For i = 1 To objManifold.NumberOfEmbossText
            Try
                oEmboss = objManifold.GetEmbossText(i)
                oCavity = objManifold.GetCavityByCavityID(oEmboss.AttachedCavityID)
                If oCavity Is Nothing Then
                    Continue For
                End If
                SetNormalVector(oEmboss, GetFaceLocation(oCavity.FaceLocation))
                Dim Rotation_Counter As Integer
                For Rotation_Counter = 1 To 4
                    Select Case Rotation_Counter
                        Case 1
                            oEmboss.Rotation = "0"
                        Case 2
                            oEmboss.Rotation = "90"
                        Case 3
                            oEmboss.Rotation = "180"
                        Case 4
                            oEmboss.Rotation = "270"
                    End Select

                    If oCavity.IsFootPrint Then
                        If ProcessEmbossForFootprint(oCavity, oEmboss) Then
                            Exit For
                        Else
                            oEmboss.OriginX = 0
                            oEmboss.OriginY = 0
                            oEmboss.Rotation = "0"
                        End If
                    Else
                        If PlaceBelowCavity(oCavity, oEmboss) Then
                            Exit For
                        End If
                        If PlaceAboveCavity(oCavity, oEmboss) Then
                            Exit For
                        End If
                        If PlaceTextWith45degreeIncrement(oCavity, oEmboss) Then
                            Exit For
                        End If
                        If PlaceTexttoLeft_Right(oCavity, oEmboss) Then
                            Exit For
                        End If
                        If PlaceTextWith10degreeIncrement(oCavity, oEmboss) Then
                            Exit For
                        End If
                        oEmboss.OriginX = 0
                        oEmboss.OriginY = 0
                        oEmboss.Rotation = "0"
                    End If
                Next
                ReDim Preserve collStampText(stampCount)
                collStampText(stampCount) = oEmboss
                stampCount = stampCount + 1
            Catch ex As Exception

            End Try
        Next

        For i = 1 To objManifold.NumberOfEmbossText
            Try
                oEmboss = objManifold.GetEmbossText(i)
                oCavity = objManifold.GetCavityByCavityID(oEmboss.AttachedCavityID)
                If oCavity Is Nothing Then
                    Continue For
                End If
                Dim oPoint3d As New Point3D
                oPoint3d = GetCenter3D(oEmboss)

                oEmboss.OriginX = oPoint3d.x.ToString()
                oEmboss.OriginY = oPoint3d.y.ToString()
                oEmboss.OriginZ = oPoint3d.z.ToString()
            Catch ex As Exception

            End Try
        Next

    End Sub

#Region "Functions to reposition emboss for Footprint cavities"

    ''' <summary>
    ''' Places a footprint cavity's label against the outside of that footprint's padded envelope
    ''' rectangle, trying the low-Y side, then high-Y, then low-X, then high-X. Each side first
    ''' tries the label centered on that side, then flush to either side of its midpoint, then a
    ''' scan alternating outward in steps of one twentieth of the side. Each side runs in its own
    ''' Try, so an exception there moves on to the next side.
    ''' </summary>
    Private Function ProcessEmbossForFootprint(ByVal oCavity As Cavity, ByVal oEmboss As EmbossText) As Boolean
        Dim oFPBoundingBox As FPBoundingBox
        ' The lookup matches footprint IDs trimmed and case-insensitive. If no entry matches,
        ' oFPBoundingBox keeps its default zero rectangle and the candidates are built around the
        ' layout origin.
        Dim x As Integer = LBound(collFPBoundingBox)
        For x = LBound(collFPBoundingBox) To UBound(collFPBoundingBox)
            If oCavity.FootPrintID.Trim.ToUpper = collFPBoundingBox(x).FPID.Trim.ToUpper Then
                oFPBoundingBox = collFPBoundingBox(x)
                Exit For
            End If
        Next
        Dim increment As Double
        Dim tempPoint As New Point2D

        Dim oPoint As New Point2D
        Try
            'try to place with Top mid section
            tempPoint.X = oFPBoundingBox.Rectangle.minPoint.X + GetWidth(oFPBoundingBox.Rectangle) / 2 - GetWidth(GetEmbossTextRectangle(oEmboss)) / 2
            tempPoint.Y = oFPBoundingBox.Rectangle.minPoint.Y
            SetUpperLeftPoint(oEmboss, tempPoint)
            If Not CheckTextForInterference(oEmboss) Then
                Return True
            End If
            'try to place with Top to middle section
            tempPoint.X = oFPBoundingBox.Rectangle.minPoint.X + GetWidth(oFPBoundingBox.Rectangle) / 2
            ' Putting the upper-right corner at the midpoint places the label just left of center;
            ' the next attempt puts its upper-left corner there, just right of center.
            SetUpperRightPoint(oEmboss, tempPoint)
            If Not CheckTextForInterference(oEmboss) Then
                Return True
            End If
            'try to place with Top to mid-left section
            SetUpperLeftPoint(oEmboss, tempPoint)
            If Not CheckTextForInterference(oEmboss) Then
                Return True
            End If
            'perform a scan operation along the top face
            increment = GetWidth(oFPBoundingBox.Rectangle) / 20
            tempPoint.X = oFPBoundingBox.Rectangle.minPoint.X + GetWidth(oFPBoundingBox.Rectangle) / 2
            tempPoint.Y = oFPBoundingBox.Rectangle.minPoint.Y
            Dim counter As Integer
            For counter = 1 To 9
                If counter Mod 2 = 0 Then
                    oPoint.X = tempPoint.X + (counter * increment)
                    oPoint.Y = tempPoint.Y
                    SetUpperLeftPoint(oEmboss, oPoint)
                    If Not CheckTextForInterference(oEmboss) Then
                        Return True
                    End If
                Else
                    oPoint.X = tempPoint.X - (counter * increment)
                    oPoint.Y = tempPoint.Y
                    SetUpperRightPoint(oEmboss, oPoint)
                    If Not CheckTextForInterference(oEmboss) Then
                        Return True
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

        Try
            'try to place with bottom mid section
            tempPoint.X = oFPBoundingBox.Rectangle.minPoint.X + GetWidth(oFPBoundingBox.Rectangle) / 2 - GetWidth(GetEmbossTextRectangle(oEmboss)) / 2
            ' Same sequence on the high-Y side, with the label's lower edge on maxPoint.Y so it
            ' lies outside the envelope there.
            tempPoint.Y = oFPBoundingBox.Rectangle.maxPoint.Y
            SetLowerLeftPoint(oEmboss, tempPoint)
            If Not CheckTextForInterference(oEmboss) Then
                Return True
            End If
            'try to place with bottom-middle section
            tempPoint.X = oFPBoundingBox.Rectangle.minPoint.X + GetWidth(oFPBoundingBox.Rectangle) / 2
            SetLowerRightPoint(oEmboss, tempPoint)
            If Not CheckTextForInterference(oEmboss) Then
                Return True
            End If
            'try to place with bottom-middle section
            SetLowerLeftPoint(oEmboss, tempPoint)
            If Not CheckTextForInterference(oEmboss) Then
                Return True
            End If
            'perform a scan operation along the bottom face
            increment = GetWidth(oFPBoundingBox.Rectangle) / 20
            tempPoint.X = oFPBoundingBox.Rectangle.minPoint.X + GetWidth(oFPBoundingBox.Rectangle) / 2
            tempPoint.Y = oFPBoundingBox.Rectangle.maxPoint.Y
            Dim counter As Integer
            For counter = 1 To 10
                If counter Mod 2 = 0 Then
                    oPoint.X = tempPoint.X + (counter * increment)
                    oPoint.Y = tempPoint.Y
                    SetLowerLeftPoint(oEmboss, oPoint)
                    If Not CheckTextForInterference(oEmboss) Then
                        Return True
                    End If
                Else
                    oPoint.X = tempPoint.X - (counter * increment)
                    oPoint.Y = tempPoint.Y
                    SetLowerRightPoint(oEmboss, oPoint)
                    If Not CheckTextForInterference(oEmboss) Then
                        Return True
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

        Try
            'try to place with middle-left section
            tempPoint.Y = oFPBoundingBox.Rectangle.minPoint.Y + GetHeight(oFPBoundingBox.Rectangle) / 2 - GetHeight(GetEmbossTextRectangle(oEmboss)) / 2
            tempPoint.X = oFPBoundingBox.Rectangle.minPoint.X
            SetLowerRightPoint(oEmboss, tempPoint)
            If Not CheckTextForInterference(oEmboss) Then
                Return True
            End If
            'try to place at the left side, vertical middle
            tempPoint.Y = oFPBoundingBox.Rectangle.minPoint.Y + GetHeight(oFPBoundingBox.Rectangle) / 2
            SetLowerRightPoint(oEmboss, tempPoint)
            If Not CheckTextForInterference(oEmboss) Then
                Return True
            End If
            'try to place at the left side, vertical middle
            SetUpperRightPoint(oEmboss, tempPoint)
            If Not CheckTextForInterference(oEmboss) Then
                Return True
            End If
            'perform a scan operation along the left face
            increment = GetHeight(oFPBoundingBox.Rectangle) / 20
            tempPoint.Y = oFPBoundingBox.Rectangle.minPoint.Y + GetHeight(oFPBoundingBox.Rectangle) / 2
            tempPoint.X = oFPBoundingBox.Rectangle.minPoint.X
            Dim counter As Integer
            For counter = 1 To 10
                If counter Mod 2 = 0 Then
                    oPoint.Y = tempPoint.Y + (counter * increment)
                    oPoint.X = tempPoint.X
                    SetLowerRightPoint(oEmboss, oPoint)
                    If Not CheckTextForInterference(oEmboss) Then
                        Return True
                    End If
                Else
                    oPoint.Y = tempPoint.Y - (counter * increment)
                    oPoint.X = tempPoint.X
                    SetUpperRightPoint(oEmboss, oPoint)
                    If Not CheckTextForInterference(oEmboss) Then
                        Return True
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

        Try
            'try to place with middle-right section
            tempPoint.Y = oFPBoundingBox.Rectangle.minPoint.Y + GetHeight(oFPBoundingBox.Rectangle) / 2 - GetHeight(GetEmbossTextRectangle(oEmboss)) / 2
            tempPoint.X = oFPBoundingBox.Rectangle.maxPoint.X
            SetLowerLeftPoint(oEmboss, tempPoint)
            If Not CheckTextForInterference(oEmboss) Then
                Return True
            End If
            'try to place at the right side, vertical middle
            tempPoint.Y = oFPBoundingBox.Rectangle.minPoint.Y + GetHeight(oFPBoundingBox.Rectangle) / 2
            SetLowerLeftPoint(oEmboss, tempPoint)
            If Not CheckTextForInterference(oEmboss) Then
                Return True
            End If
            'try to place at the right side, vertical middle
            SetUpperLeftPoint(oEmboss, tempPoint)
            If Not CheckTextForInterference(oEmboss) Then
                Return True
            End If
            'perform a scan operation along the right face
            increment = GetHeight(oFPBoundingBox.Rectangle) / 20
            tempPoint.Y = oFPBoundingBox.Rectangle.minPoint.Y + GetHeight(oFPBoundingBox.Rectangle) / 2
            tempPoint.X = oFPBoundingBox.Rectangle.maxPoint.X
            Dim counter As Integer
            For counter = 1 To 10
                If counter Mod 2 = 0 Then
                    oPoint.Y = tempPoint.Y + (counter * increment)
                    oPoint.X = tempPoint.X
                    SetLowerLeftPoint(oEmboss, oPoint)
                    If Not CheckTextForInterference(oEmboss) Then
                        Return True
                    End If
                Else
                    oPoint.Y = tempPoint.Y - (counter * increment)
                    oPoint.X = tempPoint.X
                    SetUpperLeftPoint(oEmboss, oPoint)
                    If Not CheckTextForInterference(oEmboss) Then
                        Return True
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

        ' No candidate on any side passed CheckTextForInterference.
        Return False

    End Function
#End Region

#Region "Functions to collect data from Manifold Object"
    ''' <summary>
    ''' Inset rectangles for faces A to F, rebuilt on each CollectDataFromManifold call and returned
    ''' by GetManifoldBoundingBox. A label must fit inside its face's rectangle.
    ''' </summary>
    Private ManifoldBoundingBoxA As ManifoldBoundingBox
    Private ManifoldBoundingBoxB As ManifoldBoundingBox
    Private ManifoldBoundingBoxC As ManifoldBoundingBox
    Private ManifoldBoundingBoxD As ManifoldBoundingBox
    Private ManifoldBoundingBoxE As ManifoldBoundingBox
    Private ManifoldBoundingBoxF As ManifoldBoundingBox
    Private Enum FaceLocation
        A
        B
        C
        D
        E
        F
    End Enum
    ''' <summary>
    ''' Says which shape of an FPBoundingBox entry applies: Circle uses the Circle field, Rectangle
    ''' the Rectangle field.
    ''' </summary>
    Private Enum CurveType
        Circle
        Rectangle
    End Enum

    Private Structure ManifoldBoundingBox
        Public rectangle As Rectangle
        Public FaceLocation As FaceLocation
    End Structure
    ''' <summary>
    ''' One keep-out entry, with FPID holding the ID of the cavity that produced it.
    ''' CheckTextForInterference skips the entry whose FPID matches the label's cavity's
    ''' FootPrintID, so a footprint label is not blocked by its own envelope.
    ''' </summary>
    Private Structure FPBoundingBox
        Public FPID As String
        Public FaceLocation As FaceLocation
        Public curveType As CurveType
        Public Circle As Circle
        Public Rectangle As Rectangle
    End Structure
    ''' <summary>
    ''' Prepares all shared state for a placement run and must precede every Place routine and
    ''' CheckTextForInterference.
    ''' </summary>
    Private Sub CollectDataFromManifold(ByVal objManifold As Manifold)
        oManifold = objManifold
        Dim i As Integer
        stampCount = 0
        ' The unit test is trimmed and case-insensitive. Example: clearance 0.1 in a
        ' non-millimetre block gives modifiedClearance 0.099, and clearance 2 in millimetres gives
        ' 1.9746.
        If (objManifold.LengthUnit.Trim.ToUpper = "MM" Or objManifold.LengthUnit.Trim.ToUpper = "MILLIMETER" Or objManifold.LengthUnit.Trim.ToUpper = "MILLIMETERS") Then
            modifiedClearance = Math.Round((clearance - 1 / 1000 * 25.4), 4)
        Else
            modifiedClearance = Math.Round((clearance - 1 / 1000), 4)
        End If
        ' clearance is rounded only after modifiedClearance is derived, so the derivation uses the
        ' unrounded value.
        clearance = Math.Round(clearance, 4)

        Dim FPBoundingBoxCount As Integer
        ' Each face rectangle spans from modifiedClearance to the face's extent minus
        ' modifiedClearance. A and C use BlockLength by BlockWidth, B and F use BlockLength by
        ' BlockHeight, and D and E use BlockWidth by BlockHeight. Example: length 4, width 3 and
        ' inset 0.099 give face A (0.099, 0.099)–(3.901, 2.901).
        ManifoldBoundingBoxA = New ManifoldBoundingBox
        ManifoldBoundingBoxA.FaceLocation = FaceLocation.A
        Dim objRect As New Rectangle
        objRect.minPoint = New Point2D
        objRect.minPoint.X = modifiedClearance
        objRect.minPoint.Y = modifiedClearance
        objRect.maxPoint = New Point2D
        objRect.maxPoint.X = EvaluateToDouble(objManifold.BlockLength) - modifiedClearance
        objRect.maxPoint.Y = EvaluateToDouble(objManifold.BlockWidth) - modifiedClearance
        ManifoldBoundingBoxA.rectangle = objRect

        ManifoldBoundingBoxB = New ManifoldBoundingBox
        ManifoldBoundingBoxB.FaceLocation = FaceLocation.B
        objRect = New Rectangle
        objRect.minPoint = New Point2D
        objRect.minPoint.X = modifiedClearance
        objRect.minPoint.Y = modifiedClearance
        objRect.maxPoint = New Point2D
        objRect.maxPoint.X = EvaluateToDouble(objManifold.BlockLength) - modifiedClearance
        objRect.maxPoint.Y = EvaluateToDouble(objManifold.BlockHeight) - modifiedClearance
        ManifoldBoundingBoxB.rectangle = objRect

        ManifoldBoundingBoxC = New ManifoldBoundingBox
        ManifoldBoundingBoxC.FaceLocation = FaceLocation.C
        objRect = New Rectangle
        objRect.minPoint = New Point2D
        objRect.minPoint.X = modifiedClearance
        objRect.minPoint.Y = modifiedClearance
        objRect.maxPoint = New Point2D
        objRect.maxPoint.X = EvaluateToDouble(objManifold.BlockLength) - modifiedClearance
        objRect.maxPoint.Y = EvaluateToDouble(objManifold.BlockWidth) - modifiedClearance
        ManifoldBoundingBoxC.rectangle = objRect

        ManifoldBoundingBoxD = New ManifoldBoundingBox
        ManifoldBoundingBoxD.FaceLocation = FaceLocation.D
        objRect = New Rectangle
        objRect.minPoint = New Point2D
        objRect.minPoint.X = modifiedClearance
        objRect.minPoint.Y = modifiedClearance
        objRect.maxPoint = New Point2D
        objRect.maxPoint.X = EvaluateToDouble(objManifold.BlockWidth) - modifiedClearance
        objRect.maxPoint.Y = EvaluateToDouble(objManifold.BlockHeight) - modifiedClearance
        ManifoldBoundingBoxD.rectangle = objRect

        ManifoldBoundingBoxE = New ManifoldBoundingBox
        ManifoldBoundingBoxE.FaceLocation = FaceLocation.E
        objRect = New Rectangle
        objRect.minPoint = New Point2D
        objRect.minPoint.X = modifiedClearance
        objRect.minPoint.Y = modifiedClearance
        objRect.maxPoint = New Point2D
        objRect.maxPoint.X = EvaluateToDouble(objManifold.BlockWidth) - modifiedClearance
        objRect.maxPoint.Y = EvaluateToDouble(objManifold.BlockHeight) - modifiedClearance
        ManifoldBoundingBoxE.rectangle = objRect

        ManifoldBoundingBoxF = New ManifoldBoundingBox
        ManifoldBoundingBoxF.FaceLocation = FaceLocation.F
        objRect = New Rectangle
        objRect.minPoint = New Point2D
        objRect.minPoint.X = modifiedClearance
        objRect.minPoint.Y = modifiedClearance
        objRect.maxPoint = New Point2D
        objRect.maxPoint.X = EvaluateToDouble(objManifold.BlockLength) - modifiedClearance
        objRect.maxPoint.Y = EvaluateToDouble(objManifold.BlockHeight) - modifiedClearance
        ManifoldBoundingBoxF.rectangle = objRect

        Dim oCavity As Cavity
        ' A non-footprint cavity gets a circle of its on-face diameter padded by
        ' modifiedClearance. A footprint cavity gets a rectangle only when its CavityID equals its
        ' FootPrintID; other footprint cavities add nothing. The array grows by one slot per entry
        ' via ReDim Preserve.
        For i = 1 To objManifold.NumberOfCavities
            oCavity = objManifold.GetCavity(i)
            If Not oCavity.IsFootPrint Then
                ReDim Preserve collFPBoundingBox(FPBoundingBoxCount)
                collFPBoundingBox(FPBoundingBoxCount).FPID = oCavity.CavityID
                collFPBoundingBox(FPBoundingBoxCount).curveType = CurveType.Circle
                Dim objCircle As New Circle
                objCircle.centerPoint = GetCenter2D(oCavity, objManifold)
                ' Example: a diameter of 0.5 with inset 0.099 gives radius 0.349.
                objCircle.radius = getDiaOnFace(oCavity) / 2 + modifiedClearance
                collFPBoundingBox(FPBoundingBoxCount).Circle = objCircle
                collFPBoundingBox(FPBoundingBoxCount).FaceLocation = GetFaceLocation(oCavity.FaceLocation)
                FPBoundingBoxCount = FPBoundingBoxCount + 1
            ElseIf oCavity.CavityID.Trim.ToUpper = oCavity.FootPrintID.Trim.ToUpper Then
                ReDim Preserve collFPBoundingBox(FPBoundingBoxCount)
                collFPBoundingBox(FPBoundingBoxCount).FPID = oCavity.CavityID
                collFPBoundingBox(FPBoundingBoxCount).curveType = CurveType.Rectangle
                Dim objFPRectangle As New Rectangle
                Dim objPoint, objPoint2 As New Point2D
                getEnvelopeBoundingBox(oCavity, objPoint, objPoint2)
                objFPRectangle.minPoint = objPoint
                objFPRectangle.maxPoint = objPoint2
                collFPBoundingBox(FPBoundingBoxCount).Rectangle = objFPRectangle
                collFPBoundingBox(FPBoundingBoxCount).FaceLocation = GetFaceLocation(oCavity.FaceLocation)
                FPBoundingBoxCount = FPBoundingBoxCount + 1
            End If
            oCavity = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Builds a footprint's layout rectangle from EnvelopDimensions, a semicolon list. An 'A' token
    ''' is followed by six numbers (start x, y, end x, y, center x, y) and an 'L' token by four (x1,
    ''' y1, x2, y2); other tokens are skipped. The extents of all arcs and lines are merged, turned
    ''' by FPEnvelopeAngle, moved to the cavity center and padded by modifiedClearance.
    ''' Non-footprint cavities leave minPoint and maxPoint unchanged.
    ''' </summary>
    Private Sub getEnvelopeBoundingBox(ByVal oCavityData As Cavity, ByRef minPoint As Point2D, ByRef maxPoint As Point2D)
        If oCavityData.IsFootPrint Then
            Dim bFirstValue As Boolean = True
            Dim IsMinXScanfromStartPt As Boolean = True
            Dim IsMaxXScanfromStartPt As Boolean = True
            Dim minx As Double
            Dim maxx As Double
            Dim IsMinYScanfromStartPt As Boolean = True
            Dim IsMaxYScanfromStartPt As Boolean = True
            Dim miny As Double
            Dim maxy As Double
            Dim splitstr() As String = Split(oCavityData.EnvelopDimensions, ";")
            For i As Integer = 0 To UBound(splitstr)
                If splitstr(i) = "A" Then
                    Dim objPointStart As Point2D
                    objPointStart = New Point2D
                    objPointStart.X = CDbl(splitstr(i + 1))
                    objPointStart.Y = CDbl(splitstr(i + 2))
                    Dim objPointEnd, objEndPointMinusOne As Point2D
                    objPointEnd = New Point2D
                    objPointEnd.X = CDbl(splitstr(i + 3))
                    objPointEnd.Y = CDbl(splitstr(i + 4))
                    objEndPointMinusOne = New Point2D
                    objEndPointMinusOne.X = CDbl(splitstr(i + 5))
                    objEndPointMinusOne.Y = CDbl(splitstr(i + 6))
                    ' minPoint and maxPoint serve as scratch output for the arc's box; their final
                    ' values are assigned after the loop.
                    GetBoundingBoxOfCurve(objEndPointMinusOne, objPointStart, objPointEnd, minPoint, maxPoint)
                    If bFirstValue Then
                        IsMinXScanfromStartPt = True
                        IsMaxXScanfromStartPt = True
                        minx = minPoint.X
                        maxx = maxPoint.X
                        IsMinYScanfromStartPt = True
                        IsMaxYScanfromStartPt = True
                        miny = minPoint.Y
                        maxy = maxPoint.Y
                        bFirstValue = False
                    Else
                        If minx > minPoint.X Then
                            minx = minPoint.X
                            IsMinXScanfromStartPt = True
                        End If
                        If maxx < maxPoint.X Then
                            maxx = maxPoint.X
                            IsMaxXScanfromStartPt = True
                        End If
                        If miny > minPoint.Y Then
                            miny = minPoint.Y
                            IsMinYScanfromStartPt = True
                        End If
                        If maxy < maxPoint.Y Then
                            maxy = maxPoint.Y
                            IsMaxYScanfromStartPt = True
                        End If
                    End If
                    ' Skips the six numbers just read; the For increment then lands on the next
                    ' token.
                    i = i + 6
                ElseIf splitstr(i) = "L" Then
                    ' The first entry initialises the running extents from the line's two ends;
                    ' later entries can only widen them.
                    If bFirstValue Then
                        IsMinXScanfromStartPt = False
                        IsMaxXScanfromStartPt = False
                        If CDbl(splitstr(i + 1)) > CDbl(splitstr(i + 3)) Then
                            minx = CDbl(splitstr(i + 3))
                            maxx = CDbl(splitstr(i + 1))
                        Else
                            minx = CDbl(splitstr(i + 1))
                            maxx = CDbl(splitstr(i + 3))
                        End If
                        IsMinYScanfromStartPt = False
                        IsMaxYScanfromStartPt = False
                        If CDbl(splitstr(i + 2)) > CDbl(splitstr(i + 4)) Then
                            miny = CDbl(splitstr(i + 4))
                            maxy = CDbl(splitstr(i + 2))
                        Else
                            miny = CDbl(splitstr(i + 2))
                            maxy = CDbl(splitstr(i + 4))
                        End If
                        bFirstValue = False
                    Else
                        If (CDbl(splitstr(i + 1)) > CDbl(splitstr(i + 3))) Then
                            If (minx > CDbl(splitstr(i + 3))) Then
                                minx = CDbl(splitstr(i + 3))
                                IsMinXScanfromStartPt = False
                            End If
                            If (maxx < CDbl(splitstr(i + 1))) Then
                                maxx = CDbl(splitstr(i + 1))
                                IsMaxXScanfromStartPt = False
                            End If
                        Else
                            If (minx > CDbl(splitstr(i + 1))) Then
                                minx = CDbl(splitstr(i + 1))
                                IsMinXScanfromStartPt = False
                            End If
                            If (maxx < CDbl(splitstr(i + 3))) Then
                                maxx = CDbl(splitstr(i + 3))
                                IsMaxXScanfromStartPt = False
                            End If
                        End If

                        If (CDbl(splitstr(i + 2)) > CDbl(splitstr(i + 4))) Then
                            If (miny > CDbl(splitstr(i + 4))) Then
                                miny = CDbl(splitstr(i + 4))
                                IsMinYScanfromStartPt = False
                            End If
                            If (maxy < CDbl(splitstr(i + 2))) Then
                                maxy = CDbl(splitstr(i + 2))
                                IsMaxYScanfromStartPt = False
                            End If
                        Else
                            If (miny > CDbl(splitstr(i + 2))) Then
                                miny = CDbl(splitstr(i + 2))
                                IsMinYScanfromStartPt = False
                            End If
                            If (maxy < CDbl(splitstr(i + 4))) Then
                                maxy = CDbl(splitstr(i + 4))
                                IsMaxYScanfromStartPt = False
                            End If
                        End If
                    End If
                    ' Skips the four numbers just read so the next iteration starts at the
                    ' following token.
                    i = i + 4
                End If
            Next
            ' CInt rounds the angle first, so 89.6 counts as 90. Angles other than 0, 90, 180 and
            ' 270 leave the envelope unturned. Each case maps the box through a quarter turn; e.g.
            ' 90 sends (x, y) to (−y, x), so x spans −maxy to −miny.
            Select Case CInt(oCavityData.FPEnvelopeAngle)
                Case 0
                    minPoint.X = minx
                    minPoint.Y = miny
                    maxPoint.X = maxx
                    maxPoint.Y = maxy
                Case 90
                    minPoint.X = -maxy
                    minPoint.Y = minx
                    maxPoint.X = -miny
                    maxPoint.Y = maxx
                Case 180
                    minPoint.X = -maxx
                    minPoint.Y = -maxy
                    maxPoint.X = -minx
                    maxPoint.Y = -miny
                Case 270
                    minPoint.X = miny
                    minPoint.Y = -maxx
                    maxPoint.X = maxy
                    maxPoint.Y = -minx
                Case Else
                    minPoint.X = minx
                    minPoint.Y = miny
                    maxPoint.X = maxx
                    maxPoint.Y = maxy
            End Select

            ' Example: an envelope with x −1..1 and y −0.5..0.5 at angle 90 becomes x −0.5..0.5, y
            ' −1..1. With center (5, 3) and inset 0.099 the result is (4.401, 1.901)–(5.599,
            ' 4.099). An envelope with no tokens yields just the center ± inset.
            Dim tempPt As Point2D = GetCenter2D(oCavityData, oManifold)
            minPoint.X = tempPt.X + minPoint.X - modifiedClearance
            minPoint.Y = tempPt.Y + minPoint.Y - modifiedClearance
            maxPoint.X = tempPt.X + maxPoint.X + modifiedClearance
            maxPoint.Y = tempPt.Y + maxPoint.Y + modifiedClearance
        End If
        Return
    End Sub

    ''' <summary>
    ''' Box of a circular arc running counterclockwise (atan2 sense) from StartPt to EndPt around
    ''' CenterPt, with the radius taken from the start point. The arc is sampled at every whole
    ''' degree of the sweep. That sampling reaches the circle's axis extremes at 0, 90, 180 and 270
    ''' whenever they fall inside the sweep.
    ''' </summary>
    Private Sub GetBoundingBoxOfCurve(ByVal CenterPt As Point2D, ByVal StartPt As Point2D, ByVal EndPt As Point2D, ByRef MinPoint As Point2D, ByRef MaxPoint As Point2D)
        MinPoint = New Point2D
        MinPoint.X = Double.MaxValue
        MinPoint.Y = Double.MaxValue
        MaxPoint = New Point2D
        MaxPoint.X = Double.MinValue
        MaxPoint.Y = Double.MinValue

        Dim dblRadius, dblStartAngle, dblendAngle, dblX, dblY As Double
        Dim intStartAngle, intEndAngle As Integer

        dblRadius = Math.Pow(((CenterPt.X - StartPt.X) ^ 2 + (CenterPt.Y - StartPt.Y) ^ 2), 0.5)
        ' Both angles are rounded to whole degrees by CInt, so sampling starts and ends on integer
        ' degrees.
        dblStartAngle = CInt(System.Math.Atan2(StartPt.Y - CenterPt.Y, StartPt.X - CenterPt.X) * 180 / Math.PI)
        dblendAngle = CInt(Math.Atan2(EndPt.Y - CenterPt.Y, EndPt.X - CenterPt.X) * 180 / Math.PI)
        ' The exact start and end points seed the box, since the rounded sample angles may not
        ' land on them.
        If (StartPt.X < MinPoint.X) Then
            MinPoint.X = StartPt.X
        End If
        If (StartPt.Y < MinPoint.Y) Then
            MinPoint.Y = StartPt.Y
        End If
        If (StartPt.X > MaxPoint.X) Then
            MaxPoint.X = StartPt.X
        End If
        If (StartPt.Y > MaxPoint.Y) Then
            MaxPoint.Y = StartPt.Y
        End If
        If (EndPt.X < MinPoint.X) Then
            MinPoint.X = EndPt.X
        End If
        If (EndPt.Y < MinPoint.Y) Then
            MinPoint.Y = EndPt.Y
        End If
        If (EndPt.X > MaxPoint.X) Then
            MaxPoint.X = EndPt.X
        End If
        If (EndPt.Y > MaxPoint.Y) Then
            MaxPoint.Y = EndPt.Y
        End If
        intStartAngle = dblStartAngle
        intEndAngle = dblendAngle
        intStartAngle = (intStartAngle) Mod (360)
        intEndAngle = (intEndAngle) Mod (360)
        If (intStartAngle < 0) Then
            intStartAngle = intStartAngle + 360
        End If
        If (intEndAngle < 0) Then
            intEndAngle = intEndAngle + 360
        End If
        ' A start at or past the end means the sweep wraps through 0, so 360 is added; equal
        ' angles therefore give a full circle. Example: start (1,0) and end (0,1) about the origin
        ' give 0 to 90 and box (0,0)–(1,1).
        If (intStartAngle >= intEndAngle) Then
            intEndAngle = intEndAngle + 360
        End If
        ' Sweeps of one degree or less keep just the endpoint box.
        If Math.Abs((intEndAngle - intStartAngle)) > 1 Then
            For i As Integer = intStartAngle To intEndAngle
                dblX = CenterPt.X + (dblRadius * Math.Cos(i * Math.PI / 180))
                dblY = CenterPt.Y + (dblRadius * Math.Sin(i * Math.PI / 180))
                If (dblX < MinPoint.X) Then
                    MinPoint.X = dblX
                End If
                If (dblY < MinPoint.Y) Then
                    MinPoint.Y = dblY
                End If
                If (dblX > MaxPoint.X) Then
                    MaxPoint.X = dblX
                End If
                If (dblY > MaxPoint.Y) Then
                    MaxPoint.Y = dblY
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the cavity's diameter where it meets the face. A plain cavity returns Circle0Dia. A
    ''' stepped cavity walks its circles: each step is a flat depth followed by a cone of axial
    ''' length (dia_i − dia_i+1)·cot(angle_i)/2. An OffsetDistance within the flat part returns that
    ''' step's diameter, within the cone it is interpolated, and beyond every step the function
    ''' returns 0.
    ''' </summary>
    Public Function getDiaOnFace(ByVal oCavity As Cavity) As Double
        Dim dblStepLength As Double

        Dim m_LSCircleNumber As Integer
        Dim m_OffsetDistance As Double
        Dim i As Integer

        Dim dblStepDepth As Double
        If Not oCavity.IsSunCavity Then
            Return EvaluateToDouble(oCavity.Circle0Dia)
        Else
            m_LSCircleNumber = CShort(oCavity.LSCircleNumber)
            m_OffsetDistance = CDbl(oCavity.OffsetDistance)
            ' The loop reads circle i + 1 on every pass, so LSCircleNumber + 2 diameters are
            ' consulted.
            For i = 0 To m_LSCircleNumber
                ' The angle is in degrees; dividing by 57.29578 converts it to radians for cot.
                dblStepLength = ((EvaluateToDouble(oCavity.GetCircleDia(i)) - EvaluateToDouble(oCavity.GetCircleDia(i + 1))) * cot(EvaluateToDouble(oCavity.GetCircleAngle(i)) / 57.29578)) / 2
                If i = 0 Then
                    dblStepDepth = CDbl(oCavity.GetCircleDepth(i))
                Else
                    ' Depths after the first step are measured from Circle0Depth, so it is added
                    ' back here.
                    dblStepDepth = CDbl(oCavity.GetCircleDepth(i)) + CDbl(oCavity.Circle0Depth)
                End If
                If m_OffsetDistance <= dblStepDepth Then
                    getDiaOnFace = EvaluateToDouble(oCavity.GetCircleDia(i))
                    Return getDiaOnFace
                ElseIf m_OffsetDistance < dblStepDepth + Math.Abs(dblStepLength) Then
                    ' Example: diameters 10 then 6 with a 45° angle give step length 2. With step
                    ' depth 3 and offset 4, the result is 10 − |1 × 4 / 2| = 8.
                    getDiaOnFace = (m_OffsetDistance - dblStepDepth) * (EvaluateToDouble(oCavity.GetCircleDia(i)) - EvaluateToDouble(oCavity.GetCircleDia(i + 1))) / dblStepLength
                    getDiaOnFace = EvaluateToDouble(oCavity.GetCircleDia(i)) - Math.Abs(getDiaOnFace)
                    Return getDiaOnFace

                End If
            Next
        End If

    End Function
    ''' <summary>
    ''' For an orifice whose Free1 names another cavity, returns that cavity's Circle0Dia, so labels
    ''' are spaced from it. Every other case, including a blank Free1 or a failed lookup, falls back
    ''' to getDiaOnFace.
    ''' </summary>
    Public Function getParentDiaForOrifice(ByVal oCavity As Cavity, ByVal oManifold As Manifold) As Double
        If Not oCavity.IsOrifice Then
            Return getDiaOnFace(oCavity)
        End If
        If oCavity.Free1 Is Nothing Then
            Return getDiaOnFace(oCavity)
        End If
        If oCavity.Free1.Trim = String.Empty Then
            Return getDiaOnFace(oCavity)
        End If
        Dim BoringCavity As Cavity = Nothing
        Try
            ' A lookup exception is swallowed and then handled like a missing cavity.
            BoringCavity = oManifold.GetCavityByCavityID(oCavity.Free1)
        Catch ex As Exception
        End Try
        If BoringCavity Is Nothing Then
            Return getDiaOnFace(oCavity)
        End If
        Return EvaluateToDouble(BoringCavity.Circle0Dia)
    End Function
#End Region

#Region "General Functions"
    ''' <summary>
    ''' Maps a trimmed, case-insensitive face letter to the enum. Any other text falls out of the
    ''' Select, and the function returns the enum default, A.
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
    ''' Projects the cavity center onto its face's flat layout: A (x, −z), B (x, y + H), C (x, z +
    ''' W), D (z + W, y + H), E (−z, y + H), F (L − x, y + H). Here L, W and H are BlockLength,
    ''' BlockWidth and BlockHeight. An unknown face leaves (0, 0), and GetCenter3D applies the
    ''' inverse mapping.
    ''' </summary>
    Private Function GetCenter2D(ByVal oCavity As Cavity, ByVal objManifold As Manifold) As Point2D
        Dim oPoint As New Point2D
        oPoint = New Point2D
        Select Case oCavity.FaceLocation.Trim.ToUpper
            Case "A"
                oPoint.X = oCavity.CavityCenterModelCord.X
                oPoint.Y = -(oCavity.CavityCenterModelCord.Z)
            Case "B"
                oPoint.X = oCavity.CavityCenterModelCord.X
                oPoint.Y = oCavity.CavityCenterModelCord.Y + EvaluateToDouble(objManifold.BlockHeight)
            Case "C"
                oPoint.X = oCavity.CavityCenterModelCord.X
                oPoint.Y = oCavity.CavityCenterModelCord.Z + EvaluateToDouble(objManifold.BlockWidth)
            Case "D"
                oPoint.X = oCavity.CavityCenterModelCord.Z + EvaluateToDouble(objManifold.BlockWidth)
                oPoint.Y = (oCavity.CavityCenterModelCord.Y + EvaluateToDouble(objManifold.BlockHeight))
            Case "E"
                oPoint.X = (-oCavity.CavityCenterModelCord.Z)
                oPoint.Y = oCavity.CavityCenterModelCord.Y + EvaluateToDouble(objManifold.BlockHeight)
            Case "F"
                oPoint.X = (-oCavity.CavityCenterModelCord.X + EvaluateToDouble(objManifold.BlockLength))
                oPoint.Y = (oCavity.CavityCenterModelCord.Y + EvaluateToDouble(objManifold.BlockHeight))

        End Select
        Return oPoint
    End Function
    ''' <summary>
    ''' Inverse of GetCenter2D for a label origin, with the face read from the normal vector. It
    ''' also fixes the face's own coordinate: A y = 0, B z = 0, C y = −H, D x = 0, E x = L, F z =
    ''' −W. Example on face B with BlockHeight 3: layout origin (1, 2.5) becomes (1, −0.5, 0).
    ''' </summary>
    Private Function GetCenter3D(ByVal oEmboss As EmbossText) As Point3D
        Dim oPoint As New Point3D
        oPoint = New Point3D
        Select Case GetFaceFromVector(oEmboss)
            Case FaceLocation.A
                oPoint.x = EvaluateToDouble(oEmboss.OriginX)
                oPoint.y = 0
                oPoint.z = -EvaluateToDouble(oEmboss.OriginY)
            Case FaceLocation.B
                oPoint.x = EvaluateToDouble(oEmboss.OriginX)
                oPoint.y = Math.Round((EvaluateToDouble(oEmboss.OriginY) - EvaluateToDouble(oManifold.BlockHeight)), 4)
                oPoint.z = 0
            Case FaceLocation.C
                oPoint.x = EvaluateToDouble(oEmboss.OriginX)
                oPoint.y = -EvaluateToDouble(oManifold.BlockHeight)
                oPoint.z = Math.Round((EvaluateToDouble(oEmboss.OriginY) - EvaluateToDouble(oManifold.BlockWidth)), 4)
            Case FaceLocation.D
                oPoint.x = 0
                oPoint.y = Math.Round((EvaluateToDouble(oEmboss.OriginY) - EvaluateToDouble(oManifold.BlockHeight)), 4)
                oPoint.z = Math.Round((EvaluateToDouble(oEmboss.OriginX) - EvaluateToDouble(oManifold.BlockWidth)), 4)
            Case FaceLocation.E
                oPoint.x = (EvaluateToDouble(oManifold.BlockLength))
                oPoint.y = Math.Round(EvaluateToDouble(oEmboss.OriginY) - EvaluateToDouble(oManifold.BlockHeight), 4)
                oPoint.z = (-EvaluateToDouble(oEmboss.OriginX))
            Case FaceLocation.F
                oPoint.x = Math.Round((-EvaluateToDouble(oEmboss.OriginX) + EvaluateToDouble(oManifold.BlockLength)), 4)
                oPoint.y = Math.Round(EvaluateToDouble(oEmboss.OriginY) - EvaluateToDouble(oManifold.BlockHeight), 4)
                oPoint.z = -EvaluateToDouble(oManifold.BlockWidth)

        End Select
        Return oPoint
    End Function

#End Region

#Region "Text Placement at Co-ordinate Functions"
    ''' <summary>
    ''' Tries positions with the label's upper edge dia/2 + clearance below the cavity center. It
    ''' tries centered first, then flush to either side of the center line, then two sideways scans.
    ''' Orifices use the diameter from getParentDiaForOrifice.
    ''' </summary>
    Private Function PlaceBelowCavity(ByVal oCavity As Cavity, ByVal oEmboss As EmbossText) As Boolean
        Dim dblDiaOnFace As Double
        If oCavity.IsOrifice Then
            dblDiaOnFace = getParentDiaForOrifice(oCavity, oManifold)
        Else
            dblDiaOnFace = getDiaOnFace(oCavity)
        End If
        Dim oPoint, oTempPoint As New Point2D
        oTempPoint = New Point2D
        oTempPoint = GetCenter2D(oCavity, oManifold)
        ' Putting the upper-right corner at center + half the label width centers the label under
        ' the cavity.
        oTempPoint.X = oTempPoint.X + GetWidth(GetEmbossTextRectangle(oEmboss)) / 2
        oTempPoint.Y = oTempPoint.Y - (dblDiaOnFace / 2) - varClearance
        SetUpperRightPoint(oEmboss, oTempPoint)
        If Not CheckTextForInterference(oEmboss) Then
            Return True
        End If

        oTempPoint = New Point2D
        oTempPoint = GetCenter2D(oCavity, oManifold)
        oTempPoint.Y = oTempPoint.Y - (dblDiaOnFace / 2) - varClearance
        SetUpperRightPoint(oEmboss, oTempPoint)
        If Not CheckTextForInterference(oEmboss) Then
            Return True
        End If

        SetUpperLeftPoint(oEmboss, oTempPoint)
        If Not CheckTextForInterference(oEmboss) Then
            Return True
        End If

        oPoint = New Point2D


        For i As Integer = 1 To 10 'scan sideways from the pivot in clearance steps
            oPoint.Y = oTempPoint.Y
            ' Example with clearance 0.1: offsets run +0.1, −0.2, +0.3 up to −1.0, alternating
            ' sides. Each label extends away from the center line.
            If i Mod 2 = 0 Then
                oPoint.X = oTempPoint.X - (i * varClearance)
                SetUpperRightPoint(oEmboss, oPoint)
                If Not CheckTextForInterference(oEmboss) Then
                    Return True
                End If
            Else
                oPoint.X = oTempPoint.X + (i * varClearance)
                SetUpperLeftPoint(oEmboss, oPoint)
                If Not CheckTextForInterference(oEmboss) Then
                    Return True
                End If
            End If
        Next
        ' Second scan: same offsets with the corners swapped, so each label extends back toward
        ' the cavity's center line from its offset point.
        For i As Integer = 1 To 10
            oPoint.Y = oTempPoint.Y
            If i Mod 2 = 0 Then
                oPoint.X = oTempPoint.X - (i * varClearance)
                SetUpperLeftPoint(oEmboss, oPoint)
                If Not CheckTextForInterference(oEmboss) Then
                    Return True
                End If
            Else
                oPoint.X = oTempPoint.X + (i * varClearance)
                SetUpperRightPoint(oEmboss, oPoint)
                If Not CheckTextForInterference(oEmboss) Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Same as PlaceBelowCavity, but on the other side: the label's lower edge sits dia/2 +
    ''' clearance above the center. The same centered, flush and two-scan sequence is tried with the
    ''' lower corners.
    ''' </summary>
    Private Function PlaceAboveCavity(ByVal oCavity As Cavity, ByVal oEmboss As EmbossText) As Boolean
        Dim dblDiaOnFace As Double
        If oCavity.IsOrifice Then
            dblDiaOnFace = getParentDiaForOrifice(oCavity, oManifold)
        Else
            dblDiaOnFace = getDiaOnFace(oCavity)
        End If
        Dim oPoint, oTempPoint As New Point2D
        oTempPoint = New Point2D
        oTempPoint = GetCenter2D(oCavity, oManifold)
        ' Putting the lower-left corner at center − half the label width centers the label over
        ' the cavity.
        oTempPoint.X = oTempPoint.X - GetWidth(GetEmbossTextRectangle(oEmboss)) / 2
        oTempPoint.Y = oTempPoint.Y + (dblDiaOnFace / 2) + varClearance
        SetLowerLeftPoint(oEmboss, oTempPoint)
        If Not CheckTextForInterference(oEmboss) Then
            Return True
        End If

        oTempPoint = New Point2D
        oTempPoint = GetCenter2D(oCavity, oManifold)
        oTempPoint.Y = oTempPoint.Y + (dblDiaOnFace / 2) + varClearance
        SetLowerRightPoint(oEmboss, oTempPoint)
        If Not CheckTextForInterference(oEmboss) Then
            Return True
        End If

        SetLowerLeftPoint(oEmboss, oTempPoint)
        If Not CheckTextForInterference(oEmboss) Then
            Return True
        End If

        oPoint = New Point2D


        For i As Integer = 1 To 10 'scan sideways from the pivot in clearance steps
            oPoint.Y = oTempPoint.Y
            If i Mod 2 = 0 Then
                oPoint.X = oTempPoint.X - (i * varClearance)
                SetLowerRightPoint(oEmboss, oPoint)
                If Not CheckTextForInterference(oEmboss) Then
                    Return True
                End If
            Else
                oPoint.X = oTempPoint.X + (i * varClearance)
                SetLowerLeftPoint(oEmboss, oPoint)
                If Not CheckTextForInterference(oEmboss) Then
                    Return True
                End If
            End If
        Next
        For i As Integer = 1 To 10
            oPoint.Y = oTempPoint.Y
            If i Mod 2 = 0 Then
                oPoint.X = oTempPoint.X - (i * varClearance)
                SetLowerLeftPoint(oEmboss, oPoint)
                If Not CheckTextForInterference(oEmboss) Then
                    Return True
                End If
            Else
                oPoint.X = oTempPoint.X + (i * varClearance)
                SetLowerRightPoint(oEmboss, oPoint)
                If Not CheckTextForInterference(oEmboss) Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Tries the left side first, with the label's right edge dia/2 + clearance left of the center.
    ''' It tries vertically centered, then hanging below the center line, then sitting above it. The
    ''' same three are then tried on the right side using the left edge. Unlike the below and above
    ''' routines, there is no scan.
    ''' </summary>
    Private Function PlaceTexttoLeft_Right(ByVal oCavity As Cavity, ByVal oEmboss As EmbossText) As Boolean
        Dim dblDiaOnFace As Double
        If oCavity.IsOrifice Then
            dblDiaOnFace = getParentDiaForOrifice(oCavity, oManifold)
        Else
            dblDiaOnFace = getDiaOnFace(oCavity)
        End If
        Dim oTempPoint As New Point2D
        oTempPoint = GetCenter2D(oCavity, oManifold)
        oTempPoint.Y = oTempPoint.Y - GetHeight(GetEmbossTextRectangle(oEmboss)) / 2
        oTempPoint.X = oTempPoint.X - (dblDiaOnFace / 2) - varClearance
        SetLowerRightPoint(oEmboss, oTempPoint)
        If Not CheckTextForInterference(oEmboss) Then
            Return True
        End If
        oTempPoint = GetCenter2D(oCavity, oManifold)
        oTempPoint.X = oTempPoint.X - (dblDiaOnFace / 2) - varClearance
        SetUpperRightPoint(oEmboss, oTempPoint)
        If Not CheckTextForInterference(oEmboss) Then
            Return True
        End If

        SetLowerRightPoint(oEmboss, oTempPoint)
        If Not CheckTextForInterference(oEmboss) Then
            Return True
        End If

        oTempPoint = GetCenter2D(oCavity, oManifold)
        oTempPoint.Y = oTempPoint.Y - GetHeight(GetEmbossTextRectangle(oEmboss)) / 2
        oTempPoint.X = oTempPoint.X + (dblDiaOnFace / 2) + varClearance
        SetLowerLeftPoint(oEmboss, oTempPoint)
        If Not CheckTextForInterference(oEmboss) Then
            Return True
        End If

        oTempPoint = GetCenter2D(oCavity, oManifold)
        oTempPoint.X = oTempPoint.X + (dblDiaOnFace / 2) + varClearance
        SetUpperLeftPoint(oEmboss, oTempPoint)
        If Not CheckTextForInterference(oEmboss) Then
            Return True
        End If

        SetLowerLeftPoint(oEmboss, oTempPoint)
        If Not CheckTextForInterference(oEmboss) Then
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Tries the four diagonals at distance dia/2 + clearance from the center. The label's corner
    ''' nearest the cavity is attached there so the rest extends away in both axes, leaving that
    ''' corner as the label's closest point to the center. 45° (below-right) uses the upper-left
    ''' corner, 135° (above-right) lower-left, 225° lower-right and 315° upper-right.
    ''' </summary>
    Private Function PlaceTextWith45degreeIncrement(ByVal oCavity As Cavity, ByVal oEmboss As EmbossText) As Boolean
        Dim dblDiaOnFace As Double
        If oCavity.IsOrifice Then
            dblDiaOnFace = getParentDiaForOrifice(oCavity, oManifold)
        Else
            dblDiaOnFace = getDiaOnFace(oCavity)
        End If
        Dim oPoint1, oPoint2 As New Point2D
        Dim oRotatedPoint As New Point2D
        oPoint1 = New Point2D
        oPoint2 = New Point2D
        oPoint1 = GetCenter2D(oCavity, oManifold)
        oPoint2.X = oPoint1.X
        ' oPoint2 only supplies the radius to RotatePoint; the angle alone sets the direction.
        oPoint2.Y = oPoint1.Y - (dblDiaOnFace / 2) - varClearance
        oRotatedPoint = RotatePoint(oPoint1, oPoint2, 45)
        SetUpperLeftPoint(oEmboss, oRotatedPoint)
        If Not CheckTextForInterference(oEmboss) Then
            Return True
        End If
        oRotatedPoint = RotatePoint(oPoint1, oPoint2, 135)
        SetLowerLeftPoint(oEmboss, oRotatedPoint)
        If Not CheckTextForInterference(oEmboss) Then
            Return True
        End If
        oRotatedPoint = RotatePoint(oPoint1, oPoint2, 225)
        SetLowerRightPoint(oEmboss, oRotatedPoint)
        If Not CheckTextForInterference(oEmboss) Then
            Return True
        End If
        oRotatedPoint = RotatePoint(oPoint1, oPoint2, 315)
        SetUpperRightPoint(oEmboss, oRotatedPoint)
        If Not CheckTextForInterference(oEmboss) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Widens the diagonal search. Around each of 45, 135, 225 and 315 it tries the exact angle,
    ''' then ±5, ±10 and ±15, giving 28 candidates; e.g. 45, 40, 50, 35, 55, 30, 60.
    ''' SetAppropriateCornerPoint picks the corner by quadrant, and since the offsets never cross a
    ''' multiple of 90, each base keeps its corner.
    ''' </summary>
    Private Function PlaceTextWith45degreeIncrementV2(ByVal oCavity As Cavity, ByVal oEmboss As EmbossText) As Boolean
        Dim dblDiaOnFace As Double
        If oCavity.IsOrifice Then
            dblDiaOnFace = getParentDiaForOrifice(oCavity, oManifold)
        Else
            dblDiaOnFace = getDiaOnFace(oCavity)
        End If
        Dim oPoint1, oPoint2 As New Point2D
        Dim oRotatedPoint As New Point2D
        oPoint1 = New Point2D
        oPoint2 = New Point2D
        oPoint1 = GetCenter2D(oCavity, oManifold)
        oPoint2.X = oPoint1.X
        oPoint2.Y = oPoint1.Y - (dblDiaOnFace / 2) - varClearance

        For Angle As Integer = 45 To 315 Step 90
            For subAngle As Integer = 0 To 15 Step 5
                If subAngle = 0 Then
                    oRotatedPoint = RotatePoint(oPoint1, oPoint2, Angle)
                    SetAppropriateCornerPoint(oEmboss, oRotatedPoint, Angle)
                    If Not CheckTextForInterference(oEmboss) Then
                        Return True
                    End If
                Else
                    oRotatedPoint = RotatePoint(oPoint1, oPoint2, Angle - subAngle)
                    SetAppropriateCornerPoint(oEmboss, oRotatedPoint, Angle - subAngle)
                    If Not CheckTextForInterference(oEmboss) Then
                        Return True
                    End If
                    oRotatedPoint = RotatePoint(oPoint1, oPoint2, Angle + subAngle)
                    SetAppropriateCornerPoint(oEmboss, oRotatedPoint, Angle + subAngle)
                    If Not CheckTextForInterference(oEmboss) Then
                        Return True
                    End If
                End If
            Next
        Next
        Return False
    End Function
    ''' <summary>
    ''' Sweeps the ring of radius dia/2 + clearance around the cavity. The corner is chosen by
    ''' quadrant, as in SetAppropriateCornerPoint, so the label extends away from the cavity.
    ''' </summary>
    Private Function PlaceTextWith10degreeIncrement(ByVal oCavity As Cavity, ByVal oEmboss As EmbossText) As Boolean
        Dim dblDiaOnFace As Double
        If oCavity.IsOrifice Then
            dblDiaOnFace = getParentDiaForOrifice(oCavity, oManifold)
        Else
            dblDiaOnFace = getDiaOnFace(oCavity)
        End If
        Dim oPoint1, oPoint2 As New Point2D
        Dim oRotatedPoint As New Point2D
        oPoint1 = New Point2D
        oPoint2 = New Point2D
        oPoint1 = GetCenter2D(oCavity, oManifold)
        oPoint2.X = oPoint1.X
        oPoint2.Y = oPoint1.Y - (dblDiaOnFace / 2) - varClearance

        ' The loop has no Step, so it advances one degree at a time from 10 to 350, skipping 90,
        ' 180 and 270: 338 candidates in all.
        For i As Double = 10 To 350
            If Not (CInt(i) = 90) And Not (CInt(i) = 180) And Not (CInt(i) = 270) Then
                oRotatedPoint = RotatePoint(oPoint1, oPoint2, i)
                If i < 90 Then
                    SetUpperLeftPoint(oEmboss, oRotatedPoint)
                    If Not CheckTextForInterference(oEmboss) Then
                        Return True
                    End If
                ElseIf i < 180 Then
                    SetLowerLeftPoint(oEmboss, oRotatedPoint)
                    If Not CheckTextForInterference(oEmboss) Then
                        Return True
                    End If
                ElseIf i < 270 Then
                    SetLowerRightPoint(oEmboss, oRotatedPoint)
                    If Not CheckTextForInterference(oEmboss) Then
                        Return True
                    End If
                Else
                    SetUpperRightPoint(oEmboss, oRotatedPoint)
                    If Not CheckTextForInterference(oEmboss) Then
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function

#End Region

#Region "Interference Determination Function"
    ''' <summary>
    ''' Returns True when the label's current box clashes. First the box must lie fully inside its
    ''' face's inset rectangle. Next, for each keep-out on the same face except one whose FPID
    ''' equals the label cavity's FootPrintID, the box must not touch a rectangle and must neither
    ''' cross nor have a corner inside a circle. Finally it must not touch any label in
    ''' collStampText on that face.
    ''' </summary>
    Private Function CheckTextForInterference(ByVal oEmboss As EmbossText) As Boolean
        Dim Flag As Boolean = False
        Dim oManifoldBoundingBox As ManifoldBoundingBox
        oManifoldBoundingBox = GetManifoldBoundingBox(GetFaceFromVector(oEmboss))
        If Not IsRectangleInsideRectangle(GetEmbossTextRectangle(oEmboss), oManifoldBoundingBox.rectangle) Then
            Return True
        End If
        Dim i As Integer = LBound(collFPBoundingBox)
        For i = LBound(collFPBoundingBox) To UBound(collFPBoundingBox)
            ' An exception while testing one keep-out entry only skips that entry.
            Try
                If collFPBoundingBox(i).FaceLocation = GetFaceFromVector(oEmboss) Then
                    If Not collFPBoundingBox(i).FPID.Trim.ToUpper = oManifold.GetCavityByCavityID(oEmboss.AttachedCavityID).FootPrintID.Trim.ToUpper Then
                        If collFPBoundingBox(i).curveType = CurveType.Rectangle Then
                            Dim objFPBoundingBox As Rectangle
                            objFPBoundingBox = collFPBoundingBox(i).Rectangle
                            If RectangleToRectangleIntersection(GetEmbossTextRectangle(oEmboss), objFPBoundingBox) Then
                                Flag = True
                                GoTo ExitFunction
                            End If
                        Else
                            Dim objFPBoundingBox As Circle
                            objFPBoundingBox = collFPBoundingBox(i).Circle
                            ' The second test catches a label lying wholly inside the circle,
                            ' where no edge crosses the rim and the center may lie outside the
                            ' label.
                            If CircleToRectangleIntersection(objFPBoundingBox, GetEmbossTextRectangle(oEmboss)) Or _
                                                            IsRectanglePartiallyInsideCircle(GetEmbossTextRectangle(oEmboss), objFPBoundingBox) Then
                                Flag = True
                                GoTo ExitFunction
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        Next
        ' The array is Nothing until a label has been recorded, so in that case only the face and
        ' keep-out checks apply.
        If collStampText Is Nothing Then
            Return False
        End If
        Dim iCount As Integer
        For iCount = LBound(collStampText) To UBound(collStampText)
            Try
                If GetFaceFromVector(oEmboss) = GetFaceFromVector(collStampText(iCount)) Then
                    If RectangleToRectangleIntersection(GetEmbossTextRectangle(oEmboss), GetEmbossTextRectangle(collStampText(iCount))) Then
                        Flag = True
                        GoTo ExitFunction
                    End If
                End If
            Catch ex As Exception
            End Try
        Next
        Return False
' Reached only through GoTo after a clash has set Flag to True.
ExitFunction:
        Return Flag
    End Function

#End Region

#Region "Rectangle Attributing Functions"
    ''' <summary>
    ''' Gives the axis-aligned box a label covers: TextHeight × GetTextLength along the reading
    ''' direction and TextHeight across it. The origin is the lower-left corner at 0, lower-right at
    ''' 90, upper-right at 180 and upper-left at 270. Example: origin (1, 2), height 0.1, length
    ''' factor 4.25 and rotation 90 give (0.9, 2)–(1, 2.425). Any other rotation leaves both corners
    ''' at (0, 0).
    ''' </summary>
    Private Function GetEmbossTextRectangle(ByVal oEmboss As EmbossText) As Rectangle
        Dim objRect As New Rectangle
        Dim minPoint, maxPoint As New Point2D
        minPoint = New Point2D
        maxPoint = New Point2D
        Select Case CShort(oEmboss.Rotation)
            Case 0
                minPoint.X = Math.Round(EvaluateToDouble(oEmboss.OriginX), 4)
                minPoint.Y = Math.Round(EvaluateToDouble(oEmboss.OriginY), 4)
                maxPoint.X = Math.Round((EvaluateToDouble(oEmboss.OriginX) + (EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss))), 4)
                maxPoint.Y = Math.Round((EvaluateToDouble(oEmboss.OriginY) + EvaluateToDouble(oEmboss.TextHeight)), 4)
            Case 90
                minPoint.X = Math.Round(EvaluateToDouble(oEmboss.OriginX) - EvaluateToDouble(oEmboss.TextHeight), 4)
                minPoint.Y = Math.Round(EvaluateToDouble(oEmboss.OriginY), 4)
                maxPoint.X = Math.Round(EvaluateToDouble(oEmboss.OriginX), 4)
                maxPoint.Y = Math.Round((EvaluateToDouble(oEmboss.OriginY) + EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss)), 4)
            Case 180
                minPoint.X = Math.Round(EvaluateToDouble(oEmboss.OriginX) - EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
                minPoint.Y = Math.Round(EvaluateToDouble(oEmboss.OriginY) - EvaluateToDouble(oEmboss.TextHeight), 4)
                maxPoint.X = Math.Round(EvaluateToDouble(oEmboss.OriginX), 4)
                maxPoint.Y = Math.Round(EvaluateToDouble(oEmboss.OriginY), 4)
            Case 270
                minPoint.X = Math.Round(EvaluateToDouble(oEmboss.OriginX), 4)
                minPoint.Y = Math.Round(EvaluateToDouble(oEmboss.OriginY) - EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
                maxPoint.X = Math.Round((EvaluateToDouble(oEmboss.OriginX) + EvaluateToDouble(oEmboss.TextHeight)), 4)
                maxPoint.Y = Math.Round(EvaluateToDouble(oEmboss.OriginY), 4)
        End Select
        objRect.minPoint = minPoint
        objRect.maxPoint = maxPoint
        Return objRect
    End Function
#End Region

#Region "Functions to set Corner-Points"
    ''' <summary>
    ''' Each Set…Point routine back-solves the origin so that GetEmbossTextRectangle puts the named
    ''' corner of the label's box on oPoint, whatever the rotation. Example: at rotation 180 the
    ''' origin is the upper-right corner, so it becomes (x + length, y + height).
    ''' </summary>
    Private Sub SetLowerLeftPoint(ByRef oEmboss As EmbossText, ByVal oPoint As Point2D)
        Select Case CShort(oEmboss.Rotation)
            Case 0
                oEmboss.OriginX = oPoint.X.ToString
                oEmboss.OriginY = oPoint.Y.ToString
            Case 90
                oEmboss.OriginX = CStr(Math.Round(oPoint.X + EvaluateToDouble(oEmboss.TextHeight), 4))
                oEmboss.OriginY = (oPoint.Y).ToString
            Case 180
                oEmboss.OriginY = CStr(Math.Round(oPoint.Y + EvaluateToDouble(oEmboss.TextHeight), 4))
                oEmboss.OriginX = CStr(Math.Round(oPoint.X + EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4))
            Case 270
                oEmboss.OriginX = oPoint.X.ToString
                oEmboss.OriginY = CStr(Math.Round(oPoint.Y + EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4))
        End Select
    End Sub
    ''' <summary>
    ''' Chooses the corner by the quadrant of the placement angle as RotatePoint measures it, so the
    ''' label extends away from the cavity. Up to 90 uses upper-left, up to 180 lower-left, up to
    ''' 270 lower-right, and above that upper-right.
    ''' </summary>
    Private Sub SetAppropriateCornerPoint(ByRef oEmboss As EmbossText, ByVal oPoint As Point2D, ByVal PlacementAngle As Double)
        If PlacementAngle <= 90 Then
            SetUpperLeftPoint(oEmboss, oPoint)
        ElseIf PlacementAngle <= 180 Then
            SetLowerLeftPoint(oEmboss, oPoint)
        ElseIf PlacementAngle <= 270 Then
            SetLowerRightPoint(oEmboss, oPoint)
        Else
            SetUpperRightPoint(oEmboss, oPoint)
        End If
    End Sub
    ''' <summary>
    ''' Example at rotation 0 with height 0.1: point (2, 3) gives origin (2, 2.9), so the box is (2,
    ''' 2.9)–(2 + length, 3).
    ''' </summary>
    Private Sub SetUpperLeftPoint(ByRef oEmboss As EmbossText, ByVal oPoint As Point2D)
        Select Case CShort(oEmboss.Rotation)
            Case 0
                oEmboss.OriginX = oPoint.X.ToString
                oEmboss.OriginY = CStr(Math.Round(oPoint.Y - EvaluateToDouble(oEmboss.TextHeight), 4))

            Case 90
                oEmboss.OriginX = CStr(Math.Round(oPoint.X + EvaluateToDouble(oEmboss.TextHeight), 4))
                oEmboss.OriginY = CStr(Math.Round(oPoint.Y - (EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss)), 4))

            Case 180
                oEmboss.OriginY = oPoint.Y.ToString
                oEmboss.OriginX = CStr(Math.Round(oPoint.X + EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4))

            Case 270
                oEmboss.OriginY = oPoint.Y.ToString
                oEmboss.OriginX = oPoint.X.ToString

        End Select
    End Sub
    ''' <summary>
    ''' At rotation 90 the origin already is the lower-right corner, so the point is copied
    ''' unchanged.
    ''' </summary>
    Private Sub SetLowerRightPoint(ByRef oEmboss As EmbossText, ByVal oPoint As Point2D)
        Select Case CShort(oEmboss.Rotation)
            Case 0
                oEmboss.OriginX = CStr(Math.Round(oPoint.X - EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4))
                oEmboss.OriginY = oPoint.Y.ToString
            Case 90
                oEmboss.OriginX = oPoint.X.ToString
                oEmboss.OriginY = oPoint.Y.ToString
            Case 180
                oEmboss.OriginX = oPoint.X.ToString
                oEmboss.OriginY = CStr(Math.Round(oPoint.Y + EvaluateToDouble(oEmboss.TextHeight), 4))
            Case 270
                oEmboss.OriginX = CStr(Math.Round(oPoint.X - EvaluateToDouble(oEmboss.TextHeight), 4))
                oEmboss.OriginY = CStr(Math.Round(oPoint.Y + EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4))
        End Select
    End Sub
    ''' <summary>
    ''' At rotation 180 the origin is the upper-right corner and the point is copied unchanged. The
    ''' cases are listed in a different order here but cover the same four rotations.
    ''' </summary>
    Private Sub SetUpperRightPoint(ByRef oEmboss As EmbossText, ByVal oPoint As Point2D)
        Select Case CShort(oEmboss.Rotation)
            Case 0
                oEmboss.OriginX = CStr(Math.Round(oPoint.X - EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4))
                oEmboss.OriginY = CStr(Math.Round(oPoint.Y - EvaluateToDouble(oEmboss.TextHeight), 4))
            Case 90
                oEmboss.OriginX = oPoint.X.ToString
                oEmboss.OriginY = CStr(Math.Round(oPoint.Y - EvaluateToDouble(oEmboss.TextHeight) * GetTextLength(oEmboss), 4))
            Case 270
                oEmboss.OriginX = CStr(Math.Round(oPoint.X - EvaluateToDouble(oEmboss.TextHeight), 4))
                oEmboss.OriginY = oPoint.Y.ToString
            Case 180
                oEmboss.OriginX = oPoint.X.ToString
                oEmboss.OriginY = oPoint.Y.ToString
        End Select
    End Sub
#End Region

#Region "Functions used to get dimensions of rectangle and the Emboss Text Length"
    ''' <summary>
    ''' Absolute differences, so GetWidth and GetHeight give the same result whichever point holds
    ''' the smaller coordinate.
    ''' </summary>
    Private Function GetWidth(ByVal oRect As Rectangle) As Double
        Return Math.Abs(oRect.minPoint.X - oRect.maxPoint.X)
    End Function
    Private Function GetHeight(ByVal oRect As Rectangle) As Double
        Return Math.Abs(oRect.minPoint.Y - oRect.maxPoint.Y)
    End Function
    ''' <summary>
    ''' Estimates the label length in multiples of TextHeight from the trimmed character count n,
    ''' trimming more for longer text. More than 9 characters gives n − 1.75 (less 0.35 per I), 6–9
    ''' gives n − 1.25, 4–5 gives n − 0.75, 3 gives 2.45, and up to 2 gives n. Example: a
    ''' ten-character text containing two Is gives 7.55.
    ''' </summary>
    Private Function GetTextLength(ByVal oEmboss As EmbossText) As Double
        If Len(Trim(oEmboss.Text)) > 9 Then
            If oEmboss.Text.ToUpper.Contains("I") Then
                Dim countI As Integer = 0
                Try
                    For i As Integer = 0 To Len(Trim(oEmboss.Text)) - 1
                        If Trim(oEmboss.Text).ToUpper.Substring(i, 1) = "I" Then
                            countI = countI + 1
                        End If
                    Next
                    ' Exit Function still runs the Finally block, and that block is what assigns
                    ' the reduced length on both the normal and the error path.
                    Exit Function
                Catch ex As Exception
                    Exit Function
                Finally
                    GetTextLength = Len(Trim(oEmboss.Text)) - 1.75 - 0.35 * countI
                End Try

            End If
            GetTextLength = Len(Trim(oEmboss.Text)) - 1.75
        ElseIf Len(Trim(oEmboss.Text)) > 5 Then
            GetTextLength = Len(Trim(oEmboss.Text)) - 1.25
        ElseIf Len(Trim(oEmboss.Text)) > 3 Then
            GetTextLength = Len(Trim(oEmboss.Text)) - 0.75
        ElseIf Len(Trim(oEmboss.Text)) > 2 Then
            GetTextLength = Len(Trim(oEmboss.Text)) - 0.55
        Else
            GetTextLength = Len(Trim(oEmboss.Text))
        End If
    End Function

#End Region

#Region "Functions to set the Normal Vectors"
    ''' <summary>
    ''' Sets the unit normal per face: A +Y, B +Z, C −Y, D −X, E +X, F −Z. GetFaceFromVector reads
    ''' these back. An unknown face leaves the existing normal untouched.
    ''' </summary>
    Private Sub SetNormalVector(ByRef oEmboss As EmbossText, ByVal Face As FaceLocation)
        Dim oVector As New EmbossText.TextVector
        oVector = New EmbossText.TextVector
        Select Case Face
            Case FaceLocation.A
                oVector.X = 0
                oVector.Y = 1
                oVector.Z = 0
            Case FaceLocation.B
                oVector.X = 0
                oVector.Y = 0
                oVector.Z = 1
            Case FaceLocation.C
                oVector.X = 0
                oVector.Y = -1
                oVector.Z = 0
            Case FaceLocation.D
                oVector.X = -1
                oVector.Y = 0
                oVector.Z = 0
            Case FaceLocation.E
                oVector.X = 1
                oVector.Y = 0
                oVector.Z = 0
            Case FaceLocation.F
                oVector.X = 0
                oVector.Y = 0
                oVector.Z = -1
            Case Else
                Exit Sub
        End Select
        oEmboss.NormalVector = oVector
    End Sub
    ''' <summary>
    ''' Components are rounded with CInt and tested X, then Y, then Z. A normal matching none of
    ''' them returns the enum default, A.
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

#End Region

#Region "Functions to get Bounding Box"
    ''' <summary>
    ''' Returns the inset rectangle that CollectDataFromManifold built for that face; the stored
    ''' values stay until the next call rebuilds them.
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
        End Select
    End Function
#End Region

End Class
