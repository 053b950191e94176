' Works out where an emboss text sits relative to its insertion point for the four right-angle
' rotations. The MathPoint overload of SetLowerLeftPoint moves a given point by the text's height
' and length into EmbossInsertionPoint, where length is TextHeight times GetTextLength. Beside a
' rectangular outline it may also set ToReverseXTransform or ToReverseYTransform.
' GetEmbossTextRectangleOfChamfer then reads that shared state to build the text's two corner
' points, so it must run after that overload. The Point3D overload of SetLowerLeftPoint instead
' writes the emboss's OriginX and OriginY directly from a plain point.
Imports SolidWorks.Interop.swconst
Imports VelviNex
Imports VESTCavityStructure985
Imports SolidWorks.Interop.sldworks
Imports IxmeMex
Imports System.Math
Imports FenleVio
Imports VESTEmbossText985
Imports VESTCavityBrowser985
Imports VESTDRC985
Imports VESTAssyEnvelope985
Imports VestLocalization

Partial Public Class PositionEmbossCavity
    ''' <summary>
    ''' Set only by the MathPoint overload of SetLowerLeftPoint, and read by
    ''' GetEmbossTextRectangleOfChamfer as the base point for both corners.
    ''' </summary>
    Dim EmbossInsertionPoint As MathPoint
    ''' <summary>
    ''' When True, GetEmbossTextRectangleOfChamfer negates its X offsets in all four rotations. The
    ''' code here only ever sets it to True.
    ''' </summary>
    Dim ToReverseXTransform As Boolean
    ''' <summary>
    ''' When True, Y offsets are negated in rotations 0, 90 and 180, while rotation 270 ignores it.
    ''' In rotation 0 it also stops the extra height flip for face F.
    ''' </summary>
    Dim ToReverseYTransform As Boolean

    ''' <summary>
    ''' Returns the text's corner points for rotations 0, 90, 180 and 270, each coordinate rounded
    ''' to four decimals. Any other rotation leaves both corners as newly constructed Point3D
    ''' values. Corners are not reordered, so a reverse flag can give minPoint larger coordinates
    ''' than maxPoint.
    ''' </summary>
    Private Function GetEmbossTextRectangleOfChamfer(ByVal oEmboss As EmbossText) As Rectangle
        Dim lRectangle As New Rectangle
        Dim lMinPoint As New Point3D
        Dim lMaxpoint As New Point3D
        Dim iFirstDigit As Short = 4
        Dim lPoint As New Point3D
        Select Case oEmboss.Rotation
            Case 0
                lPoint = MathPointToPoint3D(EmbossInsertionPoint)
                Dim UpperLeftMathPoint As MathPoint = PointAccToVector(Nothing, lPoint)
                lMinPoint.x = Math.Round(UpperLeftMathPoint.ArrayData(0), 4)
                lMinPoint.y = Math.Round(UpperLeftMathPoint.ArrayData(1), 4)
                lMinPoint.z = Math.Round(UpperLeftMathPoint.ArrayData(2), 4)
                ' Example: TextHeight 2 and GetTextLength 5 give length 10 and height 2. With no
                ' flags and FaceName "F", the vector components become (10, -2, 0).
                Dim lEmbossLength As Double = (CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss))
                Dim lEmbossHeight As Double = CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight)
                If ToReverseXTransform Then lEmbossLength = -lEmbossLength
                If ToReverseYTransform Then lEmbossHeight = -lEmbossHeight
                If Not ToReverseYTransform Then
                    ' The case-insensitive match on face F flips the height only when the Y flag
                    ' has not already flipped it, so the two flips never combine.
                    If FaceName.ToUpperInvariant = "F".ToUpperInvariant Then
                        lEmbossHeight = -lEmbossHeight
                    End If
                End If
                Dim EmbossVector As MathVector = ReturnVectorTransform(lEmbossLength, lEmbossHeight, 0)
                Dim LowerRightMathpoint As MathPoint = PointAccToVector(EmbossVector, lPoint)
                lMaxpoint.x = Math.Round(LowerRightMathpoint.ArrayData(0), 4)
                lMaxpoint.y = Math.Round(LowerRightMathpoint.ArrayData(1), 4)
                lMaxpoint.z = Math.Round(LowerRightMathpoint.ArrayData(2), 4)
            Case 90
                lPoint = MathPointToPoint3D(EmbossInsertionPoint)
                ' For rotation 90 the height runs along X and the length along Y. The min corner
                ' is offset (-TextHeight, 0) and the max corner (0, length), each relative to the
                ' insertion point rather than to each other.
                Dim lEmbossLength As Double = -CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight)
                If ToReverseXTransform Then lEmbossLength = -lEmbossLength
                Dim EmbossVector As MathVector = ReturnVectorTransform(lEmbossLength, 0, 0)
                Dim LowerLeftMathpoint As MathPoint = PointAccToVector(EmbossVector, lPoint)
                lMinPoint.x = Math.Round(LowerLeftMathpoint.ArrayData(0), 4)
                lMinPoint.y = Math.Round(LowerLeftMathpoint.ArrayData(1), 4)
                lMinPoint.z = Math.Round(LowerLeftMathpoint.ArrayData(2), 4)
                Dim lEmbossHeight As Double = CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss)
                If ToReverseYTransform Then lEmbossHeight = -lEmbossHeight
                Dim EmbossVector2 As MathVector = ReturnVectorTransform(0, lEmbossHeight, 0)
                Dim Upperrightmathpoint As MathPoint = PointAccToVector(EmbossVector2, lPoint)
                lMaxpoint.x = Math.Round(Upperrightmathpoint.ArrayData(0), 4)
                lMaxpoint.y = Math.Round(Upperrightmathpoint.ArrayData(1), 4)
                lMaxpoint.z = Math.Round(Upperrightmathpoint.ArrayData(2), 4)
            Case 180
                lPoint = MathPointToPoint3D(EmbossInsertionPoint)
                ' Rotation 180 puts the min corner at the full negative offset (-length,
                ' -TextHeight) and takes the insertion point itself as the max corner.
                Dim lEmbossLength As Double = -CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss)
                Dim lEmbossHeight As Double = -CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight)
                If ToReverseXTransform Then lEmbossLength = -lEmbossLength
                If ToReverseYTransform Then lEmbossHeight = -lEmbossHeight
                Dim EmbossVector As MathVector = ReturnVectorTransform(lEmbossLength, lEmbossHeight, 0)
                Dim LowerRightMathpoint As MathPoint = PointAccToVector(EmbossVector, lPoint)
                lMinPoint.x = Math.Round(LowerRightMathpoint.ArrayData(0), 4)
                lMinPoint.y = Math.Round(LowerRightMathpoint.ArrayData(1), 4)
                lMinPoint.z = Math.Round(LowerRightMathpoint.ArrayData(2), 4)
                Dim UperleftmathPoint As MathPoint = PointAccToVector(Nothing, lPoint)
                lMaxpoint.x = Math.Round(UperleftmathPoint.ArrayData(0), 4)
                lMaxpoint.y = Math.Round(UperleftmathPoint.ArrayData(1), 4)
                lMaxpoint.z = Math.Round(UperleftmathPoint.ArrayData(2), 4)
            Case 270
                lPoint = MathPointToPoint3D(EmbossInsertionPoint)
                ' Rotation 270 always uses (0, -length) for the min corner without checking
                ' ToReverseYTransform. Only the max corner's X offset follows ToReverseXTransform.
                Dim lEmbossHeight As Double = -CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss)
                Dim EmbossVector1 As MathVector = ReturnVectorTransform(0, lEmbossHeight, 0)
                Dim UpperleftMathpoint As MathPoint = PointAccToVector(EmbossVector1, lPoint)
                lMinPoint.x = Math.Round(UpperleftMathpoint.ArrayData(0), 4)
                lMinPoint.y = Math.Round(UpperleftMathpoint.ArrayData(1), 4)
                lMinPoint.z = Math.Round(UpperleftMathpoint.ArrayData(2), 4)
                Dim lEmbossLength As Double = CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight)
                If ToReverseXTransform Then lEmbossLength = -lEmbossLength
                Dim EmbossVector2 As MathVector = ReturnVectorTransform(lEmbossLength, 0, 0)
                Dim lowerrightmathpoint As MathPoint = PointAccToVector(EmbossVector2, lPoint)
                lMaxpoint.x = Math.Round(lowerrightmathpoint.ArrayData(0), 4)
                lMaxpoint.y = Math.Round(lowerrightmathpoint.ArrayData(1), 4)
                lMaxpoint.z = Math.Round(lowerrightmathpoint.ArrayData(2), 4)
        End Select
        lRectangle.minPoint = lMinPoint
        lRectangle.maxPoint = lMaxpoint
        Return lRectangle
    End Function

    ''' <summary>
    ''' Set the lower left corner point of the emboss
    ''' so that the top left point of the text is on oPoint
    ''' </summary>
    ''' <param name="oEmboss">The Emboss text to adjust</param>
    ''' <param name="oPoint">The lower left point</param>
    Private Sub SetLowerLeftPoint(ByRef oEmboss As EmbossText, ByVal oPoint As Point3D)
        ' The rotation decides which origin coordinates are shifted from oPoint, and any other
        ' rotation leaves OriginX and OriginY unchanged. Shifted values are rounded to four
        ' decimals and converted to text on assignment. Example: rotation 180, point (10, 5),
        ' TextHeight 2 and GetTextLength 5 give OriginX 20 and OriginY 7.
        Select Case oEmboss.Rotation
            Case 0
                oEmboss.OriginX = oPoint.x.ToString
                oEmboss.OriginY = oPoint.y.ToString
            Case 90
                oEmboss.OriginX = Math.Round(oPoint.x + CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight), 4)
                oEmboss.OriginY = oPoint.y.ToString
            Case 180
                oEmboss.OriginY = Math.Round(oPoint.y + CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight), 4)
                oEmboss.OriginX = Math.Round(oPoint.x + (CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss)), 4)
            Case 270
                oEmboss.OriginX = oPoint.x.ToString
                oEmboss.OriginY = Math.Round(oPoint.y + (CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss)), 4)
        End Select
    End Sub

    ''' <summary>
    ''' Stores in EmbossInsertionPoint the point that GetEmbossTextRectangleOfChamfer measures from,
    ''' and may set a reverse flag. Only rotation 0 ignores oFPBoundingBox and EmbossPos. Rotation 0
    ''' stores oPoint itself, while the other rotations store a new point from AddVector.
    ''' </summary>
    Private Sub SetLowerLeftPoint(ByRef oEmboss As EmbossText, ByVal oPoint As MathPoint, Optional ByVal oFPBoundingBox As FPBoundingBox = Nothing, _
    Optional ByVal EmbossPos As EmbossPosition = EmbossPosition.BELOW)
        Dim lVector As MathVector
        Select Case oEmboss.Rotation
            Case 0
                EmbossInsertionPoint = oPoint
            Case 90
                ' The unmirrored offset is applied first, so the range test below checks this
                ' candidate point.
                lVector = ReturnVectorTransform(CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight), 0, 0)
                EmbossInsertionPoint = CType(oPoint.AddVector(lVector), MathPoint)
                If oFPBoundingBox.curveType = CurveType.Rectangle Then
                    ' If the candidate's first coordinate lies in the rectangle's x range and the
                    ' text goes RIGHT, the offset is mirrored and ToReverseXTransform is set, so
                    ' the corner computation mirrors as well. Example: TextHeight 2 turns offset
                    ' components (2, 0, 0) into (-2, 0, 0).
                    If IsInsideCloseRange(oFPBoundingBox.Rectangle.minPoint.x, oFPBoundingBox.Rectangle.maxPoint.x, EmbossInsertionPoint.ArrayData(0)) AndAlso EmbossPos = EmbossPosition.RIGHT Then
                        ToReverseXTransform = True
                        lVector = ReturnVectorTransform(-CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight), 0, 0)
                        EmbossInsertionPoint = CType(oPoint.AddVector(lVector), MathPoint)
                    End If
                End If
            Case 180
                ' With a rectangle outline and ABOVE, the point is placed at once at oPoint plus
                ' (length, minus TextHeight), and no reverse flag is recorded. Length here and
                ' below is TextHeight times GetTextLength.
                If oFPBoundingBox.curveType = CurveType.Rectangle AndAlso EmbossPos = EmbossPosition.ABOVE Then
                    lVector = ReturnVectorTransform(CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss), -CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight), 0)
                    EmbossInsertionPoint = CType(oPoint.AddVector(lVector), MathPoint)
                Else
                    ' The default for 180 is offset (length, TextHeight). With TextHeight 2 and
                    ' GetTextLength 5 that is (10, 2, 0).
                    lVector = ReturnVectorTransform(CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss), CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight), 0)
                    EmbossInsertionPoint = CType(oPoint.AddVector(lVector), MathPoint)
                    If oFPBoundingBox.curveType = CurveType.Rectangle Then
                        If IsInsideCloseRange(oFPBoundingBox.Rectangle.minPoint.y, oFPBoundingBox.Rectangle.maxPoint.y, EmbossInsertionPoint.ArrayData(1)) AndAlso EmbossPos = EmbossPosition.ABOVE Then
                            ToReverseYTransform = True
                            lVector = ReturnVectorTransform(CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight), -CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss), 0)
                            EmbossInsertionPoint = CType(oPoint.AddVector(lVector), MathPoint)
                        ElseIf IsInsideCloseRange(oFPBoundingBox.Rectangle.minPoint.x, oFPBoundingBox.Rectangle.maxPoint.x, EmbossInsertionPoint.ArrayData(0)) AndAlso EmbossPos = EmbossPosition.RIGHT Then
                            ToReverseXTransform = True
                            lVector = ReturnVectorTransform(-CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss), CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight), 0)
                            EmbossInsertionPoint = CType(oPoint.AddVector(lVector), MathPoint)
                        End If
                    End If
                End If
            Case 270
                If oFPBoundingBox.curveType = CurveType.Rectangle AndAlso EmbossPos = EmbossPosition.ABOVE Then
                    ' Rotation 270 above a rectangular outline moves the point by (0, -length) and
                    ' sets no flag.
                    lVector = ReturnVectorTransform(0, -CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss), 0)
                    EmbossInsertionPoint = CType(oPoint.AddVector(lVector), MathPoint)
                Else
                    ' Otherwise the point moves by (0, length). With TextHeight 2 and
                    ' GetTextLength 5 the offset is (0, 10, 0).
                    lVector = ReturnVectorTransform(0, (CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss)), 0)
                    EmbossInsertionPoint = CType(oPoint.AddVector(lVector), MathPoint)
                    If oFPBoundingBox.curveType = CurveType.Rectangle Then
                        If IsInsideCloseRange(oFPBoundingBox.Rectangle.minPoint.y, oFPBoundingBox.Rectangle.maxPoint.y, EmbossInsertionPoint.ArrayData(1)) AndAlso EmbossPos = EmbossPosition.ABOVE Then
                            ToReverseYTransform = True
                            lVector = ReturnVectorTransform(0, -CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss), 0)
                            EmbossInsertionPoint = CType(oPoint.AddVector(lVector), MathPoint)
                        End If
                    End If
                End If

        End Select
        lVector = Nothing
    End Sub
End Class
