' Picks where one cavity's engraving goes on a block face, working in that face's 2D coordinates
' in the block unit. RepositionEmboss maps the cavity centre with FaceCoordinates and builds the
' face rectangle. It then moves the EmbossText through each rotation and side, and asks
' IsFreePlace to test the label rectangle against the face, the cavity envelopes in
' collFPBoundingBox and the engravings in collStampText. The chosen origin and rotation stay on
' the EmbossText. The centre's coordinate along the face normal is kept in oCenterNormal, so
' GetCenter3D can lift the label centre back into model coordinates.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VelviNex
Imports VESTCavityStructure985
Imports VESTReadCavityData985.Extensions.classes

''' <summary>
''' Places the engraving of one cavity on its face: the label is tried below, above, to the right
''' and to the left of the cavity, at each of the four rotations, and kept at the first place that
''' stays inside the face and clear of the other cavities' envelopes and of the engravings already
''' on the face. Works in 2D face coordinates in the block unit, as PositionEmboss does for a
''' whole manifold.
''' </summary>
Partial Public Class PositionEmbossCavity

    ''' <summary>
    ''' Used twice: as the inset of the face rectangle on every side, and as the gap between cavity
    ''' centre and label when the cavity has no circular envelope.
    ''' </summary>
    Public Property clearance As Double

    Private lvar As LayoutVariables
    Private oCavityStruct As CCavityStructure

    Public Structure Point2D
        Public X As Double
        Public Y As Double
    End Structure

    Public Structure Point3D
        Public x As Double
        Public y As Double
        Public z As Double
    End Structure

    Public Structure Circle
        Public centerPoint As Point3D
        Public radius As Double
    End Structure

    ''' <summary>Axis-aligned, minPoint holding the smaller coordinates.</summary>
    Public Structure Rectangle
        Public minPoint As Point3D
        Public maxPoint As Point3D
    End Structure

    Public Structure ManifoldBoundingBox
        Public rectangle As Rectangle
    End Structure

    Public Structure ManifoldDimensions
        Public Length As Double
        Public Width As Double
        Public Height As Double
    End Structure

    ''' <summary>An engraving already on the part, in model coordinates.</summary>
    Public Structure EmbossBoundingBox
        Public LowerDiagonalX As Double
        Public LowerDiagonalY As Double
        Public LowerDiagonalZ As Double
        Public UpperDiagonalX As Double
        Public UpperDiagonalY As Double
        Public UpperDiagonalZ As Double
    End Structure

    Public Structure FPBoundingBox
        Public FPID As String
        Public FaceLocation As FaceLocation
        Public curveType As CurveType
        Public Circle As Circle
        Public Rectangle As Rectangle
    End Structure

    Public Enum FaceLocation
        A
        B
        C
        D
        E
        F
    End Enum

    Public Enum CurveType
        Circle
        Rectangle
    End Enum

    Public Enum EnvelopeType
        Circle
        Rectangle
        NonRectangular
    End Enum

    ''' <summary>
    ''' Enum.GetValues returns these in value order, so at each rotation the label is tried below
    ''' first and left last.
    ''' </summary>
    Public Enum EmbossPosition
        BELOW
        ABOVE
        RIGHT
        LEFT
    End Enum

    ''' <summary>The face is named by the cavity's FaceLocation; A to F are the block's flat faces.</summary>
    Public Sub New(ByVal swApp As SldWorks, ByVal nLengthUnit As swLengthUnit_e, ByVal oStruct As CCavityStructure,
                   ByVal EmbossText As EmbossText, ByVal insertionFace As Face2)
        iswApp = swApp
        oModelDoc = swApp.ActiveDoc
        LengthUnit = nLengthUnit
        oCavityStruct = oStruct
        InsertingEmbossText = EmbossText
        oInsertingFace = insertionFace
        FaceName = Trim(oStruct.FaceLocation)
        ' True only for a one-letter name A to F in either case; any other name leaves it False.
        isFlatFace = Len(FaceName) = 1 AndAlso "ABCDEF".Contains(FaceName.ToUpperInvariant)
        lvar = New LayoutVariables(swApp, oModelDoc)
    End Sub

    ''' <summary>
    ''' The model point (internal unit) where the engraving goes; its origin and rotation are set on
    ''' the EmbossText. Nothing when the cavity has no centre.
    ''' </summary>
    Public Function RepositionEmboss() As MathPoint
        ' These four calls run before the centre is read and before the placement loop uses
        ' collFPBoundingBox and collStampText.
        GetFaceLocationEnum(FaceName)
        GetManifoldDimensions(lvar)
        GetEmbossCollectionOnInsertionFace()
        GetBoundingBoxForCavitiesOnInsertingFace()

        ' The centre comes back as a three-element array in the internal unit, and each element is
        ' converted to the block unit before it is mapped to the face.
        Dim oCenterModel As Object = oCavityStruct.GetCavityCenterModelCord()
        If oCenterModel Is Nothing Then Return Nothing
        Dim oUtil As New Utility
        Dim oCenter As Point3D = FaceCoordinates(oUtil.GetValueFromInternalUnit(oCenterModel(0), LengthUnit),
                                                 oUtil.GetValueFromInternalUnit(oCenterModel(1), LengthUnit),
                                                 oUtil.GetValueFromInternalUnit(oCenterModel(2), LengthUnit))
        Dim dRadius As Double = clearance
        ' A missing collection counts as empty. Only a circular envelope with this cavity's ID
        ' changes the offset, and the last such entry wins; otherwise dRadius stays at the
        ' clearance.
        For Each oBox As FPBoundingBox In If(collFPBoundingBox, New FPBoundingBox() {})
            If oBox.FPID = oCavityStruct.CavityID AndAlso oBox.curveType = CurveType.Circle Then dRadius = oBox.Circle.radius
        Next

        Dim oFace As Rectangle = GetFaceRectangle()
        Dim dHeight As Double = CommonFunctions.EvaluateToDoubleT(InsertingEmbossText.TextHeight)
        ' Example: a height of 5 and the text "ABC" give a length of 15.
        Dim dLength As Double = dHeight * GetTextLength(InsertingEmbossText)
        Dim bPlaced As Boolean = False
        ' Rotations form the outer loop, so all four sides are tried at 0 before any turn, and at
        ' 90 and 270 the along and across sizes swap. Example: centre (50,40), dRadius 4, length
        ' 15 and height 5 at rotation 0 and BELOW put the lower left at (42.5,31), so the label's
        ' top edge lies 4 below the centre.
        For Each nRotation As Integer In New Integer() {0, 90, 180, 270}
            InsertingEmbossText.Rotation = nRotation.ToString
            Dim dAlong As Double = If(nRotation Mod 180 = 0, dLength, dHeight)
            Dim dAcross As Double = If(nRotation Mod 180 = 0, dHeight, dLength)
            For Each ePosition As EmbossPosition In [Enum].GetValues(GetType(EmbossPosition))
                Dim oLowerLeft As New Point3D
                Select Case ePosition
                    Case EmbossPosition.BELOW
                        oLowerLeft.x = oCenter.x - dAlong / 2 : oLowerLeft.y = oCenter.y - dRadius - dAcross
                    Case EmbossPosition.ABOVE
                        oLowerLeft.x = oCenter.x - dAlong / 2 : oLowerLeft.y = oCenter.y + dRadius
                    Case EmbossPosition.RIGHT
                        oLowerLeft.x = oCenter.x + dRadius : oLowerLeft.y = oCenter.y - dAcross / 2
                    Case EmbossPosition.LEFT
                        oLowerLeft.x = oCenter.x - dRadius - dAlong : oLowerLeft.y = oCenter.y - dAcross / 2
                End Select
                ' The lower left point must be set first, because GetEmbossTextRectangle measures
                ' the label from the EmbossText as it now stands.
                SetLowerLeftPoint(InsertingEmbossText, oLowerLeft)
                If IsFreePlace(GetEmbossTextRectangle(InsertingEmbossText), oFace) Then
                    bPlaced = True
                    Exit For
                End If
            Next
            ' On success, the Rotation and origin set in this pass stay on the EmbossText.
            If bPlaced Then Exit For
        Next
        If Not bPlaced Then
            ' No free place: the label goes below the cavity, unrotated.
            InsertingEmbossText.Rotation = "0"
            Dim oLowerLeft As New Point3D
            oLowerLeft.x = oCenter.x - dLength / 2 : oLowerLeft.y = oCenter.y - dRadius - dHeight
            SetLowerLeftPoint(InsertingEmbossText, oLowerLeft)
        End If
        ' This is set before ExactInsertionPoint is called, because GetCenter3D reads it as the
        ' label's coordinate along the face normal.
        Me.oCenterNormal = oUtil.GetValueFromInternalUnit(FaceNormalCoordinate(oCenterModel), LengthUnit)
        Return ExactInsertionPoint(InsertingEmbossText, Nothing)
    End Function

    Private oCenterNormal As Double

    ''' <summary>
    ''' Returns the model coordinate that the face mapping drops: Y for A and C, Z for B and F, and
    ''' X for any other name.
    ''' </summary>
    Private Function FaceNormalCoordinate(ByVal oModelPoint As Object) As Double
        Select Case FaceName.ToUpperInvariant
            Case "A", "C" : Return oModelPoint(1)
            Case "B", "F" : Return oModelPoint(2)
            Case Else : Return oModelPoint(0)
        End Select
    End Function

    ''' <summary>Model coordinates to the face's 2D axes, as GetCenter2D maps them.</summary>
    Private Function FaceCoordinates(ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As Point3D
        ' Each case drops the face's normal axis and may negate one axis, and GetCenter3D undoes
        ' exactly this mapping. Example on face A: model (10,0,3) gives (10,-3).
        Dim oPoint As New Point3D
        Select Case FaceName.ToUpperInvariant
            Case "A" : oPoint.x = X : oPoint.y = -Z
            Case "B" : oPoint.x = X : oPoint.y = Y
            Case "C" : oPoint.x = X : oPoint.y = Z
            Case "D" : oPoint.x = Z : oPoint.y = Y
            Case "E" : oPoint.x = -Z : oPoint.y = Y
            Case "F" : oPoint.x = -X : oPoint.y = Y
            Case Else : oPoint.x = X : oPoint.y = Y : oPoint.z = Z
        End Select
        Return oPoint
    End Function

    ''' <summary>The centre of the placed label in model coordinates (block unit).</summary>
    Private Function GetCenter3D(ByVal oEmboss As EmbossText) As Point3D
        Dim oRect As Rectangle = GetEmbossTextRectangle(oEmboss)
        Dim u As Double = (oRect.minPoint.x + oRect.maxPoint.x) / 2
        Dim v As Double = (oRect.minPoint.y + oRect.maxPoint.y) / 2
        Dim oPoint As New Point3D
        ' Reverses FaceCoordinates for each face, with u and v as the label rectangle's centre and
        ' the normal coordinate taken from oCenterNormal.
        Select Case FaceName.ToUpperInvariant
            Case "A" : oPoint.x = u : oPoint.z = -v : oPoint.y = oCenterNormal
            Case "B" : oPoint.x = u : oPoint.y = v : oPoint.z = oCenterNormal
            Case "C" : oPoint.x = u : oPoint.z = v : oPoint.y = oCenterNormal
            Case "D" : oPoint.z = u : oPoint.y = v : oPoint.x = oCenterNormal
            Case "E" : oPoint.z = -u : oPoint.y = v : oPoint.x = oCenterNormal
            Case "F" : oPoint.x = -u : oPoint.y = v : oPoint.z = oCenterNormal
        End Select
        Return oPoint
    End Function

    ''' <summary>The face's rectangle from the block's extents, inset by the clearance.</summary>
    Private Function GetFaceRectangle() As Rectangle
        Dim xMax, yMax, zMax, xMin, yMin, zMin As Double
        Dim oRect As New Rectangle
        ' When the block size cannot be read, this all-zero rectangle makes IsFreePlace skip the
        ' face bounds test.
        If Not lvar.GetManifoldSize(iswApp, oModelDoc, xMax, yMax, zMax, xMin, yMin, zMin) Then Return oRect
        Dim oUtil As New Utility
        Dim p1 As Point3D = FaceCoordinates(oUtil.GetValueFromInternalUnit(xMin, LengthUnit), oUtil.GetValueFromInternalUnit(yMin, LengthUnit), oUtil.GetValueFromInternalUnit(zMin, LengthUnit))
        Dim p2 As Point3D = FaceCoordinates(oUtil.GetValueFromInternalUnit(xMax, LengthUnit), oUtil.GetValueFromInternalUnit(yMax, LengthUnit), oUtil.GetValueFromInternalUnit(zMax, LengthUnit))
        ' Min and max are taken after mapping because a negated axis can swap the corners.
        ' Example: X extents 0 to 100 with clearance 2 give 2 to 98 on faces A, B and C.
        oRect.minPoint.x = Math.Min(p1.x, p2.x) + clearance : oRect.maxPoint.x = Math.Max(p1.x, p2.x) - clearance
        oRect.minPoint.y = Math.Min(p1.y, p2.y) + clearance : oRect.maxPoint.y = Math.Max(p1.y, p2.y) - clearance
        Return oRect
    End Function

    ''' <summary>Inside the face and overlapping no envelope and no engraving on the face.</summary>
    Private Function IsFreePlace(ByVal oLabel As Rectangle, ByVal oFace As Rectangle) As Boolean
        ' The face bounds apply only when the face rectangle has a positive width; a zero or
        ' inverted width, as after a failed size read, skips this test.
        If oFace.maxPoint.x > oFace.minPoint.x AndAlso
            (oLabel.minPoint.x < oFace.minPoint.x OrElse oLabel.maxPoint.x > oFace.maxPoint.x OrElse
             oLabel.minPoint.y < oFace.minPoint.y OrElse oLabel.maxPoint.y > oFace.maxPoint.y) Then Return False
        For Each oBox As FPBoundingBox In If(collFPBoundingBox, New FPBoundingBox() {})
            If oBox.curveType = CurveType.Circle Then
                Dim dx As Double = Math.Max(oLabel.minPoint.x, Math.Min(oBox.Circle.centerPoint.x, oLabel.maxPoint.x)) - oBox.Circle.centerPoint.x
                Dim dy As Double = Math.Max(oLabel.minPoint.y, Math.Min(oBox.Circle.centerPoint.y, oLabel.maxPoint.y)) - oBox.Circle.centerPoint.y
                ' Example: a label spanning x 42.5 to 57.5 and y 31 to 36, with a circle at
                ' (50,40) of radius 4, has its nearest point at (50,36), at squared distance 16.
                ' That is not below 16 minus the tolerance, so a label that only touches the
                ' envelope passes.
                If dx * dx + dy * dy < oBox.Circle.radius * oBox.Circle.radius - 0.0000001 Then Return False
            ElseIf RectanglesOverlap(oLabel, oBox.Rectangle) Then
                Return False
            End If
        Next
        For Each oBox As EmbossBoundingBox In If(collStampText, New EmbossBoundingBox() {})
            If RectanglesOverlap(oLabel, GetEmbossRectangleAlreadyPresentInManifold(oBox)) Then Return False
        Next
        Return True
    End Function

    Private Function RectanglesOverlap(ByVal r1 As Rectangle, ByVal r2 As Rectangle) As Boolean
        ' The strict comparisons mean rectangles that only share an edge do not overlap. r2's
        ' corners may come in either order, while r1 must have min below max. Example: r1 x 0 to
        ' 10 and r2 x 10 to 20 give 10 > 10, which is false.
        Return Math.Min(r1.maxPoint.x, Math.Max(r2.minPoint.x, r2.maxPoint.x)) > Math.Max(r1.minPoint.x, Math.Min(r2.minPoint.x, r2.maxPoint.x)) AndAlso
               Math.Min(r1.maxPoint.y, Math.Max(r2.minPoint.y, r2.maxPoint.y)) > Math.Max(r1.minPoint.y, Math.Min(r2.minPoint.y, r2.maxPoint.y))
    End Function

    ''' <summary>The label's length in text heights, as PositionEmboss measures it.</summary>
    Private Function GetTextLength(ByVal oEmboss As EmbossText) As Double
        Dim strText As String = Trim(oEmboss.Text)
        If Len(strText) > 9 Then
            Return Len(strText) - 1.75 - 0.35 * strText.ToUpper.Count(Function(c) c = "I"c)
        End If
        Return Len(strText)
    End Function

    ''' <summary>A value on a bound counts as inside; the bounds may come in either order.</summary>
    Private Function IsInsideCloseRange(ByVal dBound1 As Double, ByVal dBound2 As Double, ByVal dValue As Double) As Boolean
        Return dValue >= Math.Min(dBound1, dBound2) AndAlso dValue <= Math.Max(dBound1, dBound2)
    End Function

    ''' <summary>0 for an input of 0 instead of an infinite value, as PositionEmboss has it.</summary>
    Private Function cot(ByVal num As Double) As Double
        Return If(num = 0, 0, 1 / Math.Tan(num))
    End Function

    Private Function MathPointToPoint3D(ByVal oPoint As MathPoint) As Point3D
        Dim oResult As New Point3D
        ' Elements 0, 1 and 2 of ArrayData become x, y and z.
        oResult.x = oPoint.ArrayData(0) : oResult.y = oPoint.ArrayData(1) : oResult.z = oPoint.ArrayData(2)
        Return oResult
    End Function

    ''' <summary>Translation that moves the origin to the cavity centre.</summary>
    Private Function GetTransformationAsPerCavityCentrePoint(ByVal CentP As MathPoint) As MathTransform
        Dim oMathUtil As MathUtility = iswApp.GetMathUtility
        ' The sixteen values follow the MathTransform layout: a 3×3 identity rotation, the point
        ' as translation, a scale of 1 and three unused zeros.
        Dim arrData() As Double = {1, 0, 0, 0, 1, 0, 0, 0, 1, CentP.ArrayData(0), CentP.ArrayData(1), CentP.ArrayData(2), 1, 0, 0, 0}
        Return oMathUtil.CreateTransform(arrData)
    End Function
End Class
