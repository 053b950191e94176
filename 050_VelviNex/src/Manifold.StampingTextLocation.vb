' Places stamped (embossed) text beside a cavity on one face of the manifold block, working in a
' 2D coordinate system local to that face. FindStampingTextLocation uses GetLocalXY to turn the
' cavity centre into face-local XY. It then tries candidate rectangles around the cavity's
' clearance circle and tests each one with StampTextIntersectWithOtherEntities, which checks the
' face bounds and every same-face cavity circle. The first clear rectangle's lower-left corner
' goes back through GetModelPointFromLocalXY to model coordinates. If no candidate is clear, the
' ByRef outputs keep whatever values the caller passed in.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports VESTEntity
Imports System.Math
Imports Microsoft.Office.Interop.Excel


Partial Public Class Manifold

#Region " Find Location of StampText "

    ''' <summary>
    ''' Tries three placements in fixed order: straight below the circle, then a sweep around the
    ''' lower half, then a sweep around the upper half. It stops at the first rectangle that hits
    ''' nothing. LocX, LocY and LocZ receive the lower-left corner of the chosen rectangle converted
    ''' to model coordinates.
    ''' </summary>
    Public Sub FindStampingTextLocation(ByRef LocX As Double, ByRef LocY As Double, ByRef LocZ As Double, AttachedToCavity As Cavity, StampText As EmbossText, StampTextIndex As Integer)
        Dim CurrentCavFace As String
        Dim CurrentCavX, CurrentCavY As Double
        Dim SpacingToEdge, SpaceToCircle As Double
        Dim SearchDegree As Double
        Dim CircleRadius, StampTextHeight, StampTextWidth As Double
        Dim Lx, Rx, By, Ty As Double
        Dim CirclePosX, CirclePosY As Double

        CurrentCavFace = AttachedToCavity.FaceLocation.ToUpper

        CurrentCavX = 0.0#
        CurrentCavY = 0.0#
        ' The gap added outside the circle is 0.01 when units are inches and 0.25 when LengthUnit
        ' is millimetre, so it is about the same physical size in either unit.
        SpacingToEdge = 0.01   ' inch
        If LengthUnit.ToUpper = "MILLIMETER" Then SpacingToEdge = 0.25
        GetLocalXY(CurrentCavX, CurrentCavY, AttachedToCavity)
        ' Circle0Dia is evaluated as an expression, halved and rounded to 4 places. For example, a
        ' diameter of 0.75 gives a radius of 0.375 and a SpaceToCircle of 0.385 in inches.
        CircleRadius = Round(EvaluateToDouble(AttachedToCavity.Circle0Dia) / 2.0#, 4)    ' Cutting size for the edge stamp
        SpaceToCircle = CircleRadius + SpacingToEdge

        ' Stamp text must not be in the same location as the cavity circle0 and edge
        StampTextHeight = StampText.TextHeight
        ' Each character is taken to be as wide as the text height, and the result is halved.
        ' StampTextWidth is therefore half the full text span: height 0.1 with "AB12" gives 0.2,
        ' so the span is 0.4.
        StampTextWidth = Round(StampText.TextHeight * StampText.Text.Length / 2, 4)

        ' Stamp text position detail
        '
        '       (By+Ty)/2     | |--------------------------------------------|       CircleRadius   = (circle0(Dia) /2
        '                     | |----------------------O---------------------|                        + (intrinsic padding)
        '   centerPoint.Y     | |----------------------T-----------|         |
        '                     | |----------------------T----|      |         |                             Region
        '          (Lx+Rx)/2  | |-----------------------------|    |         |                             Dimension
        '  centerPoint.X      | |----------------------O------|    |         |
        '                     | |-----------------------------|    |         |
        '                     | |                           |    |         |
        '                     | (By)             (RX)             (Right edge of block dimension)
        '                     Lx                            
        '                  (Left edge of
        '                  block dimension)
        '
        CirclePosX = CurrentCavX
        ' The first candidate is centred under the cavity, with its top edge on the bottom of the
        ' clearance circle. With the cavity at (2, 3), SpaceToCircle 0.385, height 0.1 and
        ' half-width 0.2, this gives Lx 1.8, Rx 2.2, By 2.515 and Ty 2.615.
        CirclePosY = CurrentCavY - SpaceToCircle
        Lx = CirclePosX - StampTextWidth
        By = CirclePosY - StampTextHeight
        Rx = CirclePosX + StampTextWidth
        Ty = CirclePosY

        If StampTextIntersectWithOtherEntities(Lx, Rx, By, Ty, CurrentCavFace, AttachedToCavity.CavityID, StampTextIndex) = False Then
            ' Only the lower-left corner (Lx, By) is converted, so whatever uses the location must
            ' treat it as the text's bottom-left anchor.
            GetModelPointFromLocalXY(LocX, LocY, LocZ, Lx, By, CurrentCavFace)
            Exit Sub
        End If

        ' Check position 225 to 315
        SearchDegree = 225
        ' The sweep covers 19 angles, 225 to 315 in 5-degree steps, along the lower half of the
        ' clearance circle. Each rectangle hangs down from the circle point and extends to the
        ' right by the full text span, StampTextWidth times 2.
        For SearchDegree = 225 To 315 Step +5
            ' The constant is pi/180, which turns the loop's degrees into the radians Math.Cos and
            ' Math.Sin expect.
            Dim SearchRadian As Double = SearchDegree * 0.017453292519943278   ' degree to radian
            CirclePosX = Round(CurrentCavX + SpaceToCircle * Math.Cos(SearchRadian), 4)
            CirclePosY = Round(CurrentCavY + SpaceToCircle * Math.Sin(SearchRadian), 4)
            Lx = CirclePosX
            By = CirclePosY - StampTextHeight
            Rx = CirclePosX + StampTextWidth * 2.0#
            Ty = CirclePosY

            If StampTextIntersectWithOtherEntities(Lx, Rx, By, Ty, CurrentCavFace, AttachedToCavity.CavityID, StampTextIndex) = False Then
                GetModelPointFromLocalXY(LocX, LocY, LocZ, Lx, By, CurrentCavFace)
                Exit Sub
            End If
        Next

        ' Check position 45 to 135
        SearchDegree = 45
        ' The upper sweep is tried only after every lower position has failed. Here the rectangle
        ' sits on top of the circle point (By is the point, Ty is the point plus the height) and
        ' again extends right by the full span.
        For SearchDegree = 45 To 135 Step +5
            Dim SearchRadian As Double = SearchDegree * 0.017453292519943278   ' degree to radian
            CirclePosX = Round(CurrentCavX + SpaceToCircle * Math.Cos(SearchRadian), 4)
            CirclePosY = Round(CurrentCavY + SpaceToCircle * Math.Sin(SearchRadian), 4)
            Lx = CirclePosX
            By = CirclePosY
            Rx = CirclePosX + StampTextWidth * 2.0#
            Ty = CirclePosY + StampTextHeight

            If StampTextIntersectWithOtherEntities(Lx, Rx, By, Ty, CurrentCavFace, AttachedToCavity.CavityID, StampTextIndex) = False Then
                GetModelPointFromLocalXY(LocX, LocY, LocZ, Lx, By, CurrentCavFace)
                Exit Sub
            End If
        Next

    End Sub

#End Region

#Region " Stamping Text Intersection with manifold edge"
    ''' <summary>
    ''' Returns True when the rectangle leaves the face or overlaps the clearance circle of any
    ''' cavity on the same face. Because the loop does not skip any cavity, this includes the cavity
    ''' the text belongs to.
    ''' </summary>
    Private Function StampTextIntersectWithOtherEntities(Lx As Double, Rx As Double, By As Double, Ty As Double, faceName As String, AttachedCavityID As String, StampIndex As Integer) As Boolean

        Dim oCurrentCavity As Cavity
        Dim CavityIDX As Integer
        Dim oCurrentCavity_CircleRadius As Double
        Dim Chk_criteria As Boolean

        If RectangleIntersectManifoldEdge(Lx, Rx, By, Ty, faceName) = True Then
            Return True
        End If

        ' Every cavity is fetched and filtered by face. A rectangle therefore only counts as free
        ' after all same-face cavities have been checked, while any single hit ends the search
        ' early.
        For CavityIDX = 1 To Me.NumberOfCavities
            Dim oCurrentCavity_CircleRadius_X = 0.0#
            Dim oCurrentCavity_CircleRadius_Y = 0.0#
            Dim SpaceToCircle As Double

            SpaceToCircle = 0.01   ' inch
            If LengthUnit.ToUpper = "MILLIMETER" Then SpaceToCircle = 0.25
            oCurrentCavity = GetCavity(CavityIDX)
            ' faceName must already be upper-case, as the caller supplies it, because only the
            ' cavity's own face name is upper-cased before the comparison.
            If oCurrentCavity.FaceLocation.ToUpper = faceName Then

                GetLocalXY(oCurrentCavity_CircleRadius_X, oCurrentCavity_CircleRadius_Y, oCurrentCavity)
                ' Evaluate the Circle0Dia to double so it will not show up only as string of double max length with expression...
                oCurrentCavity_CircleRadius = Round(EvaluateToDouble(oCurrentCavity.Circle0Dia) / 2.0#, 4) + SpaceToCircle ' Also add at least 0.25MM padding

                ' The padded radius equals the SpaceToCircle used when the candidates were built.
                ' A candidate edge lying exactly on the circle is at distance R, and the strict "<
                ' R" test lets that distance pass.
                Chk_criteria = RectangleIntersectWithcircle(Lx, Rx, By, Ty, oCurrentCavity_CircleRadius_X, oCurrentCavity_CircleRadius_Y, oCurrentCavity_CircleRadius)
                If Chk_criteria = True Then Return True
            End If
        Next

        Return False

    End Function


    ''' <summary>
    ''' Each face pair is checked against its own two block dimensions: A and C use length by width,
    ''' B and F use length by height, and D and E use width by height. Edges lying exactly on a
    ''' bound are accepted. A face name outside these six matches no Case and returns the default
    ''' False.
    ''' </summary>
    Private Function RectangleIntersectManifoldEdge(Lx As Double, Rx As Double, By As Double, Ty As Double, facename As String) As Boolean
        Select Case facename
            Case "A", "C"
                If Lx < 0.0# Then
                    Return True
                ElseIf Rx > BlockLength Then
                    Return True
                ElseIf By < 0.0# Then
                    Return True
                ElseIf Ty > BlockWidth Then
                    Return True
                Else
                    Return False
                End If
            Case "B", "F"
                If Lx < 0.0# Then
                    Return True
                ElseIf Rx > BlockLength Then
                    Return True
                ElseIf By < 0.0# Then
                    Return True
                ElseIf Ty > BlockHeight Then
                    Return True
                Else
                    Return False
                End If
            Case "D", "E"
                If Lx < 0.0# Then
                    Return True
                ElseIf Rx > BlockWidth Then
                    Return True
                ElseIf By < 0.0# Then
                    Return True
                ElseIf Ty > BlockHeight Then
                    Return True
                Else
                    Return False
                End If
        End Select
    End Function

    ''' <summary>
    ''' The result depends only on the four side distances from DistanceFromPointToLine, with each
    ''' side passed as its two endpoints.
    ''' </summary>
    Private Function RectangleIntersectWithcircle(Lx As Double, Rx As Double, By As Double, Ty As Double, cx As Double, cy As Double, R As Double) As Boolean

        Dim DistanceToBottomLine As Double
        Dim DistanceToRightLine As Double
        Dim DistanceToTopLine As Double
        Dim DistanceToLeftLine As Double

        DistanceToBottomLine = DistanceFromPointToLine(cx, cy, Lx, By, Rx, By)
        DistanceToRightLine = DistanceFromPointToLine(cx, cy, Rx, By, Rx, Ty)
        DistanceToTopLine = DistanceFromPointToLine(cx, cy, Lx, Ty, Rx, Ty)
        DistanceToLeftLine = DistanceFromPointToLine(cx, cy, Lx, By, Lx, Ty)

        ' Returns True as soon as the distance from (cx, cy) to any one side is below R, and False
        ' only when all four distances reach R.
        If DistanceToBottomLine < R Then
            Return True
        ElseIf DistanceToRightLine < R Then
            Return True
        ElseIf DistanceToTopLine < R Then
            Return True
        ElseIf DistanceToLeftLine < R Then
            Return True
        Else
            Return False
        End If

    End Function

#End Region

    ''' <summary>
    ''' Converts a cavity's block coordinates to the local XY of its face. Absolute values are taken
    ''' first, so the sign of the stored coordinates is dropped. Some faces are mirrored: on face F
    ''' with block length 10, a cavity at x = 3 gives local X = 7. A face name outside A–F leaves X
    ''' and Y unchanged.
    ''' </summary>
    Private Sub GetLocalXY(ByRef X As Double, ByRef Y As Double, oCavity As Cavity)

        Dim CurrentCavFace As String
        Dim CurrentBlockL, CurrentBlockH, CurrentBlockW As Double
        Dim CurrentCavModelX, CurrentCavModelY, CurrentCavModelZ As Double

        CurrentCavFace = oCavity.FaceLocation.ToUpper

        CurrentBlockL = BlockLength
        CurrentBlockH = BlockHeight
        CurrentBlockW = BlockWidth
        CurrentCavModelX = System.Math.Abs(oCavity.CavityCenterBlockCord.X)
        CurrentCavModelY = System.Math.Abs(oCavity.CavityCenterBlockCord.Y)
        CurrentCavModelZ = System.Math.Abs(oCavity.CavityCenterBlockCord.Z)

        Select Case CurrentCavFace
            Case "A"                       'this is the frontal (left side)
                X = CDbl(CurrentCavModelX)
                Y = CDbl(CurrentCavModelZ)
            Case "C"                           'this is the left side
                X = CDbl(CurrentCavModelX)
                Y = CDbl(CurrentBlockW - CurrentCavModelZ)
            Case "B"                       'this is the Back side (Right side)
                X = CDbl(CurrentCavModelX)
                Y = CDbl(CurrentBlockH - CurrentCavModelY)
            Case "F"                           'this is the Right Side
                X = CDbl(CurrentBlockL - CurrentCavModelX)
                Y = CDbl(CurrentBlockH - CurrentCavModelY)
            Case "D"                           'this is the Top for left side
                X = CDbl(CurrentBlockW - CurrentCavModelZ)
                Y = CDbl(CurrentBlockH - CurrentCavModelY)
            Case "E"       'this is the Top for back side
                X = CDbl(CurrentCavModelZ)
                Y = CDbl(CurrentBlockH - CurrentCavModelY)
        End Select
    End Sub

    ''' <summary>
    ''' Reverses the per-face projection to get a 3D point on the face plane. For C, B, F and D, a
    ''' cavity centre passed through GetLocalXY and back returns its coordinates. For example, on
    ''' face C with width 4, model Z = 1 gives local Y = 3 and then CZ = 4 − 3 = 1. On faces A and D
    ''' the Z result is negative, matching the Abs taken in GetLocalXY. An unrecognised face leaves
    ''' CX, CY and CZ as passed in.
    ''' </summary>
    Private Sub GetModelPointFromLocalXY(ByRef CX As Double, ByRef CY As Double, ByRef CZ As Double, X As Double, Y As Double, FaceName As String)

        'LocalX based on Lx and LocalY based on By (smallest number)
        '
        ' Creating the Reverse Projection from local projection upon each face

        Dim CurrentBlockL, CurrentBlockH, CurrentBlockW As Double
        Dim CurrentCavFace As String

        CurrentBlockL = BlockLength
        CurrentBlockH = BlockHeight
        CurrentBlockW = BlockWidth

        CurrentCavFace = FaceName
        Select Case CurrentCavFace
            Case "A"                       'this is the frontal (left side)
                CX = CDbl(X)
                CY = CDbl(0.0#)
                CZ = CDbl(-1.0# * Y)
            Case "C"                           'this is the left side
                CX = CDbl(X)
                CY = CDbl(CurrentBlockH)
                CZ = CDbl(CurrentBlockW - Y)
            Case "B"                       'this is the Back side
                CX = CDbl(X)
                CY = CDbl(CurrentBlockH - Y)
                CZ = CDbl(0.0#)
            Case "F"                           'this is the Right Side
                CX = CDbl(CurrentBlockL - X)
                CY = CDbl(CurrentBlockH - Y)
                CZ = CDbl(CurrentBlockW)
            Case "D"                           'this is the Top for left side
                CX = CDbl(0.0#)
                CY = CDbl(CurrentBlockH - Y)
                CZ = CDbl(-1.0# * (CurrentBlockW - X))
            Case "E"       'this is the Top for back side
                CX = CDbl(CurrentBlockL)
                CY = CDbl(CurrentBlockH - Y)
                CZ = CDbl(CurrentBlockW - X)
        End Select


    End Sub

    ''' <summary>
    ''' Reads and writes mvarRegionCode directly, with no validation or normalisation.
    ''' </summary>
    Public Property RegionCode As String
        Get
            RegionCode = mvarRegionCode
        End Get
        Set(value As String)
            mvarRegionCode = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the separator string as given. Nothing in the placement code here reads it.
    ''' </summary>
    Public Property RegionalDecimalSeperator As String
        Get
            RegionalDecimalSeperator = mvarRegionalDecimalSeperator
        End Get
        Set(value As String)
            mvarRegionalDecimalSeperator = value
        End Set
    End Property

    ''' <summary>
    ''' Holds a reference to the MaterialProperties object. The setter replaces the reference and
    ''' does not copy its contents.
    ''' </summary>
    Public Property Material_Properties() As MaterialProperties
        Get
            Material_Properties = mvarMaterialProperties
        End Get
        Set(value As MaterialProperties)
            mvarMaterialProperties = value
        End Set

    End Property

End Class
