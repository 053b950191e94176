' Builds an inclined child cavity as a full revolve cut, placed at the point the user picked in
' the parent cavity's footprint sketch. One method drives a fixed chain of features, each reached
' through the document's selection and sketch-edit state, so the order of Select2, InsertSketch2
' and EditSketch calls carries meaning. The chain is an offset plane sunk to a computed depth,
' then a placement sketch of four dimensioned lines that fixes the cavity direction, then a plane
' at an angle through one of those lines, then a profile sketch on that plane, then the cut. The
' names of the dimensions created along the way are written into an attribute on the cut together
' with the structure's data. The axis and centre are then stored back into the cavity structure.
Imports System.Math
Imports SW100 = SolidWorks.Interop.sldworks
Imports SWCONST100 = SolidWorks.Interop.swconst

Partial Public Class EditCavity


#Region "CreateChildInclinedCavityFromStructureDataHole"

    ''' <summary>
    ''' Returns True only when the revolve cut was made; every early Return False and any exception
    ''' caught below leave the default False. ByRef outputs: oSelectionPoint ends in model space,
    ''' oCavFeat receives the cut, and cavityStructure gets FPEnvelopeAngle, IsFootPrint, axis and
    ''' centre written into it. strComponentFootprintID and the structure's PortApplicationName
    ''' together form the feature and attribute names.
    ''' </summary>
    Public Function CreateChildInclinedCavityFromStructureDataHole(ByVal swApp As SW100.SldWorks, ByVal oPartDoc As SW100.ModelDoc2, ByVal oLengthUnit As SWCONST100.swLengthUnit_e, ByRef oSelectionFace As SW100.Face2, ByRef oSelectionPoint As SW100.MathPoint, ByRef cavityStructure As VESTCavityStructure985.CCavityStructure, ByRef strComponentFootprintID As String, ByRef Attname As String, ByVal oParentCavData As VESTReadCavityData985.Extensions.classes.CavityData, ByRef oCavFeat As SW100.Feature, ByRef oInsertPoint As SW100.MathPoint) As Boolean

        ' Angles given to the sketch rotate, plane-at-angle and revolve calls are in radians, so
        ' PI gives half turns, PI / 2 the right angle of the work plane and PI * 2 the full
        ' revolve.
        Const PI As Double = 3.14159265358979

        ' CavityData refers to the same parent data object as oParentCavData; no copy is made.
        Dim CavityData As VESTReadCavityData985.Extensions.classes.CavityData = oParentCavData

        Dim dblMaxDepth As Double
        Dim swThisSketch As SW100.Sketch = Nothing
        Dim boolstatus As Boolean = False
        Dim swThisSketchSelect As SW100.Feature = Nothing
        Dim tmpScPt As SW100.SketchPoint
        Dim sketchSketchtransform As SW100.MathTransform
        Dim swThisEntity As SW100.Entity
        Dim swSelectData As SW100.SelectData
        Dim swOffsetDimension As SW100.DisplayDimension
        Dim swRevCavFeat As SW100.Feature
        Dim swWorkPlaneFeat As SW100.Feature
        Dim swFeatureMngr As SW100.FeatureManager
        Dim swOffsetfeature As SW100.Feature
        Dim SketchInsertPoint As SW100.MathPoint
        Dim swOffsetTempPlane As SW100.RefPlane
        Dim swOffsetPlaneFeat As SW100.Feature
        Dim swSecondarySketchSeg As SW100.SketchSegment
        Dim swPrimarySketchPoint As SW100.SketchPoint
        Dim swSecondarySketchPoint As SW100.SketchPoint
        Dim swAxisSketchSeg As SW100.SketchSegment = Nothing
        Dim dblSketchRotationAngle As Double
        Dim manipulatedFeature As Integer = 0
        Dim boolDirFlip As Boolean = False
        Dim strOffsetDimName As String
        Dim DirDblArray(2) As Double
        Dim dimension As SW100.Dimension
        Dim swThisReferenceSketchPoint As SW100.SketchPoint
        Dim strAxisVector As String = ""
        Dim boolFlipAccordingToLeftOrRight As Boolean = True
        Dim swCavitySketch As SW100.Sketch = Nothing
        Dim swCavityStructure As VESTCavityStructure985.CCavityStructure = Nothing
        Dim CavContPtData As New Collection
        Dim CavContPtSel As New Collection
        Dim nCont As Short = 0
        Dim swRefPoint As SW100.MathPoint
        Dim swCosineDir As SW100.MathPoint
        Dim swPerPoint As SW100.MathPoint
        Dim swPerBasePoint As SW100.MathPoint
        Dim swPrimarySketchSeg As SW100.SketchSegment
        Dim swTeritarySketchSeg As SW100.SketchSegment
        Dim swTempPoint3 As SW100.MathPoint
        Dim swTempPoint4 As SW100.MathPoint
        Dim swTempPoint5 As SW100.MathPoint
        Dim swTempPoint6 As SW100.MathPoint
        Dim swSketchDirVector As SW100.MathVector
        Dim revCavRef As SW100.Feature
        Dim nSketchUsed As Integer
        Dim nSketchSetting As Integer
        Dim nullRefPlaneColl As Collection = Nothing
        Dim nulldimMatchColl As Collection = Nothing
        '--for  getting port application name
        Dim Application1 As String = cavityStructure.PortApplicationName
        '---adding re-usability to code
        Dim oAttr As SW100.Attribute
        Dim cavAttDef As SW100.AttributeDef
        Dim strAttParams As String() = New String(6) {}
        Dim j As Short
        Dim strCavAttId As String
        Dim AttIDParameter As SW100.Parameter
        Dim boolAttMadeFromCombine As Boolean = True
        Dim intCavIndex() As Integer = New Integer(1) {}
        Dim intCavNextIndex() As Integer = New Integer(1) {}
        Dim DimParameterValue1() As Double = New Double(8) {}
        Dim cosinesDir As SW100.MathPoint = Nothing
        Dim cosines() As Object = Nothing
        Dim revRef As SW100.Feature = Nothing
        Dim boolIsReverse As Boolean = False
        Dim RefA3PtSscPt As SW100.SketchPoint = Nothing

        '-----for  offset relation
        Dim objFeatureSketchTransform As SW100.MathTransform
        Dim SysrelSketchADD As SW100.SketchRelation
        Dim swQuaternarySketchSeg As SW100.SketchSegment
        Dim objDimension1 As SW100.Dimension
        Dim objDimension2 As SW100.Dimension
        Dim objDimension3 As SW100.Dimension
        Dim strDim1 As String
        Dim strDim2 As String
        Dim strDim3 As String
        Dim swManipulatedFeatureArr() As SW100.Feature
        ' boolstatus1 is never set to True in this method, so each message box guarded by it is
        ' shown.
        Dim boolstatus1 As Boolean = False    'added in v10.5,build-1
        ' CavityData1 draws dimensions, adds relations and RefIDs and builds the profile;
        ' CreateAxisPlanes runs before any sketching, and its XAxis, YAxis and ZAxis members are
        ' read later for the parallel relation.
        Dim CavityData1 As New CavityByRevolution(swApp, oPartDoc, oLengthUnit)
        Dim CUtility As New VESTReadCavityData985.Extensions.classes.Utility
        CavityData1.CreateAxisPlanes()
        ' The envelope angle comes from the parent's data and is written into the structure,
        ' evaluated by MOrificePlug.evaluateCircleDia like the circle values below.
        cavityStructure.FPEnvelopeAngle = MOrificePlug.evaluateCircleDia(CavityData.FPEnvelopeAngle)

        'Setting Component ID
        Dim strComponentId As String = strComponentFootprintID + "-" + cavityStructure.PortApplicationName
        'Setting Attribute Name
        Dim strAttId As String = "Att" + strComponentId

        ' LengthUnit is a class member; setting it here makes the unit conversions, the new
        ' CavityData and the coloring helper below use the caller's unit.
        LengthUnit = oLengthUnit
        'Setting cavity parameters
        Dim swMathUtility As SW100.MathUtility = swApp.GetMathUtility
        Dim isFootPrint As Boolean = oParentCavData.IsFootPrint
        Dim originalCavId As String = oParentCavData.CavityID
        ' The face normal as a vector; once the reference point is known, it is used to build a
        ' point off the face that later decides whether the profile sketch is flipped.
        Dim tmpDirMathVector As SW100.MathVector = swMathUtility.CreateVector(oSelectionFace.Normal)
        Dim strSelectedFaceOppositeView As String = CommonFunctions.DecideActualFaceSide(oSelectionFace)

        Dim selMgr As SW100.SelectionMgr = oPartDoc.SelectionManager
        swSelectData = selMgr.CreateSelectData

        ' The parent's footprint sketch is both the sketch searched for the picked point and the
        ' feature reselected when the inclined build starts. If no sketch comes back,
        ' swThisSketchSelect stays Nothing, the Select2 call inside the Try raises, and the method
        ' ends with False.
        If CavityData.GetFootPrintSelectionSketch(swThisSketch) Then
            swThisSketchSelect = swThisSketch
        End If

        Dim swThisReferenceSketchPoints As Object

        '-----for cavity draft angle======================================================================================================================================

        '----for getting selected sketch point on side view from parent cavity
        If swThisSketch IsNot Nothing Then
            swThisReferenceSketchPoints = swThisSketch.GetSketchPoints()
            ' Only the found point matters: the Boolean result is ignored, and a missing
            ' swPrimarySketchPoint ends the method. Without a footprint sketch this check is
            ' skipped.
            If GetTargetSketchPoint(oSelectionPoint, swThisSketch, swPrimarySketchPoint, swMathUtility, oInsertPoint) Then
            End If

            If swPrimarySketchPoint Is Nothing Then
                Return False
            End If
        End If
        '-----In some cases,small penetration may be reduced or arise the penetration issue
        '-----for this,we decided that we should calculate dblMaxDepth as considering  free3 value
        '------for calculating dblMaxdepth as considering free3 value,all conditions are kept as previous case as far as possible due to mach time deadline

        If cavityStructure.IsSunCavity Then
            ' For a sun cavity the offset depth is Circle0Depth plus the depth of circle
            ' LSCircleNumber, less Free3 when it is filled, else less LSDepth. Example:
            ' Circle0Depth 2, circle depth 10, LSDepth 3 and an empty Free3 give 12 - 3 = 9 before
            ' unit conversion. An LSDepth evaluating to zero or below counts as 0. Any other
            ' cavity gets depth 0, so its offset plane lies on the selected face.
            Dim dblLSDepth As Double = 0.0
            Dim ActCircleDepth As Double = 0.0
            Dim CircleNumber As Double

            '----for calculating depth till last circle
            If MOrificePlug.evaluateCircleDia(cavityStructure.LSDepth) > 0 Then
                dblLSDepth = CUtility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.LSDepth), oLengthUnit)
            Else
                dblLSDepth = 0.0
            End If

            CircleNumber = cavityStructure.LSCircleNumber
            ActCircleDepth = CUtility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.Circle0Depth) + MOrificePlug.evaluateCircleDia(cavityStructure.GetCircleDepth(CircleNumber)), oLengthUnit)

            If cavityStructure.Free3 <> "" Then
                dblMaxDepth = ActCircleDepth - CUtility.ChangeValueInInternalUnit(cavityStructure.Free3, oLengthUnit)
            Else
                dblMaxDepth = ActCircleDepth - dblLSDepth
            End If

        Else
            dblMaxDepth = 0.0
        End If

        ' Nothing is built unless AngleBeta is positive or the cut/copy flag reports a failed
        ' feature; otherwise the function falls through and returns False.
        If cavityStructure.AngleBeta > 0.0 Or mdlCutOrCopyAndPasteCavity.IsFeatureFailedCutOrCopy = True Then
            Try
                ' Opening the footprint sketch for editing exposes its model-to-sketch transform,
                ' which is needed to bring the picked sketch point into model coordinates.
                boolstatus = swThisSketchSelect.Select2(False, 0)
                oPartDoc.EditSketch()
                sketchSketchtransform = swThisSketch.ModelToSketchTransform

                tmpScPt = swPrimarySketchPoint

                CavityData1.ConvertSketchPointtoMathPoint(swPrimarySketchPoint, oSelectionPoint)

                ' The point filled by ConvertSketchPointtoMathPoint goes back through the inverse
                ' transform, so oSelectionPoint leaves this step in model space and the caller
                ' sees that value. InsertSketch2(True) then closes the footprint sketch.
                oSelectionPoint = oSelectionPoint.MultiplyTransform(sketchSketchtransform.Inverse)
                oPartDoc.InsertSketch2(True)
                swThisEntity = oSelectionFace
                boolstatus = swThisEntity.Select4(False, swSelectData)
                swThisEntity = Nothing

                ' The plane is created at offset zero from the selected face. Its D1 dimension is
                ' then set to dblMaxDepth in system units, and D1's name is kept in
                ' strOffsetDimName for the attribute.
                swOffsetTempPlane = oPartDoc.CreatePlaneAtOffset3(CUtility.ChangeValueInInternalUnit(0.0, LengthUnit), False, False)
                swOffsetPlaneFeat = oPartDoc.Extension.GetLastFeatureAdded()

                'Get parameter 
                dimension = swOffsetPlaneFeat.Parameter("D1")
                strOffsetDimName = dimension.Name
                dimension.SetSystemValue3(dblMaxDepth, SWCONST100.swSetValueInConfiguration_e.swSetValue_InThisConfiguration, "")
                dimension = Nothing


                'Set component ID
                'set RefID for FP or child cavity
                If CavityData1.AddRefIDToFeature(swOffsetPlaneFeat, "OFFSETPLANEID" + "-" + strComponentFootprintID + "-" + cavityStructure.PortApplicationName, cavityStructure.CavityID) Then
                Else
                    ' Tagging failed, so the build stops. Each helper feature gets a RefID built
                    ' from a kind prefix (OFFSETPLANEID, PLANEPLACEMENTSKETCH or WORKPLANEID), the
                    ' footprint ID and the port application name, together with the CavityID.
                    Return False
                End If
                ' The offset plane is hidden in the feature tree. It becomes the sketch plane of
                ' the placement sketch and one of the two references of the work plane.
                swOffsetPlaneFeat.SetUIState(SWCONST100.swUIStates_e.swIsHiddenInFeatureMgr, True)

                'Sketch Created on Offset Plane
                oPartDoc.ClearSelection2(True)
                If swOffsetPlaneFeat.Select2(False, 0) Then

                    ' The placement sketch starts with a single point at the sketch origin. The
                    ' sketch is then closed and moved as a whole, so that point lands on the
                    ' picked location.
                    oPartDoc.InsertSketch2(True)
                    swThisSketch = oPartDoc.GetActiveSketch2
                    Dim sketchrelationmgr As SW100.SketchRelationManager = swThisSketch.RelationManager
                    CavityData1.swSketchRelMan = sketchrelationmgr
                    sketchSketchtransform = swThisSketch.ModelToSketchTransform
                    objFeatureSketchTransform = sketchSketchtransform.Inverse

                    ' SketchInsertPoint is the picked model point in this sketch's coordinates;
                    ' its X and Y are the translation applied after the sketch is closed.
                    SketchInsertPoint = oSelectionPoint.MultiplyTransform(sketchSketchtransform)
                    swThisReferenceSketchPoint = oPartDoc.CreatePoint2(0, 0, 0)


                    oPartDoc.InsertSketch2(True)
                    swRevCavFeat = oPartDoc.Extension.GetLastFeatureAdded()
                    swRevCavFeat.Select2(False, 0)

                    oPartDoc.SketchModifyTranslate(0, 0, SketchInsertPoint.ArrayData(0), SketchInsertPoint.ArrayData(1))
                    swThisSketch = swRevCavFeat.GetSpecificFeature2

                    ' AxisToProject names the model axis, X, Y or Z, that this sketch is checked
                    ' against. For X, the model point (100,0,0) is taken into the sketch: on an
                    ' F-side face the sketch turns half a turn when that point's sketch x is
                    ' positive, on any other side when it is negative. Z works the same way with
                    ' (0,0,1) and the E side. Y leaves the sketch unchanged.
                    strAxisVector = CavityData1.AxisToProject(swThisSketch)
                    sketchSketchtransform = swThisSketch.ModelToSketchTransform

                    If strAxisVector = "X" Then
                        DirDblArray(0) = 100
                        DirDblArray(1) = 0
                        DirDblArray(2) = 0
                        swCosineDir = swMathUtility.CreatePoint(DirDblArray)
                        swCosineDir = swCosineDir.MultiplyTransform(sketchSketchtransform)
                        If CommonFunctions.DecideFaceSide(oSelectionFace) = "F" Then
                            If swCosineDir.ArrayData(0) > 0 Then
                                swRevCavFeat.Select2(False, 0)
                                oPartDoc.SketchModifyRotate(0, 0, PI)
                            End If
                        ElseIf swCosineDir.ArrayData(0) < 0 Then
                            swRevCavFeat.Select2(False, 0)
                            oPartDoc.SketchModifyRotate(0, 0, PI)
                        End If
                    ElseIf strAxisVector = "Y" Then
                    ElseIf strAxisVector = "Z" Then
                        DirDblArray(0) = 0
                        DirDblArray(1) = 0
                        DirDblArray(2) = 1
                        swCosineDir = swMathUtility.CreatePoint(DirDblArray)
                        swCosineDir = swCosineDir.MultiplyTransform(sketchSketchtransform)
                        If CommonFunctions.DecideFaceSide(oSelectionFace) = "E" Then
                            If swCosineDir.ArrayData(0) > 0 Then
                                swRevCavFeat.Select2(False, 0)
                                oPartDoc.SketchModifyRotate(0, 0, PI)
                            End If
                        ElseIf swCosineDir.ArrayData(0) < 0 Then
                            swRevCavFeat.Select2(False, 0)
                            oPartDoc.SketchModifyRotate(0, 0, PI)
                        End If
                    End If
                    swCosineDir = Nothing

                    ' The sketch is reopened. The point created at the origin is taken as the last
                    ' entry of GetSketchPoints and made coincident with the point picked in the
                    ' footprint sketch.
                    oPartDoc.EditSketch()
                    swThisSketch = oPartDoc.GetActiveSketch2
                    swThisReferenceSketchPoints = swThisSketch.GetSketchPoints()

                    '----for getting selected sketch point on side view from parent cavity
                    swThisReferenceSketchPoint = swThisReferenceSketchPoints(UBound(swThisReferenceSketchPoints))

                    sketchSketchtransform = swThisSketch.ModelToSketchTransform
                    objFeatureSketchTransform = sketchSketchtransform.Inverse

                    SysrelSketchADD = CavityData1.AddRelationOfType(swThisReferenceSketchPoint, tmpScPt, SWCONST100.swConstraintType_e.swConstraintType_COINCIDENT)

                    ' The reference point is converted to model space. It is the base for the
                    ' off-face point and later the translation target of the profile sketch.
                    DirDblArray(0) = swThisReferenceSketchPoint.X
                    DirDblArray(1) = swThisReferenceSketchPoint.Y
                    DirDblArray(2) = swThisReferenceSketchPoint.Z
                    swRefPoint = swMathUtility.CreatePoint(DirDblArray)
                    swRefPoint = swRefPoint.MultiplyTransform(objFeatureSketchTransform)

                    swPerBasePoint = swRefPoint
                    ' GetPointPerToFace builds a point from the reference point along the face
                    ' normal, with factor 1. It is later converted into the profile sketch and
                    ' compared there with (0,1,0).
                    swPerPoint = CavityData1.GetPointPerToFace(swPerBasePoint, tmpDirMathVector, 1)


                    ' coneAngle is a length, not an angle: four ninths of Circle0Dia in internal
                    ' units, and each line below is drawn half that long. Example: a diameter of 9
                    ' gives coneAngle 4 and lines of length 2. dblDimLine is 10 degrees in
                    ' radians; the dimensions set further down decide the lines' final directions.
                    Dim coneAngle As Double = CUtility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.Circle0Dia), LengthUnit) * 4 / 9
                    Dim dblDimLine As Double = 10 * PI / 180
                    ' The primary line runs from the reference point at 10 degrees. When its
                    ' length dimension comes back Nothing it is tried once more, and a second
                    ' Nothing ends the method; each length dimension below repeats this two-try
                    ' pattern.
                    swPrimarySketchSeg = oPartDoc.CreateLine2(swThisReferenceSketchPoint.X, swThisReferenceSketchPoint.Y, 0, swThisReferenceSketchPoint.X + coneAngle * Cos(dblDimLine) / 2, swThisReferenceSketchPoint.Y + coneAngle * Sin(dblDimLine) / 2, 0)
                    swPrimarySketchPoint = CObj(swPrimarySketchSeg).GetStartPoint2
                    swSecondarySketchPoint = CObj(swPrimarySketchSeg).GetEndPoint2
                    swOffsetDimension = CavityData1.CreateDimensionNew(swPrimarySketchPoint, swSecondarySketchPoint, (swPrimarySketchPoint.X + swSecondarySketchPoint.X) / 2, (swPrimarySketchPoint.Y + swSecondarySketchPoint.Y) / 2, 0, objFeatureSketchTransform, False)
                    If swOffsetDimension Is Nothing Then
                        swOffsetDimension = CavityData1.CreateDimensionNew(swPrimarySketchPoint, swSecondarySketchPoint, (swPrimarySketchPoint.X + swSecondarySketchPoint.X) / 2, (swPrimarySketchPoint.Y + swSecondarySketchPoint.Y) / 2, 0, objFeatureSketchTransform, False)
                    End If
                    If swOffsetDimension Is Nothing Then
                        Return False
                    End If

                    ' Making the primary line's start coincident with the reference point keeps
                    ' the four lines anchored to the picked location while dimensions drive them.
                    SysrelSketchADD = CavityData1.AddRelationOfType(swPrimarySketchPoint, swThisReferenceSketchPoint, SWCONST100.swConstraintType_e.swConstraintType_COINCIDENT)

                    ' The secondary line (100 degrees) and the quaternary line (70 degrees) start
                    ' at the reference point. The tertiary line ends half a coneAngle to the right
                    ' of the primary line's end.
                    swSecondarySketchSeg = oPartDoc.CreateLine2(swPrimarySketchPoint.X, swPrimarySketchPoint.Y, 0, swThisReferenceSketchPoint.X + coneAngle * Cos((PI / 2) + dblDimLine) / 2, swThisReferenceSketchPoint.Y + coneAngle * Sin((PI / 2) + dblDimLine) / 2, 0)

                    swTeritarySketchSeg = oPartDoc.CreateLine2(swPrimarySketchPoint.X, swPrimarySketchPoint.Y, 0, swSecondarySketchPoint.X + coneAngle / 2, swSecondarySketchPoint.Y, 0)
                    swQuaternarySketchSeg = oPartDoc.CreateLine2(swPrimarySketchPoint.X, swPrimarySketchPoint.Y, 0, swPrimarySketchPoint.X + coneAngle * Cos(dblDimLine + (PI / 3)) / 2, swPrimarySketchPoint.Y + coneAngle * Sin(dblDimLine + (PI / 3)) / 2, 0)

                    swPrimarySketchPoint = CObj(swSecondarySketchSeg).GetStartPoint2
                    swSecondarySketchPoint = CObj(swSecondarySketchSeg).GetEndPoint2
                    swOffsetDimension = CavityData1.CreateDimensionNew(swPrimarySketchPoint, swSecondarySketchPoint, (swPrimarySketchPoint.X + swSecondarySketchPoint.X) / 2, (swPrimarySketchPoint.Y + swSecondarySketchPoint.Y) / 2, 0, objFeatureSketchTransform, False)
                    If swOffsetDimension Is Nothing Then
                        swOffsetDimension = CavityData1.CreateDimensionNew(swPrimarySketchPoint, swSecondarySketchPoint, (swPrimarySketchPoint.X + swSecondarySketchPoint.X) / 2, (swPrimarySketchPoint.Y + swSecondarySketchPoint.Y) / 2, 0, objFeatureSketchTransform, False)
                    End If
                    If swOffsetDimension Is Nothing Then
                        Return False
                    End If

                    swPrimarySketchPoint = CObj(swTeritarySketchSeg).GetStartPoint2
                    swSecondarySketchPoint = CObj(swTeritarySketchSeg).GetEndPoint2
                    swOffsetDimension = CavityData1.CreateDimensionNew(swPrimarySketchPoint, swSecondarySketchPoint, (swPrimarySketchPoint.X + swSecondarySketchPoint.X) / 2, (swPrimarySketchPoint.Y + swSecondarySketchPoint.Y) / 2, 0, objFeatureSketchTransform, False)
                    If swOffsetDimension Is Nothing Then
                        swOffsetDimension = CavityData1.CreateDimensionNew(swPrimarySketchPoint, swSecondarySketchPoint, (swPrimarySketchPoint.X + swSecondarySketchPoint.X) / 2, (swPrimarySketchPoint.Y + swSecondarySketchPoint.Y) / 2, 0, objFeatureSketchTransform, False)
                    End If
                    If swOffsetDimension Is Nothing Then
                        Return False
                    End If

                    swPrimarySketchPoint = CObj(swQuaternarySketchSeg).GetStartPoint2
                    swSecondarySketchPoint = CObj(swQuaternarySketchSeg).GetEndPoint2
                    swOffsetDimension = CavityData1.CreateDimensionNew(swPrimarySketchPoint, swSecondarySketchPoint, (swPrimarySketchPoint.X + swSecondarySketchPoint.X) / 2, (swPrimarySketchPoint.Y + swSecondarySketchPoint.Y) / 2, 0, objFeatureSketchTransform, False)
                    If swOffsetDimension Is Nothing Then
                        swOffsetDimension = CavityData1.CreateDimensionNew(swPrimarySketchPoint, swSecondarySketchPoint, (swPrimarySketchPoint.X + swSecondarySketchPoint.X) / 2, (swPrimarySketchPoint.Y + swSecondarySketchPoint.Y) / 2, 0, objFeatureSketchTransform, False)
                    End If
                    If swOffsetDimension Is Nothing Then
                        Return False
                    End If

                    ' The tertiary line becomes construction geometry parallel to the axis chosen
                    ' by AxisToProject. An axis name other than X, Y or Z shows the model-data
                    ' message and ends the build.
                    swTeritarySketchSeg.ConstructionGeometry = True
                    If strAxisVector = "X" Then
                        CavityData1.AddRelationOfType(CavityData1.XAxis, swTeritarySketchSeg, SWCONST100.swConstraintType_e.swConstraintType_PARALLEL)
                    ElseIf strAxisVector = "Y" Then
                        CavityData1.AddRelationOfType(CavityData1.YAxis, swTeritarySketchSeg, SWCONST100.swConstraintType_e.swConstraintType_PARALLEL)
                    ElseIf strAxisVector = "Z" Then
                        CavityData1.AddRelationOfType(CavityData1.ZAxis, swTeritarySketchSeg, SWCONST100.swConstraintType_e.swConstraintType_PARALLEL)
                    Else
                        '----added in v10.5,build-1,for file , MBP07997-ST001-00438
                        MsgBox(resManager.GetString("ProblemWithModelData"), MsgBoxStyle.Critical, "MDTools")
                        Return False
                    End If

                    ' The primary line is perpendicular to the secondary line, and the angle
                    ' between primary and tertiary is set to 0 just below. Together these lay the
                    ' primary line along the model axis and the secondary line at right angles to
                    ' it; the work plane is later built through that secondary line.
                    CavityData1.AddRelationOfType(swPrimarySketchSeg, swSecondarySketchSeg, SWCONST100.swConstraintType_e.swConstraintType_PERPENDICULAR)

                    swPrimarySketchPoint = CObj(swPrimarySketchSeg).GetEndPoint2
                    swSecondarySketchPoint = CObj(swTeritarySketchSeg).GetEndPoint2
                    ' This angle dimension between the primary and tertiary lines is tried up to
                    ' three times. Its name is kept in strDim3 for the attribute, and its value is
                    ' set to 0 so the two lines align.
                    swOffsetDimension = CavityData1.CreateDimensionNew(swPrimarySketchSeg, swTeritarySketchSeg, (swPrimarySketchPoint.X + swSecondarySketchPoint.X) / 2, (swPrimarySketchPoint.Y + swSecondarySketchPoint.Y) / 2, 0, objFeatureSketchTransform, False)
                    If swOffsetDimension Is Nothing Then
                        swOffsetDimension = CavityData1.CreateDimensionNew(swPrimarySketchSeg, swTeritarySketchSeg, (swPrimarySketchPoint.X + swSecondarySketchPoint.X) / 2, (swPrimarySketchPoint.Y + swSecondarySketchPoint.Y) / 2, 0, objFeatureSketchTransform, False)
                    End If
                    If swOffsetDimension Is Nothing Then
                        swOffsetDimension = CavityData1.CreateDimensionNew(swPrimarySketchSeg, swTeritarySketchSeg, (swPrimarySketchPoint.X + swSecondarySketchPoint.X) / 2, (swPrimarySketchPoint.Y + swSecondarySketchPoint.Y) / 2, 0, objFeatureSketchTransform, False)
                    End If

                    If swOffsetDimension Is Nothing Then
                        Return False
                    End If
                    objDimension3 = swOffsetDimension.GetDimension
                    strDim3 = objDimension3.Name
                    objDimension3 = swOffsetDimension.GetDimension
                    With objDimension3
                        .Value = 0
                    End With

                    swPrimarySketchPoint = CObj(swTeritarySketchSeg).GetEndPoint2
                    swSecondarySketchPoint = CObj(swQuaternarySketchSeg).GetEndPoint2
                    ' Angle dimension between the tertiary and quaternary lines, placed at the
                    ' tertiary end's x; the third try swaps the two lines. Its name goes to
                    ' strDim1 and its value is set to 0.
                    swOffsetDimension = CavityData1.CreateDimensionNew(swTeritarySketchSeg, swQuaternarySketchSeg, swPrimarySketchPoint.X, (swPrimarySketchPoint.Y + swSecondarySketchPoint.Y) / 2, 0, objFeatureSketchTransform, False)
                    If swOffsetDimension Is Nothing Then
                        swOffsetDimension = CavityData1.CreateDimensionNew(swTeritarySketchSeg, swQuaternarySketchSeg, swPrimarySketchPoint.X, (swPrimarySketchPoint.Y + swSecondarySketchPoint.Y) / 2, 0, objFeatureSketchTransform, False)
                    End If
                    If swOffsetDimension Is Nothing Then
                        swOffsetDimension = CavityData1.CreateDimensionNew(swQuaternarySketchSeg, swTeritarySketchSeg, swPrimarySketchPoint.X, (swPrimarySketchPoint.Y + swSecondarySketchPoint.Y) / 2, 0, objFeatureSketchTransform, False)
                    End If

                    If swOffsetDimension Is Nothing Then
                        Return False
                    End If
                    objDimension1 = swOffsetDimension.GetDimension
                    strDim1 = objDimension1.Name
                    objDimension1.Value = 0
                    ' The ends of the secondary and quaternary lines are taken to model space
                    ' while the placement sketch is still open. The secondary ends are read again
                    ' in the profile sketch to find its rotation.
                    DirDblArray(0) = CObj(swSecondarySketchSeg).GetStartPoint2.X
                    DirDblArray(1) = CObj(swSecondarySketchSeg).GetStartPoint2.Y
                    DirDblArray(2) = CObj(swSecondarySketchSeg).GetStartPoint2.Z
                    swTempPoint3 = swMathUtility.CreatePoint(DirDblArray)
                    swTempPoint3 = swTempPoint3.MultiplyTransform(objFeatureSketchTransform)

                    DirDblArray(0) = CObj(swSecondarySketchSeg).GetEndPoint2.X
                    DirDblArray(1) = CObj(swSecondarySketchSeg).GetEndPoint2.Y
                    DirDblArray(2) = CObj(swSecondarySketchSeg).GetEndPoint2.Z
                    swTempPoint4 = swMathUtility.CreatePoint(DirDblArray)
                    swTempPoint4 = swTempPoint4.MultiplyTransform(objFeatureSketchTransform)

                    DirDblArray(0) = CObj(swQuaternarySketchSeg).GetStartPoint2.X
                    DirDblArray(1) = CObj(swQuaternarySketchSeg).GetStartPoint2.Y
                    DirDblArray(2) = CObj(swQuaternarySketchSeg).GetStartPoint2.Z
                    swTempPoint5 = swMathUtility.CreatePoint(DirDblArray)
                    swTempPoint5 = swTempPoint5.MultiplyTransform(objFeatureSketchTransform)

                    DirDblArray(0) = CObj(swQuaternarySketchSeg).GetEndPoint2.X
                    DirDblArray(1) = CObj(swQuaternarySketchSeg).GetEndPoint2.Y
                    DirDblArray(2) = CObj(swQuaternarySketchSeg).GetEndPoint2.Z
                    swTempPoint6 = swMathUtility.CreatePoint(DirDblArray)
                    swTempPoint6 = swTempPoint6.MultiplyTransform(objFeatureSketchTransform)

                    ' Closing the placement sketch puts its feature directly after the offset
                    ' plane, which is how GetNextFeature finds it.
                    oPartDoc.InsertSketch2(True)
                Else
                    Return False
                End If
                swRevCavFeat = swOffsetPlaneFeat.GetNextFeature
                revCavRef = swRevCavFeat


                'Set component Id
                'set RefID for FP or child cavity
                If CavityData1.AddRefIDToFeature(swRevCavFeat, "PLANEPLACEMENTSKETCH" + "-" + strComponentFootprintID + "-" + cavityStructure.PortApplicationName, cavityStructure.CavityID) Then
                Else
                    Return False
                End If

                ' The plane is defined by the secondary line and the offset plane, selected
                ' together, at a right angle. Its D1 name is kept as strDim2, and D1 is set from
                ' AngleBeta once the cut exists.
                boolstatus = swSecondarySketchSeg.Select4(False, swSelectData)
                boolstatus = oPartDoc.Extension.SelectByID2(swOffsetPlaneFeat.Name, "PLANE", 0, 0, 0, True, 0, Nothing, 0)
                swOffsetTempPlane = oPartDoc.CreatePlaneAtAngle3(PI / 2, False, False)
                swWorkPlaneFeat = oPartDoc.Extension.GetLastFeatureAdded()

                'Get parameter 
                objDimension2 = swWorkPlaneFeat.Parameter("D1")
                strDim2 = objDimension2.Name

                'Set component ID
                'set RefID for FP or child cavity
                If CavityData1.AddRefIDToFeature(swWorkPlaneFeat, "WORKPLANEID" + "-" + strComponentFootprintID + "-" + cavityStructure.PortApplicationName, cavityStructure.CavityID) Then
                Else
                    Return False
                End If
                swWorkPlaneFeat.SetUIState(SWCONST100.swUIStates_e.swIsHiddenInFeatureMgr, True)

                'Sketch Created on Terget Plane
                If swWorkPlaneFeat.Select2(False, 0) Then

                    ' The profile sketch opens on the work plane, and the reference point and the
                    ' secondary line's ends are moved into its coordinates.
                    oPartDoc.InsertSketch2(True)

                    swThisSketch = oPartDoc.GetActiveSketch2()

                    '----added in v10.0,build-7,for draft tool
                    sketchSketchtransform = swThisSketch.ModelToSketchTransform
                    SketchInsertPoint = swRefPoint.MultiplyTransform(sketchSketchtransform)
                    swTempPoint3 = swTempPoint3.MultiplyTransform(sketchSketchtransform)
                    swTempPoint4 = swTempPoint4.MultiplyTransform(sketchSketchtransform)

                    ' The secondary line's normalised direction in this sketch fixes how far the
                    ' sketch must turn so that its x axis runs along that line.
                    DirDblArray(0) = swTempPoint4.ArrayData(0) - swTempPoint3.ArrayData(0)
                    DirDblArray(1) = swTempPoint4.ArrayData(1) - swTempPoint3.ArrayData(1)
                    DirDblArray(2) = swTempPoint4.ArrayData(2) - swTempPoint3.ArrayData(2)
                    swSketchDirVector = swMathUtility.CreateVector(DirDblArray)
                    swSketchDirVector = swSketchDirVector.Normalise()

                    ' ArcCos of the x component gives the starting angle, and the two checks below
                    ' fix the quadrant, each comparing values rounded to five places. Example:
                    ' direction (0.5, -0.866) gives PI/3; the cosine matches, but the sine 0.866
                    ' does not, so the angle becomes 2PI - PI/3 = 5PI/3.
                    dblSketchRotationAngle = Round(CUtility.ArcCos(Round(swSketchDirVector.ArrayData(0), 7)), 7)
                    swTempPoint3 = swTempPoint3.MultiplyTransform(sketchSketchtransform.Inverse)
                    swTempPoint4 = swTempPoint4.MultiplyTransform(sketchSketchtransform.Inverse)

                    If MOrificePlug.IsTendsToZero(Round(CUtility.CosAngle(dblSketchRotationAngle), 5) - Round(swSketchDirVector.ArrayData(0), 5)) = True Then

                    Else : dblSketchRotationAngle = PI - dblSketchRotationAngle

                    End If

                    If MOrificePlug.IsTendsToZero(Round(CUtility.SinAngle(dblSketchRotationAngle), 5) - Round(swSketchDirVector.ArrayData(1), 5)) = True Then

                    Else : dblSketchRotationAngle = (2 * PI) - dblSketchRotationAngle

                    End If

                    '--for getting relative origin on new sketch by sketch relation,unable to get origin

                    Dim swTangentOrigin As SW100.SketchPoint = oPartDoc.CreatePoint2(0, 0, 0)

                    ' (0,1,0) is the sketch position the off-face point must have once the profile
                    ' sketch is placed.
                    DirDblArray(0) = 0
                    DirDblArray(1) = 1
                    DirDblArray(2) = 0
                    Dim swRefPoint2 As SW100.MathPoint = swMathUtility.CreatePoint(DirDblArray)

                    ' Like the placement sketch, the profile sketch holds only an origin point
                    ' when it is closed. It is then translated to the reference point and rotated
                    ' by the computed angle. When that angle is exactly 0, the sketch is left as
                    ' it is if the x component rounds to 1, and flipped with SketchModifyFlip(1)
                    ' otherwise.
                    oPartDoc.InsertSketch2(True)
                    swRevCavFeat = oPartDoc.Extension.GetLastFeatureAdded()

                    boolstatus = swRevCavFeat.Select2(False, 0)
                    oPartDoc.SketchModifyTranslate(0, 0, SketchInsertPoint.ArrayData(0), SketchInsertPoint.ArrayData(1))

                    If dblSketchRotationAngle = 0 Then
                        If MOrificePlug.IsTendsToZero(Round(swSketchDirVector.ArrayData(0), 5) - 1) = True Then
                        Else : oPartDoc.SketchModifyFlip(1)
                        End If
                    Else
                        oPartDoc.SketchModifyRotate(0, 0, dblSketchRotationAngle)
                    End If

                    ' The off-face point in this sketch's coordinates is compared with (0,1,0);
                    ' when they differ, the sketch is flipped with SketchModifyFlip(2).
                    swThisSketch = swRevCavFeat.GetSpecificFeature2
                    sketchSketchtransform = swThisSketch.ModelToSketchTransform
                    swPerPoint = swPerPoint.MultiplyTransform(sketchSketchtransform)

                    If CavityData1.IsPointsEqual(swPerPoint, swRefPoint2) Then
                    Else : oPartDoc.SketchModifyFlip(2)
                    End If

                    boolstatus = swRevCavFeat.Select2(False, 0)
                    oPartDoc.EditSketch()
                    ' IsFootPrint is set on the structure before CreateCavityWithParam draws the
                    ' profile around the reference point. The helper returns the axis segment in
                    ' swAxisSketchSeg, which is used later for the cavity axis.
                    cavityStructure.IsFootPrint = True
                    If Not CavityData1.CreateCavityWithParam(cavityStructure, swThisReferenceSketchPoint, swAxisSketchSeg, swSecondarySketchSeg) Then
                        Return False
                    End If

                Else

                    '----added in v10.5,build-1,for file , MBP0110274-P2009-00006
                    If boolstatus1 = False Then
                        MsgBox(resManager.GetString("WorkPlaneDoesNotExist"), MsgBoxStyle.Critical, "MDTools")
                    End If

                    Return False

                End If

                ' The profile sketch is the last feature added; its name is needed to select the
                ' sketch and its Line1 by ID.
                swRevCavFeat = oPartDoc.Extension.GetLastFeatureAdded()
                Dim strTempFeatSketchName As String = swRevCavFeat.Name
                swThisSketch = swRevCavFeat.GetSpecificFeature2

                ' The sketch is revolved only when CheckFeatureUse returns 0; any other result
                ' shows the not-fit message and ends the build.
                If swThisSketch.CheckFeatureUse(13, nSketchUsed, nSketchSetting) = 0 Then
                    swFeatureMngr = oPartDoc.FeatureManager
                    oPartDoc.ClearSelection2(True)

                    ' Failed features are allowed only around the revolve. The flag is reset on
                    ' each path out after this point, including the Catch.
                    swApp.AllowFailedFeatureCreation(True)

                    selMgr.EnableContourSelection = True
                    ' Contour selection is on only while the whole sketch is selected as the
                    ' profile. Line1 of the same sketch is then added with mark 4 as the revolve
                    ' axis, and the cut turns a full PI * 2.
                    boolstatus = oPartDoc.Extension.SelectByID2(strTempFeatSketchName, "SKETCH", 0, 0, 0, False, 0, Nothing, 0)
                    selMgr.EnableContourSelection = False

                    boolstatus = oPartDoc.Extension.SelectByID2("Line1@" + strTempFeatSketchName, "EXTSKETCHSEGMENT", 0, 0, 0, True, 4, Nothing, 0)
                    swOffsetfeature = swFeatureMngr.FeatureRevolveCut((PI * 2), False, 0, 0, 0, True, True)


                    ' A Nothing result shows the unable-to-create message, resets the flag and
                    ' ends the build.
                    If swOffsetfeature Is Nothing Then
                        If boolstatus1 = False Then
                            MsgBox(resManager.GetString("UnableToCreateCavity") + vbCrLf + resManager.GetString("CavityMayBeLyingOutsideManifoldBlock"), MsgBoxStyle.Critical, "MDTools")
                        End If
                        swApp.AllowFailedFeatureCreation(False)
                        Return False
                    End If

                    swApp.AllowFailedFeatureCreation(False)

                Else
                    '----added in v10.5,build-1,for file , MBP0110274-P2009-00006
                    If boolstatus1 = False Then
                        MsgBox(resManager.GetString("SketchIsNotFitForThisFeature"), MsgBoxStyle.Critical, "MDTools")
                    End If
                    Return False
                End If

                ' The cut is named footprint ID, a hyphen, then the port application name; F1 and
                ' A give F1-A. Then, when AngleBeta is not 0, the work-plane angle is set to 90
                ' minus AngleBeta, so an AngleBeta of 30 gives 60.
                swOffsetfeature.Name = strComponentId

                'draft angle
                If cavityStructure.AngleBeta <> 0.0 Then
                    '-----added in v10.5, for angle offset after sketching
                    '----for 90 angle offset limitation
                    objDimension2.Value = (90 - cavityStructure.AngleBeta)
                End If

                'verification,build-29,in ver-11.0
                ReDim Preserve swManipulatedFeatureArr(manipulatedFeature)
                ' The array grows by one slot per recorded feature through ReDim Preserve, indexed
                ' by manipulatedFeature.
                swManipulatedFeatureArr(manipulatedFeature) = swOffsetfeature
                manipulatedFeature += 1
                'end of verification,build-29,in ver-11.0

                'Attaching attributes to the created feature 
                'get the attribute definition
                cavAttDef = swApp.DefineAttribute("MDToolsS / WCCavityAttributes6_1")

                ' The attribute name starts as Att plus the component ID. While the feature
                ' manager reports the name in use, -1, -2 and so on are appended: if AttF1-A and
                ' AttF1-A-1 exist, AttF1-A-2 is used.
                j = 1
                strCavAttId = strAttId
                'to check if feature with same name exists in model tree
                While oPartDoc.FeatureManager.IsNameUsed(1, strCavAttId)
                    strCavAttId = strAttId & "-" & j
                    j = j + 1
                End While
                strAttId = strCavAttId
                'Create an instance of the attribute with same name as that of feature
                oAttr = cavAttDef.CreateInstance5(oPartDoc, swOffsetfeature, strAttId, 1, 1)

                ' When no instance comes back, parameters are defined from the structure and the
                ' instance is created again. An existing instance without a CavityID parameter is
                ' deleted and rebuilt the same way. One that has it is kept and filled. The
                ' dimension names collected above go into the attribute.
                If oAttr Is Nothing Then

                    EnumAndConst.CreateAttributeFromCavityStructNew(cavityStructure, cavAttDef)

                    oAttr = cavAttDef.CreateInstance5(oPartDoc, swOffsetfeature, strAttId, 1, 1)

                    If Not EnumAndConst.AddAttributeFromCavityStruct(cavityStructure, CavityData1.oParametersName, oAttr, originalCavId, strDim3, strDim2, strOffsetDimName, strDim1, CavityData1.oPortDimParametersName, isFootPrint) Then
                        If boolstatus1 = False Then
                            MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                        End If
                    End If
                Else
                    AttIDParameter = oAttr.GetParameter("CavityID")

                    If AttIDParameter Is Nothing Then
                        boolstatus = oAttr.Delete(True)

                        EnumAndConst.CreateAttributeFromCavityStructNew(cavityStructure, cavAttDef)

                        oAttr = cavAttDef.CreateInstance5(oPartDoc, swOffsetfeature, strAttId, 1, 1)

                        If Not EnumAndConst.AddAttributeFromCavityStruct(cavityStructure, CavityData1.oParametersName, oAttr, originalCavId, strDim3, strDim2, strOffsetDimName, strDim1, CavityData1.oPortDimParametersName, isFootPrint) Then
                            If boolstatus1 = False Then
                                MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                            End If
                        End If

                    ElseIf Not EnumAndConst.AddAttributeFromCavityStruct(cavityStructure, CavityData1.oParametersName, oAttr, originalCavId, strDim3, strDim2, strOffsetDimName, strDim1, CavityData1.oPortDimParametersName, isFootPrint) Then
                        If boolstatus1 = False Then
                            MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                        End If
                    End If
                End If
                oAttr = Nothing
                cavAttDef = Nothing
                ' oCavFeat is handed back to the caller. The reference sketch point's X, Y and Z
                ' are mapped with the inverse of the profile sketch's transform to give the cavity
                ' centre.
                oCavFeat = swOffsetfeature
                sketchSketchtransform = swThisSketch.ModelToSketchTransform
                sketchSketchtransform = sketchSketchtransform.Inverse

                DirDblArray(0) = swThisReferenceSketchPoint.X
                DirDblArray(1) = swThisReferenceSketchPoint.Y
                DirDblArray(2) = swThisReferenceSketchPoint.Z

                Dim ptCavCoordinates As SW100.MathPoint = swMathUtility.CreatePoint(DirDblArray)
                ptCavCoordinates = ptCavCoordinates.MultiplyTransform(sketchSketchtransform)

                'Do not change the sequence. SetCavityAxis should be called before 
                '   SetCavityCenterModelCord
                Dim cavAxis As SW100.MathVector = Nothing
                CavityData1.GetCavityAxis(swAxisSketchSeg, cavAxis, sketchSketchtransform)
                cavityStructure.SetCavityAxis(cavAxis)
                cavityStructure.SetCavityCenterModelCord(ptCavCoordinates)

                ' A CavityData is read from the new cut, so AngleAlpha can be written to it when
                ' AngleAlpha, rounded to one place, is not zero.
                Dim cDataTemp As VESTReadCavityData985.Extensions.classes.CavityData = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, oCavFeat, oPartDoc, LengthUnit)

                '----for updating alpha angle in cavity data table
                If Math.Round(cavityStructure.AngleAlpha, 1) <> 0 Then
                    cDataTemp.AngleAlpha = cavityStructure.AngleAlpha
                End If

                cDataTemp = Nothing
                Dim Colorclass As VESTColorCavity985.Coloring = New VESTColorCavity985.Coloring(swApp, oPartDoc, LengthUnit)
                ' The cut is colored through its feature object; the Boolean result is not acted
                ' on.
                If Colorclass.ColorCavityWithCavityObject(swOffsetfeature, "", Nothing, Nothing, True) Then

                Else
                End If
                CreateChildInclinedCavityFromStructureDataHole = True
            Catch ex As Exception
                swApp.AllowFailedFeatureCreation(False)
                swWorkPlaneFeat = Nothing
                swSecondarySketchSeg = Nothing
                swAxisSketchSeg = Nothing
            End Try
            ' Whether or not the build succeeded, the placement sketch, once it exists, is
            ' selected and blanked, and the selection is then cleared.
            If Not revCavRef Is Nothing Then
                revCavRef.Select2(False, 0)
                oPartDoc.BlankSketch()
            End If
            oPartDoc.ClearSelection2(True)

            swAxisSketchSeg = Nothing
            swSecondarySketchSeg = Nothing
            swWorkPlaneFeat = Nothing

        End If

    End Function
#End Region


End Class
