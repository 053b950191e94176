' Computes axis-aligned bounding boxes for placing a cavity or an emboss: a cavity box moved by a
' transform built from the cavity centre point and padded by a clearance, the box of a circular
' arc found by sampling whole-degree points, and the rectangle covered by emboss text at a
' right-angle rotation. All results are returned through ByRef parameters or a Rectangle, and each
' helper works only from its arguments and the class fields it reads.
Imports VESTReadCavityData985.Extensions.classes
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Partial Public Class PositionEmbossCavity


    ''' <summary>
    ''' calculate & set the bounding box of cavity which is to positioned on chamfer as per the cavity centre point
    ''' </summary>
    ''' <param name="minPoint">cavity bounding box minimum point entity</param>
    ''' <param name="maxPoint">cavity bounding box maximum point entity</param>
    Private Sub GetCavityBoundingBoxOnChamfer(ByRef minPoint As Point3D, ByRef maxPoint As Point3D, ByVal CentP As MathPoint)
        ' Any exception is swallowed, so a failure partway through leaves minPoint and maxPoint
        ' only partly updated.
        Try
            Dim arrStart(2) As Double
            Dim arrEnd(2) As Double
            Dim iswMathUtility As MathUtility
            Dim oMathXform As MathTransform
            Dim StartPtNew As MathPoint
            Dim EndPtNew As MathPoint

            iswMathUtility = CType(iswApp.GetMathUtility(), MathUtility)
            Dim roundDigit As Short = 2
            Dim unit As New Utility

            ' Only x and y are carried into the transform; the incoming z is replaced by 0.
            arrStart(0) = 0 + unit.ChangeValueInInternalUnit(minPoint.x, LengthUnit)
            arrStart(1) = 0 + unit.ChangeValueInInternalUnit(minPoint.y, LengthUnit)
            arrStart(2) = 0
            arrEnd(0) = 0 + unit.ChangeValueInInternalUnit(maxPoint.x, LengthUnit)
            arrEnd(1) = 0 + unit.ChangeValueInInternalUnit(maxPoint.y, LengthUnit)
            arrEnd(2) = 0

            StartPtNew = iswMathUtility.CreatePoint(arrStart)
            EndPtNew = iswMathUtility.CreatePoint(arrEnd)

            ' Each corner goes through the same centre-point transform separately, and the results
            ' are converted back into LengthUnit below.
            oMathXform = GetTransformationAsPerCavityCentrePoint(CentP)
            StartPtNew = StartPtNew.MultiplyTransform(oMathXform)
            EndPtNew = EndPtNew.MultiplyTransform(oMathXform)

            ' The clearance pads x and y outward on both sides but not z, then values round to 2
            ' digits; e.g. transformed x of 12.3 to 20.0 with clearance 0.5 gives 11.8 to 20.5.
            minPoint.x = Math.Round(unit.GetValueFromInternalUnit(StartPtNew.ArrayData(0), LengthUnit) - modifiedClearanceAsPerBlockUnit, roundDigit)
            minPoint.y = Math.Round(unit.GetValueFromInternalUnit(StartPtNew.ArrayData(1), LengthUnit) - modifiedClearanceAsPerBlockUnit, roundDigit)
            minPoint.z = Math.Round(unit.GetValueFromInternalUnit(StartPtNew.ArrayData(2), LengthUnit), roundDigit)
            maxPoint.x = Math.Round(unit.GetValueFromInternalUnit(EndPtNew.ArrayData(0), LengthUnit) + modifiedClearanceAsPerBlockUnit, roundDigit)
            maxPoint.y = Math.Round(unit.GetValueFromInternalUnit(EndPtNew.ArrayData(1), LengthUnit) + modifiedClearanceAsPerBlockUnit, roundDigit)
            maxPoint.z = Math.Round(unit.GetValueFromInternalUnit(EndPtNew.ArrayData(2), LengthUnit), roundDigit)


            unit = Nothing
            iswMathUtility = Nothing
            oMathXform = Nothing
            EndPtNew = Nothing
            StartPtNew = Nothing
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Calculate Bounding Box Of Curve
    ''' </summary>
    Private Sub GetBoundingBoxOfCurve(ByVal CenterPt As Point2D, ByVal StartPt As Point2D, ByVal EndPt As Point2D, _
                                      ByRef MinPoint As Point2D, ByRef MaxPoint As Point2D)
        ' Extents start at the opposite extremes so the first comparison always replaces them.
        MinPoint = New Point2D()
        MinPoint.X = Double.MaxValue
        MinPoint.Y = Double.MaxValue
        MaxPoint = New Point2D()
        MaxPoint.X = Double.MinValue
        MaxPoint.Y = Double.MinValue

        ' The radius comes from the start point alone; the end point only supplies an angle.
        Dim radius As Double = Math.Pow(Math.Pow(CenterPt.X - StartPt.X, 2) + Math.Pow(CenterPt.Y - StartPt.Y, 2), 0.5)
        ' Atan2 gives -180 to 180 degrees, and CInt rounds to a whole degree, with halves going to
        ' the even value.
        Dim StartAtan2 As Double = CInt(Math.Atan2(StartPt.Y - CenterPt.Y, StartPt.X - CenterPt.X) * 180 / Math.PI)
        Dim EndAtan2 As Double = CInt(Math.Atan2(EndPt.Y - CenterPt.Y, EndPt.X - CenterPt.X) * 180 / Math.PI)

        ' The exact endpoints are included because the samples below fall only on whole degrees.
        If StartPt.X < MinPoint.X Then MinPoint.X = StartPt.X
        If StartPt.Y < MinPoint.Y Then MinPoint.Y = StartPt.Y
        If StartPt.X > MaxPoint.X Then MaxPoint.X = StartPt.X
        If StartPt.Y > MaxPoint.Y Then MaxPoint.Y = StartPt.Y

        If EndPt.X < MinPoint.X Then MinPoint.X = EndPt.X
        If EndPt.Y < MinPoint.Y Then MinPoint.Y = EndPt.Y
        If EndPt.X > MaxPoint.X Then MaxPoint.X = EndPt.X
        If EndPt.Y > MaxPoint.Y Then MaxPoint.Y = EndPt.Y

        Dim startAngle As Integer = CInt(StartAtan2)
        Dim endAngle As Integer = CInt(EndAtan2)

        startAngle = startAngle Mod 360
        endAngle = endAngle Mod 360

        ' Negative angles from Atan2 are moved into 0 to 359.
        If startAngle < 0 Then startAngle = startAngle + 360
        If endAngle < 0 Then endAngle = endAngle + 360

        ' The arc is swept counterclockwise from start to end; e.g. start 270 and end 0 become 270
        ' to 360, and equal angles give a full 360-degree sweep.
        If startAngle >= endAngle Then endAngle += 360
        ' After the adjustment above, end always exceeds start, so this skips only a 1-degree
        ' span, whose box is just its two endpoints.
        If Math.Abs(endAngle - startAngle) > 1 Then
            ' Inclusive loop, one sample per degree; e.g. centre (0,0), start (1,0), end (0,1)
            ' samples 0 to 90 and gives the box (0,0) to (1,1).
            For i As Integer = startAngle To endAngle
                Dim x As Double = CenterPt.X + (radius * Math.Cos((i * Math.PI / 180)))
                Dim y As Double = CenterPt.Y + (radius * Math.Sin((i * Math.PI / 180)))
                If x < MinPoint.X Then MinPoint.X = x
                If y < MinPoint.Y Then MinPoint.Y = y
                If x > MaxPoint.X Then MaxPoint.X = x
                If y > MaxPoint.Y Then MaxPoint.Y = y
            Next
        End If

    End Sub

    ''' <summary>
    ''' Calculate and return min. max point of rectangle for the emboss
    ''' </summary>
    ''' <param name="oEmboss">Emboss object</param>
    Private Function GetEmbossTextRectangle(ByVal oEmboss As VelviNex.EmbossText) As Rectangle

        Dim oRect As New Rectangle
        Dim minPoint As New Point3D
        Dim maxPoint As New Point3D
        ' Only the four exact right angles are handled; any other rotation returns both points as
        ' freshly created Point3D values, and z is never set.
        Select Case (CShort(oEmboss.Rotation))
            ' Text runs along +x for TextHeight times GetTextLength and rises TextHeight along +y;
            ' e.g. origin (10,5), height 2, length 3 gives (10,5) to (16,7).
            Case 0
                minPoint.x = Math.Round(CommonFunctions.EvaluateToDoubleT(oEmboss.OriginX), 4)
                minPoint.y = Math.Round(CommonFunctions.EvaluateToDoubleT(oEmboss.OriginY), 4)
                maxPoint.x = Math.Round(CommonFunctions.EvaluateToDoubleT(oEmboss.OriginX) + CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
                maxPoint.y = Math.Round(CommonFunctions.EvaluateToDoubleT(oEmboss.OriginY) + CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight), 4)
            ' Text runs along +y and its height extends toward -x; the same example gives (8,5) to
            ' (10,11).
            Case 90
                minPoint.x = Math.Round(CommonFunctions.EvaluateToDoubleT(oEmboss.OriginX) - CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight), 4)
                minPoint.y = Math.Round(CommonFunctions.EvaluateToDoubleT(oEmboss.OriginY), 4)
                maxPoint.x = Math.Round(CommonFunctions.EvaluateToDoubleT(oEmboss.OriginX), 4)
                maxPoint.y = Math.Round(CommonFunctions.EvaluateToDoubleT(oEmboss.OriginY) + CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)

            ' Text runs toward -x and its height extends toward -y; the same example gives (4,3)
            ' to (10,5).
            Case 180
                minPoint.x = Math.Round(CommonFunctions.EvaluateToDoubleT(oEmboss.OriginX) - CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
                minPoint.y = Math.Round(CommonFunctions.EvaluateToDoubleT(oEmboss.OriginY) - CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight), 4)
                maxPoint.x = Math.Round(CommonFunctions.EvaluateToDoubleT(oEmboss.OriginX), 4)
                maxPoint.y = Math.Round(CommonFunctions.EvaluateToDoubleT(oEmboss.OriginY), 4)
            ' Text runs toward -y and its height extends toward +x; the same example gives (10,-1)
            ' to (12,5).
            Case 270
                minPoint.x = Math.Round(CommonFunctions.EvaluateToDoubleT(oEmboss.OriginX), 4)
                minPoint.y = Math.Round(CommonFunctions.EvaluateToDoubleT(oEmboss.OriginY) - CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight) * GetTextLength(oEmboss), 4)
                maxPoint.x = Math.Round(CommonFunctions.EvaluateToDoubleT(oEmboss.OriginX) + CommonFunctions.EvaluateToDoubleT(oEmboss.TextHeight), 4)
                maxPoint.y = Math.Round(CommonFunctions.EvaluateToDoubleT(oEmboss.OriginY), 4)
        End Select
        oRect.minPoint = minPoint
        oRect.maxPoint = maxPoint
        Return oRect
    End Function

End Class
