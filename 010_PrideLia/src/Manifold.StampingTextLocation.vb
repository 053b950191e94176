' Finds where to place emboss text next to a cavity on one of the manifold block's six faces
' (A–F), and holds a few plain settings properties. FindStampingTextLocation works in the face's
' local 2D frame: GetLocalXY maps the cavity centre into it, candidate text rectangles around the
' hole are tested, and GetModelPointFromLocalXY maps the chosen corner back to block coordinates.
' Each candidate is rejected if it leaves the face bounds or comes within the clearance radius of
' any cavity on the same face.
Partial Public Class Manifold
#Region "Stamping Text Location"
    ''' <summary>
    ''' The ByRef outputs are written only when a free spot is found; if every candidate collides,
    ''' LocX/LocY/LocZ keep the caller's values.
    ''' </summary>
    Public Sub FindStampingTextLocation(ByRef LocX As Double, ByRef LocY As Double, ByRef LocZ As Double, ByVal AttachedToCavity As Cavity, ByVal StampText As EmbossText, ByVal StampTextIndex As Integer)
        Dim BlockCenterX, BlockCenterY As Double
        Dim FaceNameUCase As String = AttachedToCavity.FaceLocation.ToUpper
        Dim Lx, Rx, Ty, By As Double
        Dim hwidth As Double
        Dim cRadius As Double
        Dim Eps As Double = 0.01
        BlockCenterX = 0 : BlockCenterY = 0
        ' The clearance is 0.01 in inch units or 0.25 in millimetres, so a hole of diameter 0.5
        ' inch gives cRadius 0.25 + 0.01 = 0.26.
        If LengthUnit.ToUpper = "MILLIMETER" Then Eps = 0.01 * 25
        GetLocalXY(BlockCenterX, BlockCenterY, AttachedToCavity)
        cRadius = Math.Round(EvaluateToDouble(AttachedToCavity.Circle0Dia) / 2, 4) + Eps

        Dim TextHeight As Double = StampText.TextHeight

        ' Each character is taken to be as wide as the text is tall, so a height of 0.1 with
        ' "AB12" gives hwidth 0.2 and a total width of 0.4.
        hwidth = Math.Round(StampText.TextHeight * StampText.Text.Length / 2, 4)
        ' The first try centres the text horizontally under the hole, with its top edge touching
        ' the clearance circle; Rx here is the left edge and Lx the centre.
        Lx = BlockCenterX
        By = BlockCenterY - cRadius
        Rx = Lx - (hwidth)
        Ty = By - TextHeight
        ' The lower edge (Ty) is passed in the By slot and the upper edge (By) in the Ty slot,
        ' because the callee expects the bottom value before the top one.
        If StampTextIntersectWithOtherEntities(Rx, Lx + (hwidth), Ty, By, FaceNameUCase, AttachedToCavity.CavityID, StampTextIndex) = False Then
            GetModelPointFromLocalXY(LocX, LocY, LocZ, Rx, Ty, FaceNameUCase)
            Exit Sub

        End If

        Dim ANG As Double = 225
        Dim i, j As Double
        'BELOW THE HOLE
        ANG = 225
        ' This sweeps 19 points (225° to 315° in 5° steps) along the lower arc of the clearance
        ' circle. At 270° the point sits directly below the centre, because the rounding to 4
        ' places clears the tiny cosine residue.
        Do While ANG <= 315
            Dim angInRadians As Double = ANG * (2 * 3.14159265358979 / 360)
            i = Math.Round(BlockCenterX + (cRadius * Math.Cos(angInRadians)), 4)
            j = Math.Round(BlockCenterY + (cRadius * Math.Sin(angInRadians)), 4)
            Lx = i
            ' At each point the text hangs down from it and extends rightwards by the full width,
            ' so the point is the text's top-left corner.
            Ty = j - TextHeight
            Rx = Lx + (hwidth * 2)
            By = j
            If StampTextIntersectWithOtherEntities(Lx, Rx, Ty, By, FaceNameUCase, AttachedToCavity.CavityID, StampTextIndex) = False Then
                GetModelPointFromLocalXY(LocX, LocY, LocZ, Lx, Ty, FaceNameUCase)
                Exit Sub
            End If
            ANG = ANG + 5
        Loop

        ANG = 45
        ANG = 45
        ' If nothing below the hole fits, the upper arc from 45° to 135° is tried, with the text
        ' standing upward from each point.
        Do While ANG <= 135
            Dim angInRadians As Double = ANG * (2 * 3.14159265358979 / 360)
            i = Math.Round(BlockCenterX + (cRadius * Math.Cos(angInRadians)), 4)
            j = Math.Round(BlockCenterY + (cRadius * Math.Sin(angInRadians)), 4)
            Lx = i
            Ty = j + TextHeight
            Rx = Lx + (hwidth * 2)
            By = j
            If StampTextIntersectWithOtherEntities(Lx, Rx, By, Ty, FaceNameUCase, AttachedToCavity.CavityID, StampTextIndex) = False Then
                GetModelPointFromLocalXY(LocX, LocY, LocZ, Lx, Ty, FaceNameUCase)
                Exit Sub
            End If
            ANG = ANG + 5
        Loop
    End Sub

    ''' <summary>
    ''' Face bounds are checked first, since that is cheap. Every cavity on the same face is then
    ''' tested, including the one the text belongs to, so the text also stays clear of its own hole.
    ''' </summary>
    Private Function StampTextIntersectWithOtherEntities(ByVal Lx As Double, ByVal Rx As Double, ByVal By As Double, ByVal Ty As Double, ByVal faceName As String, ByVal AttachedCavityID As String, ByVal StampIndex As Integer) As Boolean
        If RectangleIntersectManifoldEdge(Lx, Rx, By, Ty, faceName) = True Then Return True
        Dim BlockCenterX, BlockCenterY As Double
        Dim Eps As Double
        Dim cRadius As Double
        Dim oCavity As Cavity
        For cIndex As Integer = 1 To Me.NumberOfCavities
            BlockCenterX = 0 : BlockCenterY = 0
            Eps = 0.01
            If LengthUnit.ToUpper = "MILLIMETER" Then Eps = 0.01 * 25
            oCavity = GetCavity(cIndex)
            ' The face letter passed in is already upper-cased by the caller, so both sides
            ' compare in upper case.
            If oCavity.FaceLocation.ToUpper <> faceName Then Continue For
            GetLocalXY(BlockCenterX, BlockCenterY, oCavity)
            cRadius = Math.Round(EvaluateToDouble(oCavity.Circle0Dia) / 2, 4) + Eps
            If RectangleIntersectWithcircle(Lx, Rx, By, Ty, BlockCenterX, BlockCenterY, cRadius) = True Then Return True
        Next

        Return False
    End Function

    Private Function RectangleIntersectManifoldEdge(ByVal Lx As Double, ByVal Rx As Double, ByVal By As Double, ByVal Ty As Double, ByVal facename As String) As Boolean
        ' Each face uses the two block dimensions that span it: A/C use length by width, B/F
        ' length by height, and D/E width by height. Any other face name falls through to the
        ' Boolean default of False.
        Select Case facename
            Case "A", "C"
                If Lx < 0 Then Return True
                If Rx > CDbl(BlockLength) Then Return True
                If By < 0 Then Return True
                If Ty > CDbl(BlockWidth) Then Return True
                Return False
            Case "B", "F"
                If Lx < 0 Then Return True
                If Rx > CDbl(BlockLength) Then Return True
                If By < 0 Then Return True
                If Ty > CDbl(BlockHeight) Then Return True
                Return False
            Case "D", "E"
                If Lx < 0 Then Return True
                If Rx > CDbl(BlockWidth) Then Return True
                If By < 0 Then Return True
                If Ty > CDbl(BlockHeight) Then Return True
                Return False
        End Select
    End Function

    ''' <summary>
    ''' This reports a hit when any of the four rectangle edges lies closer to the circle centre
    ''' than R; touching exactly at distance R does not count.
    ''' </summary>
    Private Function RectangleIntersectWithcircle(ByVal Lx As Double, ByVal Rx As Double, ByVal By As Double, ByVal Ty As Double, ByVal cx As Double, ByVal cy As Double, ByVal R As Double) As Boolean
        Dim D1, D2, D3, D4 As Double
        D1 = DistanceFromPointToLine(cx, cy, Lx, By, Rx, By)
        D2 = DistanceFromPointToLine(cx, cy, Rx, By, Rx, Ty)
        D3 = DistanceFromPointToLine(cx, cy, Lx, Ty, Rx, Ty)
        D4 = DistanceFromPointToLine(cx, cy, Lx, By, Lx, Ty)

        If D1 < R Then Return True
        If D2 < R Then Return True
        If D3 < R Then Return True
        If D4 < R Then Return True
        Return False
    End Function

    Private Sub GetLocalXY(ByRef X As Double, ByRef Y As Double, ByVal oCavity As Cavity)
        Dim ModelX, ModelY, ModelZ As Double
        Dim FaceNameUCase As String = oCavity.FaceLocation.ToUpper
        Dim BlockLengthX As Double = CDbl(BlockLength)
        Dim BlockHeightY As Double = CDbl(BlockHeight)
        Dim BlockWidthZ As Double = CDbl(BlockWidth)

        ' Absolute values are used so that negative block coordinates, such as Z, become positive
        ' distances within the face.
        ModelX = Math.Abs(oCavity.CavityCenterBlockCord.X)
        ModelY = Math.Abs(oCavity.CavityCenterBlockCord.Y)
        ModelZ = Math.Abs(oCavity.CavityCenterBlockCord.Z)
        Select Case FaceNameUCase
            Case "A" : X = ModelX : Y = ModelZ
            ' For faces read from the opposite side, the coordinate is measured from the far edge;
            ' for example, face C with width 3 and Z = -1 gives Y = 3 - 1 = 2.
            Case "C" : X = ModelX : Y = BlockWidthZ - ModelZ
            Case "B" : X = ModelX : Y = BlockHeightY - ModelY
            Case "F" : X = BlockLengthX - ModelX : Y = BlockHeightY - ModelY
            Case "D" : X = BlockWidthZ - ModelZ : Y = BlockHeightY - ModelY
            Case "E" : X = ModelZ : Y = BlockHeightY - ModelY
        End Select
    End Sub
    Private Sub GetModelPointFromLocalXY(ByRef CX As Double, ByRef CY As Double, ByRef CZ As Double, ByVal X As Double, ByVal Y As Double, ByVal FaceName As String)
        Dim BlockLengthX As Double = CDbl(BlockLength)
        Dim BlockHeightY As Double = CDbl(BlockHeight)
        Dim BlockWidthZ As Double = CDbl(BlockWidth)

        Select Case FaceName
            ' On face A the model Z is negated again, matching the absolute value taken in
            ' GetLocalXY for this face.
            Case "A" : CX = X : CY = 0 : CZ = -1 * Y
            Case "C" : CX = X : CY = BlockHeightY : CZ = BlockWidthZ - Y
            Case "B" : CX = X : CY = BlockHeightY - Y : CZ = 0
            Case "F" : CX = BlockLengthX - X : CY = BlockHeightY - Y : CZ = BlockWidthZ
            Case "D" : CX = 0 : CY = BlockHeightY - Y : CZ = -1 * (BlockWidthZ - X)
            Case "E" : CX = BlockLengthX : CY = BlockHeightY - Y : CZ = BlockWidthZ - X
        End Select

    End Sub
#End Region

#Region "--  Others  --"
    ''' <summary>
    ''' This and the following properties simply store and return their backing fields, with no
    ''' validation or conversion.
    ''' </summary>
    Property RegionCode() As String
        Get
            RegionCode = mvarRegionCode
        End Get
        Set(ByVal Value As String)
            mvarRegionCode = Value
        End Set
    End Property
    Property RegionalDecimalSeperator() As String
        Get
            RegionalDecimalSeperator = mvarRegionalDecimalSeperator
        End Get
        Set(ByVal value As String)
            mvarRegionalDecimalSeperator = value
        End Set
    End Property
    Property Material_Properties() As MaterialProperties
        Get
            Return mvarMaterialProperties
        End Get
        Set(ByVal value As MaterialProperties)
            mvarMaterialProperties = value
        End Set
    End Property

#End Region

End Class
