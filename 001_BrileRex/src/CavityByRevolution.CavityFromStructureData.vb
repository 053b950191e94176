Imports System.Math

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Imports VESTColorCavity985
Imports VESTCavityStructure985
Imports VESTReadCavityData985.Extensions.classes

Partial Public Class CavityByRevolution
    ''' <summary>
    ''' Returns True once the cavity, or the whole footprint group, is built, and False as soon as a
    ''' reference-ID, dimension, plane, sketch or revolve step fails. An exception anywhere is
    ''' caught by the outer Try and leaves whatever result was last assigned, False if none was.
    ''' Several ByRef arguments carry values back: SketchName gets the name of the first face
    ''' sketch, Attname the unique attribute name used, and on the footprint path oSelectionPoint
    ''' ends at the last member's offset point. The footprint path needs oCavityStructColl, and
    ''' strFPcavitiesNames when IsDataFromXML is True. SuppressCavityFailureMsg hides the message
    ''' boxes that check it.
    ''' </summary>
    Private Function CreateCavityFromStructureData(ByRef oSelectionFace As Face2, ByRef oSelectionPoint As MathPoint, ByRef cavityStructure As CCavityStructure, ByRef strComponentFootprintID As String, ByRef Attname As String _
    , Optional ByRef oCavityStructColl As CCavityStructs = Nothing, Optional ByRef IsDataFromXML As Boolean = False, Optional ByRef strFPcavitiesNames As Object = Nothing, Optional ByRef SketchName As String = "", Optional SuppressCavityFailureMsg As Boolean = False) As Boolean
        ' Every angle passed to the sketch-rotate and plane calls is in radians and built from
        ' this constant; the local constant takes precedence over Math.PI brought in by the
        ' Imports.
        Const PI As Double = 3.14159265358979
        ' Holds the structure the caller passed in, because cavityStructure is ByRef and is
        ' reassigned to each footprint member in the loop; this copy feeds the final
        ' UpdateAddedOperations call and is handed back to the caller at the end.
        Dim tempcavityStrucreuss As CCavityStructure
        tempcavityStrucreuss = cavityStructure
        ' Next free slot in featureColl; starting at 0 means the first revolve goes to slot 0 and
        ' ReDim Preserve trims the array to that one element.
        Dim i As Integer = 0
        Dim CavitySup As Boolean = False
        Dim strName As String
        Dim arr(2) As Double
        Dim oSketchPoints As Object
        Dim Is_A_FootPrint As Boolean
        Dim CavityName As String
        Dim z As Integer
        Dim AObj As Boolean
        Dim circleraduis, angAlpha As Double
        Dim oFace As Entity
        Dim Sdim As Dimension
        Dim SketchProjection As MathPoint
        Dim oSkPt, swSkPt, CircleSkPt As SketchPoint
        Dim oSelectionFaceNormal As MathVector
        Dim oEnvelopeFeat As Feature
        Dim tempSketchPoint As MathPoint
        Dim oRefPlane As RefPlane
        Dim oSketchFeature0, oFootPrintFeat As Feature
        Dim CirclePoint, SketchPt As MathPoint
        Dim swSkSeg, swSkSeg1, swSkSeg2, swSkSeg3 As SketchSegment
        Dim SketchLineStartPoint, SketchLineEndPoint, SketchLineAngleStartPoint, SketchLineAngleEndPoint, CirclePoint1, SelectionPoint1 As MathPoint
        Dim SkPt, oSkPt1 As SketchPoint
        Dim swSkSeg4 As SketchSegment = Nothing
        Dim oSketchLineVector As MathVector
        Dim oSketchPt As SketchPoint
        Dim tmpAngle As Double
        Dim DirectionVector As MathPoint
        Dim Angle0BasePlaneDim As Dimension
        Dim oCirclePlaneFeat As Feature
        Dim AngleAlphaDim As Dimension
        Dim val As Double
        Dim DrDepthFromVestCavityDb As Double
        Dim DepthFromVestCavityDb_SunCavity As Double
        Dim LSCircleNumFromVestCavityDb As Double
        Dim SketchCenter, oSelPtAlongaxis As MathPoint
        Dim AxisOfProjection As String
        Dim TempPoint As MathPoint
        Dim CirclePlaneTranform As MathTransform
        Dim oWorkPlaneRefPlane As RefPlane
        Dim oSketchPlaneLineFeatureName As String
        Dim TempPortApplicationName As String
        Dim swAtt As SolidWorks.Interop.sldworks.Attribute
        Dim swAttDef As AttributeDef
        Dim datatypeofatt As Short
        Dim temp_Attname As String
        Dim oParam As Parameter
        Dim CavityAxisVector As MathVector
        Dim DrillCavites As CavityData
        Dim NumOpenSegs, NumClosedSegs As Integer
        Dim oFPSkPt, newPt As SketchPoint
        Dim FPCavityName, FPAttname As String
        Dim nextidvar, loopidvar As Object
        Dim k As Integer
        Dim strPtAlongaxis As MathPoint
        Dim MaterialIndex As Short
        Dim noOfCavSelected As Integer
        Dim CirclePlaneDrillCavites As CavityData
        Dim oColoring, oFPColoring As Coloring
        Dim cavityRollback, loopRollback, FPRollback As LayoutVariables
        Try
            ' For a sun cavity the offset plane is moved away from the face by a depth taken from
            ' the structure; every other cavity keeps val = 0, so its plane lies on the face.
            ' Depths are the numbers returned by MOrificePlug.evaluateCircleDia, converted by
            ' utility.ChangeValueInInternalUnit with LengthUnit.
            If cavityStructure.IsSunCavity = True Then
                DrDepthFromVestCavityDb = 0.0
                DepthFromVestCavityDb_SunCavity = 0.0
                ' The LS depth counts only when it evaluates above zero; a zero or negative result
                ' leaves DrDepthFromVestCavityDb at 0.
                If MOrificePlug.evaluateCircleDia(cavityStructure.LSDepth) > 0 Then
                    DrDepthFromVestCavityDb = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.LSDepth), LengthUnit)
                Else
                    DrDepthFromVestCavityDb = 0.0
                End If
                LSCircleNumFromVestCavityDb = cavityStructure.LSCircleNumber
                ' The total depth is the circle-0 depth plus the depth of the circle numbered
                ' LSCircleNumber, added before conversion. Example: evaluated depths of 10 and 5
                ' give a total of 15 before conversion.
                DepthFromVestCavityDb_SunCavity = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.Circle0Depth) + MOrificePlug.evaluateCircleDia(cavityStructure.GetCircleDepth(CShort(LSCircleNumFromVestCavityDb))), LengthUnit)

                ' A non-empty Free3 replaces the LS depth as the amount taken off the total.
                ' Example: total 15 and Free3 "3" give converted 15 minus converted 3; with Free3
                ' empty and an LS depth of 4 the result is converted 15 minus converted 4. CDbl
                ' throws on a non-numeric Free3, and the outer Catch then ends the call with
                ' False.
                If cavityStructure.Free3 <> "" Then
                    val = DepthFromVestCavityDb_SunCavity - utility.ChangeValueInInternalUnit(CDbl(cavityStructure.Free3), LengthUnit)
                Else
                    val = DepthFromVestCavityDb_SunCavity - DrDepthFromVestCavityDb
                End If
            Else
                val = 0.0
            End If
            Is_A_FootPrint = cavityStructure.IsFootPrint
            CavityName = cavityStructure.CavityID
            ' The face normal is captured once and reused for every CirclePoint, including those
            ' of the footprint members.
            oSelectionFaceNormal = swMathUtil.CreateVector(oSelectionFace.Normal)
            '---- Selecting the selected Cavity face and inserting a sketch---
            partDoc.ClearSelection2(True)
            ' The first sketch holds a single point at the picked location on the face; the
            ' placement sketches later tie their center point to it, so the cavity follows this
            ' point.
            oFace = CType(oSelectionFace, Entity)
            AObj = oFace.Select4(False, swSelData)
            partDoc.InsertSketch2(True)
            swSketch = partDoc.GetActiveSketch2
            oFace = Nothing
            '----Getting the current transformation of the sketch (-cause--if sketch already exists on that face and is in edit mode)
            Transform = swSketch.ModelToSketchTransform
            'Getting the selected point in the sketch---(on SelectedFace)
            tempSketchPoint = oSelectionPoint.MultiplyTransform(Transform)
            '--Creating a sketch point at the selected point---
            oSkPt = partDoc.CreatePoint2(tempSketchPoint.ArrayData(0), tempSketchPoint.ArrayData(1), tempSketchPoint.ArrayData(2))
            ' Closing the sketch makes it the last feature added, so GetLastFeatureAdded returns
            ' it; its name goes back to the caller through the ByRef SketchName.
            partDoc.InsertSketch2(True)
            otempFeat = partDoc.Extension.GetLastFeatureAdded()
            SketchName = otempFeat.Name

            ' Each helper feature is tagged by AddRefIDToFeature with a key built from a prefix,
            ' the footprint ID and the port application name, holding the cavity ID; a failed tag
            ' returns False at once.
            If AddRefIDToFeature(otempFeat, "Cavity-ID-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName, cavityStructure.CavityID) = True Then

            Else
                CreateCavityFromStructureData = False
                Exit Function
            End If

            '------Selecting the selected Cavity face and inserting a Workplane at the Selected face-------------
            partDoc.ClearSelection2(True)
            ' The face is selected again because the offset plane is built from the current
            ' selection.
            oFace = CType(oSelectionFace, Entity)
            AObj = oFace.Select4(False, swSelData)
            oFace = Nothing
            ' The plane is created at zero offset, then its D1 dimension is set to val with
            ' SetSystemValue3 in this configuration only; a non-sun cavity therefore keeps its
            ' plane on the face. strName keeps D1's name for the attribute data.
            oRefPlane = partDoc.CreatePlaneAtOffset3(utility.ChangeValueInInternalUnit(0, LengthUnit), False, False)
            oSketchFeature0 = partDoc.Extension.GetLastFeatureAdded
            Sdim = oSketchFeature0.Parameter("D1")
            strName = Sdim.Name
            Sdim.SetSystemValue3(val, swSetValueInConfiguration_e.swSetValue_InThisConfiguration, "")
            Sdim = Nothing
            If AddRefIDToFeature(oSketchFeature0, "OFFSETPLANEID-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName, cavityStructure.CavityID) = True Then

            Else
                CreateCavityFromStructureData = False
                Exit Function
            End If
            ' The offset plane is hidden in the FeatureManager tree but stays reachable through
            ' oSketchFeature0 for selection and later blanking.
            oSketchFeature0.SetUIState(swUIStates_e.swIsHiddenInFeatureMgr, True)

            partDoc.ClearSelection2(True)

            ' The placement sketch is built on the offset plane; when the plane cannot be selected
            ' the function returns False before any further sketch is made.
            If oSketchFeature0.Select2(False, 0) Then

                partDoc.InsertSketch2(True)

                swSketch = partDoc.GetActiveSketch2

                swSketchRelMan = swSketch.RelationManager

                '----Getting the current transformation of the sketch (-cause--if sketch already exists on that face and is in edit mode)
                Transform = swSketch.ModelToSketchTransform
                'Getting the selected point in the sketch---
                tempSketchPoint = oSelectionPoint.MultiplyTransform(Transform)

                '--Creating a sketch point at the selected point---
                swSkPt = partDoc.CreatePoint2(0, 0, 0)

                ' The point is made at the sketch origin, and the closed sketch is then translated
                ' so that origin lands on the selection point's sketch coordinates; the sketch
                ' origin thus sits at the cavity center.
                partDoc.InsertSketch2(True)
                otempFeat = partDoc.Extension.GetLastFeatureAdded()
                otempFeat.Select2(False, 0)
                partDoc.SketchModifyTranslate(0.0, 0.0, tempSketchPoint.ArrayData(0), tempSketchPoint.ArrayData(1))

                ' The move changes the sketch's transform, so it is read again from the sketch
                ' feature before the rotation test.
                swSketch = otempFeat.GetSpecificFeature2
                Transform = swSketch.ModelToSketchTransform
                ' AxisToProject chooses the model axis the construction line must follow; for "Y"
                ' no rotation test is made, and any value other than X, Y or Z is rejected later
                ' when the parallel relation is added.
                AxisOfProjection = AxisToProject(swSketch)
                If AxisOfProjection = "X" Then
                    ' A point one unit beyond the selection point's X, on the model X axis, is
                    ' mapped into the sketch; if its sketch x has the wrong sign for the face side
                    ' given by DecideFaceSide, the sketch is turned by π. On side "F" a positive x
                    ' triggers the turn, on any other side a negative x does.
                    arr(0) = oSelectionPoint.ArrayData(0) + 1
                    arr(1) = 0
                    arr(2) = 0
                    oSelPtAlongaxis = swMathUtil.CreatePoint(arr)
                    oSelPtAlongaxis = oSelPtAlongaxis.MultiplyTransform(Transform)
                    If CommonFunctions.DecideFaceSide(oSelectionFace) = "F" Then
                        If oSelPtAlongaxis.ArrayData(0) > 0 Then
                            otempFeat.Select2(False, 0)
                            partDoc.SketchModifyRotate(0.0, 0.0, PI)
                        End If
                    ElseIf oSelPtAlongaxis.ArrayData(0) < 0 Then
                        otempFeat.Select2(False, 0)
                        partDoc.SketchModifyRotate(0.0, 0.0, PI)
                    End If
                ElseIf AxisOfProjection = "Y" Then

                ElseIf AxisOfProjection = "Z" Then
                    ' Same test with the model point (0, 0, 1): on face side "E" a positive sketch
                    ' x turns the sketch by π, on any other side a negative one does.
                    arr(0) = 0
                    arr(1) = 0
                    arr(2) = 1
                    oSelPtAlongaxis = swMathUtil.CreatePoint(arr)
                    oSelPtAlongaxis = oSelPtAlongaxis.MultiplyTransform(Transform)
                    If CommonFunctions.DecideFaceSide(oSelectionFace) = "E" Then
                        If oSelPtAlongaxis.ArrayData(0) > 0 Then
                            otempFeat.Select2(False, 0)
                            partDoc.SketchModifyRotate(0.0, 0.0, PI)
                        End If
                    ElseIf oSelPtAlongaxis.ArrayData(0) < 0 Then
                        otempFeat.Select2(False, 0)
                        partDoc.SketchModifyRotate(0.0, 0.0, PI)
                    End If
                End If
                oSelPtAlongaxis = Nothing
                ' The sketch is reopened and its transform and inverse refreshed, since the
                ' rotation changed them; InvTransform maps sketch coordinates back to model space
                ' for the dimension helper and for the saved points.
                partDoc.EditSketch()
                swSketch = partDoc.GetActiveSketch2
                Transform = swSketch.ModelToSketchTransform
                InvTransform = Transform.Inverse

                ' CircleSkPt keeps this first center point; a BH1 envelope in the footprint loop
                ' is later made coincident with it.
                CircleSkPt = swSkPt
                ' Tying the center to the face-sketch point makes the cavity follow that point,
                ' which is how the footprint's X and Y dimensions later move each member.
                swsketchrel = AddRelationOfType(swSkPt, oSkPt, swConstraintType_e.swConstraintType_COINCIDENT)

                arr(0) = swSkPt.X
                arr(1) = swSkPt.Y
                arr(2) = swSkPt.Z

                ' The center is stored in model coordinates so it can be mapped into the
                ' work-plane sketch, whose transform differs.
                SketchCenter = swMathUtil.CreatePoint(arr)
                SketchCenter = SketchCenter.MultiplyTransform(InvTransform)
                SketchPt = SketchCenter
                ' CirclePoint is the point GetPointPerToFace returns for the center, the face
                ' normal and 1; the profile sketch is later flipped until this point maps to (0,
                ' 1, 0).
                CirclePoint = GetPointPerToFace(SketchPt, oSelectionFaceNormal, 1)

                '====Drawing for Alpha >0 or Alpha<0 in case of VFC
                circleraduis = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.Circle0Dia), LengthUnit)
                ' circleraduis comes from Circle0Dia and only sizes the construction lines; their
                ' final directions come from relations and angle dimensions. The 10° start angle
                ' is about 0.1745 rad.
                angAlpha = PI / 180 * 10
                ' Example: with circleraduis 0.02 this line runs from the center to about
                ' (0.00985, 0.00174) relative to it, a length of 0.01 at 10°.
                swSkSeg = partDoc.CreateLine2(swSkPt.X, swSkPt.Y, 0, swSkPt.X + circleraduis * Cos(angAlpha) / 2, swSkPt.Y + circleraduis * Sin(angAlpha) / 2, 0)
                SkPt = CType(swSkSeg, Object).GetStartPoint2
                oSkPt1 = CType(swSkSeg, Object).GetEndPoint2
                '------At Alpha Angle 
                swDisplayDimension = CreateDimensionNew(SkPt, oSkPt1, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                ' CreateDimensionNew gets the midpoint as text position and InvTransform; a
                ' Nothing result is retried once, and a second Nothing returns False. The later
                ' dimension blocks follow the same retry-then-fail pattern.
                If swDisplayDimension Is Nothing Then swDisplayDimension = CreateDimensionNew(SkPt, oSkPt1, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                If swDisplayDimension Is Nothing Then
                    CreateCavityFromStructureData = False
                    Exit Function
                End If

                ' The line's start is made coincident with the center so that every construction
                ' line hangs off the anchored point.
                swsketchrel = AddRelationOfType(SkPt, swSkPt, swConstraintType_e.swConstraintType_COINCIDENT)

                ' All three further lines start at the shared center: swSkSeg1 starts at 100°,
                ' swSkSeg2 ends circleraduis/2 to the right of swSkSeg's end at the same height,
                ' and swSkSeg3 starts at 70°. swSkSeg1 later defines the work plane, swSkSeg2
                ' becomes the axis reference, and swSkSeg3 gives the footprint direction.
                swSkSeg1 = partDoc.CreateLine2(SkPt.X, SkPt.Y, 0, swSkPt.X + circleraduis * Cos(PI / 2 + angAlpha) / 2, swSkPt.Y + circleraduis * Sin(PI / 2 + angAlpha) / 2, 0)

                swSkSeg2 = partDoc.CreateLine2(SkPt.X, SkPt.Y, 0, oSkPt1.X + circleraduis / 2, oSkPt1.Y, 0)

                swSkSeg3 = partDoc.CreateLine2(SkPt.X, SkPt.Y, 0, SkPt.X + circleraduis * Cos(angAlpha + PI / 3) / 2, SkPt.Y + circleraduis * Sin(angAlpha + PI / 3) / 2, 0)

                SkPt = CType(swSkSeg1, Object).GetStartPoint2
                oSkPt1 = CType(swSkSeg1, Object).GetEndPoint2
                swDisplayDimension = CreateDimensionNew(SkPt, oSkPt1, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                If swDisplayDimension Is Nothing Then swDisplayDimension = CreateDimensionNew(SkPt, oSkPt1, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                If swDisplayDimension Is Nothing Then
                    CreateCavityFromStructureData = False
                    Exit Function
                End If

                SkPt = CType(swSkSeg2, Object).GetStartPoint2
                oSkPt1 = CType(swSkSeg2, Object).GetEndPoint2
                swDisplayDimension = CreateDimensionNew(SkPt, oSkPt1, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                If swDisplayDimension Is Nothing Then swDisplayDimension = CreateDimensionNew(SkPt, oSkPt1, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                If swDisplayDimension Is Nothing Then
                    CreateCavityFromStructureData = False
                    Exit Function
                End If

                SkPt = CType(swSkSeg3, Object).GetStartPoint2
                oSkPt1 = CType(swSkSeg3, Object).GetEndPoint2
                swDisplayDimension = CreateDimensionNew(SkPt, oSkPt1, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                If swDisplayDimension Is Nothing Then swDisplayDimension = CreateDimensionNew(SkPt, oSkPt1, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                If swDisplayDimension Is Nothing Then
                    CreateCavityFromStructureData = False
                    Exit Function
                End If

                ' swSkSeg2 becomes construction geometry, serving only as the reference line held
                ' parallel to the projection axis.
                swSkSeg2.ConstructionGeometry = True

                ' The reference line is made parallel to the sketch-axis object matching
                ' AxisOfProjection, which fixes where the alpha angle is measured from.
                If AxisOfProjection = "X" Then
                    AddRelationOfType(XAxis, swSkSeg2, swConstraintType_e.swConstraintType_PARALLEL)
                ElseIf AxisOfProjection = "Y" Then
                    AddRelationOfType(YAxis, swSkSeg2, swConstraintType_e.swConstraintType_PARALLEL)
                ElseIf AxisOfProjection = "Z" Then
                    AddRelationOfType(ZAxis, swSkSeg2, swConstraintType_e.swConstraintType_PARALLEL)
                Else
                    ' An axis other than X, Y or Z returns False, with a message unless
                    ' suppressed.
                    If SuppressCavityFailureMsg = False Then
                        MsgBox(resManager.GetString("ProblemWithModelData"), MsgBoxStyle.Critical, "MDTools")
                    End If
                    CreateCavityFromStructureData = False
                    Exit Function
                End If
                ' swSkSeg1 is held perpendicular to swSkSeg, so changing the alpha angle swings
                ' both together.
                AddRelationOfType(swSkSeg, swSkSeg1, swConstraintType_e.swConstraintType_PERPENDICULAR)

                SkPt = CType(swSkSeg, Object).GetEndPoint2
                oSkPt1 = CType(swSkSeg2, Object).GetEndPoint2
                ' Angle dimension between the axis-parallel construction line and swSkSeg, tried
                ' up to three times. Its name goes to strAngAlphaParamName for the attribute data,
                ' and its value is set to 0, so a new cavity starts with swSkSeg along the axis
                ' and swSkSeg1 square to it.
                swDisplayDimension = CreateDimensionNew(swSkSeg2, swSkSeg, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                If swDisplayDimension Is Nothing Then swDisplayDimension = CreateDimensionNew(swSkSeg2, swSkSeg, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                If swDisplayDimension Is Nothing Then swDisplayDimension = CreateDimensionNew(swSkSeg2, swSkSeg, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                If swDisplayDimension Is Nothing Then
                    CreateCavityFromStructureData = False
                    Exit Function
                End If
                AngAlphaParameter = swDisplayDimension.GetDimension
                strAngAlphaParamName = AngAlphaParameter.Name

                Angle0BasePlaneDim = swDisplayDimension.GetDimension()
                AngleAlphaDim = Angle0BasePlaneDim
                With AngleAlphaDim
                    .Value = 0
                End With
                SkPt = CType(swSkSeg2, Object).GetEndPoint2
                oSkPt1 = CType(swSkSeg3, Object).GetEndPoint2
                ' Angle between the construction line and swSkSeg3, with the text placed at
                ' swSkSeg2's end x; the dimension is kept in FPAngParam, named in strFPConLn and
                ' set to 0. On the footprint path it is later set from FPEnvelopeAngle.
                swDisplayDimension = CreateDimensionNew(swSkSeg2, swSkSeg3, SkPt.X, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                If swDisplayDimension Is Nothing Then swDisplayDimension = CreateDimensionNew(swSkSeg2, swSkSeg3, SkPt.X, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                If swDisplayDimension Is Nothing Then swDisplayDimension = CreateDimensionNew(swSkSeg2, swSkSeg3, SkPt.X, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                If swDisplayDimension Is Nothing Then
                    CreateCavityFromStructureData = False
                    Exit Function
                End If
                FPAngParam = swDisplayDimension.GetDimension
                strFPConLn = FPAngParam.Name
                FPAngParam.Value = 0.0

                ' The end points of swSkSeg1 and swSkSeg3 are saved in model coordinates, because
                ' they are needed in later sketches whose transforms differ; swSkSeg3's start and
                ' end also go to CirclePoint1 and SelectionPoint1 for the footprint and BH1
                ' envelope sketches.
                arr(0) = CType(swSkSeg1, Object).GetStartPoint2.X
                arr(1) = CType(swSkSeg1, Object).GetStartPoint2.Y
                arr(2) = CType(swSkSeg1, Object).GetStartPoint2.Z
                SketchLineStartPoint = swMathUtil.CreatePoint(arr)
                SketchLineStartPoint = SketchLineStartPoint.MultiplyTransform(InvTransform)

                arr(0) = CType(swSkSeg1, Object).GetEndPoint2.X
                arr(1) = CType(swSkSeg1, Object).GetEndPoint2.Y
                arr(2) = CType(swSkSeg1, Object).GetEndPoint2.Z
                SketchLineEndPoint = swMathUtil.CreatePoint(arr)
                SketchLineEndPoint = SketchLineEndPoint.MultiplyTransform(InvTransform)

                arr(0) = CType(swSkSeg3, Object).GetStartPoint2.X
                arr(1) = CType(swSkSeg3, Object).GetStartPoint2.Y
                arr(2) = CType(swSkSeg3, Object).GetStartPoint2.Z
                SketchLineAngleStartPoint = swMathUtil.CreatePoint(arr)
                SketchLineAngleStartPoint = SketchLineAngleStartPoint.MultiplyTransform(InvTransform)

                arr(0) = CType(swSkSeg3, Object).GetEndPoint2.X
                arr(1) = CType(swSkSeg3, Object).GetEndPoint2.Y
                arr(2) = CType(swSkSeg3, Object).GetEndPoint2.Z
                SketchLineAngleEndPoint = swMathUtil.CreatePoint(arr)
                SketchLineAngleEndPoint = SketchLineAngleEndPoint.MultiplyTransform(InvTransform)
                SelectionPoint1 = SketchLineAngleEndPoint
                CirclePoint1 = SketchLineAngleStartPoint
                ' Closing the placement sketch is needed before the work plane can be built from
                ' one of its lines.
                partDoc.InsertSketch2(True)
            Else
                CreateCavityFromStructureData = False
                Exit Function
            End If

            ' oCirclePlaneFeat keeps the placement sketch so it can be hidden once the revolve
            ' exists.
            oCirclePlaneFeat = otempFeat
            If AddRefIDToFeature(otempFeat, "PLANEPLACEMENTSKETCH-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName, cavityStructure.CavityID) = True Then

            Else
                CreateCavityFromStructureData = False
                Exit Function
            End If

            ' The point (0, 1, 0) in placement-sketch coordinates is mapped to model space as
            ' TempPoint; the footprint and BH1 envelope sketches are flipped until this point
            ' lands back at sketch y = 1, so their y direction matches the placement sketch.
            Dim HDirection(2) As Double
            HDirection(0) = 0
            HDirection(1) = 1
            HDirection(2) = 0
            TempPoint = swMathUtil.CreatePoint(HDirection)
            CirclePlaneTranform = oCirclePlaneFeat.GetSpecificFeature2().ModelToSketchTransform
            TempPoint = TempPoint.MultiplyTransform(CirclePlaneTranform.Inverse)
            ' With swSkSeg1 and the offset plane selected together, CreatePlaneAtAngle3 makes a
            ' plane through that line at π/2 to the offset plane; its D1 angle is the beta
            ' dimension, whose name goes into the attribute data.
            AObj = swSkSeg1.Select4(False, swSelData)
            AObj = partDoc.Extension.SelectByID2(oSketchFeature0.Name, "PLANE", 0, 0, 0, True, 0, Nothing, 0)
            oWorkPlaneRefPlane = partDoc.CreatePlaneAtAngle3(PI / 2, False, False)
            oWorkPlaneFeature = partDoc.Extension.GetLastFeatureAdded()
            AngBetaDimension = oWorkPlaneFeature.Parameter("D1")
            strAngBetaParamName = AngBetaDimension.Name

            If AddRefIDToFeature(oWorkPlaneFeature, "WORKPLANEID-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName, cavityStructure.CavityID) = True Then

            Else
                CreateCavityFromStructureData = False
                Exit Function
            End If
            ' The work plane is hidden like the offset plane but stays selectable through
            ' oWorkPlaneFeature.
            oWorkPlaneFeature.SetUIState(swUIStates_e.swIsHiddenInFeatureMgr, True)
            ' The profile sketch is opened on the work plane; if the plane cannot be selected, a
            ' message (unless suppressed) and False follow.
            If oWorkPlaneFeature.Select2(False, 0) Then
                partDoc.InsertSketch2(True)

                swSketch = partDoc.GetActiveSketch2

                ' The center and swSkSeg1's end points are mapped into the work-plane sketch so
                ' the line's direction can be measured there.
                Transform = swSketch.ModelToSketchTransform
                'Getting the selected point in the sketch---
                tempSketchPoint = SketchCenter.MultiplyTransform(Transform)
                SketchLineStartPoint = SketchLineStartPoint.MultiplyTransform(Transform)
                SketchLineEndPoint = SketchLineEndPoint.MultiplyTransform(Transform)

                arr(0) = SketchLineEndPoint.ArrayData(0) - SketchLineStartPoint.ArrayData(0)
                arr(1) = SketchLineEndPoint.ArrayData(1) - SketchLineStartPoint.ArrayData(1)
                arr(2) = SketchLineEndPoint.ArrayData(2) - SketchLineStartPoint.ArrayData(2)

                oSketchLineVector = swMathUtil.CreateVector(arr)
                oSketchLineVector = oSketchLineVector.Normalise()

                ' The direction angle is recovered from the unit vector: the ArcCos result becomes
                ' π minus itself if its cosine does not match x to five places, then 2π minus
                ' itself if its sine does not match y. Example: for (0, -1) an angle of π/2 passes
                ' the cosine test, but its sine 1 differs from -1, so the angle becomes 3π/2.
                tmpAngle = utility.ArcCos(Round(oSketchLineVector.ArrayData(0), 7))
                If MOrificePlug.IsTendsToZero(Round(utility.CosAngle(tmpAngle), 5) - Round(oSketchLineVector.ArrayData(0), 5)) Then
                Else
                    tmpAngle = PI - tmpAngle
                End If

                If MOrificePlug.IsTendsToZero(Round(utility.SinAngle(tmpAngle), 5) - Round(oSketchLineVector.ArrayData(1), 5)) Then
                Else
                    tmpAngle = 2 * PI - tmpAngle
                End If

                ' A point at the origin is translated to the center and the sketch turned by the
                ' angle, so the sketch x axis runs along swSkSeg1; DirectionVector (0, 1, 0) is
                ' the target for CirclePoint.
                oSketchPt = partDoc.CreatePoint2(0, 0, 0)
                arr(0) = 0
                arr(1) = 1
                arr(2) = 0
                DirectionVector = swMathUtil.CreatePoint(arr)
                partDoc.InsertSketch2(True)
                otempFeat = partDoc.Extension.GetLastFeatureAdded()
                AObj = otempFeat.Select2(False, 0)
                partDoc.SketchModifyTranslate(0.0, 0.0, tempSketchPoint.ArrayData(0), tempSketchPoint.ArrayData(1))

                ' An angle of exactly 0 needs no rotation; the sketch is then flipped with code 1
                ' only when x is not 1 to five places.
                If tmpAngle = 0 Then
                    If MOrificePlug.IsTendsToZero(Round(oSketchLineVector.ArrayData(0), 5) - 1) Then
                    Else
                        partDoc.SketchModifyFlip(1)
                    End If
                Else
                    partDoc.SketchModifyRotate(0.0, 0.0, tmpAngle)
                End If

                ' After the turn, if IsPointsEqual finds that CirclePoint does not map to (0, 1,
                ' 0), the sketch is flipped with code 2, so its y axis points toward CirclePoint.
                swSketch = otempFeat.GetSpecificFeature2
                Transform = swSketch.ModelToSketchTransform
                CirclePoint = CirclePoint.MultiplyTransform(Transform)
                If IsPointsEqual(CirclePoint, DirectionVector) Then
                Else
                    partDoc.SketchModifyFlip(2)
                End If
                AObj = otempFeat.Select2(False, 0)
                partDoc.EditSketch()

                ' CreateCavityWithParam draws the profile into the reopened sketch using swSkPt
                ' and swSkSeg1; swSkSeg4, Nothing here, is later handed to GetCavityAxis. A False
                ' result ends the build.
                If CreateCavityWithParam(cavityStructure, swSkPt, swSkSeg4, swSkSeg1) = False Then
                    CreateCavityFromStructureData = False
                    Exit Function
                End If
            Else
                If SuppressCavityFailureMsg = False Then
                    MsgBox(resManager.GetString("WorkPlaneDoesNotExist"), MsgBoxStyle.Critical, "MDTools")
                End If
                CreateCavityFromStructureData = False
                Exit Function
            End If

            ' The latest feature is taken as the profile sketch; its name is needed to select the
            ' sketch and its Line1 by ID.
            otempFeat = partDoc.Extension.GetLastFeatureAdded()
            oSketchPlaneLineFeatureName = otempFeat.Name
            swSketch = otempFeat.GetSpecificFeature2
            ' The revolve is tried only when CheckFeatureUse returns 0 for the code passed;
            ' otherwise a message (unless suppressed) and False follow.
            If swSketch.CheckFeatureUse(13, NumOpenSegs, NumClosedSegs) = 0 Then
                swfeatmngr = partDoc.FeatureManager
                partDoc.ClearSelection2(True)
                ' Failed-feature creation is switched on only for the revolve and switched
                ' back off after it, whether or not the revolve succeeds.
                swApp.AllowFailedFeatureCreation(True)
                ' Contour selection is on only while the sketch is selected by name, and off again
                ' before the axis is added to the selection.
                swSelMgr.EnableContourSelection = True
                AObj = partDoc.Extension.SelectByID2(oSketchPlaneLineFeatureName, "SKETCH", 0, 0, 0, False, 0, Nothing, 0)
                swSelMgr.EnableContourSelection = False
                ' Line1 of the profile sketch is appended with mark 4 as the axis of revolution,
                ' so the profile must contain a line under that name; the cut then sweeps 2π.
                AObj = partDoc.Extension.SelectByID2("Line1" & "@" & oSketchPlaneLineFeatureName, "EXTSKETCHSEGMENT", 0, 0, 0, True, 4, Nothing, 0)
                oRevfeature = swfeatmngr.FeatureRevolveCut(2 * PI, False, 0, swStartConditions_e.swStartSketchPlane, swEndConditions_e.swEndCondBlind, True, True)
                ' A Nothing result ends with False, after a message that the cavity may lie
                ' outside the block unless suppressed, and the failed-feature switch is reset
                ' first.
                If oRevfeature Is Nothing Then
                    If SuppressCavityFailureMsg = False Then
                        MsgBox(resManager.GetString("UnableToCreateCavity") & vbNewLine & resManager.GetString("CavityMayBeLyingOutsideManifoldBlock"), MsgBoxStyle.Critical, "MDTools")
                    End If
                    swApp.AllowFailedFeatureCreation(False)
                    CreateCavityFromStructureData = False
                    Exit Function
                End If
                swApp.AllowFailedFeatureCreation(False)
            Else
                If SuppressCavityFailureMsg = False Then
                    MsgBox(resManager.GetString("SketchIsNotFitForThisFeature"), MsgBoxStyle.Critical, "MDTools")
                End If
                CreateCavityFromStructureData = False
                Exit Function
            End If

            '-----renaming the cavity
            TempPortApplicationName = cavityStructure.PortApplicationName
            ' A blank port application name falls back to the upper-cased cavity type for the
            ' feature name.
            If TempPortApplicationName.Trim = String.Empty Then
                TempPortApplicationName = CommonFunctions.UCaseN(cavityStructure.CavityType)
            End If

            ' NameCavity names the revolve; when it fails, a message appears under the
            ' insert-cavity title and the function returns False.
            If NameCavity(strComponentFootprintID, TempPortApplicationName, oRevfeature, IsDataFromXML) = True Then

            Else
                If SuppressCavityFailureMsg = False Then
                    MsgBox(resManager.GetString("ErrorWhileNamingTheCavityFeature"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                End If
                CreateCavityFromStructureData = False
                Exit Function
            End If

            ' The work plane starts at 90°, so a non-zero AngleBeta sets it to 90 minus beta: beta
            ' 30 gives 60, and beta 0 keeps 90.
            If cavityStructure.AngleBeta <> 0 Then
                AngBetaDimension.Value = 90 - cavityStructure.AngleBeta
            End If

            Dim strSketchAttNames(6) As String
            ' The attribute definition is looked up by its fixed name and reused for the instance
            ' below.
            swAttDef = swApp.DefineAttribute("MDToolsS / WCCavityAttributes6_1")

            datatypeofatt = 1

            ' A free name is found by appending -1, -2, … to the original each time rather than to
            ' the previous try: if "AttA" and "AttA-1" are taken, the result is "AttA-2". The name
            ' found is written back to Attname.
            temp_Attname = Attname
            Do Until partDoc.FeatureManager.IsNameUsed(1, temp_Attname) = False
                temp_Attname = Attname & "-" & CStr(datatypeofatt)
                datatypeofatt = datatypeofatt + 1
            Loop
            Attname = temp_Attname

            ' A Nothing instance means the definition still needs its parameters. They are
            ' registered and the instance is made again. An instance without a CavityID
            ' parameter is deleted and rebuilt the same way. An instance that already has
            ' CavityID gets the cavity data written to it.
            swAtt = swAttDef.CreateInstance5(partDoc, oRevfeature, Attname, 1, 1)

            If swAtt Is Nothing Then
                EnumAndConst.CreateAttributeFromCavityStructNew(cavityStructure, swAttDef)
                swAtt = swAttDef.CreateInstance5(partDoc, oRevfeature, Attname, 1, 1)
                ' AddAttributeFromCavityStruct stores the structure together with the names of the
                ' alpha, beta, offset-plane and footprint-angle dimensions; a False result only
                ' shows a message and the build goes on.
                If EnumAndConst.AddAttributeFromCavityStruct(cavityStructure, oParametersName, swAtt, CavityName, strAngAlphaParamName, strAngBetaParamName, strName, strFPConLn, oPortDimParametersName, Is_A_FootPrint) = False Then
                    If SuppressCavityFailureMsg = False Then
                        MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                    End If
                End If
            Else
                oParam = swAtt.GetParameter("CavityID")
                If oParam Is Nothing Then
                    AObj = swAtt.Delete(True)
                    EnumAndConst.CreateAttributeFromCavityStructNew(cavityStructure, swAttDef)
                    swAtt = swAttDef.CreateInstance5(partDoc, oRevfeature, Attname, 1, 1)
                    If EnumAndConst.AddAttributeFromCavityStruct(cavityStructure, oParametersName, swAtt, CavityName, strAngAlphaParamName, strAngBetaParamName, strName, strFPConLn, oPortDimParametersName, Is_A_FootPrint) = False Then
                        If SuppressCavityFailureMsg = False Then
                            MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                        End If
                    End If
                ElseIf EnumAndConst.AddAttributeFromCavityStruct(cavityStructure, oParametersName, swAtt, CavityName, strAngAlphaParamName, strAngBetaParamName, strName, strFPConLn, oPortDimParametersName, Is_A_FootPrint) = False Then
                    If SuppressCavityFailureMsg = False Then
                        MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                    End If
                End If
            End If

            swAtt = Nothing
            swAttDef = Nothing

            ' swSketch still refers to the profile sketch, so its inverse transform maps the
            ' center to model space; GetCavityAxis fills CavityAxisVector from swSkSeg4 with the
            ' same transform, and both results are stored on the structure.
            Transform = swSketch.ModelToSketchTransform
            Transform = Transform.Inverse
            arr(0) = swSkPt.X
            arr(1) = swSkPt.Y
            arr(2) = swSkPt.Z
            SketchProjection = swMathUtil.CreatePoint(arr)
            SketchProjection = SketchProjection.MultiplyTransform(Transform)

            CavityAxisVector = Nothing
            GetCavityAxis(swSkSeg4, CavityAxisVector, Transform)
            cavityStructure.SetCavityAxis(CavityAxisVector)
            cavityStructure.SetCavityCenterModelCord(SketchProjection)

            ' parentFeature, a class field, keeps the first revolve; the footprint path later
            ' suppresses and updates the group through it.
            parentFeature = oRevfeature

            ' The offset and work planes are selected together and hidden with BlankRefGeom; the
            ' placement sketch is then hidden with BlankSketch.
            AObj = oSketchFeature0.Select2(False, 0)
            AObj = oWorkPlaneFeature.Select2(True, 0)
            partDoc.BlankRefGeom()
            AObj = oCirclePlaneFeat.Select2(False, 0)
            partDoc.BlankSketch()

            ' CavityData wraps the revolve; AngleAlpha is written only when it rounds to non-zero
            ' at one decimal, so 2.5 is written as "2.5" and 0.04 is skipped.
            DrillCavites = New CavityData(swApp, parentFeature, partDoc, LengthUnit)
            If Round(cavityStructure.AngleAlpha, 1) = 0 Then
            Else
                DrillCavites.AngleAlpha = CStr(cavityStructure.AngleAlpha)
            End If
            DrillCavites = Nothing

            ' featureColl grows by one; this first revolve sits in slot 0.
            ReDim Preserve featureColl(i)
            featureColl(i) = oRevfeature
            i = i + 1

            AngleAlphaDim = Nothing

            Dim idvar(1) As Integer
            Dim FPPointID(1) As Integer
            Dim MaterialValues(8) As Double

            ' A plain cavity ends here with True, followed by an optional rebuild and colouring of
            ' every featureColl entry; any error while colouring is ignored.
            If Is_A_FootPrint = False Then
                CreateCavityFromStructureData = True
                CavitySup = False
                Try
                    ' The document is unlocked before the rebuild; DoEvents lets pending UI
                    ' messages run before colouring starts.
                    partDoc.UnLock()
                    If SkipColoringOnInsert = False Then
                        partDoc.EditRebuild3()
                        System.Windows.Forms.Application.DoEvents()
                        oColoring = New Coloring(swApp, partDoc, LengthUnit)
                        For i = LBound(featureColl) To UBound(featureColl)
                            oColoring.ColorCavityWithCavityObject(featureColl(i), "", Nothing, Nothing, True)
                        Next
                        oColoring = Nothing
                    End If
                Catch ex As Exception
                End Try
                ' UpdateAddedOperations gets the revolve and structure; when Free8, trimmed and
                ' passed through UCaseN, equals "FALSE", SuppressUnSuppressCavityOrFP is called
                ' with False on the revolve.
                UpdateAddedOperations(parentFeature, cavityStructure)
                If CommonFunctions.UCaseN(cavityStructure.Free8.Trim) = "FALSE" Then
                    cavityRollback = New LayoutVariables(Nothing, Nothing)
                    cavityRollback.SuppressUnSuppressCavityOrFP(swApp, parentFeature, False)
                    cavityRollback = Nothing
                End If
                Exit Function
            End If

            ' Footprint path: the model is rebuilt, and the first cavity's Free8 decides through
            ' CavitySup whether the group is suppressed at the end.
            partDoc.EditRebuild3()
            If CommonFunctions.UCaseN(cavityStructure.Free8.Trim) = "FALSE" Then CavitySup = True Else CavitySup = False

            ' oCavityFeatColl, a class field, is reset to a new empty Collection.
            oCavityFeatColl = New Collection
            '---- Selecting the selected Cavity face and inserting a sketch---
            partDoc.ClearSelection2(True)
            ' The footprint sketch starts with a point at the picked location on the face, and is
            ' then turned to follow swSkSeg3's saved direction from CirclePoint1 to
            ' SelectionPoint1.
            oFace = CType(oSelectionFace, Entity)
            AObj = oFace.Select4(False, swSelData)
            oFace = Nothing
            tmpAngle = 0.0
            partDoc.InsertSketch2(True)

            swSketch = partDoc.GetActiveSketch2

            Transform = swSketch.ModelToSketchTransform
            'Getting the selected point in the sketch---
            tempSketchPoint = oSelectionPoint.MultiplyTransform(Transform)
            '--Creating a sketch point at the selected point---
            oFPSkPt = partDoc.CreatePoint2(tempSketchPoint.ArrayData(0), tempSketchPoint.ArrayData(1), tempSketchPoint.ArrayData(2))

            ' Both saved model points are mapped into this face sketch to give the direction the
            ' footprint is turned to.
            SketchLineAngleStartPoint = CirclePoint1.MultiplyTransform(Transform)
            SketchLineAngleEndPoint = SelectionPoint1.MultiplyTransform(Transform)

            arr(0) = SketchLineAngleEndPoint.ArrayData(0) - SketchLineAngleStartPoint.ArrayData(0)
            arr(1) = SketchLineAngleEndPoint.ArrayData(1) - SketchLineAngleStartPoint.ArrayData(1)
            arr(2) = SketchLineAngleEndPoint.ArrayData(2) - SketchLineAngleStartPoint.ArrayData(2)

            oSketchLineVector = swMathUtil.CreateVector(arr)
            oSketchLineVector = oSketchLineVector.Normalise()

            ' The angle is ArcCos of x; when x is negative and the angle is not close to π it
            ' becomes π minus itself. Example: x = -0.5 with an angle of 2π/3 gives π/3, while x =
            ' -1 with angle π stays π.
            tmpAngle = utility.ArcCos(Round(oSketchLineVector.ArrayData(0), 5))
            If oSketchLineVector.ArrayData(0) < 0 And Not utility.IsTendsToZero(tmpAngle - PI) Then tmpAngle = PI - tmpAngle

            partDoc.InsertSketch2(True)
            oFootPrintFeat = partDoc.Extension.GetLastFeatureAdded()
            AObj = oFootPrintFeat.Select2(False, 0)
            partDoc.SketchModifyTranslate(0.0, 0.0, tempSketchPoint.ArrayData(0), tempSketchPoint.ArrayData(1))
            partDoc.SketchModifyRotate(0.0, 0.0, tmpAngle)

            ' TempPoint is mapped into the footprint sketch; unless its y is 1 to five places the
            ' sketch is flipped with code 2, and TempPoint is mapped back with the inverse of the
            ' same transform, which returns the model point it started as.
            CirclePlaneTranform = oFootPrintFeat.GetSpecificFeature2().ModelToSketchTransform
            TempPoint = TempPoint.MultiplyTransform(CirclePlaneTranform)
            If utility.IsTendsToZero(Round(TempPoint.ArrayData(1), 5) - 1) Then
            Else
                partDoc.SketchModifyFlip(2)
            End If
            TempPoint = TempPoint.MultiplyTransform(CirclePlaneTranform.Inverse)

            partDoc.EditSketch()
            swSketch = partDoc.GetActiveSketch2
            oSketchPoints = swSketch.GetSketchPoints()
            ' The last point of the reopened sketch is taken as the footprint origin; its two-part
            ' ID is kept in FPPointID so each loop pass can find it again after the sketch is
            ' reopened.
            SkPt = oSketchPoints(UBound(oSketchPoints))
            nextidvar = SkPt.GetID
            FPPointID(0) = nextidvar(0)
            FPPointID(1) = nextidvar(1)

            'select the last sketchpoint
            AObj = SkPt.Select4(False, swSelData)
            ' The origin is made coincident with oSkPt, the first face-sketch point, so moving
            ' that point moves the footprint origin and every member placed from it.
            AObj = oSkPt.Select4(True, swSelData)
            partDoc.SketchAddConstraints("sgCOINCIDENT")
            partDoc.InsertSketch2(True)

            If AddRefIDToFeature(oFootPrintFeat, "FOOTPRINTREFFEATUREID-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName, cavityStructure.CavityID) = True Then

            Else
                CreateCavityFromStructureData = False
                Exit Function
            End If

            ' FPEnvelopeID keeps the first cavity's ID; BH1 envelopes are tagged with it.
            FPEnvelopeID = cavityStructure.CavityID

            ' Members are visited with a 1-based index; cavityStructure, being ByRef, is
            ' reassigned to each member in turn.
            noOfCavSelected = oCavityStructColl.Count
            For z = 1 To noOfCavSelected
                cavityStructure = oCavityStructColl.Item(z)
                ' With XML data, a non-empty strFPcavitiesNames entry at zero-based index z - 1
                ' names the member; otherwise the name is the footprint ID, "-" and the port
                ' application name, and the attribute name is "Att" plus that. Example: ID "F7"
                ' and port "P" give "F7-P" and "AttF7-P".
                If IsDataFromXML = True Then
                    If strFPcavitiesNames(z - 1) <> "" Then
                        FPCavityName = strFPcavitiesNames(z - 1)
                        FPAttname = "Att" & FPCavityName
                    Else
                        FPCavityName = strComponentFootprintID & "-" & cavityStructure.PortApplicationName
                        FPAttname = "Att" & FPCavityName
                    End If
                Else
                    FPCavityName = strComponentFootprintID & "-" & cavityStructure.PortApplicationName
                    FPAttname = "Att" & FPCavityName
                End If
                Try
                    ' Each member takes the original structure's FootPrintOEMName when that is
                    ' set; any error while copying it is ignored.
                    If Not tempcavityStrucreuss Is Nothing Then
                        If Not tempcavityStrucreuss.FootPrintOEMName Is Nothing Then
                            cavityStructure.FootPrintOEMName = tempcavityStrucreuss.FootPrintOEMName
                        End If
                    End If
                Catch ex As Exception

                End Try

                ' The same sun-cavity depth rule as for the first cavity gives this member's val.
                If cavityStructure.IsSunCavity = True Then
                    DrDepthFromVestCavityDb = 0.0
                    DepthFromVestCavityDb_SunCavity = 0.0
                    If MOrificePlug.evaluateCircleDia(cavityStructure.LSDepth) > 0 Then
                        DrDepthFromVestCavityDb = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.LSDepth), LengthUnit)
                    Else
                        DrDepthFromVestCavityDb = 0.0
                    End If
                    LSCircleNumFromVestCavityDb = cavityStructure.LSCircleNumber
                    DepthFromVestCavityDb_SunCavity = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.Circle0Depth) + MOrificePlug.evaluateCircleDia(cavityStructure.GetCircleDepth(CShort(LSCircleNumFromVestCavityDb))), LengthUnit)

                    If cavityStructure.Free3 <> "" Then
                        val = DepthFromVestCavityDb_SunCavity - utility.ChangeValueInInternalUnit(CDbl(cavityStructure.Free3), LengthUnit)
                    Else
                        val = DepthFromVestCavityDb_SunCavity - DrDepthFromVestCavityDb
                    End If
                Else
                    val = 0.0
                End If

                ' The footprint sketch is reopened and the origin point is found by comparing each
                ' point's ID with FPPointID; SkPt ends on the match, and when the first point
                ' already matches no step is taken.
                AObj = oFootPrintFeat.Select2(False, 0)
                partDoc.EditSketch()
                swSketch = partDoc.GetActiveSketch2
                Transform = swSketch.ModelToSketchTransform
                oSketchPoints = swSketch.GetSketchPoints()
                k = 0
                SkPt = oSketchPoints(k)
                loopidvar = SkPt.GetID
                idvar(0) = loopidvar(0)
                idvar(1) = loopidvar(1)
                ' The loop ends by pushing k past the last index once the IDs match, so the match
                ' found is the first one in sketch order.
                Do While k <= UBound(oSketchPoints)
                    If idvar(0) = FPPointID(0) And idvar(1) = FPPointID(1) Then
                        k = UBound(oSketchPoints) + 1
                    Else
                        k = k + 1
                        SkPt = oSketchPoints(k)
                        loopidvar = SkPt.GetID
                        idvar(0) = loopidvar(0)
                        idvar(1) = loopidvar(1)
                    End If
                Loop
                ' newPt is placed at the origin offset by the converted CavityXDim and CavityYDim;
                ' an offset of X 20 and Y 0 after conversion puts it 20 to the right at the same
                ' height.
                newPt = partDoc.CreatePoint2(SkPt.X + utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityXDim), LengthUnit), SkPt.Y + utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityYDim), LengthUnit), 0.0)

                AObj = SkPt.Select4(False, swSelData)
                AObj = newPt.Select4(True, swSelData)

                ' A non-empty, non-zero X offset gets a horizontal dimension, while an empty or
                ' zero X gets sgVERTPOINTS, keeping the two points on one vertical; the Y check
                ' mirrors this with a vertical dimension or sgHORIZPOINTS.
                If cavityStructure.CavityXDim <> "" Then
                    If Not utility.EvaluateCircleDia(cavityStructure.CavityXDim) = 0 Then
                        swDisplayDimension = partDoc.AddHorizontalDimension2((SkPt.X + newPt.X) / 2, SkPt.Y, 0.0)
                    Else
                        partDoc.SketchAddConstraints("sgVERTPOINTS")
                    End If
                Else
                    partDoc.SketchAddConstraints("sgVERTPOINTS")
                End If
                AObj = SkPt.Select4(False, swSelData)
                AObj = newPt.Select4(True, swSelData)
                If cavityStructure.CavityYDim <> "" Then
                    If Not utility.EvaluateCircleDia(cavityStructure.CavityYDim) = 0 Then
                        swDisplayDimension = partDoc.AddVerticalDimension2(newPt.X, (SkPt.Y + newPt.Y) / 2, 0.0)
                    Else
                        partDoc.SketchAddConstraints("sgHORIZPOINTS")
                    End If
                Else
                    partDoc.SketchAddConstraints("sgHORIZPOINTS")
                End If
                ' newPt becomes this member's anchor, and its model position replaces
                ' oSelectionPoint, which the caller also sees through ByRef.
                oSkPt = newPt
                ' ConvertSketchPointtoMathPoint yields sketch coordinates, which the inverse of
                ' the footprint sketch transform turns into model coordinates.
                ConvertSketchPointtoMathPoint(newPt, oSelectionPoint)
                oSelectionPoint = oSelectionPoint.MultiplyTransform(Transform.Inverse)
                'Creating a Plane feature by offseting the selected face with a depth value
                partDoc.InsertSketch2(True)

                ' From here each member repeats the first cavity's steps (offset plane at val,
                ' placement sketch, work plane, profile sketch and revolve), tagged with the same
                ' key prefixes.
                oFace = CType(oSelectionFace, Entity)
                AObj = oFace.Select4(False, swSelData)
                oFace = Nothing
                oRefPlane = partDoc.CreatePlaneAtOffset3(utility.ChangeValueInInternalUnit(0, LengthUnit), False, False)
                oSketchFeature0 = partDoc.Extension.GetLastFeatureAdded
                Sdim = oSketchFeature0.Parameter("D1")
                strName = Sdim.Name
                Sdim.SetSystemValue3(val, swSetValueInConfiguration_e.swSetValue_InThisConfiguration, "")
                Sdim = Nothing
                If AddRefIDToFeature(oSketchFeature0, "OFFSETPLANEID-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName, cavityStructure.CavityID) = True Then

                Else
                    CreateCavityFromStructureData = False
                    Exit Function
                End If

                oSketchFeature0.SetUIState(swUIStates_e.swIsHiddenInFeatureMgr, True)

                partDoc.ClearSelection2(True)

                If oSketchFeature0.Select2(False, 0) Then
                    partDoc.InsertSketch2(True)

                    swSketch = partDoc.GetActiveSketch2
                    swSketchRelMan = swSketch.RelationManager
                    '----Getting the current transformation of the sketch (-cause--if sketch already exists on that face and is in edit mode)
                    Transform = swSketch.ModelToSketchTransform
                    InvTransform = Transform.Inverse
                    tempSketchPoint = oSelectionPoint.MultiplyTransform(Transform)
                    '--Creating a sketch point at the selected point---
                    swSkPt = partDoc.CreatePoint2(0, 0, 0)
                    partDoc.InsertSketch2(True)

                    otempFeat = partDoc.Extension.GetLastFeatureAdded()
                    otempFeat.Select2(False, 0)
                    partDoc.SketchModifyTranslate(0.0, 0.0, tempSketchPoint.ArrayData(0), tempSketchPoint.ArrayData(1))

                    swSketch = otempFeat.GetSpecificFeature2
                    Transform = swSketch.ModelToSketchTransform

                    ' Here the X test maps (100, 0, 0) and turns by π only when its sketch x is
                    ' negative, whatever the face side; the Z test uses (0, 0, 1) in the same way.
                    If AxisOfProjection = "X" Then
                        arr(0) = 100
                        arr(1) = 0
                        arr(2) = 0
                        strPtAlongaxis = swMathUtil.CreatePoint(arr)
                        strPtAlongaxis = strPtAlongaxis.MultiplyTransform(Transform)

                        If strPtAlongaxis.ArrayData(0) < 0 Then
                            otempFeat.Select2(False, 0)
                            partDoc.SketchModifyRotate(0.0, 0.0, PI)
                        End If

                    ElseIf AxisOfProjection = "Y" Then

                    ElseIf AxisOfProjection = "Z" Then
                        arr(0) = 0
                        arr(1) = 0
                        arr(2) = 1
                        strPtAlongaxis = swMathUtil.CreatePoint(arr)
                        strPtAlongaxis = strPtAlongaxis.MultiplyTransform(Transform)

                        If strPtAlongaxis.ArrayData(0) < 0 Then
                            otempFeat.Select2(False, 0)
                            partDoc.SketchModifyRotate(0.0, 0.0, PI)
                        End If
                    End If
                    strPtAlongaxis = Nothing
                    partDoc.EditSketch()
                    swSketch = partDoc.GetActiveSketch2
                    oSketchPoints = swSketch.GetSketchPoints()
                    ' The center point is taken as the last point of the reopened sketch, since
                    ' the sketch was closed and reopened after the move.
                    swSkPt = oSketchPoints(UBound(oSketchPoints))
                    Transform = swSketch.ModelToSketchTransform
                    InvTransform = Transform.Inverse

                    swsketchrel = AddRelationOfType(swSkPt, oSkPt, swConstraintType_e.swConstraintType_COINCIDENT)

                    arr(0) = swSkPt.X
                    arr(1) = swSkPt.Y
                    arr(2) = swSkPt.Z

                    SketchCenter = swMathUtil.CreatePoint(arr)
                    SketchCenter = SketchCenter.MultiplyTransform(InvTransform)
                    SketchPt = SketchCenter
                    CirclePoint = GetPointPerToFace(SketchPt, oSelectionFaceNormal, 1)

                    '====Drawing for Alpha >0 or Alpha<0 in case of VFC
                    circleraduis = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.Circle0Dia), LengthUnit) * 4 / 9
                    ' The construction lines use 4/9 of the converted Circle0Dia: 0.018 gives
                    ' 0.008, so swSkSeg is 0.004 long.
                    angAlpha = PI / 180 * 10
                    swSkSeg = partDoc.CreateLine2(swSkPt.X, swSkPt.Y, 0, swSkPt.X + circleraduis * Cos(angAlpha) / 2, swSkPt.Y + circleraduis * Sin(angAlpha) / 2, 0)
                    SkPt = CType(swSkSeg, Object).GetStartPoint2
                    oSkPt1 = CType(swSkSeg, Object).GetEndPoint2
                    '------At Alpha Angle 
                    swDisplayDimension = CreateDimensionNew(SkPt, oSkPt1, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                    If swDisplayDimension Is Nothing Then swDisplayDimension = CreateDimensionNew(SkPt, oSkPt1, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                    If swDisplayDimension Is Nothing Then
                        CreateCavityFromStructureData = False
                        Exit Function
                    End If

                    swsketchrel = AddRelationOfType(SkPt, swSkPt, swConstraintType_e.swConstraintType_COINCIDENT)

                    swSkSeg1 = partDoc.CreateLine2(SkPt.X, SkPt.Y, 0, swSkPt.X + circleraduis * Cos(PI / 2 + angAlpha) / 2, swSkPt.Y + circleraduis * Sin(PI / 2 + angAlpha) / 2, 0)

                    swSkSeg2 = partDoc.CreateLine2(SkPt.X, SkPt.Y, 0, oSkPt1.X + circleraduis / 2, oSkPt1.Y, 0)

                    swSkSeg3 = partDoc.CreateLine2(SkPt.X, SkPt.Y, 0, SkPt.X + circleraduis * Cos(angAlpha + PI / 3) / 2, SkPt.Y + circleraduis * Sin(angAlpha + PI / 3) / 2, 0)

                    SkPt = CType(swSkSeg1, Object).GetStartPoint2
                    oSkPt1 = CType(swSkSeg1, Object).GetEndPoint2
                    swDisplayDimension = CreateDimensionNew(SkPt, oSkPt1, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                    If swDisplayDimension Is Nothing Then swDisplayDimension = CreateDimensionNew(SkPt, oSkPt1, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                    If swDisplayDimension Is Nothing Then
                        CreateCavityFromStructureData = False
                        Exit Function
                    End If

                    SkPt = CType(swSkSeg2, Object).GetStartPoint2
                    oSkPt1 = CType(swSkSeg2, Object).GetEndPoint2
                    swDisplayDimension = CreateDimensionNew(SkPt, oSkPt1, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                    If swDisplayDimension Is Nothing Then swDisplayDimension = CreateDimensionNew(SkPt, oSkPt1, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                    If swDisplayDimension Is Nothing Then
                        CreateCavityFromStructureData = False
                        Exit Function
                    End If

                    SkPt = CType(swSkSeg3, Object).GetStartPoint2
                    oSkPt1 = CType(swSkSeg3, Object).GetEndPoint2
                    swDisplayDimension = CreateDimensionNew(SkPt, oSkPt1, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                    If swDisplayDimension Is Nothing Then swDisplayDimension = CreateDimensionNew(SkPt, oSkPt1, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                    If swDisplayDimension Is Nothing Then
                        CreateCavityFromStructureData = False
                        Exit Function
                    End If

                    swSkSeg2.ConstructionGeometry = True

                    If AxisOfProjection = "X" Then
                        AddRelationOfType(XAxis, swSkSeg2, swConstraintType_e.swConstraintType_PARALLEL)
                    ElseIf AxisOfProjection = "Y" Then
                        AddRelationOfType(YAxis, swSkSeg2, swConstraintType_e.swConstraintType_PARALLEL)
                    ElseIf AxisOfProjection = "Z" Then
                        AddRelationOfType(ZAxis, swSkSeg2, swConstraintType_e.swConstraintType_PARALLEL)
                    Else
                        MsgBox(resManager.GetString("ProblemWithModelData"), MsgBoxStyle.Critical, "MDTools")
                        CreateCavityFromStructureData = False
                        Exit Function
                    End If
                    AddRelationOfType(swSkSeg, swSkSeg1, swConstraintType_e.swConstraintType_PERPENDICULAR)

                    SkPt = CType(swSkSeg, Object).GetEndPoint2
                    oSkPt1 = CType(swSkSeg2, Object).GetEndPoint2
                    swDisplayDimension = CreateDimensionNew(swSkSeg, swSkSeg2, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                    If swDisplayDimension Is Nothing Then swDisplayDimension = CreateDimensionNew(swSkSeg, swSkSeg2, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                    If swDisplayDimension Is Nothing Then swDisplayDimension = CreateDimensionNew(swSkSeg, swSkSeg2, (SkPt.X + oSkPt1.X) / 2, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                    If swDisplayDimension Is Nothing Then
                        CreateCavityFromStructureData = False
                        Exit Function
                    End If
                    AngAlphaParameter = swDisplayDimension.GetDimension
                    strAngAlphaParamName = AngAlphaParameter.Name

                    Angle0BasePlaneDim = swDisplayDimension.GetDimension()
                    AngleAlphaDim = Angle0BasePlaneDim
                    With AngleAlphaDim
                        ' The alpha angle is set to 0 except for cavity types "BH" and "LP"
                        ' (trimmed, upper-cased), which keep the value the new dimension has.
                        If cavityStructure.CavityType.ToUpperInvariant.Trim <> "BH" And cavityStructure.CavityType.ToUpperInvariant.Trim <> "LP" Then
                            .Value = 0
                        End If
                    End With
                    SkPt = CType(swSkSeg2, Object).GetEndPoint2
                    oSkPt1 = CType(swSkSeg3, Object).GetEndPoint2
                    swDisplayDimension = CreateDimensionNew(swSkSeg2, swSkSeg3, SkPt.X, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                    If swDisplayDimension Is Nothing Then swDisplayDimension = CreateDimensionNew(swSkSeg2, swSkSeg3, SkPt.X, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                    ' The third attempt passes the two lines in swapped order.
                    If swDisplayDimension Is Nothing Then swDisplayDimension = CreateDimensionNew(swSkSeg3, swSkSeg2, SkPt.X, (SkPt.Y + oSkPt1.Y) / 2, 0, InvTransform, False)
                    If swDisplayDimension Is Nothing Then
                        CreateCavityFromStructureData = False
                        Exit Function
                    End If
                    FPAngParam = swDisplayDimension.GetDimension
                    strFPConLn = FPAngParam.Name
                    FPAngParam.Value = 0.0

                    arr(0) = CType(swSkSeg1, Object).GetStartPoint2.X
                    arr(1) = CType(swSkSeg1, Object).GetStartPoint2.Y
                    arr(2) = CType(swSkSeg1, Object).GetStartPoint2.Z
                    SketchLineStartPoint = swMathUtil.CreatePoint(arr)
                    SketchLineStartPoint = SketchLineStartPoint.MultiplyTransform(InvTransform)

                    arr(0) = CType(swSkSeg1, Object).GetEndPoint2.X
                    arr(1) = CType(swSkSeg1, Object).GetEndPoint2.Y
                    arr(2) = CType(swSkSeg1, Object).GetEndPoint2.Z
                    SketchLineEndPoint = swMathUtil.CreatePoint(arr)
                    SketchLineEndPoint = SketchLineEndPoint.MultiplyTransform(InvTransform)

                    arr(0) = CType(swSkSeg3, Object).GetStartPoint2.X
                    arr(1) = CType(swSkSeg3, Object).GetStartPoint2.Y
                    arr(2) = CType(swSkSeg3, Object).GetStartPoint2.Z
                    SketchLineAngleStartPoint = swMathUtil.CreatePoint(arr)
                    SketchLineAngleStartPoint = SketchLineAngleStartPoint.MultiplyTransform(InvTransform)

                    arr(0) = CType(swSkSeg3, Object).GetEndPoint2.X
                    arr(1) = CType(swSkSeg3, Object).GetEndPoint2.Y
                    arr(2) = CType(swSkSeg3, Object).GetEndPoint2.Z
                    SketchLineAngleEndPoint = swMathUtil.CreatePoint(arr)
                    SketchLineAngleEndPoint = SketchLineAngleEndPoint.MultiplyTransform(InvTransform)
                    partDoc.InsertSketch2(True)
                Else
                    CreateCavityFromStructureData = False
                    Exit Function
                End If

                ' The placement sketch is taken as the feature that follows the offset plane.
                otempFeat = oSketchFeature0.GetNextFeature()
                oCirclePlaneFeat = otempFeat

                If AddRefIDToFeature(otempFeat, "PLANEPLACEMENTSKETCH-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName, cavityStructure.CavityID) = True Then

                Else
                    CreateCavityFromStructureData = False
                    Exit Function
                End If

                AObj = swSkSeg1.Select4(False, swSelData)
                AObj = partDoc.Extension.SelectByID2(oSketchFeature0.Name, "PLANE", 0, 0, 0, True, 0, Nothing, 0)
                oWorkPlaneRefPlane = partDoc.CreatePlaneAtAngle3(PI / 2, False, False)
                oWorkPlaneFeature = partDoc.Extension.GetLastFeatureAdded()
                AngBetaDimension = oWorkPlaneFeature.Parameter("D1")
                strAngBetaParamName = AngBetaDimension.Name

                If AddRefIDToFeature(oWorkPlaneFeature, "WORKPLANEID-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName, cavityStructure.CavityID) = True Then

                Else
                    CreateCavityFromStructureData = False
                    Exit Function
                End If
                oWorkPlaneFeature.SetUIState(swUIStates_e.swIsHiddenInFeatureMgr, True)

                If oWorkPlaneFeature.Select2(False, 0) Then
                    partDoc.InsertSketch2(True)

                    swSketch = partDoc.GetActiveSketch2

                    Transform = swSketch.ModelToSketchTransform
                    'Getting the selected point in the sketch---
                    tempSketchPoint = SketchCenter.MultiplyTransform(Transform)
                    SketchLineStartPoint = SketchLineStartPoint.MultiplyTransform(Transform)
                    SketchLineEndPoint = SketchLineEndPoint.MultiplyTransform(Transform)

                    arr(0) = SketchLineEndPoint.ArrayData(0) - SketchLineStartPoint.ArrayData(0)
                    arr(1) = SketchLineEndPoint.ArrayData(1) - SketchLineStartPoint.ArrayData(1)
                    arr(2) = SketchLineEndPoint.ArrayData(2) - SketchLineStartPoint.ArrayData(2)

                    oSketchLineVector = swMathUtil.CreateVector(arr)
                    oSketchLineVector = oSketchLineVector.Normalise()

                    ' Same angle recovery as for the first cavity, with the ArcCos result rounded
                    ' to seven places.
                    tmpAngle = Round(utility.ArcCos(Round(oSketchLineVector.ArrayData(0), 7)), 7)

                    ' The two line points are returned to model coordinates after the measurement.
                    SketchLineStartPoint = SketchLineStartPoint.MultiplyTransform(Transform.Inverse)
                    SketchLineEndPoint = SketchLineEndPoint.MultiplyTransform(Transform.Inverse)

                    If MOrificePlug.IsTendsToZero(Round(utility.CosAngle(tmpAngle), 5) - Round(oSketchLineVector.ArrayData(0), 5)) Then
                    Else
                        tmpAngle = PI - tmpAngle
                    End If

                    If MOrificePlug.IsTendsToZero(Round(utility.SinAngle(tmpAngle), 5) - Round(oSketchLineVector.ArrayData(1), 5)) Then
                    Else
                        tmpAngle = 2 * PI - tmpAngle
                    End If

                    oSketchPt = partDoc.CreatePoint2(0, 0, 0)
                    arr(0) = 0
                    arr(1) = 1
                    arr(2) = 0
                    DirectionVector = swMathUtil.CreatePoint(arr)

                    partDoc.InsertSketch2(True)
                    otempFeat = partDoc.Extension.GetLastFeatureAdded()
                    AObj = otempFeat.Select2(False, 0)
                    partDoc.SketchModifyTranslate(0.0, 0.0, tempSketchPoint.ArrayData(0), tempSketchPoint.ArrayData(1))
                    If tmpAngle = 0 Then
                        If MOrificePlug.IsTendsToZero(Round(oSketchLineVector.ArrayData(0), 5) - 1) Then
                        Else
                            partDoc.SketchModifyFlip(1)
                        End If
                    Else
                        partDoc.SketchModifyRotate(0.0, 0.0, tmpAngle)
                    End If
                    swSketch = otempFeat.GetSpecificFeature2
                    Transform = swSketch.ModelToSketchTransform
                    CirclePoint = CirclePoint.MultiplyTransform(Transform)
                    If IsPointsEqual(CirclePoint, DirectionVector) Then
                    Else
                        partDoc.SketchModifyFlip(2)
                    End If
                    AObj = otempFeat.Select2(False, 0)
                    partDoc.EditSketch()

                    ' The member is marked as a footprint cavity before CreateCavityWithParam
                    ' draws its profile.
                    cavityStructure.IsFootPrint = True
                    If CreateCavityWithParam(cavityStructure, swSkPt, swSkSeg4, swSkSeg1) = False Then
                        CreateCavityFromStructureData = False
                        Exit Function
                    End If
                Else
                    If SuppressCavityFailureMsg = False Then
                        MsgBox(resManager.GetString("WorkPlaneDoesNotExist"), MsgBoxStyle.Critical, "MDTools")
                    End If
                    CreateCavityFromStructureData = False
                    Exit Function
                End If

                otempFeat = partDoc.Extension.GetLastFeatureAdded()
                oSketchPlaneLineFeatureName = otempFeat.Name
                swSketch = otempFeat.GetSpecificFeature2
                ' The same CheckFeatureUse test, failed-feature switch and Line1 axis selection as
                ' for the first cavity; a failure returns False from inside the loop, and the
                ' members built so far keep their features.
                If swSketch.CheckFeatureUse(13, NumOpenSegs, NumClosedSegs) = 0 Then
                    swfeatmngr = partDoc.FeatureManager
                    partDoc.ClearSelection2(True)
                    swApp.AllowFailedFeatureCreation(True)
                    swSelMgr.EnableContourSelection = True
                    AObj = partDoc.Extension.SelectByID2(oSketchPlaneLineFeatureName, "SKETCH", 0, 0, 0, False, 0, Nothing, 0)
                    swSelMgr.EnableContourSelection = False
                    AObj = partDoc.Extension.SelectByID2("Line1" & "@" & oSketchPlaneLineFeatureName, "EXTSKETCHSEGMENT", 0, 0, 0, True, 4, Nothing, 0)
                    oRevfeature = swfeatmngr.FeatureRevolveCut(2 * PI, False, 0, swStartConditions_e.swStartSketchPlane, swEndConditions_e.swEndCondBlind, True, True)
                    If oRevfeature Is Nothing Then
                        If SuppressCavityFailureMsg = False Then
                            MsgBox(resManager.GetString("UnableToCreateCavity") & vbNewLine & resManager.GetString("CavityMayBeLyingOutsideManifoldBlock"), MsgBoxStyle.Critical, "MDTools")
                        End If
                        swApp.AllowFailedFeatureCreation(False)
                        CreateCavityFromStructureData = False
                        Exit Function
                    End If
                    swApp.AllowFailedFeatureCreation(False)
                Else
                    If SuppressCavityFailureMsg = False Then
                        MsgBox(resManager.GetString("SketchIsNotFitForThisFeature"), MsgBoxStyle.Critical, "MDTools")
                    End If
                    CreateCavityFromStructureData = False
                    Exit Function
                End If

                '-----renaming the cavity
                oRevfeature.Name = FPCavityName
                ' Each member is renamed directly to FPCavityName. For port application name BH1,
                ' an envelope sketch is then made on the face: a point at the origin, moved to
                ' CirclePoint1 and turned by the footprint angle rule, then flipped by the
                ' TempPoint test.
                If CommonFunctions.UCaseN(cavityStructure.PortApplicationName) = "BH1" Then
                    oFace = CType(oSelectionFace, Entity)
                    AObj = oFace.Select4(False, swSelData)
                    oFace = Nothing

                    partDoc.InsertSketch2(True)

                    swSketch = partDoc.GetActiveSketch2

                    Transform = swSketch.ModelToSketchTransform

                    SkPt = partDoc.CreatePoint2(0, 0, 0)

                    partDoc.InsertSketch2(True)

                    tempSketchPoint = CirclePoint1.MultiplyTransform(Transform)
                    SketchLineStartPoint = CirclePoint1.MultiplyTransform(Transform)
                    SketchLineEndPoint = SelectionPoint1.MultiplyTransform(Transform)

                    arr(0) = SketchLineEndPoint.ArrayData(0) - SketchLineStartPoint.ArrayData(0)
                    arr(1) = SketchLineEndPoint.ArrayData(1) - SketchLineStartPoint.ArrayData(1)
                    arr(2) = SketchLineEndPoint.ArrayData(2) - SketchLineStartPoint.ArrayData(2)

                    oSketchLineVector = swMathUtil.CreateVector(arr)
                    oSketchLineVector = oSketchLineVector.Normalise()

                    tmpAngle = utility.ArcCos(Round(oSketchLineVector.ArrayData(0), 5))

                    If oSketchLineVector.ArrayData(0) < 0 And Not MOrificePlug.IsTendsToZero(tmpAngle - PI) Then tmpAngle = PI - tmpAngle

                    otempFeat = partDoc.Extension.GetLastFeatureAdded()
                    AObj = otempFeat.Select2(False, 0)
                    partDoc.SketchModifyTranslate(0.0, 0.0, tempSketchPoint.ArrayData(0), tempSketchPoint.ArrayData(1))
                    partDoc.SketchModifyRotate(0.0, 0.0, tmpAngle)
                    oEnvelopeFeat = partDoc.Extension.GetLastFeatureAdded()

                    CirclePlaneTranform = oEnvelopeFeat.GetSpecificFeature2().ModelToSketchTransform
                    ' TempPoint is left in this sketch's coordinates afterwards.
                    TempPoint = TempPoint.MultiplyTransform(CirclePlaneTranform)
                    If utility.IsTendsToZero(Round(TempPoint.ArrayData(1), 5) - 1) Then
                    Else
                        partDoc.SketchModifyFlip(2)
                    End If

                    ' All nine entries of the sketch feature's material property array are set to
                    ' 0 for every configuration.
                    For MaterialIndex = 0 To 8
                        MaterialValues(MaterialIndex) = 0
                    Next
                    oEnvelopeFeat.SetMaterialPropertyValues2(MaterialValues, swInConfigurationOpts_e.swAllConfiguration, "")

                    ' The envelope sketch is tagged with the "EID-" key and FPEnvelopeID, the
                    ' first cavity's ID.
                    If AddRefIDToFeature(oEnvelopeFeat, "EID-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName, FPEnvelopeID) = True Then

                    Else
                        CreateCavityFromStructureData = False
                        Exit Function
                    End If

                    partDoc.EditSketch()

                    swSketch = partDoc.GetActiveSketch2

                    oSketchPoints = swSketch.GetSketchPoints()
                    SkPt = oSketchPoints(UBound(oSketchPoints))

                    ' The newest sketch point is made coincident with CircleSkPt, the first
                    ' cavity's center, before CreateEnvelope is called with "A".
                    AObj = SkPt.Select4(False, swSelData)
                    AObj = CircleSkPt.Select4(True, swSelData)

                    partDoc.SketchAddConstraints("sgCOINCIDENT")
                    CreateEnvelope(cavityStructure, CircleSkPt, "A") 'Create a envelope on the face in the same cavity.
                    partDoc.InsertSketch2(True)
                End If
                ' Same beta rule as for the first cavity, applied to this member's work plane.
                If cavityStructure.AngleBeta <> 0 Then AngBetaDimension.Value = 90 - cavityStructure.AngleBeta

                swAttDef = swApp.DefineAttribute("MDToolsS / WCCavityAttributes6_1")

                datatypeofatt = 1

                ' Same unique-name search as for the first attribute, based on FPAttname.
                temp_Attname = FPAttname
                Do Until partDoc.FeatureManager.IsNameUsed(1, temp_Attname) = False
                    temp_Attname = FPAttname & "-" & CStr(datatypeofatt)
                    datatypeofatt = datatypeofatt + 1
                Loop
                FPAttname = temp_Attname

                swAtt = swAttDef.CreateInstance5(partDoc, oRevfeature, FPAttname, 1, 1)
                If swAtt Is Nothing Then
                    EnumAndConst.CreateAttributeFromCavityStructNew(cavityStructure, swAttDef)
                    swAtt = swAttDef.CreateInstance5(partDoc, oRevfeature, FPAttname, 1, 1)
                    ' The attribute takes this member's structure and dimension names, but
                    ' CavityName and Is_A_FootPrint still come from the first cavity.
                    If EnumAndConst.AddAttributeFromCavityStruct(cavityStructure, oParametersName, swAtt, CavityName, strAngAlphaParamName, strAngBetaParamName, strName, strFPConLn, oPortDimParametersName, Is_A_FootPrint) = False Then
                        If SuppressCavityFailureMsg = False Then
                            MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                        End If
                    End If
                Else
                    oParam = swAtt.GetParameter("CavityID")
                    If oParam Is Nothing Then
                        AObj = swAtt.Delete(True)
                        EnumAndConst.CreateAttributeFromCavityStructNew(cavityStructure, swAttDef)
                        swAtt = swAttDef.CreateInstance5(partDoc, oRevfeature, FPAttname, 1, 1)
                        If EnumAndConst.AddAttributeFromCavityStruct(cavityStructure, oParametersName, swAtt, CavityName, strAngAlphaParamName, strAngBetaParamName, strName, strFPConLn, oPortDimParametersName, Is_A_FootPrint) = False Then
                            If SuppressCavityFailureMsg = False Then
                                MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                            End If
                        End If
                    ElseIf EnumAndConst.AddAttributeFromCavityStruct(cavityStructure, oParametersName, swAtt, CavityName, strAngAlphaParamName, strAngBetaParamName, strName, strFPConLn, oPortDimParametersName, Is_A_FootPrint) = False Then
                        If SuppressCavityFailureMsg = False Then
                            MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                        End If
                    End If
                End If

                swAtt = Nothing
                swAttDef = Nothing

                ' The profile sketch is found by name, and the inverse of its transform maps the
                ' center to model space; GetCavityAxis refills CavityAxisVector from this member's
                ' swSkSeg4.
                Transform = CType(partDoc.FeatureByName(oSketchPlaneLineFeatureName), Feature).GetSpecificFeature2().ModelToSketchTransform
                Transform = Transform.Inverse
                arr(0) = swSkPt.X
                arr(1) = swSkPt.Y
                arr(2) = swSkPt.Z
                SketchProjection = swMathUtil.CreatePoint(arr)
                SketchProjection = SketchProjection.MultiplyTransform(Transform)

                GetCavityAxis(swSkSeg4, CavityAxisVector, Transform)
                cavityStructure.SetCavityAxis(CavityAxisVector)
                cavityStructure.SetCavityCenterModelCord(SketchProjection)

                ' featureColl gains each member's revolve after the first cavity's.
                ReDim Preserve featureColl(i)
                featureColl(i) = oRevfeature
                i = i + 1

                AObj = oSketchFeature0.Select2(False, 0)
                AObj = oWorkPlaneFeature.Select2(True, 0)
                partDoc.BlankRefGeom()
                AObj = oCirclePlaneFeat.Select2(True, 0)
                partDoc.BlankSketch()

                ' The member's CavityData always gets AngleAlpha, and UpdateAddedOperations
                ' receives this CavityData rather than the feature.
                CirclePlaneDrillCavites = New CavityData(swApp, oRevfeature, partDoc, LengthUnit)
                CirclePlaneDrillCavites.AngleAlpha = CStr(cavityStructure.AngleAlpha)
                'for adding the PCD and PP to Att file (attributes)
                UpdateAddedOperations(CirclePlaneDrillCavites, cavityStructure)
                ' Free8 equal to "FALSE" calls SuppressUnSuppressCavityOrFP with False on this
                ' member's revolve.
                CirclePlaneDrillCavites = Nothing
                If CommonFunctions.UCaseN(cavityStructure.Free8.Trim) = "FALSE" Then
                    loopRollback = New LayoutVariables(Nothing, Nothing)
                    loopRollback.SuppressUnSuppressCavityOrFP(swApp, oRevfeature, False)
                    loopRollback = Nothing
                End If
                ' The model is rebuilt after each member.
                partDoc.EditRebuild3()
                AngleAlphaDim = Nothing
            Next

            ' The footprint sketch is hidden once all members exist.
            AObj = oFootPrintFeat.Select2(False, 0)
            partDoc.BlankSketch()

            ' FPAngParam and cavityStructure still hold the last member's values; a non-blank
            ' numeric FPEnvelopeAngle sets that angle, so "15" sets 15.
            If cavityStructure.FPEnvelopeAngle.Trim <> "" And IsNumeric(cavityStructure.FPEnvelopeAngle) Then FPAngParam.Value = CDbl(cavityStructure.FPEnvelopeAngle)

            ' Colouring covers every revolve in featureColl, the first cavity's and each member's,
            ' with DoEvents around each call; any error is ignored.
            Try
                If SkipColoringOnInsert = False Then

                    System.Windows.Forms.Application.DoEvents()

                    System.Windows.Forms.Application.DoEvents()

                    oFPColoring = New Coloring(swApp, partDoc, LengthUnit)
                    For i = LBound(featureColl) To UBound(featureColl)
                        System.Windows.Forms.Application.DoEvents()
                        System.Windows.Forms.Application.DoEvents()
                        oFPColoring.ColorCavityWithCavityObject(featureColl(i), "", Nothing, Nothing, True)
                        System.Windows.Forms.Application.DoEvents()
                        System.Windows.Forms.Application.DoEvents()
                    Next
                    oFPColoring = Nothing

                End If
            Catch ex As Exception
            End Try

            ' UpdateAddedOperations gets the first revolve and the original structure; when
            ' CavitySup is set, SuppressUnSuppressCavityOrFP is called with True on that first
            ' revolve.
            UpdateAddedOperations(parentFeature, tempcavityStrucreuss)
            If CavitySup = True Then
                FPRollback = New LayoutVariables(Nothing, Nothing)
                FPRollback.SuppressUnSuppressCavityOrFP(swApp, parentFeature, True)
                FPRollback = Nothing
            End If

            ' The document is unlocked and True returned only after every member was built.
            partDoc.UnLock()
            CreateCavityFromStructureData = True

            SketchProjection = Nothing
            oSkPt = Nothing
            swSkPt = Nothing
            oSelectionFaceNormal = Nothing

            ' Restores the caller's ByRef structure, which the loop had reassigned to the last
            ' member.
            cavityStructure = tempcavityStrucreuss
        Catch ex As Exception

        End Try

    End Function

End Class
