' Turns one cavity record into a SolidWorks Advanced Hole feature built from stacked cylinder and
' cone-frustum elements. The method first picks the placement. That is either an offset plane,
' picked by name, or the face hit by a ray from the start point along the face normal. Faces that
' belong to an existing advanced hole, emboss or revolved cut are refused. It then reads up to
' thirteen diameter step rows and the port depth ranges through ExtractCavityData and walks the
' rows in index order. For each row it appends elements for the straight part and the tapered
' part, split wherever a port range starts or ends. A running covered depth (prevZbefore and
' CylinderHoleLengthLastLine) and the last diameter (CylinderHoleLengthBefore) carry from one
' element to the next, so each new element's length is measured from where the previous one
' stopped. Unless the call is for editing, the collected elements go to the class-level feature
' manager, and the resulting feature is kept in oAdvHolefeature.
Imports VESTCavityStructure985
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices
Imports VESTCavityGraphics985
Imports VESTReadCavityData985.IOLib
Imports VESTReadCavityData985
Imports VESTDRC985

Partial Public Class CavityByRevolution

    ''' <summary>
    ''' Returns False in four cases: selection fails, the selected face belongs to a refused feature
    ''' type, IsDiaDifferenceValid rejects the diameters, or AdvancedHole returns Nothing; only in
    ''' that last case is ToShift set to 1. With foredit True, no selection or feature is made and
    ''' the elements are only appended to advHoleArr, which the caller reads back through ByRef.
    ''' Elements are appended to whatever advHoleArr already holds, so a caller wanting a fresh hole
    ''' must pass Nothing.
    ''' </summary>
    Private Function CreateCavityWithParamHole(ByRef oCavityStruct As CCavityStructure, ByRef oPt1 As SolidWorks.Interop.sldworks.MathPoint, _
                                        ByRef Axis As SolidWorks.Interop.sldworks.SketchSegment, ByRef oLnForPl As SolidWorks.Interop.sldworks.SketchSegment, _
                                        ByRef OffsetPlaneFeature As SolidWorks.Interop.sldworks.Feature, _
                                        ByVal oFaceNorm As MathVector, Optional ByVal foredit As Boolean = False, _
                                        Optional ByRef advHoleArr() As AdvancedHoleElementData = Nothing, _
                                        Optional ByRef ToShift As Short = 0, _
                                        Optional ByVal oFaceName As String = Nothing) As Boolean
        ' With Resume Next, a statement that throws is skipped and execution carries on. For
        ' example, if OffsetPlaneFeature is Nothing the SelectByID2 line fails, bRetVal keeps its
        ' default False, and the method returns False at the check below.
        On Error Resume Next

        ' The class-level name collection is reset on every call, before any early return, so
        ' names gathered by a previous call are dropped.
        oParametersName = New Collection
        ' ExtractCavityData fills both tables. In lDia, each row is one step: column 0 is its
        ' diameter, column 1 the depth where its straight part ends, column 2 its angle in
        ' radians. Rows 1 to countPorts of lLen hold a port's start depth (column 0) and end depth
        ' (column 1). A zero diameter marks an empty step row.
        Dim lDia(12, 2) As Double, lLen(6, 2) As Double
        Dim countPorts As Short, j As Short
        Dim angle As Double, xProjection As Double, yProjection As Double, zProjection As Double, thetatendofElement1 As Double
        Dim k As Short, i As Short, leftPort As Short
        Dim bRetVal As Boolean
        Dim prevZbefore As Double
        Dim stepIndex(12) As Short
        ' ReDim without Preserve discards any previous contents of the class-level array as well.
        ReDim oPortDimParametersName(6, 2)
        Dim IsPortExists As Boolean, IsFrustumHoleTwiceAdded As Boolean
        Dim ConeFrustumAngleofZ As Double, ConeFrustumDiaEnd As Double
        Dim LengthOfFrust As Double = 0.5
        Dim countDia As Short
        Dim totalprojectpricall(12) As Double
        Dim xProjectionpricall(2) As Double
        Dim dispArr() As DispatchWrapper = Nothing
        Dim advHoleErrors As Object
        Dim IscheckDoubleFrustumHoleExistsBefore As Boolean, IscheckConeExists As Boolean, IsHoleAdded As Boolean, IsLenOK As Boolean
        Dim CylinderHoleLengthBefore As Double, CylinderHoleLength As Double, CylinderHoleLengthLastLine As Double
        Dim DiaTolerance As Double, FrustumDepth As Double
        Dim ConeFrustumsAdditionalAngle As Double, ConeFrustumsPortsAdditionalAngle As Double
        Dim isAddBeforeDim As Boolean
        Dim CylinderHoleDiaBefore As Double
        Dim ConeFrustumsIsEliminated As Boolean
        Dim selMgr As SolidWorks.Interop.sldworks.SelectionMgr
        Dim selectedFace As SolidWorks.Interop.sldworks.Face2
        Dim selectedFeature As SolidWorks.Interop.sldworks.Feature

        ' Placement is chosen only when a new feature will be created; in edit mode the method
        ' goes straight to building elements.
        If foredit = False Then
            If IsOffsetHole Then
                ' For an offset hole the placement is the offset plane, picked by its feature name
                ' at the start point, replacing any earlier selection.
                bRetVal = partDoc.Extension.SelectByID2(OffsetPlaneFeature.Name, "PLANE", oPt1.ArrayData(0), oPt1.ArrayData(1), oPt1.ArrayData(2), False, 256, Nothing, 0)
            Else
                ' A cavity flagged IsSunCavity also goes on the offset plane, even when
                ' IsOffsetHole is False.
                If oCavityStruct.IsSunCavity Then
                    bRetVal = partDoc.Extension.SelectByID2(OffsetPlaneFeature.Name, "PLANE", oPt1.ArrayData(0), oPt1.ArrayData(1), oPt1.ArrayData(2), False, 256, Nothing, 0)
                Else
                    ' Otherwise the face is found by casting a ray from the start point along the
                    ' face normal with a pick radius of 0.0045; Append is False, so this replaces
                    ' any earlier selection.
                    bRetVal = partDoc.Extension.SelectByRay(oPt1.ArrayData(0), oPt1.ArrayData(1), oPt1.ArrayData(2), _
                           oFaceNorm.ArrayData(0), oFaceNorm.ArrayData(1), _
                           oFaceNorm.ArrayData(2), 0.0045, 2, False, 256, 0)
                End If
            End If
            ' A failed pick, or a pick call that threw under Resume Next, leaves bRetVal False and
            ' aborts before any element is built.
            If bRetVal = False Then
                Return False
            End If
            selMgr = partDoc.SelectionManager
            If Not selMgr Is Nothing Then
                ' GetSelectedObject5 is 1-based, so passing the count returns the most recently
                ' selected item, which is the one just picked.
                selectedFace = selMgr.GetSelectedObject5(selMgr.GetSelectedObjectCount())
                If Not selectedFace Is Nothing Then
                    selectedFeature = selectedFace.GetFeature()
                    If Not selectedFeature Is Nothing Then
                        ' Type names are compared upper-cased, so letter case does not matter; a
                        ' face owned by an existing Advanced Hole, Emboss or revolved-cut feature
                        ' is refused.
                        If (selectedFeature.GetTypeName.ToUpperInvariant = "AdvHoleWzd".ToUpperInvariant _
                        Or selectedFeature.GetTypeName.ToUpperInvariant = "Emboss".ToUpperInvariant _
                        Or selectedFeature.GetTypeName.ToUpperInvariant = "RevCut".ToUpperInvariant) Then
                            ' The refused selection is cleared and the method reports failure
                            ' without building anything; ToShift keeps the value it was passed.
                            partDoc.ClearSelection2(True)
                            CreateCavityWithParamHole = False
                            selMgr = Nothing
                            selectedFace = Nothing
                            selectedFeature = Nothing
                            Exit Function
                        End If
                        ' On the accepting path only the local references are released; the
                        ' selection itself is kept.
                        selMgr = Nothing
                        selectedFace = Nothing
                        selectedFeature = Nothing
                    End If
                End If
            End If

        End If

        angle = oCavityStruct.AngleBeta * 3.14159265358979 / 180

        Call ExtractCavityData(oCavityStruct, lDia, lLen, countPorts, countDia)
        ' IsDiaDifferenceValid judges the whole diameter table; a rejection returns False before
        ' any element is appended, so advHoleArr comes back as it was passed.
        If IsDiaDifferenceValid(lDia) = False Then
            Return False
        End If
        ' yProjection is the depth where the current step starts, so the first non-empty step
        ' starts at depth 0.
        yProjection = 0
        IsHoleAdded = False
        IsLenOK = True
        ' Both values are degrees, converted with ChangeValueInInternalUnitAngle each time they
        ' are passed. 27 is used for the small separator frustums; 45 is used only for the
        ' separator chosen by CheckPortExistsInBetwennStepAndEndInMiddleCone below.
        ConeFrustumsAdditionalAngle = 27
        ConeFrustumsPortsAdditionalAngle = 45
        isAddBeforeDim = False
        CylinderHoleDiaBefore = 0
        ConeFrustumsIsEliminated = False
        ' prevZbefore is the depth already covered by appended elements; most element lengths are
        ' a target depth minus this value, and it advances after each append.
        prevZbefore = 0

        ' All 13 step rows are visited. Rows with zero diameter are skipped, but they do not reset
        ' yProjection, because zProjection is copied over only when it is non-zero.
        For i = 0 To 12
            IscheckDoubleFrustumHoleExistsBefore = False
            IsHoleAdded = False
            IscheckConeExists = False
            thetatendofElement1 = 0
            ' The previous step's cone end becomes this step's start depth. Example: if step 0's
            ' cone ends at 22, step 1 begins with yProjection 22.
            If zProjection <> 0 Then
                yProjection = zProjection
            End If
            IsLenOK = True
            xProjection = 0
            zProjection = 0
            ' CylinderHoleDiaBefore keeps this row's original diameter, so later code can tell
            ' whether lDia(i, 0) was swapped for a reduced value during the row.
            If lDia(i, 0) <> 0 Then
                CylinderHoleDiaBefore = lDia(i, 0)
                xProjection = lDia(i, 1)
                ' Finds the next non-empty row after i: its diameter goes into thetatendofElement1
                ' and its index into leftPort, and setting k to 13 ends the search at the first
                ' match. If no later row has a diameter, thetatendofElement1 stays 0, which later
                ' branches use to recognise the last step.
                For k = i To 12
                    If thetatendofElement1 = 0 And lDia(k, 0) <> 0 And i <> k Then
                        thetatendofElement1 = lDia(k, 0) 'find next element dia lenght
                        leftPort = k
                        k = 13
                    End If
                Next
                ' An angle within IsTendsToZero's tolerance of pi/2 is a square shoulder: the cone
                ' has no length, and its end equals the end of the straight part.
                If IsTendsToZero(lDia(i, 2) - 1.570796326794895) Then
                    zProjection = xProjection
                    IsLenOK = True
                Else
                    ' Otherwise the cone ends where the diameter has dropped to the next step's,
                    ' after a length of (D - Dnext) / (2 tan angle). Example: D 10, Dnext 6, angle
                    ' 0.7854 rad (tan 1) and a straight part ending at 20 give zProjection 20 + 4
                    ' / 2 = 22. For the last step Dnext is 0, so the cone runs to its tip.
                    zProjection = xProjection + (lDia(i, 0) - thetatendofElement1) / (2 * Math.Tan(lDia(i, 2))) 'assign Z projection
                    IsLenOK = False
                End If
                ' The cone end is capped at row i + 1's depth value, the depth where that row's
                ' straight part ends; row 12 has no following row and is not capped.
                If i <> 12 Then
                    If lDia(i + 1, 0) <> 0 Then 'step + next step length is not zero
                        If zProjection > lDia(i + 1, 1) Then 'condition if Current step end is more than next step start
                            zProjection = lDia(i + 1, 1) 'set next step start
                        End If
                    End If
                End If
                ' When the straight part has zero length (start equals end within tolerance),
                ' nothing is appended for it and the code goes on to the cone.
                If IsTendsToZero(yProjection - xProjection) Then
                    If i = 0 Then
                    ElseIf lDia(i, 0) <> 0 Then
                    Else
                    End If
                Else
                    ' Both are 0.0000002. DiaTolerance is how much narrower a port segment is than
                    ' the step diameter. FrustumDepth is the depth given to the small separator
                    ' frustums placed between such segments.
                    DiaTolerance = 0.0000002
                    FrustumDepth = 0.0000002

                    ' Each port is tested against the straight part from yProjection to
                    ' xProjection: wholly inside, starting inside and running past its end, or
                    ' ending inside. A port matching none of these adds nothing here.
                    For j = 1 To countPorts
                        ' Port wholly inside the straight part, with equality allowed at both ends
                        ' through IsTendsToZero. The segment before the port keeps the step
                        ' diameter, the segment across the port is DiaTolerance narrower, and a
                        ' separator frustum sits between them.
                        If (lLen(j, 0) > yProjection Or IsTendsToZero(lLen(j, 0) - yProjection)) And (lLen(j, 1) < xProjection Or IsTendsToZero(lLen(j, 1) - xProjection)) Then
                            Dim zprojection1 As Double
                            Dim yProjection1 As Double
                            Dim IsConeFieldExists As Boolean
                            IsConeFieldExists = False

                            ' A port starting exactly at the step start is moved 0.000001 deeper,
                            ' and one ending exactly at xProjection is moved 0.000001 shallower,
                            ' so the segments on either side keep a non-zero length.
                            If IsTendsToZero(lLen(j, 0) - yProjection) Then
                                zprojection1 = yProjection + 0.000001
                            Else
                                zprojection1 = lLen(j, 0)
                            End If
                            If IsTendsToZero(lLen(j, 1) - xProjection) Then
                                yProjection1 = xProjection - 0.000001
                            Else
                                yProjection1 = lLen(j, 1)
                            End If

                            ' If the carried diameter is exactly DiaTolerance below this step's
                            ' (compared at 7 decimals), the two are swapped: lDia(i, 0) takes the
                            ' reduced value and CylinderHoleLengthBefore the full one. A separator
                            ' at the full diameter then goes first. Example: step 10 and carried
                            ' 9.9999998 give lDia(i, 0) 9.9999998 and CylinderHoleLengthBefore 10.
                            ' The swap changes the local table for the rest of the method.
                            If CylinderHoleLengthBefore > 0 And Math.Round(lDia(i, 0) - CylinderHoleLengthBefore, 7) = Math.Round(DiaTolerance, 7) Then
                                CylinderHoleLength = lDia(i, 0)
                                lDia(i, 0) = CylinderHoleLengthBefore
                                CylinderHoleLengthBefore = CylinderHoleLength
                                IsConeFieldExists = True
                            End If

                            If IsConeFieldExists = True Then
                                ' Every append follows one pattern: an array still Nothing is
                                ' created with one slot; otherwise ReDim Preserve grows it by one
                                ' and the new last slot, Length - 1, receives the element.
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    advHoleArr(0) = CreateConeFrustumUsingAdvancedHole(partDoc, CylinderHoleLengthBefore, FrustumDepth, utility.ChangeValueInInternalUnitAngle(ConeFrustumsAdditionalAngle, swAngleUnit_e.swDEGREES), LengthUnit)
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    advHoleArr(advHoleArr.Length - 1) = CreateConeFrustumUsingAdvancedHole(partDoc, CylinderHoleLengthBefore, FrustumDepth, utility.ChangeValueInInternalUnitAngle(ConeFrustumsAdditionalAngle, swAngleUnit_e.swDEGREES), LengthUnit)
                                End If
                                ' On a non-empty array this cylinder to the port start is
                                ' shortened by 2 * FrustumDepth, against one FrustumDepth in the
                                ' branch below; an element created as the array's first entry gets
                                ' the full length. Example: prevZbefore 5 and a port start of 12
                                ' give 7 - 0.0000004 here.
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), zprojection1 - prevZbefore, lDia(i, 2), True, LengthUnit)
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), zprojection1 - prevZbefore - 2 * FrustumDepth, lDia(i, 2), True, LengthUnit)
                                End If
                            Else
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), zprojection1 - prevZbefore, lDia(i, 2), True, LengthUnit)
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), zprojection1 - prevZbefore - FrustumDepth, lDia(i, 2), True, LengthUnit)
                                End If
                            End If
                            ' Separator frustum at the step diameter, FrustumDepth deep, with the
                            ' 27-degree angle, closing the segment before the port.
                            If advHoleArr Is Nothing Then
                                ReDim advHoleArr(0)
                                advHoleArr(0) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), FrustumDepth, utility.ChangeValueInInternalUnitAngle(ConeFrustumsAdditionalAngle, swAngleUnit_e.swDEGREES), LengthUnit)
                            Else
                                ReDim Preserve advHoleArr(advHoleArr.Length)
                                advHoleArr(advHoleArr.Length - 1) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), FrustumDepth, utility.ChangeValueInInternalUnitAngle(ConeFrustumsAdditionalAngle, swAngleUnit_e.swDEGREES), LengthUnit)
                            End If
                            ' From here the carried diameter is the reduced one and the covered
                            ' depth is the port start, so the next cylinder spans the port at the
                            ' reduced diameter.
                            CylinderHoleLengthBefore = lDia(i, 0) - DiaTolerance
                            CylinderHoleLengthLastLine = Math.Abs(zprojection1)
                            prevZbefore = CylinderHoleLengthLastLine

                            If advHoleArr Is Nothing Then
                                ReDim advHoleArr(0)
                                advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, CylinderHoleLengthBefore, yProjection1 - prevZbefore, lDia(i, 2), True, LengthUnit)
                            Else
                                ReDim Preserve advHoleArr(advHoleArr.Length)
                                advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, CylinderHoleLengthBefore, yProjection1 - prevZbefore, lDia(i, 2), True, LengthUnit)
                            End If
                            IsHoleAdded = True
                            IsConeFieldExists = False
                            ' After the port, the carried diameter returns to the full step
                            ' diameter and the covered depth moves to the port end. IsHoleAdded
                            ' records that a port segment was cut in this row; later it selects
                            ' the far-side frustum and the FrustumDepth deduction for the rest of
                            ' the straight part.
                            CylinderHoleLengthBefore = lDia(i, 0)
                            CylinderHoleLengthLastLine = Math.Abs(yProjection1)
                            prevZbefore = CylinderHoleLengthLastLine
                        ElseIf (lLen(j, 0) > yProjection Or IsTendsToZero(lLen(j, 0) - yProjection)) And lLen(j, 0) < xProjection And lLen(j, 1) > xProjection Then
                            ' Port starting inside the straight part and running past xProjection.
                            ' For row 12 this runs at most once per row. A port start within 2 *
                            ' DiaTolerance of the step start is pushed to exactly that distance.
                            ' Then come a cylinder to the port start, a separator frustum, and a
                            ' reduced-diameter cylinder to xProjection whose boolean flag is
                            ' False.
                            Dim LenRemainNextCon As Double
                            'This loop one more port exists in body and ports only in middle of cone area

                            If i = 12 And IscheckDoubleFrustumHoleExistsBefore = False Then
                                'check next and previous port are not same for delete double hole
                                If Math.Abs(lLen(j, 0) - yProjection) <= (2 * DiaTolerance) Then
                                    LenRemainNextCon = yProjection + (2 * DiaTolerance)
                                Else
                                    LenRemainNextCon = lLen(j, 0)
                                End If

                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), LenRemainNextCon - prevZbefore, lDia(i, 2), True, LengthUnit)
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), LenRemainNextCon - prevZbefore - FrustumDepth, lDia(i, 2), True, LengthUnit)
                                End If
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    advHoleArr(0) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), FrustumDepth, utility.ChangeValueInInternalUnitAngle(ConeFrustumsAdditionalAngle, swAngleUnit_e.swDEGREES), LengthUnit)
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    advHoleArr(advHoleArr.Length - 1) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), FrustumDepth, utility.ChangeValueInInternalUnitAngle(ConeFrustumsAdditionalAngle, swAngleUnit_e.swDEGREES), LengthUnit)
                                End If

                                CylinderHoleLengthBefore = lDia(i, 0) - DiaTolerance
                                CylinderHoleLengthLastLine = Math.Abs(LenRemainNextCon)
                                prevZbefore = CylinderHoleLengthLastLine
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    If i = 12 Then
                                        advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, CylinderHoleLengthBefore, Math.Abs(xProjection - prevZbefore), lDia(i, 2), False, LengthUnit)
                                    Else
                                        advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, CylinderHoleLengthBefore, Math.Abs(xProjection - prevZbefore), lDia(i, 2), True, LengthUnit)
                                    End If
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    If i = 12 Then
                                        advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, CylinderHoleLengthBefore, Math.Abs(xProjection - prevZbefore), lDia(i, 2), False, LengthUnit)
                                    Else
                                        advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, CylinderHoleLengthBefore, Math.Abs(xProjection - prevZbefore), lDia(i, 2), True, LengthUnit)
                                    End If
                                End If
                                CylinderHoleLengthBefore = lDia(i, 0) - DiaTolerance
                                CylinderHoleLengthLastLine = Math.Abs(xProjection)
                                prevZbefore = CylinderHoleLengthLastLine
                                ' Marks that this row already split around a port. The row 12 path
                                ' then cannot repeat, and unless IscheckConeExists is also set,
                                ' the final straight cylinder after the loop is shortened by
                                ' FrustumDepth.
                                IscheckDoubleFrustumHoleExistsBefore = True
                            Else
                                ' Other rows, port starting at the step start: a 0.000001-deep
                                ' full-diameter cylinder is cut first, and the rest of the
                                ' straight part follows at the reduced diameter with no separator
                                ' frustum.
                                If IsTendsToZero(lLen(j, 0) - yProjection) Then
                                    LenRemainNextCon = yProjection + 0.000001
                                    If advHoleArr Is Nothing Then
                                        ReDim advHoleArr(0)
                                        advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), LenRemainNextCon - prevZbefore, lDia(i, 2), True, LengthUnit)
                                    Else
                                        ReDim Preserve advHoleArr(advHoleArr.Length)
                                        advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), LenRemainNextCon - prevZbefore, lDia(i, 2), True, LengthUnit)
                                    End If
                                    CylinderHoleLengthBefore = lDia(i, 0) - DiaTolerance
                                    CylinderHoleLengthLastLine = Math.Abs(LenRemainNextCon)
                                    prevZbefore = CylinderHoleLengthLastLine
                                    ' For a middle row with no later step and a real cone, that
                                    ' rest gets flag False and the covered depth jumps to
                                    ' zProjection, so the end frustum at the bottom of the row is
                                    ' skipped. Otherwise the rest gets flag True and the covered
                                    ' depth stays at xProjection.
                                    If i > 0 And i < 12 And thetatendofElement1 = 0 And IsTendsToZero(xProjection - zProjection) = False Then
                                        If advHoleArr Is Nothing Then
                                            ReDim advHoleArr(0)
                                            advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, CylinderHoleLengthBefore, Math.Abs(xProjection - prevZbefore), lDia(i, 2), False, LengthUnit)
                                        Else
                                            ReDim Preserve advHoleArr(advHoleArr.Length)
                                            advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, CylinderHoleLengthBefore, Math.Abs(xProjection - prevZbefore), lDia(i, 2), False, LengthUnit)
                                        End If
                                        CylinderHoleLengthBefore = lDia(i, 0) - DiaTolerance
                                        CylinderHoleLengthLastLine = Math.Abs(zProjection)
                                        prevZbefore = CylinderHoleLengthLastLine
                                    Else
                                        If advHoleArr Is Nothing Then
                                            ReDim advHoleArr(0)
                                            advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, CylinderHoleLengthBefore, Math.Abs(xProjection - prevZbefore), lDia(i, 2), True, LengthUnit)
                                        Else
                                            ReDim Preserve advHoleArr(advHoleArr.Length)
                                            advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, CylinderHoleLengthBefore, Math.Abs(xProjection - prevZbefore), lDia(i, 2), True, LengthUnit)
                                        End If
                                        CylinderHoleLengthBefore = lDia(i, 0) - DiaTolerance
                                        CylinderHoleLengthLastLine = Math.Abs(xProjection)
                                        prevZbefore = CylinderHoleLengthLastLine
                                        IscheckDoubleFrustumHoleExistsBefore = True
                                    End If

                                Else
                                    ' Port starting strictly inside: the step-diameter cylinder
                                    ' runs to the port start (less FrustumDepth on a non-empty
                                    ' array), then a separator frustum follows. The covered depth
                                    ' stops at the port start, leaving the remaining straight part
                                    ' to the code after the port loop.
                                    LenRemainNextCon = lLen(j, 0)
                                    If advHoleArr Is Nothing Then
                                        ReDim advHoleArr(0)
                                        advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), LenRemainNextCon - prevZbefore, lDia(i, 2), True, LengthUnit)
                                    Else
                                        ReDim Preserve advHoleArr(advHoleArr.Length)
                                        advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), LenRemainNextCon - prevZbefore - FrustumDepth, lDia(i, 2), True, LengthUnit)
                                    End If
                                    ' The 45-degree separator is used when
                                    ' CheckPortExistsInBetwennStepAndEndInMiddleCone returns True
                                    ' for xProjection, zProjection and the port end; otherwise the
                                    ' 27-degree one is used.
                                    If CheckPortExistsInBetwennStepAndEndInMiddleCone(xProjection, zProjection, lLen(j, 1)) Then
                                        If advHoleArr Is Nothing Then
                                            ReDim advHoleArr(0)
                                            advHoleArr(0) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), FrustumDepth, utility.ChangeValueInInternalUnitAngle(ConeFrustumsPortsAdditionalAngle, swAngleUnit_e.swDEGREES), LengthUnit)
                                        Else
                                            ReDim Preserve advHoleArr(advHoleArr.Length)
                                            advHoleArr(advHoleArr.Length - 1) = _
                                            CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), FrustumDepth, utility.ChangeValueInInternalUnitAngle(ConeFrustumsPortsAdditionalAngle, swAngleUnit_e.swDEGREES), LengthUnit)
                                        End If
                                    Else
                                        If advHoleArr Is Nothing Then
                                            ReDim advHoleArr(0)
                                            advHoleArr(0) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), FrustumDepth, utility.ChangeValueInInternalUnitAngle(ConeFrustumsAdditionalAngle, swAngleUnit_e.swDEGREES), LengthUnit)
                                        Else
                                            ReDim Preserve advHoleArr(advHoleArr.Length)
                                            advHoleArr(advHoleArr.Length - 1) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), FrustumDepth, utility.ChangeValueInInternalUnitAngle(ConeFrustumsAdditionalAngle, swAngleUnit_e.swDEGREES), LengthUnit)
                                        End If
                                    End If
                                    CylinderHoleLengthBefore = lDia(i, 0) - DiaTolerance
                                    CylinderHoleLengthLastLine = Math.Abs(LenRemainNextCon)
                                    prevZbefore = CylinderHoleLengthLastLine
                                    ' IscheckConeExists suppresses the separator frustum otherwise
                                    ' added after the port loop, and keeps the final straight
                                    ' cylinder at full length unless IsHoleAdded is set.
                                    IscheckConeExists = True
                                    IscheckDoubleFrustumHoleExistsBefore = True
                                End If
                            End If
                        ElseIf lLen(j, 1) > yProjection And Not IsTendsToZero(lLen(j, 1) - yProjection) And (lLen(j, 1) < xProjection Or IsTendsToZero(lLen(j, 1) - xProjection)) Then
                            ' Port that began before this step and ends inside its straight part:
                            ' the step-diameter cylinder runs only to the port end, pulled
                            ' 0.000001 shallower if it coincides with xProjection, and the rest is
                            ' left to the code after the loop.
                            Dim xProjection3 As Double
                            If IsTendsToZero(lLen(j, 1) - xProjection) Then
                                xProjection3 = xProjection - 0.000001
                            Else
                                xProjection3 = lLen(j, 1)
                            End If
                            If advHoleArr Is Nothing Then
                                ReDim advHoleArr(0)
                                advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), xProjection3 - prevZbefore, lDia(i, 2), True, LengthUnit)
                            Else
                                ReDim Preserve advHoleArr(advHoleArr.Length)
                                advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), xProjection3 - prevZbefore, lDia(i, 2), True, LengthUnit)
                            End If
                            CylinderHoleLengthBefore = lDia(i, 0) - DiaTolerance
                            CylinderHoleLengthLastLine = Math.Abs(xProjection3)
                            prevZbefore = CylinderHoleLengthLastLine
                            IscheckDoubleFrustumHoleExistsBefore = True
                        End If
                    Next
                    ' Fills any straight length still uncovered up to xProjection. The element
                    ' used depends on whether this is row 0 with no later step, a middle row with
                    ' no later step, row 12, or a row followed by another step.
                    If Not IsTendsToZero(prevZbefore - xProjection) Then
                        ' This is a single-diameter cavity. One cylinder up to the depth
                        ' lDia(0, 1) finishes the hole, the feature is created here, and the
                        ' method returns without reaching the end of the loop.
                        If i = 0 And thetatendofElement1 = 0 Then
                            ' On an empty array the cylinder depth is lDia(0, 1) itself; on an
                            ' array passed in non-empty it is measured from prevZbefore, which is
                            ' still 0 here unless a port split in this row advanced it.
                            If advHoleArr Is Nothing Then
                                ReDim advHoleArr(0)
                                advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), lDia(i, 1), lDia(i, 2), False, LengthUnit)
                            Else
                                ReDim Preserve advHoleArr(advHoleArr.Length)
                                advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), lDia(i, 1) - prevZbefore, lDia(i, 2), False, LengthUnit)
                            End If
                            prevZbefore = xProjection
                            ' In edit mode the elements are only returned through advHoleArr, and
                            ' this early return still reports True.
                            If foredit = False Then
                                ' dispArr is built from advHoleArr by
                                ' ObjectArrayToDispatchWrapperArray and passed as the element
                                ' list.
                                dispArr = ObjectArrayToDispatchWrapperArray(advHoleArr)
                                oAdvHolefeature = swfeatmngr.AdvancedHole(dispArr, Nothing, False, False, advHoleErrors)
                                If oAdvHolefeature Is Nothing Then
                                    ' ToShift = 1 marks a failed feature call, as distinct from
                                    ' the earlier False returns, which leave ToShift at its passed
                                    ' value.
                                    ToShift = 1
                                    CreateCavityWithParamHole = False
                                    Exit Function
                                End If
                            End If
                            CreateCavityWithParamHole = True
                            Exit Function

                        ElseIf i > 0 And i < 12 And thetatendofElement1 = 0 Then
                            If Not IsTendsToZero(prevZbefore - zProjection) Then
                                If Not IsTendsToZero(xProjection - zProjection) Then
                                    If advHoleArr Is Nothing Then
                                        ReDim advHoleArr(0)
                                        advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), Math.Abs(xProjection - prevZbefore), lDia(i, 2), False, LengthUnit)
                                    Else
                                        ReDim Preserve advHoleArr(advHoleArr.Length)
                                        advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), Math.Abs(xProjection - prevZbefore), lDia(i, 2), False, LengthUnit)
                                    End If
                                Else
                                    If advHoleArr Is Nothing Then
                                        ReDim advHoleArr(0)
                                        advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), Math.Abs(xProjection - prevZbefore), lDia(i, 2), False, LengthUnit)
                                    Else
                                        ReDim Preserve advHoleArr(advHoleArr.Length)
                                        advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), Math.Abs(xProjection - prevZbefore), lDia(i, 2), False, LengthUnit)
                                    End If
                                End If
                                CylinderHoleLengthBefore = lDia(i, 0)
                                CylinderHoleLengthLastLine = zProjection
                                prevZbefore = CylinderHoleLengthLastLine
                            End If
                        ElseIf i = 12 Then
                            ' Row 12: when the covered depth already lies past xProjection, a cone
                            ' frustum with the row's own angle fills from there to zProjection;
                            ' otherwise a flag-False cylinder fills to xProjection. Row 12 is
                            ' excluded from the end frustum after the cone loop.
                            If xProjection - CylinderHoleLengthLastLine < 0 Then
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    advHoleArr(0) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), zProjection - CylinderHoleLengthLastLine, lDia(i, 2), LengthUnit)
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    advHoleArr(advHoleArr.Length - 1) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), zProjection - CylinderHoleLengthLastLine, lDia(i, 2), LengthUnit)
                                End If
                            Else
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), xProjection - CylinderHoleLengthLastLine, lDia(i, 2), False, LengthUnit)
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), xProjection - CylinderHoleLengthLastLine, lDia(i, 2), False, LengthUnit)
                                End If
                            End If
                            CylinderHoleLengthBefore = lDia(i, 0)
                            CylinderHoleLengthLastLine = xProjection
                            prevZbefore = CylinderHoleLengthLastLine
                        ElseIf CylinderHoleLengthLastLine < xProjection Then
                            ConeFrustumsIsEliminated = False
                            ' Same swap rule as for a port inside the straight part: a carried
                            ' diameter exactly DiaTolerance below the step's becomes lDia(i, 0). A
                            ' 27-degree separator at the full diameter then goes first, unless a
                            ' cone-zone port already set IscheckConeExists.
                            If CylinderHoleLengthBefore > 0 And Math.Round(lDia(i, 0) - CylinderHoleLengthBefore, 7) = Math.Round(DiaTolerance, 7) Then
                                ConeFrustumsIsEliminated = True
                                CylinderHoleLength = lDia(i, 0)
                                lDia(i, 0) = CylinderHoleLengthBefore
                                CylinderHoleLengthBefore = CylinderHoleLength
                            End If
                            If ConeFrustumsIsEliminated And Not IscheckConeExists Then
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    advHoleArr(0) = CreateConeFrustumUsingAdvancedHole(partDoc, CylinderHoleLengthBefore, FrustumDepth, utility.ChangeValueInInternalUnitAngle(ConeFrustumsAdditionalAngle, swAngleUnit_e.swDEGREES), LengthUnit)
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    advHoleArr(advHoleArr.Length - 1) = CreateConeFrustumUsingAdvancedHole(partDoc, CylinderHoleLengthBefore, FrustumDepth, utility.ChangeValueInInternalUnitAngle(ConeFrustumsAdditionalAngle, swAngleUnit_e.swDEGREES), LengthUnit)
                                End If

                            Else
                                ' Without a swap, a far-side separator frustum at the step
                                ' diameter is added only after a wholly-inside port segment,
                                ' closing that reduced-diameter segment.
                                If IsHoleAdded Then
                                    If advHoleArr Is Nothing Then
                                        ReDim advHoleArr(0)
                                        advHoleArr(0) = CreateConeFrustumFarSideUsingAdvancedHole(partDoc, lDia(i, 0), FrustumDepth, utility.ChangeValueInInternalUnitAngle(ConeFrustumsAdditionalAngle, swAngleUnit_e.swDEGREES), LengthUnit)
                                    Else
                                        ReDim Preserve advHoleArr(advHoleArr.Length)
                                        advHoleArr(advHoleArr.Length - 1) = CreateConeFrustumFarSideUsingAdvancedHole(partDoc, lDia(i, 0), FrustumDepth, utility.ChangeValueInInternalUnitAngle(ConeFrustumsAdditionalAngle, swAngleUnit_e.swDEGREES), LengthUnit)
                                    End If
                                End If
                            End If
                            ' A row with a real cone, other than row 12 and with no later
                            ' diameter, gets a flag-False cylinder and moves the covered depth to
                            ' zProjection. Otherwise a flag-True cylinder runs to xProjection and
                            ' the covered depth stops there.
                            If Not IsTendsToZero(xProjection - zProjection) And Not i = 12 And thetatendofElement1 = 0 Then
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), Math.Abs(xProjection - CylinderHoleLengthLastLine), lDia(i, 2), False, LengthUnit)
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), Math.Abs(xProjection - CylinderHoleLengthLastLine), lDia(i, 2), False, LengthUnit)
                                End If
                                CylinderHoleLengthBefore = lDia(i, 0)
                                CylinderHoleLengthLastLine = zProjection
                                prevZbefore = CylinderHoleLengthLastLine
                            Else
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), Math.Abs(xProjection - CylinderHoleLengthLastLine), lDia(i, 2), True, LengthUnit)
                                Else
                                    ' FrustumDepth is taken off when this row appended a separator
                                    ' without a cone-zone port, or when a wholly-inside port was
                                    ' cut. Example: covered depth 15 and xProjection 20 give |20 -
                                    ' 15 - 0.0000002| = 4.9999998.
                                    If (Not IscheckConeExists And IscheckDoubleFrustumHoleExistsBefore) Or IsHoleAdded Then
                                        ReDim Preserve advHoleArr(advHoleArr.Length)
                                        advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), Math.Abs(xProjection - CylinderHoleLengthLastLine - FrustumDepth), lDia(i, 2), True, LengthUnit)
                                    Else
                                        ReDim Preserve advHoleArr(advHoleArr.Length)
                                        advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), Math.Abs(xProjection - CylinderHoleLengthLastLine), lDia(i, 2), True, LengthUnit)
                                    End If
                                End If
                                CylinderHoleLengthBefore = lDia(i, 0)
                                CylinderHoleLengthLastLine = xProjection
                                prevZbefore = CylinderHoleLengthLastLine
                            End If
                            ConeFrustumsIsEliminated = False
                        End If
                    End If
                End If

                ' The cone between xProjection and zProjection comes next, again split around
                ' ports; a square shoulder (equal depths) has no cone and skips all of it.
                IsPortExists = False
                IsFrustumHoleTwiceAdded = False
                If IsTendsToZero(xProjection - zProjection) Then
                Else ' Checking any port in body between cone start and its end point
                    ' Three port cases are tested: strictly inside the cone, starting inside and
                    ' reaching or passing its end, and starting at or before the cone start while
                    ' ending inside it.
                    For j = 1 To countPorts
                        ' Port strictly inside the cone, touching neither end: the cone is
                        ' replaced by pieces ending at the port start and at the port end, each
                        ' sized from the cone diameter at that depth.
                        If Not IsTendsToZero(lLen(j, 0) - xProjection) And Not IsTendsToZero(lLen(j, 1) - zProjection) And lLen(j, 0) > xProjection And lLen(j, 1) < zProjection Then 'need to check is port exist in cone start and end length
                            Dim yport As Double = lLen(j, 0)
                            Dim xport As Double = lLen(j, 1)

                            ' The cone diameter at depth d is Dnext + 2 (zProjection - d)
                            ' tan(angle). Example: Dnext 6, zProjection 22, angle 0.7854 rad and a
                            ' port start at 21 give 6 + 2 * 1 * 1 = 8.
                            ConeFrustumAngleofZ = thetatendofElement1 + (2 * (zProjection - yport) * Math.Tan(lDia(i, 2)))

                            isAddBeforeDim = False
                            ' isAddBeforeDim means nothing of the cone has been cut yet, tested by
                            ' plain equality of the covered depth with xProjection rather than
                            ' IsTendsToZero. A true frustum with the step diameter and angle is
                            ' then used; otherwise a cylinder of the port-start diameter is used.
                            If Not IsTendsToZero(zProjection - xProjection) And xProjection = prevZbefore Then
                                isAddBeforeDim = True
                            End If

                            If isAddBeforeDim Then
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    advHoleArr(0) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), yport - prevZbefore, lDia(i, 2), LengthUnit)
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    advHoleArr(advHoleArr.Length - 1) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), yport - prevZbefore, lDia(i, 2), LengthUnit)
                                End If
                            Else
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    ' Throughout the cone cases, row 12 cylinders get flag False
                                    ' and all other rows get True.
                                    If i = 12 Then
                                        advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, ConeFrustumAngleofZ, yport - prevZbefore, lDia(i, 2), False, LengthUnit)
                                    Else
                                        advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, ConeFrustumAngleofZ, yport - prevZbefore, lDia(i, 2), True, LengthUnit)
                                    End If
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    If i = 12 Then
                                        advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, ConeFrustumAngleofZ, yport - prevZbefore, lDia(i, 2), False, LengthUnit)
                                    Else
                                        advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, ConeFrustumAngleofZ, yport - prevZbefore, lDia(i, 2), True, LengthUnit)
                                    End If
                                End If
                            End If

                            ' The covered depth moves to the port start, and the carried diameter
                            ' to the cone diameter there.
                            CylinderHoleLengthBefore = ConeFrustumAngleofZ
                            CylinderHoleLengthLastLine = Math.Abs(yport)
                            prevZbefore = CylinderHoleLengthLastLine
                            ' After a frustum start, the next frustum begins DiaTolerance
                            ' narrower, giving the port segment its reduced diameter. Example: 8
                            ' becomes 7.9999998.
                            If isAddBeforeDim Then
                                ConeFrustumAngleofZ = ConeFrustumAngleofZ - DiaTolerance
                            End If
                            ' Cone diameter at the port end, by the same formula; with the numbers
                            ' above and a port end at 21.5 it is 6 + 2 * 0.5 * 1 = 7.
                            ConeFrustumDiaEnd = thetatendofElement1 + (2 * (zProjection - xport) * Math.Tan(lDia(i, 2)))
                            ' Across the port, either a frustum continues the taper from the
                            ' reduced start diameter, or a cylinder with the port-end diameter is
                            ' used.
                            If isAddBeforeDim Then
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    advHoleArr(0) = CreateConeFrustumUsingAdvancedHole(partDoc, ConeFrustumAngleofZ, Math.Abs(xport - prevZbefore), lDia(i, 2), LengthUnit)
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    advHoleArr(advHoleArr.Length - 1) = CreateConeFrustumUsingAdvancedHole(partDoc, ConeFrustumAngleofZ, Math.Abs(xport - prevZbefore), lDia(i, 2), LengthUnit)
                                End If
                            Else
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    If i = 12 Then
                                        advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, ConeFrustumDiaEnd, Math.Abs(xport - prevZbefore), lDia(i, 2), False, LengthUnit)
                                    Else
                                        advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, ConeFrustumDiaEnd, Math.Abs(xport - prevZbefore), lDia(i, 2), True, LengthUnit)
                                    End If
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    If i = 12 Then
                                        advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, ConeFrustumDiaEnd, Math.Abs(xport - prevZbefore), lDia(i, 2), False, LengthUnit)
                                    Else
                                        advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, ConeFrustumDiaEnd, Math.Abs(xport - prevZbefore), lDia(i, 2), True, LengthUnit)
                                    End If
                                End If
                            End If
                            isAddBeforeDim = False
                            ' The cone left between the port end and zProjection is closed by the
                            ' end frustum after the loop.
                            CylinderHoleLengthBefore = ConeFrustumDiaEnd
                            CylinderHoleLengthLastLine = Math.Abs(xport)
                            prevZbefore = CylinderHoleLengthLastLine
                        ElseIf lLen(j, 0) > xProjection And lLen(j, 0) < zProjection And (lLen(j, 1) > zProjection Or IsTendsToZero(lLen(j, 1) - zProjection)) Then 'Cone area depth.
                            Dim zLen As Double
                            Dim IsXProFrus, IscVariableSet As Boolean
                            Dim halfDiaDiff As Double
                            IsXProFrus = False
                            IscVariableSet = False
                            ' IscVariableSet marks a port start within tolerance of xProjection;
                            ' the frustum then runs straight to zProjection, and the covered depth
                            ' jumps there.
                            If IsTendsToZero(lLen(j, 0) - xProjection) Then
                                IscVariableSet = True
                            End If
                            zLen = lLen(j, 0)
                            ' Cone diameter at the port start, by the formula above.
                            ConeFrustumAngleofZ = thetatendofElement1 + (2 * (zProjection - zLen) * Math.Tan(lDia(i, 2)))
                            isAddBeforeDim = False
                            ' A frustum is also chosen when the covered depth already lies past
                            ' xProjection (IsXProFrus); that frustum then starts at the carried
                            ' diameter CylinderHoleLengthBefore instead of the step diameter.
                            If Not IsTendsToZero(zProjection - xProjection) And xProjection = prevZbefore Then
                                isAddBeforeDim = True
                            End If
                            If Not isAddBeforeDim Then
                                If Not IsTendsToZero(zProjection - xProjection) And xProjection < prevZbefore Then
                                    isAddBeforeDim = True
                                    IsXProFrus = True
                                End If
                            End If
                            If isAddBeforeDim Then
                                If IscVariableSet Then
                                    If advHoleArr Is Nothing Then
                                        ReDim advHoleArr(0)
                                        advHoleArr(0) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), zProjection - prevZbefore, lDia(i, 2), LengthUnit)
                                    Else
                                        ReDim Preserve advHoleArr(advHoleArr.Length)
                                        advHoleArr(advHoleArr.Length - 1) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), zProjection - prevZbefore, lDia(i, 2), LengthUnit)
                                    End If
                                Else
                                    If IsXProFrus Then
                                        If advHoleArr Is Nothing Then
                                            ReDim advHoleArr(0)
                                            advHoleArr(0) = CreateConeFrustumUsingAdvancedHole(partDoc, CylinderHoleLengthBefore, zLen - prevZbefore, lDia(i, 2), LengthUnit)
                                        Else
                                            ReDim Preserve advHoleArr(advHoleArr.Length)
                                            advHoleArr(advHoleArr.Length - 1) = CreateConeFrustumUsingAdvancedHole(partDoc, CylinderHoleLengthBefore, zLen - prevZbefore, lDia(i, 2), LengthUnit)
                                        End If
                                    Else
                                        ' Otherwise the frustum starts at the step diameter and
                                        ' runs to the port start; on an empty array it uses the
                                        ' step angle lDia(i, 2).
                                        If advHoleArr Is Nothing Then
                                            ReDim advHoleArr(0)
                                            advHoleArr(0) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), zLen - prevZbefore, lDia(i, 2), LengthUnit)
                                        Else
                                            ' halfDiaDiff is half of DiaTolerance, about
                                            ' 0.0000001, so this frustum narrows the diameter by
                                            ' DiaTolerance over its length. Over a length of 0.5
                                            ' that is atan(0.0000002) ≈ 0.0000002 rad, passed
                                            ' in radians like the other angles.
                                            halfDiaDiff = (lDia(i, 0) - (lDia(i, 0) - DiaTolerance)) / 2
                                            ReDim Preserve advHoleArr(advHoleArr.Length)
                                            advHoleArr(advHoleArr.Length - 1) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), zLen - prevZbefore, Math.Atan(halfDiaDiff / (zLen - prevZbefore)), LengthUnit)
                                        End If
                                    End If
                                End If
                            Else
                                ' Without a frustum start, a step-diameter cylinder runs to the
                                ' port start.
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    If i = 12 Then
                                        advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), zLen - prevZbefore, lDia(i, 2), False, LengthUnit)
                                    Else
                                        advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), zLen - prevZbefore, lDia(i, 2), True, LengthUnit)
                                    End If
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    If i = 12 Then
                                        advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), zLen - prevZbefore, lDia(i, 2), False, LengthUnit)
                                    Else
                                        advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, lDia(i, 0), zLen - prevZbefore, lDia(i, 2), True, LengthUnit)
                                    End If
                                End If
                            End If

                            ' After a frustum that stopped at the port start, the carried diameter
                            ' is the cone diameter there less DiaTolerance. After a cylinder, or a
                            ' frustum run to zProjection, it is the cone diameter itself. Example:
                            ' 8 becomes 7.9999998.
                            If isAddBeforeDim And Not IscVariableSet Then
                                CylinderHoleLengthBefore = ConeFrustumAngleofZ - DiaTolerance
                            Else
                                CylinderHoleLengthBefore = ConeFrustumAngleofZ
                            End If
                            ' The covered depth becomes zProjection when the frustum ran to the
                            ' cone end, which skips the end frustum below; otherwise it becomes
                            ' the port start.
                            If IscVariableSet Then
                                CylinderHoleLengthLastLine = Math.Abs(zProjection)
                            Else
                                CylinderHoleLengthLastLine = Math.Abs(zLen)
                            End If
                            prevZbefore = CylinderHoleLengthLastLine
                            isAddBeforeDim = False
                            IsXProFrus = False
                            IscVariableSet = False
                        ElseIf Not IsTendsToZero(lLen(j, 1) - xProjection) And lLen(j, 1) > xProjection And (lLen(j, 1) < zProjection And Not IsTendsToZero(lLen(j, 1) - zProjection)) And (lLen(j, 0) < xProjection Or IsTendsToZero(lLen(j, 0) - xProjection)) Then
                            Dim xlen2 As Double = lLen(j, 1)
                            ConeFrustumAngleofZ = thetatendofElement1 + (2 * (zProjection - xlen2) * Math.Tan(lDia(i, 2)))

                            isAddBeforeDim = False
                            If Not IsTendsToZero(zProjection - xProjection) And xProjection = prevZbefore Then
                                isAddBeforeDim = True
                            End If
                            ' With nothing of the cone cut yet, a frustum with the step diameter
                            ' and angle is used; otherwise a cylinder of the cone diameter at the
                            ' port end.
                            If isAddBeforeDim Then
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    advHoleArr(0) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), xlen2 - prevZbefore, lDia(i, 2), LengthUnit)
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    advHoleArr(advHoleArr.Length - 1) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), xlen2 - prevZbefore, lDia(i, 2), LengthUnit)
                                End If
                            Else
                                If advHoleArr Is Nothing Then
                                    ReDim advHoleArr(0)
                                    If i = 12 Then
                                        advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, ConeFrustumAngleofZ, xlen2 - prevZbefore, lDia(i, 2), False, LengthUnit)
                                    Else
                                        advHoleArr(0) = CreateCylinderUsingAdvancedHole(partDoc, ConeFrustumAngleofZ, xlen2 - prevZbefore, lDia(i, 2), True, LengthUnit)
                                    End If
                                Else
                                    ReDim Preserve advHoleArr(advHoleArr.Length)
                                    If i = 12 Then
                                        advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, ConeFrustumAngleofZ, xlen2 - prevZbefore, lDia(i, 2), False, LengthUnit)
                                    Else
                                        advHoleArr(advHoleArr.Length - 1) = CreateCylinderUsingAdvancedHole(partDoc, ConeFrustumAngleofZ, xlen2 - prevZbefore, lDia(i, 2), True, LengthUnit)
                                    End If
                                End If
                            End If
                            ' After a frustum, the carried diameter is the port-end cone diameter
                            ' less 2 * DiaTolerance when lDia(i, 0) still holds this row's
                            ' original value, or less one DiaTolerance when it was swapped earlier
                            ' in the row. Example: 7 becomes 6.9999996 or 6.9999998.
                            If isAddBeforeDim Then
                                If IsTendsToZero(CylinderHoleDiaBefore - lDia(i, 0)) Then
                                    CylinderHoleLengthBefore = ConeFrustumAngleofZ - DiaTolerance * 2
                                Else
                                    CylinderHoleLengthBefore = ConeFrustumAngleofZ - DiaTolerance
                                End If
                            Else
                                CylinderHoleLengthBefore = ConeFrustumAngleofZ
                            End If
                            CylinderHoleLengthLastLine = Math.Abs(xlen2)
                            prevZbefore = CylinderHoleLengthLastLine
                            isAddBeforeDim = False
                        End If
                    Next
                    ' If the cone is not yet fully covered, every row other than 12 closes it with
                    ' one frustum from the covered depth toward zProjection.
                    If Not IsTendsToZero(prevZbefore - zProjection) Then
                        If Not i = 12 Then
                            ' Whenever the carried diameter is below the step diameter at 7
                            ' decimals, lDia(i, 0) takes the carried value, so the closing frustum
                            ' starts where the previous element ended. Example: step 10 with
                            ' 7.9999998 carried after a port split starts the frustum at
                            ' 7.9999998.
                            If CylinderHoleLengthBefore > 0 And (Math.Round(lDia(i, 0) - CylinderHoleLengthBefore, 7) = Math.Round(DiaTolerance, 7) OrElse Math.Round(lDia(i, 0) - CylinderHoleLengthBefore, 7) > 0) Then
                                CylinderHoleLength = lDia(i, 0)
                                lDia(i, 0) = CylinderHoleLengthBefore
                                CylinderHoleLengthBefore = CylinderHoleLength
                            End If
                            ' The frustum length is tan(pi/2 - angle) times the radius difference,
                            ' i.e. (D - Dnext) / (2 tan angle), capped at the depth still
                            ' uncovered. Example: D 10, Dnext 6, angle 0.7854 rad give 2; with
                            ' covered depth 21.5 and zProjection 22 it is capped to 0.5.
                            Dim adden As Double = Math.Tan(1.570796326794895 - lDia(i, 2)) * ((lDia(i, 0) - thetatendofElement1) / 2)
                            If adden > zProjection - prevZbefore Then
                                adden = zProjection - prevZbefore
                            End If
                            ' Cone frustum at end
                            If advHoleArr Is Nothing Then
                                ReDim advHoleArr(0)
                                advHoleArr(0) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), adden, lDia(i, 2), LengthUnit)
                            Else
                                ReDim Preserve advHoleArr(advHoleArr.Length)
                                advHoleArr(advHoleArr.Length - 1) = CreateConeFrustumUsingAdvancedHole(partDoc, lDia(i, 0), adden, lDia(i, 2), LengthUnit)
                            End If
                            ' The carried diameter becomes the next step's diameter, which the
                            ' next row's swap checks compare against.
                            CylinderHoleLengthBefore = thetatendofElement1
                            CylinderHoleLengthLastLine = CylinderHoleLengthLastLine + Math.Abs(adden)
                            ' The covered depth is advanced by the frustum length and snapped to
                            ' zProjection if it lands more than 0.000001 away, so it matches the
                            ' cone end exactly.
                            If Math.Abs(CylinderHoleLengthLastLine - zProjection) > 0.000001 Then
                                CylinderHoleLengthLastLine = zProjection
                            End If
                            prevZbefore = CylinderHoleLengthLastLine
                        End If
                    End If
                End If
            End If
        Next

        ' Outside edit mode the feature is created once, from the elements gathered over all rows;
        ' in edit mode nothing is created and the array is left for the caller.
        If foredit = False Then
            dispArr = ObjectArrayToDispatchWrapperArray(advHoleArr)
            ' The result is kept in the class field oAdvHolefeature; Nothing means the feature
            ' could not be built, reported as False with ToShift 1.
            oAdvHolefeature = swfeatmngr.AdvancedHole(dispArr, Nothing, False, False, advHoleErrors)
            If oAdvHolefeature Is Nothing Then
                ToShift = 1
                CreateCavityWithParamHole = False
                Exit Function
            End If
        End If

        ' True is set before the error check, so an error skipped earlier under Resume Next does
        ' not change the result; the error is only cleared.
        CreateCavityWithParamHole = True
        If Err.Number <> 0 Then
            Err.Clear()
        End If
    End Function


End Class
