' Turns emboss boxes, cavity envelopes and the selected face's edges into rectangle or circle
' bounding shapes for overlap checks, and finds emboss insertion points on that face. Emboss boxes
' become face-local rectangles, chosen by face letter when the face is flat. Envelope dimension
' strings are classified by letter and stored in collFPBoundingBox as rectangles or circles. The
' chamfer box is built from the edges of oInsertingFace and goes into oManifoldBoundingBox. The
' point and vector helpers round coordinates, apply FaceTransform, convert between internal units
' and LengthUnit, and project points onto the plane of a face.
Imports System.Runtime.Serialization.Formatters.Binary
Imports VESTCavityGraphics985
Imports VESTNetColor985
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes
Imports VestLocalization
Imports System.Text.RegularExpressions
Imports VESTEmbossText985
Imports VESTCavityStructure985
Imports VelviNex
Imports VESTVirtualFeature985

Partial Public Class PositionEmbossCavity

#Region "Global Declarations "

    Private InsertingEmbossText As VelviNex.EmbossText
    ''' <summary>
    ''' Face whose edge endpoints GetChamferBoundingBox reads, so it must be assigned before that
    ''' call.
    ''' </summary>
    Dim oInsertingFace As SolidWorks.Interop.sldworks.Face2
    ''' <summary>
    ''' Transform that ReturnVectorTransform applies to every vector it builds.
    ''' </summary>
    Private FaceTransform As SolidWorks.Interop.sldworks.MathTransform
    'Variables for Overlapping Check
    Dim oManifoldBoundingBox As ManifoldBoundingBox

#End Region


    ''' <summary>
    ''' Maps an existing emboss box into the coordinate frame used for overlap tests, with every
    ''' coordinate rounded to 4 decimals so near-equal edges compare as equal.
    ''' </summary>
    Private Function GetEmbossRectangleAlreadyPresentInManifold(ByVal EmbossBox As EmbossBoundingBox) As Rectangle
        Dim EmbossRectangle As New Rectangle
        Dim EmbossMIN As New Point3D
        Dim EmbossMAX As New Point3D

        ' Curved faces keep the full 3D diagonal, while flat faces drop to two axes and leave z
        ' unset.
        If isFlatFace = False Then
            EmbossMIN.x = Math.Round(EmbossBox.LowerDiagonalX, 4)
            EmbossMIN.y = Math.Round(EmbossBox.LowerDiagonalY, 4)
            EmbossMIN.z = Math.Round(EmbossBox.LowerDiagonalZ, 4)
            EmbossMAX.x = Math.Round(EmbossBox.UpperDiagonalX, 4)
            EmbossMAX.y = Math.Round(EmbossBox.UpperDiagonalY, 4)
            EmbossMAX.z = Math.Round(EmbossBox.UpperDiagonalZ, 4)
        Else
            ' FaceName is upper-cased and so is each case literal, which makes the match
            ' case-insensitive. Each face letter picks which two world axes become x and y. A name
            ' matching no case leaves both points as they were created.
            Select Case FaceName.ToUpperInvariant
                Case "A".ToUpperInvariant
                    EmbossMIN.x = Math.Round(EmbossBox.LowerDiagonalX, 4)
                    ' A negated axis swaps the source bounds so that min stays below max. For
                    ' example, Z from 1 to 3 on face A gives y from -3 to -1.
                    EmbossMIN.y = -(Math.Round(EmbossBox.UpperDiagonalZ, 4))

                    EmbossMAX.x = Math.Round(EmbossBox.UpperDiagonalX, 4)
                    EmbossMAX.y = -(Math.Round(EmbossBox.LowerDiagonalZ, 4))

                Case "B".ToUpperInvariant
                    EmbossMIN.x = Math.Round(EmbossBox.LowerDiagonalX, 4)
                    EmbossMIN.y = Math.Round(EmbossBox.LowerDiagonalY, 4)

                    EmbossMAX.x = Math.Round(EmbossBox.UpperDiagonalX, 4)
                    EmbossMAX.y = Math.Round(EmbossBox.UpperDiagonalY, 4)

                Case "C".ToUpperInvariant
                    EmbossMIN.x = Math.Round(EmbossBox.LowerDiagonalX, 4)
                    EmbossMIN.y = Math.Round(EmbossBox.LowerDiagonalZ, 4)

                    EmbossMAX.x = Math.Round(EmbossBox.UpperDiagonalX, 4)
                    EmbossMAX.y = Math.Round(EmbossBox.UpperDiagonalZ, 4)

                Case "D".ToUpperInvariant
                    EmbossMIN.x = Math.Round(EmbossBox.LowerDiagonalZ, 4)
                    EmbossMIN.y = Math.Round(EmbossBox.LowerDiagonalY, 4)

                    EmbossMAX.x = Math.Round(EmbossBox.UpperDiagonalZ, 4)
                    EmbossMAX.y = Math.Round(EmbossBox.UpperDiagonalY, 4)

                Case "E".ToUpperInvariant
                    EmbossMIN.x = -Math.Round(EmbossBox.UpperDiagonalZ, 4)
                    EmbossMIN.y = Math.Round(EmbossBox.LowerDiagonalY, 4)

                    EmbossMAX.x = -Math.Round(EmbossBox.LowerDiagonalZ, 4)
                    EmbossMAX.y = Math.Round(EmbossBox.UpperDiagonalY, 4)

                Case "F".ToUpperInvariant
                    EmbossMIN.x = -Math.Round(EmbossBox.UpperDiagonalX, 4)
                    EmbossMIN.y = Math.Round(EmbossBox.LowerDiagonalY, 4)

                    EmbossMAX.x = -Math.Round(EmbossBox.LowerDiagonalX, 4)
                    EmbossMAX.y = Math.Round(EmbossBox.UpperDiagonalY, 4)
            End Select
        End If
        EmbossRectangle.minPoint = EmbossMIN
        EmbossRectangle.maxPoint = EmbossMAX
        Return EmbossRectangle
    End Function

    ''' <summary>
    ''' Stores the envelope's bounding shape in slot count of collFPBoundingBox. Any exception is
    ''' swallowed and the slot is left as it was, and so is a slot whose type matches no branch.
    ''' </summary>
    Private Sub GetBoundingBoxOfAssemblyEnvelope(ByVal Cavdata As CavityData, ByVal count As Integer)
        Try
            Dim env As EnvelopeType = CheckEnvelopeType(Cavdata.Free9)
            ' Non-rectangular envelopes are treated as their enclosing rectangle.
            If env = EnvelopeType.Rectangle Or env = EnvelopeType.NonRectangular Then
                collFPBoundingBox(count).curveType = CurveType.Rectangle
                Dim rec As New Rectangle, MinPoint As New Point3D, MaxPoint As New Point3D

                getEnvelopeBoundingBox(Cavdata, MinPoint, MaxPoint)
                rec.minPoint = MinPoint
                rec.maxPoint = MaxPoint
                collFPBoundingBox(count).Rectangle = rec

            ElseIf env = EnvelopeType.Circle Then
                collFPBoundingBox(count).curveType = CurveType.Circle
                Dim circ As New Circle
                circ.centerPoint = GetCenter2D(Cavdata)
                Dim MinPoint As New Point3D, MaxPoint As New Point3D
                getEnvelopeBoundingBox(Cavdata, MinPoint, MaxPoint)
                ' The radius is half the x-extent plus the clearance. For example, x from 10 to 30
                ' with a clearance of 0.5 gives a radius of 10.5.
                circ.radius = modifiedClearanceAsPerBlockUnit + Math.Abs(MaxPoint.x - MinPoint.x) / 2
                collFPBoundingBox(count).Circle = circ

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Classifies an envelope by the letters left after removing digits and semicolons. For
    ''' example, "L20;W10" leaves "LW" and gives Rectangle, "A12" gives Circle, and "L20;A5" gives
    ''' NonRectangular. A string with neither letter, or a Nothing string that throws at Trim, falls
    ''' through and returns the enum's default value.
    ''' </summary>
    Private Function CheckEnvelopeType(ByVal EnvDimension As String) As EnvelopeType

        Try
            EnvDimension = EnvDimension.Trim
            Dim dim1 As String = Regex.Replace(EnvDimension, "[0-9;]", "")
            Dim isHavingLetterL As Boolean = False
            Dim isHavingLetterA As Boolean = False

            If dim1.Length > 0 Then
                ' The comparison is against upper case, so "l" and "a" count as well.
                For Each c As Char In dim1
                    If Char.ToUpper(c) = "L".ToUpperInvariant Then
                        isHavingLetterL = True
                    ElseIf Char.ToUpper(c) = "A".ToUpperInvariant Then
                        isHavingLetterA = True
                    End If
                Next
                If (isHavingLetterL = True) And (isHavingLetterA = True) Then
                    Return EnvelopeType.NonRectangular
                Else
                    If isHavingLetterL = True Then
                        Return EnvelopeType.Rectangle

                    ElseIf isHavingLetterA = True Then
                        Return EnvelopeType.Circle

                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Takes the start and end points of every edge of oInsertingFace and uses the pair that lies
    ''' farthest apart as the rectangle's two corners. Those corners are the raw endpoints, not
    ''' component-wise minimum and maximum values.
    ''' </summary>
    Private Sub GetChamferBoundingBox()
        oManifoldBoundingBox = New ManifoldBoundingBox
        Dim oPoint As SolidWorks.Interop.sldworks.MathPoint
        Dim oTmpEdge As SolidWorks.Interop.sldworks.Edge
        Dim oTmpCurve As Object
        Dim oTmpCurvePramArray As Object
        Dim oTmpCurveArray As Object
        Dim oFaceEdges As Object = oInsertingFace.GetEdges()
        Dim oMathUtil As SolidWorks.Interop.sldworks.MathUtility
        oMathUtil = iswApp.GetMathUtility
        Dim collEdgePoint As New Collection
        For Each oTmpEdge In oFaceEdges
            oTmpCurve = oTmpEdge.GetCurve()
            oTmpCurvePramArray = oTmpEdge.GetCurveParams2()
            oTmpCurveArray = Nothing
            ' GetCurveParams2 holds the start point in indices 0 to 2 and the end point in indices
            ' 3 to 5.
            oPoint = mdlUCS.CreatePoint(oMathUtil, oTmpCurvePramArray(0), oTmpCurvePramArray(1), oTmpCurvePramArray(2))
            collEdgePoint.Add(oPoint)
            oPoint = mdlUCS.CreatePoint(oMathUtil, oTmpCurvePramArray(3), oTmpCurvePramArray(4), oTmpCurvePramArray(5))
            collEdgePoint.Add(oPoint)
            oTmpEdge = Nothing
            oTmpCurveArray = Nothing
            oTmpCurvePramArray = Nothing
        Next
        oFaceEdges = Nothing
        oMathUtil = Nothing
        oPoint = Nothing
        ' Starting at -1 means the first pair is recorded even when its distance is zero.
        Dim BiggestDistance As Double = -1
        Dim BiggestDistancePoint As SolidWorks.Interop.sldworks.MathPoint()
        Dim tmpPoint As SolidWorks.Interop.sldworks.MathPoint
        ReDim BiggestDistancePoint(1)
        ' Every ordered pair is compared, itself included, so each pair is visited twice. Because
        ' the test is strictly greater, the first pair found at the largest distance is the one
        ' kept.
        For i As Integer = 1 To collEdgePoint.Count
            tmpPoint = collEdgePoint(i)
            For j As Integer = 1 To collEdgePoint.Count
                oPoint = collEdgePoint(j)
                Dim pointDistance As Double = Me.Distance(oPoint, tmpPoint)
                If pointDistance > BiggestDistance Then
                    BiggestDistance = pointDistance
                    BiggestDistancePoint(0) = oPoint
                    BiggestDistancePoint(1) = tmpPoint
                End If
                oPoint = Nothing
            Next
            tmpPoint = Nothing
        Next
        collEdgePoint = Nothing
        Dim rec As New Rectangle
        Dim oUtil As New VESTReadCavityData985.Extensions.classes.Utility


        ' Edge coordinates come in the API's internal units and are converted to LengthUnit to
        ' match the other bounding shapes.
        rec.minPoint.x = oUtil.GetValueFromInternalUnit(BiggestDistancePoint(0).ArrayData(0), LengthUnit)
        rec.minPoint.y = oUtil.GetValueFromInternalUnit(BiggestDistancePoint(0).ArrayData(1), LengthUnit)
        rec.minPoint.z = oUtil.GetValueFromInternalUnit(BiggestDistancePoint(0).ArrayData(2), LengthUnit)

        rec.maxPoint.x = oUtil.GetValueFromInternalUnit(BiggestDistancePoint(1).ArrayData(0), LengthUnit)
        rec.maxPoint.y = oUtil.GetValueFromInternalUnit(BiggestDistancePoint(1).ArrayData(1), LengthUnit)
        rec.maxPoint.z = oUtil.GetValueFromInternalUnit(BiggestDistancePoint(1).ArrayData(2), LengthUnit)

        oManifoldBoundingBox.rectangle = rec
        rec = Nothing
        oUtil = Nothing
    End Sub
    ''' <summary>
    ''' Euclidean distance between the two points, computed from their ArrayData coordinates.
    ''' </summary>
    Private Function Distance(ByVal point1 As SolidWorks.Interop.sldworks.MathPoint, ByVal point2 As SolidWorks.Interop.sldworks.MathPoint) As Double
        Return (Math.Sqrt(((point2.ArrayData(0) - point1.ArrayData(0)) ^ 2) + ((point2.ArrayData(1) - point1.ArrayData(1)) ^ 2) + ((point2.ArrayData(2) - point1.ArrayData(2)) ^ 2)))
    End Function
    ''' <summary>
    ''' Builds a vector from the given components and maps it through FaceTransform. On any
    ''' exception, Exit Function returns Nothing.
    ''' </summary>
    Private Function ReturnVectorTransform(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double) As SolidWorks.Interop.sldworks.MathVector
        Try
            Dim oMathUtil As SolidWorks.Interop.sldworks.MathUtility
            oMathUtil = iswApp.GetMathUtility
            Dim oVector As SolidWorks.Interop.sldworks.MathVector = Nothing
            oVector = mdlUCS.CreateVector(oMathUtil, xval, yval, zval)
            oVector = oVector.MultiplyTransform(FaceTransform)
            oMathUtil = Nothing
            Return oVector
        Catch ex As Exception
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Rounds the point to 4 decimals and returns it unchanged when vect is Nothing. Otherwise it
    ''' translates the point by vect and rounds the result again, so both the input and the output
    ''' are at 4-decimal precision.
    ''' </summary>
    Private Function PointAccToVector(ByVal vect As SolidWorks.Interop.sldworks.MathVector, ByVal pt As Point3D) As SolidWorks.Interop.sldworks.MathPoint
        '*******
        ' Function to find the new coordinate of a given point with respect to the transformation provided by a transformatrix.
        '*******
        'Increased precision for improving accuracy
        Dim oMathUtil As SolidWorks.Interop.sldworks.MathUtility = iswApp.GetMathUtility
        Dim round As Int16 = 4
        pt.x = Math.Round(pt.x, round)
        pt.y = Math.Round(pt.y, round)
        pt.z = Math.Round(pt.z, round)

        Dim oPoint As SolidWorks.Interop.sldworks.MathPoint = mdlUCS.CreatePoint(oMathUtil, pt.x, pt.y, pt.z)
        oMathUtil = Nothing
        If vect Is Nothing Then
            Return oPoint
        End If
        oPoint = oPoint.AddVector(vect)

        Dim roundedData(2) As Double
        roundedData(0) = Math.Round(oPoint.ArrayData(0), round)
        roundedData(1) = Math.Round(oPoint.ArrayData(1), round)
        roundedData(2) = Math.Round(oPoint.ArrayData(2), round)
        oPoint.ArrayData = roundedData
        Return oPoint
    End Function

    '***********
    ' To Find the exact insertion point for Embossing
    Private Function ExactInsertionPoint(ByVal InsertingEmbossText As VelviNex.EmbossText, ByVal EmbossInsertionPoint As SolidWorks.Interop.sldworks.MathPoint) As SolidWorks.Interop.sldworks.MathPoint

        ' On a flat face the passed point is ignored and the emboss center is used, converted from
        ' LengthUnit into internal units.
        Dim oUti As New VESTReadCavityData985.Extensions.classes.Utility
        If isFlatFace = True Then
            Dim EmbossCenter As Point3D = GetCenter3D(InsertingEmbossText)
            Dim oMathUtil As SolidWorks.Interop.sldworks.MathUtility
            oMathUtil = iswApp.GetMathUtility
            EmbossCenter.x = oUti.ChangeValueInInternalUnit(EmbossCenter.x, LengthUnit)
            EmbossCenter.y = oUti.ChangeValueInInternalUnit(EmbossCenter.y, LengthUnit)
            EmbossCenter.z = oUti.ChangeValueInInternalUnit(EmbossCenter.z, LengthUnit)
            Dim EmbossInsertionPnt As SolidWorks.Interop.sldworks.MathPoint = mdlUCS.CreatePoint(oMathUtil, EmbossCenter.x, EmbossCenter.y, EmbossCenter.z)
            oUti = Nothing
            Return EmbossInsertionPnt
        Else
            ' On a non-flat face the coordinates of the passed MathPoint are converted and written
            ' back into that same object, which is then returned, so the caller's point is
            ' modified.
            Dim dummyArrayData(2) As Double
            dummyArrayData(0) = oUti.ChangeValueInInternalUnit(EmbossInsertionPoint.ArrayData(0), LengthUnit)
            dummyArrayData(1) = oUti.ChangeValueInInternalUnit(EmbossInsertionPoint.ArrayData(1), LengthUnit)
            dummyArrayData(2) = oUti.ChangeValueInInternalUnit(EmbossInsertionPoint.ArrayData(2), LengthUnit)
            EmbossInsertionPoint.ArrayData = dummyArrayData
            oUti = Nothing
            Return EmbossInsertionPoint
        End If
    End Function

    ''' <summary>
    ''' Projects (X, Y, Z) onto the plane of a planar face. The projection is used only if it falls
    ''' inside the face's axis-aligned box; otherwise the API's closest point on the face is used.
    ''' </summary>
    Private Function GetNearestPointOnFace(ByVal oFace As SolidWorks.Interop.sldworks.Face2, ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As SolidWorks.Interop.sldworks.MathPoint

        Dim oTempMathPoint As SolidWorks.Interop.sldworks.MathPoint
        Dim oMathUtil As SolidWorks.Interop.sldworks.MathUtility
        oMathUtil = iswApp.GetMathUtility
        Dim varBox As Object = oFace.GetBox()
        Dim varPlanePrm As Object = oFace.GetSurface().PlaneParams
        Dim BasePoint As Double() = New Double(3) {}
        BasePoint(0) = varPlanePrm(0)
        BasePoint(1) = varPlanePrm(1)
        BasePoint(2) = varPlanePrm(2)
        ' PlaneParams holds the normal in indices 0 to 2 and a root point in indices 3 to 5. This
        ' term is -n·p, so the plane is n·x + d = 0.
        BasePoint(3) = -((((varPlanePrm(0) * varPlanePrm(3)) + (varPlanePrm(1) * varPlanePrm(4))) + (varPlanePrm(2) * varPlanePrm(5))))
        Dim NearestPoint As Double() = New Double(2) {}
        ' Subtracts the normal scaled by the signed distance, which assumes a unit normal. For
        ' example, normal (0,0,1) with root (0,0,5) gives d = -5, and the point (2,3,9) lies 4
        ' away, so it projects to (2,3,5).
        NearestPoint(0) = X - (BasePoint(0) * ((((BasePoint(0) * X) + (BasePoint(1) * Y)) + (BasePoint(2) * Z)) + BasePoint(3)))
        NearestPoint(1) = Y - (BasePoint(1) * ((((BasePoint(0) * X) + (BasePoint(1) * Y)) + (BasePoint(2) * Z)) + BasePoint(3)))
        NearestPoint(2) = Z - (BasePoint(2) * ((((BasePoint(0) * X) + (BasePoint(1) * Y)) + (BasePoint(2) * Z)) + BasePoint(3)))
        Dim varClosestPt As Object
        ' GetBox returns the minimum x, y and z in indices 0 to 2 and the maximum values in
        ' indices 3 to 5.
        If ((NearestPoint(0) >= varBox(0)) And (NearestPoint(0) <= varBox(3)) And (NearestPoint(1) >= varBox(1)) And (NearestPoint(1) <= varBox(4)) And (NearestPoint(2) >= varBox(2)) And (NearestPoint(2) <= varBox(5))) Then
            oTempMathPoint = oMathUtil.CreatePoint(NearestPoint)
        Else
            varClosestPt = oFace.GetClosestPointOn(X, Y, Z)
            oTempMathPoint = mdlUCS.CreatePoint(oMathUtil, varClosestPt(0), varClosestPt(1), varClosestPt(2))
        End If

        GetNearestPointOnFace = oTempMathPoint
        oTempMathPoint = Nothing


    End Function


End Class
