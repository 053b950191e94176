' Builds an inclined, revolved cavity cut in a SolidWorks part from a cavity structure record and
' the point the user picked on a face. Control runs through a chain of helper features: a
' one-point sketch on the face, a hidden offset plane, a dimensioned crosshair sketch, a hidden
' work plane tilted through one crosshair line, and a profile sketch drawn by CavityByRevolution
' that is revolved a full turn as a cut. The cut is then named, given a cavity attribute,
' coloured, and its axis and centre are written back into the cavity structure. The crosshair
' point is tied to the footprint sketch point, and an envelope sketch is drawn when one is
' requested. The CavityByRevolution instance carries state between steps (relation manager, axes,
' parent feature, parameter names), and the class fields LengthUnit and FootPrintRotation are
' written here and read by later steps.
#Region "Imports directives"
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports IxmeMex.utility
Imports VESTCavityStructure985
Imports VESTCavityStructure985.EnumAndConst
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes
Imports System.Math
#End Region
Partial Public Class EditCavity

#Region "Create Cavity from Structure Data"


    ''' <summary>
    ''' Returns True only when the inclined branch runs to its end. Any failed step returns False; a
    ''' cavity with AngleBeta not above zero and no failed-feature retry also returns False without
    ''' creating geometry. Outputs: oCavFeat receives the revolve cut; Attname receives the
    ''' attribute name actually used; oInsertPoint is handed to GetTargetSketchPoint; oSelectionFace
    ''' may be replaced when the face has to be found again for the envelope.
    ''' </summary>
    Public Function CreateParentInclinedCavityFromStructureDataHole(ByVal swApp As SldWorks, ByVal oPartDoc As ModelDoc2, ByVal oLengthUnit As swLengthUnit_e, ByRef oSelectionFace As Face2, ByRef oSelectionPoint As MathPoint, ByRef cavityStructure As CCavityStructure, ByRef strComponentFootprintID As String, ByRef Attname As String, ByVal oSelectionSketch As SolidWorks.Interop.sldworks.Sketch, ByVal EnvelopDim As String, ByRef oCavFeat As Feature, ByRef oInsertPoint As MathPoint, Optional ByVal IsFailedFeature As Boolean = False) As Boolean

        Dim oSketchPoint As SketchPoint = Nothing
        Dim returnValue As Boolean
        Dim nextSketchCount As Integer
        Dim lastFeatCnt As Integer
        Dim oFeatParentFeat() As Feature
        Dim intParent As Integer = 0

        Dim sourceSketch As Sketch = Nothing
        Dim innerSketch As Sketch = Nothing
        Dim swSketch As Sketch

        Dim oSelectionSketchFeat As Feature = Nothing
        Dim sketchFeat As Feature = Nothing
        Dim exitfeat As Feature = Nothing
        Dim retVal As Boolean = False
        Dim oSketchSegment As SketchSegment
        Dim oSketchSegment1 As SketchSegment
        Dim swSketchRelMan As SketchRelationManager
        Dim oSketchRel As SketchRelation

        Dim SkPoint1 As SketchPoint
        Dim SkPoint2 As SketchPoint
        Dim SkPoint3 As SketchPoint
        Dim firstSketchPoint As SketchPoint = Nothing
        Dim lastSketchPoint As SketchPoint
        Dim innerSketchPoint As SketchPoint

        Dim planeAngle As Double
        Dim lsCircleno As Double

        Dim oSelectionFaces As Object
        Dim selSelected As Boolean
        Dim axisNm As String

        Dim CreateInnerSketchSeg As SketchSegment = Nothing
        Dim AddDimension As Boolean = False

        Dim angleRad As Double
        Dim polygonDimensions(2) As Double
        Dim SkPoints As Object

        Dim strCavityId As String
        ' Nine material property values, all set to zero before they are applied to the envelope
        ' sketch.
        Dim m_strMaterial123(8) As Double

        ' Scratch array reused for every point or vector built from three coordinates below.
        Dim body(2) As Double

        Dim markposition As SketchPoint
        Dim modelToSketchTransform1 As MathTransform
        Dim oMathPoint1 As MathPoint
        Dim ptoface As MathPoint
        Dim strStartPoint As MathPoint
        Dim strEndPoint As MathPoint
        Dim swSketchPoint2 As MathPoint
        Dim planeMathPoint As MathPoint

        Dim vFaces As Object
        Dim swSelMgr As SelectionMgr
        Dim bSubRet As Boolean = False
        Dim plnName As String

        Dim oPlanefeat As Feature
        Dim oWorkPlaneFeat As Feature

        Dim oDimension As Dimension

        Dim dDefaultExtent As Double
        Dim oConstruction As MathPoint
        Dim oPlane1 As RefPlane
        Dim oSelData As SelectData
        Dim oEntity As Entity

        Dim oPoint1 As MathPoint

        Dim lastrevFeature As Feature = Nothing

        Dim oDim As DisplayDimension
        Dim dim2 As String
        Dim dim3 As String

        Dim attDefName As String

        Dim outerMostSketch As Sketch = Nothing

        Dim oPlane As RefPlane
        Dim oCrossHairFeature As Feature
        Dim oCavFeature As Feature
        Dim oAxisPlaneFeatureArrayList As New Collection
        Dim angleWithOnZAxis As Double
        Dim oTransform As MathTransform

        Dim planeDimName As String
        Dim swFeatureManager As FeatureManager
        Dim pass As Boolean = True
        Dim flag As Boolean = False
        ' Helper that draws, dimensions, relates and names the cavity geometry; it also holds
        ' state between calls.
        Dim oCreateSlot As CavityByRevolution
        ' Feature name suffix; reassigned after the cut and replaced by the upper-cased cavity
        ' type when blank.
        Dim portAppStr As String = cavityStructure.PortApplicationName

        Dim attribute As SolidWorks.Interop.sldworks.Attribute
        Dim attributeDef As AttributeDef
        Dim strAttName(6) As String
        Dim attNum As Short

        Dim AttVal As String

        Dim IsStructure As Boolean
        Dim cavID As String


        ' The axis planes are created before any sketching; AxisToProject and the
        ' XAxis/YAxis/ZAxis relations used later come from this same helper.
        oCreateSlot = New CavityByRevolution(swApp, oPartDoc, oLengthUnit)
        Dim utlOutput As New VESTReadCavityData985.Extensions.classes.Utility
        oCreateSlot.CreateAxisPlanes()


        ' The evaluated envelope angle is stored back, so every later read of FPEnvelopeAngle sees
        ' the evaluated value.
        cavityStructure.FPEnvelopeAngle = evaluateCircleDia(cavityStructure.FPEnvelopeAngle)
        Dim strTSName As String = strComponentFootprintID & "-" & cavityStructure.PortApplicationName
        Dim strAttTSName As String = "Att" & strTSName
        ' Class-level unit that the conversions, the colouring object and the cavity data object
        ' below depend on.
        LengthUnit = oLengthUnit
        Dim swMathUtility As MathUtility = swApp.GetMathUtility
        IsStructure = cavityStructure.IsFootPrint
        cavID = cavityStructure.CavityID
        strCavityId = cavID

        ' The face normal as a vector; it is used with the mark point to derive the point that
        ' decides whether the profile sketch is flipped.
        Dim oVector As MathVector = swMathUtility.CreateVector(oSelectionFace.Normal)
        ' Side letter of the picked face. "C" adds half a turn to the footprint rotation and is
        ' passed to envelope creation and to the face lookup.
        Dim strSelectedSide As String = DecideActualFaceSide(oSelectionFace)

        swSelMgr = oPartDoc.SelectionManager
        oSelData = swSelMgr.CreateSelectData
        ' Without a source sketch there is nothing to anchor the cavity to, so the method stops
        ' here.
        If oSelectionSketch IsNot Nothing Then
            oSelectionSketchFeat = oSelectionSketch
            sourceSketch = oSelectionSketch
            outerMostSketch = sourceSketch
        Else
            Return False
        End If

        If sourceSketch IsNot Nothing Then
            SkPoints = sourceSketch.GetSketchPoints

            ' Finds the source sketch point that matches the picked point. firstSketchPoint keeps
            ' it for the coincident relation made after the cut, and a missing point ends the
            ' method.
            If (GetTargetSketchPoint(oSelectionPoint, sourceSketch, oSketchPoint, swMathUtility, oInsertPoint)) Then
                firstSketchPoint = oSketchPoint
            End If
            If oSketchPoint Is Nothing Then
                Return False
            End If
        End If

        ' For a sun cavity, the offset extent is the depth to the LS circle less an allowance.
        ' Example: Circle0Depth 2, depth of circle LSCircleNumber 10 and LSDepth 3 give 12 − 3 = 9
        ' source units, converted to internal units. A non-empty Free3 replaces LSDepth as the
        ' allowance, and a non-positive LSDepth counts as 0.
        If cavityStructure.IsSunCavity Then
            Dim Circle0DepthForSun As Double
            Dim LsCircleDepthForSun As Double

            Circle0DepthForSun = 0
            LsCircleDepthForSun = 0
            If evaluateCircleDia(cavityStructure.LSDepth) > 0 Then
                Circle0DepthForSun = utlOutput.ChangeValueInInternalUnit(CDbl(evaluateCircleDia(cavityStructure.LSDepth)), oLengthUnit)
            Else
                Circle0DepthForSun = 0
            End If

            lsCircleno = cavityStructure.LSCircleNumber
            LsCircleDepthForSun = utlOutput.ChangeValueInInternalUnit(CDbl(evaluateCircleDia(cavityStructure.Circle0Depth) + CDbl(evaluateCircleDia(cavityStructure.GetCircleDepth(lsCircleno)))), oLengthUnit)

            If cavityStructure.Free3 <> "" Then
                dDefaultExtent = LsCircleDepthForSun - (utlOutput.ChangeValueInInternalUnit(CDbl(cavityStructure.Free3), oLengthUnit))
            Else
                dDefaultExtent = LsCircleDepthForSun - Circle0DepthForSun
            End If
        Else
            ' Non-sun cavities put the offset plane on the face itself.
            dDefaultExtent = 0
        End If


        ' Only inclined cavities (AngleBeta above zero) or a retry of a failed feature are built;
        ' otherwise retVal stays False.
        If cavityStructure.AngleBeta > 0 Or IsFailedFeature Then

            retVal = True

            ' Recomputes the same sun extent; LengthUnit was set equal to oLengthUnit above, so
            ' the result matches.
            If cavityStructure.IsSunCavity Then
                Dim Circle0DepthForSun As Double
                Dim LsCircleDepthForSun As Double

                Circle0DepthForSun = 0
                LsCircleDepthForSun = 0
                If evaluateCircleDia(cavityStructure.LSDepth) > 0 Then
                    Circle0DepthForSun = utlOutput.ChangeValueInInternalUnit(CDbl(evaluateCircleDia(cavityStructure.LSDepth)), LengthUnit)
                Else
                    Circle0DepthForSun = 0
                End If

                lsCircleno = cavityStructure.LSCircleNumber
                LsCircleDepthForSun = utlOutput.ChangeValueInInternalUnit(CDbl(evaluateCircleDia(cavityStructure.Circle0Depth) + CDbl(evaluateCircleDia(cavityStructure.GetCircleDepth(lsCircleno)))), LengthUnit)

                If cavityStructure.Free3 <> "" Then
                    dDefaultExtent = LsCircleDepthForSun - (utlOutput.ChangeValueInInternalUnit(CDbl(cavityStructure.Free3), LengthUnit))
                Else
                    dDefaultExtent = LsCircleDepthForSun - Circle0DepthForSun
                End If
            Else
                dDefaultExtent = 0
            End If

            oPoint1 = oSelectionPoint
            ' Opens a sketch on the picked face and places one point from the picked point's
            ' coordinates. This sketch becomes lastrevFeature, whose point is later made
            ' coincident with the footprint point and used as the envelope anchor.
            oPartDoc.ClearSelection2(True)
            oEntity = oSelectionFace
            selSelected = oEntity.Select4(False, oSelData)
            oEntity = Nothing
            oPartDoc.InsertSketch2(True)

            SkPoint3 = oPartDoc.CreatePoint2(oPoint1.ArrayData(0), oPoint1.ArrayData(1), oPoint1.ArrayData(2))
            oPartDoc.InsertSketch2(True)
            sketchFeat = oPartDoc.Extension.GetLastFeatureAdded
            lastrevFeature = sketchFeat
            selSelected = sketchFeat.Select2(False, 0)

            Dim strCircleRefID As String = sketchFeat.Name
            ' Tags the point sketch with the cavity ID so it can be found again; tagging failure
            ' aborts.
            If oCreateSlot.AddRefIDToFeature(sketchFeat, "Cavity-ID-" + strComponentFootprintID + "-" + cavityStructure.PortApplicationName, cavityStructure.CavityID) = True Then
            Else
                Return False
            End If
            oPartDoc.ClearSelection2(True)
            oEntity = oSelectionFace
            selSelected = oEntity.Select4(False, oSelData)
            oEntity = Nothing

            ' The plane is created at zero offset, and its D1 dimension is then set in system
            ' units to the extent computed above. Its name is kept for the attribute.
            oPlane = oPartDoc.CreatePlaneAtOffset3(utlOutput.ChangeValueInInternalUnit(0, LengthUnit), False, False)
            oPlanefeat = oPartDoc.Extension.GetLastFeatureAdded
            oDimension = oPlanefeat.Parameter("D1")
            planeDimName = oDimension.Name
            oDimension.SetSystemValue3((dDefaultExtent), swSetValueInConfiguration_e.swSetValue_InThisConfiguration, "")
            oDimension = Nothing

            If oCreateSlot.AddRefIDToFeature(oPlanefeat, "OFFSETPLANEID-" + strComponentFootprintID + "-" + cavityStructure.PortApplicationName, cavityStructure.CavityID) = True Then

            Else
                Return False
            End If

            ' Helper planes are hidden in the feature tree; they are blanked in the graphics after
            ' the cut.
            oPlanefeat.SetUIState(swUIStates_e.swIsHiddenInFeatureMgr, True)
            oPartDoc.ClearSelection2(True)

            ' The crosshair sketch is built on the offset plane; if the plane cannot be selected,
            ' the method returns False.
            If oPlanefeat.Select2(False, 0) Then

                oPartDoc.InsertSketch2(True)
                outerMostSketch = oPartDoc.GetActiveSketch2()
                swSketchRelMan = outerMostSketch.RelationManager
                ' The helper's relation calls act on this sketch from here on.
                oCreateSlot.swSketchRelMan = swSketchRelMan
                modelToSketchTransform1 = outerMostSketch.ModelToSketchTransform

                ' Picked point expressed in the crosshair sketch's coordinates.
                oPoint1 = oSelectionPoint.MultiplyTransform(modelToSketchTransform1)

                ' The mark is drawn at the sketch origin. The closed sketch is then translated by
                ' the picked point's sketch x and y, so the mark lands over the picked point.
                markposition = oPartDoc.CreatePoint2(0, 0, 0)

                oPartDoc.InsertSketch2(True)
                sketchFeat = oPartDoc.Extension.GetLastFeatureAdded
                sketchFeat.Select2(False, 0)
                oPartDoc.SketchModifyTranslate(0, 0, oPoint1.ArrayData(0), oPoint1.ArrayData(1))

                modelToSketchTransform1 = outerMostSketch.ModelToSketchTransform


                ' Orients the sketch against the model axis it projects to. For X and Z, a
                ' reference point is mapped into sketch space, and the sketch is turned half a
                ' turn (HalfPI * 2) when the sign of its x disagrees with the face side (F for X,
                ' E for Z). Y is left unchanged.
                axisNm = oCreateSlot.AxisToProject(outerMostSketch)
                If axisNm = "X" Then
                    body(0) = oSelectionPoint.ArrayData(0) + 1
                    body(1) = 0
                    body(2) = 0
                    oConstruction = swMathUtility.CreatePoint(body)
                    oConstruction = oConstruction.MultiplyTransform(modelToSketchTransform1)
                    If DecideFaceSide(oSelectionFace) = "F" Then
                        If oConstruction.ArrayData(0) > 0 Then
                            sketchFeat.Select2(False, 0)
                            oPartDoc.SketchModifyRotate(0, 0, HalfPI * 2)
                        End If
                    Else

                        If oConstruction.ArrayData(0) < 0 Then

                            sketchFeat.Select2(False, 0)
                            oPartDoc.SketchModifyRotate(0, 0, HalfPI * 2)
                        End If
                    End If

                ElseIf axisNm = "Y" Then

                ElseIf axisNm = "Z" Then
                    body(0) = 0
                    body(1) = 0
                    body(2) = 1
                    oConstruction = swMathUtility.CreatePoint(body)
                    oConstruction = oConstruction.MultiplyTransform(modelToSketchTransform1)
                    If DecideFaceSide(oSelectionFace) = "E" Then
                        If oConstruction.ArrayData(0) > 0 Then

                            sketchFeat.Select2(False, 0)
                            oPartDoc.SketchModifyRotate(0, 0, HalfPI * 2)
                        End If
                    Else
                        If oConstruction.ArrayData(0) < 0 Then

                            sketchFeat.Select2(False, 0)
                            oPartDoc.SketchModifyRotate(0, 0, HalfPI * 2)
                        End If
                    End If


                End If
                oConstruction = Nothing
                ' The sketch is reopened and its transform re-read, because the translate and
                ' rotate changed it.
                oPartDoc.EditSketch()

                outerMostSketch = oPartDoc.GetActiveSketch2()
                Dim modelToSketchTransform As MathTransform = outerMostSketch.ModelToSketchTransform


                Dim inverseModelToSketchTransform As MathTransform
                inverseModelToSketchTransform = modelToSketchTransform.Inverse
                oSketchPoint = markposition

                ' Binds the crosshair mark to the point in the face sketch, so both sketches stay
                ' together.
                oSketchRel = oCreateSlot.AddRelationOfType(markposition, SkPoint3, swConstraintType_e.swConstraintType_COINCIDENT)


                ' Mark position mapped back to model space. The work-plane sketch later reuses
                ' this point to place its own origin.
                polygonDimensions(0) = markposition.X
                polygonDimensions(1) = markposition.Y
                polygonDimensions(2) = markposition.Z
                oMathPoint1 = swMathUtility.CreatePoint((polygonDimensions))
                oMathPoint1 = oMathPoint1.MultiplyTransform(inverseModelToSketchTransform)

                Dim disturbPoint As MathPoint = oMathPoint1

                ' Point derived from the mark, the face normal and a factor of 1. Its
                ' profile-sketch coordinates are later compared with (0,1,0) to decide a vertical
                ' flip.
                ptoface = oCreateSlot.GetPointPerToFace(disturbPoint, oVector, 1)


                ' Circle0Dia in internal units. Every crosshair line starts at half this length;
                ' for a diameter of 10, each line is 5 long before the dimensions lock it.
                Dim p1x As Double = evaluateCircleDia(cavityStructure.Circle0Dia)
                p1x = utlOutput.ChangeValueInInternalUnit(p1x, LengthUnit)


                ' A 10-degree seed angle keeps the first line off the sketch axes. The final
                ' orientation comes from the relations and dimensions added below.
                angleRad = 10 * PI / 180

                oSketchSegment = oPartDoc.CreateLine2(markposition.X, markposition.Y, 0, markposition.X + p1x * Cos(angleRad) / 2, markposition.Y + p1x * Sin(angleRad) / 2, 0)

                SkPoint1 = oSketchSegment.GetStartPoint2
                SkPoint2 = oSketchSegment.GetEndPoint2
                ' Each length dimension is tried twice, because CreateDimensionNew can return
                ' Nothing; a second Nothing aborts the cavity.
                oDim = oCreateSlot.CreateDimensionNew(SkPoint1, SkPoint2, (SkPoint1.X + SkPoint2.X) / 2, (SkPoint1.Y + SkPoint2.Y) / 2, 0, inverseModelToSketchTransform, False)

                If oDim Is Nothing Then
                    oDim = oCreateSlot.CreateDimensionNew(SkPoint1, SkPoint2, (SkPoint1.X + SkPoint2.X) / 2, (SkPoint1.Y + SkPoint2.Y) / 2, 0, inverseModelToSketchTransform, False)
                End If


                If oDim Is Nothing Then

                    Return False
                End If
                ' The first line starts on the mark, so all four lines share the mark as their
                ' start point.
                oSketchRel = oCreateSlot.AddRelationOfType(SkPoint1, markposition, swConstraintType_e.swConstraintType_COINCIDENT)


                ' Three more lines from the same start: one at 100 degrees, one roughly along
                ' sketch x, and one at 70 degrees. Each is then given a length dimension.
                oSketchSegment1 = oPartDoc.CreateLine2(SkPoint1.X, SkPoint1.Y, 0, markposition.X + p1x * Cos(HalfPI + angleRad) / 2, markposition.Y + p1x * Sin(HalfPI + angleRad) / 2, 0)
                Dim oSketchSegment2 As SketchSegment = oPartDoc.CreateLine2(SkPoint1.X, SkPoint1.Y, 0, SkPoint2.X + p1x / 2, SkPoint2.Y, 0)
                Dim oSketchSegment3 As SketchSegment = oPartDoc.CreateLine2(SkPoint1.X, SkPoint1.Y, 0, SkPoint1.X + p1x * Cos(angleRad + (60 * PI / 180)) / 2, SkPoint1.Y + p1x * Sin(angleRad + (60 * PI / 180)) / 2, 0)

                SkPoint1 = oSketchSegment1.GetStartPoint2
                SkPoint2 = oSketchSegment1.GetEndPoint2
                oDim = oCreateSlot.CreateDimensionNew(SkPoint1, SkPoint2, (SkPoint1.X + SkPoint2.X) / 2, (SkPoint1.Y + SkPoint2.Y) / 2, 0, inverseModelToSketchTransform, False)

                If oDim Is Nothing Then
                    oDim = oCreateSlot.CreateDimensionNew(SkPoint1, SkPoint2, (SkPoint1.X + SkPoint2.X) / 2, (SkPoint1.Y + SkPoint2.Y) / 2, 0, inverseModelToSketchTransform, False)
                End If

                If oDim Is Nothing Then

                    Return False
                End If


                SkPoint1 = oSketchSegment2.GetStartPoint2
                SkPoint2 = oSketchSegment2.GetEndPoint2
                oDim = oCreateSlot.CreateDimensionNew(SkPoint1, SkPoint2, (SkPoint1.X + SkPoint2.X) / 2, (SkPoint1.Y + SkPoint2.Y) / 2, 0, inverseModelToSketchTransform, False)
                If oDim Is Nothing Then
                    oDim = oCreateSlot.CreateDimensionNew(SkPoint1, SkPoint2, (SkPoint1.X + SkPoint2.X) / 2, (SkPoint1.Y + SkPoint2.Y) / 2, 0, inverseModelToSketchTransform, False)
                End If

                If oDim Is Nothing Then

                    Return False
                End If

                SkPoint1 = oSketchSegment3.GetStartPoint2
                SkPoint2 = oSketchSegment3.GetEndPoint2
                oDim = oCreateSlot.CreateDimensionNew(SkPoint1, SkPoint2, (SkPoint1.X + SkPoint2.X) / 2, (SkPoint1.Y + SkPoint2.Y) / 2, 0, inverseModelToSketchTransform, False)

                If oDim Is Nothing Then
                    oDim = oCreateSlot.CreateDimensionNew(SkPoint1, SkPoint2, (SkPoint1.X + SkPoint2.X) / 2, (SkPoint1.Y + SkPoint2.Y) / 2, 0, inverseModelToSketchTransform, False)
                End If
                If oDim Is Nothing Then

                    Return False
                End If


                ' The x-direction line becomes a construction reference, parallel to the model
                ' axis found above. An unknown axis shows an error and stops; flag is never set in
                ' this method, so every message box here is shown.
                oSketchSegment2.ConstructionGeometry = True

                If axisNm = "X" Then
                    oCreateSlot.AddRelationOfType(oCreateSlot.XAxis, oSketchSegment2, swConstraintType_e.swConstraintType_PARALLEL)
                ElseIf axisNm = "Y" Then
                    oCreateSlot.AddRelationOfType(oCreateSlot.YAxis, oSketchSegment2, swConstraintType_e.swConstraintType_PARALLEL)
                ElseIf axisNm = "Z" Then
                    oCreateSlot.AddRelationOfType(oCreateSlot.ZAxis, oSketchSegment2, swConstraintType_e.swConstraintType_PARALLEL)
                Else
                    If Not flag Then
                        MsgBox(resManager.GetString("ProblemWithModelData"), MsgBoxStyle.Critical, "MDTools")
                    End If
                    Return False
                End If

                ' The first line is kept perpendicular to the 100-degree line, which later defines
                ' the work plane.
                oCreateSlot.AddRelationOfType(oSketchSegment, oSketchSegment1, swConstraintType_e.swConstraintType_PERPENDICULAR)

                SkPoint1 = oSketchSegment.GetEndPoint2
                SkPoint2 = oSketchSegment2.GetEndPoint2
                ' Angle between the reference line and the first line, forced to 0 so the first
                ' line lies along the model axis. Its name goes into the attribute as dim2, and it
                ' is tried up to three times.
                oDim = oCreateSlot.CreateDimensionNew(oSketchSegment2, oSketchSegment, (SkPoint1.X + SkPoint2.X) / 2, (SkPoint1.Y + SkPoint2.Y) / 2, 0, inverseModelToSketchTransform, False)
                If oDim Is Nothing Then
                    oDim = oCreateSlot.CreateDimensionNew(oSketchSegment2, oSketchSegment, (SkPoint1.X + SkPoint2.X) / 2, (SkPoint1.Y + SkPoint2.Y) / 2, 0, inverseModelToSketchTransform, False)
                End If

                If oDim Is Nothing Then
                    oDim = oCreateSlot.CreateDimensionNew(oSketchSegment2, oSketchSegment, (SkPoint1.X + SkPoint2.X) / 2, (SkPoint1.Y + SkPoint2.Y) / 2, 0, inverseModelToSketchTransform, False)
                End If

                If oDim Is Nothing Then
                    Return False
                End If
                Dim dim1Disp As Dimension = oDim.GetDimension
                dim2 = dim1Disp.Name
                Dim dim2Dis As Dimension = oDim.GetDimension
                oDimension = dim2Dis
                oDimension.Value = 0

                SkPoint1 = oSketchSegment2.GetEndPoint2
                SkPoint2 = oSketchSegment3.GetEndPoint2

                ' Angle between the reference line and the 70-degree line, named dim3. It starts
                ' at 0 and then takes the footprint rotation.
                oDim = oCreateSlot.CreateDimensionNew(oSketchSegment2, oSketchSegment3, SkPoint1.X, (SkPoint1.Y + SkPoint2.Y) / 2, 0, inverseModelToSketchTransform, False)
                If oDim Is Nothing Then
                    oDim = oCreateSlot.CreateDimensionNew(oSketchSegment2, oSketchSegment3, SkPoint1.X, (SkPoint1.Y + SkPoint2.Y) / 2, 0, inverseModelToSketchTransform, False)
                End If
                If oDim Is Nothing Then
                    oDim = oCreateSlot.CreateDimensionNew(oSketchSegment2, oSketchSegment3, SkPoint1.X, (SkPoint1.Y + SkPoint2.Y) / 2, 0, inverseModelToSketchTransform, False)
                End If
                If oDim Is Nothing Then

                    Return False
                End If
                Dim dimVar As Dimension = oDim.GetDimension
                dim3 = dimVar.Name

                dimVar.Value = 0

                ' Footprint rotation in degrees, wrapped to non-negative and converted to radians.
                ' Example: −90 becomes 270, which becomes 4.712 rad. Empty or non-numeric text
                ' gives 0.
                FootPrintRotation = evaluateCircleDia(cavityStructure.FPEnvelopeAngle)
                If CStr(FootPrintRotation) = "" Then
                    angleRad = 0
                Else
                    If IsNumeric(Trim(FootPrintRotation)) Then
                        angleRad = Trim(FootPrintRotation)
                        If angleRad <= 0 Then
                            While angleRad < 0
                                angleRad += 360
                            End While
                        End If
                        angleRad = angleRad * PI / 180

                    Else
                        angleRad = 0
                    End If
                End If

                If dimVar.SetSystemValue3(angleRad, swSetValueInConfiguration_e.swSetValue_InThisConfiguration, "") = swSetValueReturnStatus_e.swSetValue_Successful Then
                End If

                ' The 100-degree line's end points, mapped to model space, carry the work-plane
                ' direction into the next sketch.
                body(0) = oSketchSegment1.GetStartPoint2.X
                body(1) = oSketchSegment1.GetStartPoint2.Y
                body(2) = oSketchSegment1.GetStartPoint2.Z

                strStartPoint = swMathUtility.CreatePoint(body)

                strStartPoint = strStartPoint.MultiplyTransform(inverseModelToSketchTransform)

                body(0) = oSketchSegment1.GetEndPoint2.X
                body(1) = oSketchSegment1.GetEndPoint2.Y
                body(2) = oSketchSegment1.GetEndPoint2.Z


                strEndPoint = swMathUtility.CreatePoint((body))
                strEndPoint = strEndPoint.MultiplyTransform(inverseModelToSketchTransform)


                ' End points of the 70-degree line, also mapped to model space.
                body(0) = oSketchSegment3.GetStartPoint2.X
                body(1) = oSketchSegment3.GetStartPoint2.Y
                body(2) = oSketchSegment3.GetStartPoint2.Z
                Dim StrConstructionStartPoint As MathPoint
                StrConstructionStartPoint = swMathUtility.CreatePoint(body)
                StrConstructionStartPoint = StrConstructionStartPoint.MultiplyTransform(inverseModelToSketchTransform)

                body(0) = oSketchSegment3.GetEndPoint2.X
                body(1) = oSketchSegment3.GetEndPoint2.Y
                body(2) = oSketchSegment3.GetEndPoint2.Z
                Dim StrConstructionEndPoint As MathPoint
                StrConstructionEndPoint = swMathUtility.CreatePoint(body)
                StrConstructionEndPoint = StrConstructionEndPoint.MultiplyTransform(inverseModelToSketchTransform)

                swSketchPoint2 = StrConstructionEndPoint
                planeMathPoint = StrConstructionStartPoint

                ' Closing the crosshair sketch. sketchFeat still refers to it, and it is tagged as
                ' the plane placement sketch next.
                oPartDoc.InsertSketch2(True)
            Else
                Return False
            End If

            oCrossHairFeature = sketchFeat
            If oCreateSlot.AddRefIDToFeature(sketchFeat, "PLANEPLACEMENTSKETCH-" + strComponentFootprintID + "-" + cavityStructure.PortApplicationName, cavityStructure.CavityID) = True Then
            Else
                Return False
            End If


            Dim AxisPoint(2) As Double
            AxisPoint(0) = 0
            AxisPoint(1) = 1
            AxisPoint(2) = 0

            Dim axisP1 As MathPoint
            axisP1 = swMathUtility.CreatePoint(AxisPoint)
            Dim oCrossHairTransform1 As MathTransform
            oCrossHairTransform1 = oCrossHairFeature.GetSpecificFeature2.ModelToSketchTransform
            oCrossHairTransform1 = oCrossHairTransform1.Inverse

            axisP1 = axisP1.MultiplyTransform(oCrossHairTransform1)

            ' Selecting the 100-degree line and the offset plane makes CreatePlaneAtAngle3 build a
            ' plane through that line at 90 degrees to the offset plane. Its D1 is later set to 90
            ' − AngleBeta.
            selSelected = oSketchSegment1.Select4(False, oSelData)
            selSelected = oPartDoc.Extension.SelectByID2(oPlanefeat.Name, "PLANE", 0, 0, 0, True, 0, Nothing, 0)

            oPlane1 = oPartDoc.CreatePlaneAtAngle3(HalfPI, False, False)
            oWorkPlaneFeat = oPartDoc.Extension.GetLastFeatureAdded
            oDimension = oWorkPlaneFeat.Parameter("D1")
            plnName = oDimension.Name

            If oCreateSlot.AddRefIDToFeature(oWorkPlaneFeat, "WORKPLANEID-" + strComponentFootprintID + "-" + cavityStructure.PortApplicationName, cavityStructure.CavityID) = True Then
            Else
                Return False
            End If

            oWorkPlaneFeat.SetUIState(swUIStates_e.swIsHiddenInFeatureMgr, True)
            ' The profile sketch is built on the work plane; if the plane cannot be selected, a
            ' message is shown and False is returned.
            If oWorkPlaneFeat.Select2(False, 0) Then
                oPartDoc.InsertSketch2(True)
                outerMostSketch = oPartDoc.GetActiveSketch2()

                modelToSketchTransform1 = outerMostSketch.ModelToSketchTransform

                ' Mark and line end points re-expressed in the work-plane sketch, giving the
                ' line's in-plane direction.
                oPoint1 = oMathPoint1.MultiplyTransform(modelToSketchTransform1)

                strStartPoint = strStartPoint.MultiplyTransform(modelToSketchTransform1)
                strEndPoint = strEndPoint.MultiplyTransform(modelToSketchTransform1)

                body(0) = strEndPoint.ArrayData(0) - strStartPoint.ArrayData(0)
                body(1) = strEndPoint.ArrayData(1) - strStartPoint.ArrayData(1)
                body(2) = strEndPoint.ArrayData(2) - strStartPoint.ArrayData(2)

                Dim vStarttoEnd As MathVector
                vStarttoEnd = swMathUtility.CreateVector(body)
                vStarttoEnd = vStarttoEnd.Normalise

                ' Turns the unit direction into a full 0 to 2π angle: arccos of x, then corrected
                ' when the rounded cosine or sine disagrees with the vector. Example: direction
                ' (0,−1) gives arccos 0 = π/2. The cosine matches, but sin(π/2) = 1 differs from
                ' −1, so the angle becomes 2π − π/2 = 3π/2.
                angleWithOnZAxis = utlOutput.ArcCos(Round(vStarttoEnd.ArrayData(0), 7))
                Dim cosAngle As Double = utlOutput.CosAngle(angleWithOnZAxis)
                cosAngle = Round(cosAngle, 5)

                Dim zAxisCosAngle As Double = Round(vStarttoEnd.ArrayData(0), 5)
                If IsTendsToZero(cosAngle - zAxisCosAngle) Then
                Else
                    angleWithOnZAxis = PI - angleWithOnZAxis
                End If

                Dim sinAngle As Double = utlOutput.SinAngle(angleWithOnZAxis)

                sinAngle = Round(sinAngle, 5)
                Dim zAxisSinAngle As Double = Round(vStarttoEnd.ArrayData(1), 5)


                If IsTendsToZero(sinAngle - zAxisSinAngle) Then
                Else
                    angleWithOnZAxis = PI * 2 - angleWithOnZAxis
                End If

                Dim strMarkPosition As SketchPoint
                ' The profile origin point is drawn at 0,0. The closed sketch is moved to the
                ' mark, then rotated by the computed angle. At angle 0 it is flipped with option 1
                ' unless x is 1.
                strMarkPosition = oPartDoc.CreatePoint2(0, 0, 0)

                body(0) = 0
                body(1) = 1
                body(2) = 0
                Dim strPlaneNormal As MathPoint
                strPlaneNormal = swMathUtility.CreatePoint(body)
                oPartDoc.InsertSketch2(True)
                sketchFeat = oPartDoc.Extension.GetLastFeatureAdded
                selSelected = sketchFeat.Select2(False, 0)
                oPartDoc.SketchModifyTranslate(0, 0, oPoint1.ArrayData(0), oPoint1.ArrayData(1))

                If angleWithOnZAxis = 0 Then

                    If IsTendsToZero(Round(vStarttoEnd.ArrayData(0), 5) - 1) Then
                    Else
                        oPartDoc.SketchModifyFlip(1)
                    End If

                Else


                    oPartDoc.SketchModifyRotate(0, 0, angleWithOnZAxis)
                End If

                ' Once placed, the sketch is flipped with option 2 when the derived face point
                ' does not map to (0,1,0). This fixes which side of the line the profile is drawn
                ' on.
                innerSketch = sketchFeat.GetSpecificFeature2()
                modelToSketchTransform1 = innerSketch.ModelToSketchTransform
                ptoface = ptoface.MultiplyTransform(modelToSketchTransform1)

                If oCreateSlot.IsPointsEqual(ptoface, strPlaneNormal) Then
                Else
                    oPartDoc.SketchModifyFlip(2)
                End If

                selSelected = sketchFeat.Select2(False, 0)
                oPartDoc.EditSketch()

                ' Draws the cavity profile in the reopened sketch from the structure data.
                ' CreateInnerSketchSeg is passed in to receive the segment later used for the
                ' cavity axis.
                If Not (oCreateSlot.CreateCavityWithParam(cavityStructure, markposition, CreateInnerSketchSeg, oSketchSegment1)) Then
                    Return False
                End If
            Else
                If Not flag Then
                    MsgBox(resManager.GetString("WorkPlaneDoesNotExist"), MsgBoxStyle.Critical, "MDTools")
                End If

                Return False
            End If
            ' The last feature is the profile sketch; its name is used to select it for the
            ' revolve.
            oCavFeature = oPartDoc.Extension.GetLastFeatureAdded
            attDefName = oCavFeature.Name
            swSketch = oCavFeature.GetSpecificFeature2()

            ' A zero result from CheckFeatureUse lets the revolve go ahead; any other result shows
            ' a message and stops.
            If swSketch.CheckFeatureUse(13, nextSketchCount, lastFeatCnt) = 0 Then
                swFeatureManager = oPartDoc.FeatureManager

                oPartDoc.ClearSelection2(True)
                ' Failed-feature creation is allowed so a cut that fails regeneration still
                ' returns a feature. The setting is reset on both the failure and success paths.
                swApp.AllowFailedFeatureCreation(True)
                swSelMgr.EnableContourSelection = True

                ' Contour selection is enabled only while the profile sketch is selected. Line1 of
                ' the sketch is then added with mark 4, which the revolve uses as its axis.
                selSelected = oPartDoc.Extension.SelectByID2(attDefName, "SKETCH", 0, 0, 0, False, 0, Nothing, 0)
                swSelMgr.EnableContourSelection = False
                selSelected = oPartDoc.Extension.SelectByID2("Line1@" + attDefName, "EXTSKETCHSEGMENT", 0, 0, 0, True, 4, Nothing, 0)

                ' Full 2π revolve cut; Nothing means no cut could be made, and the method returns
                ' False.
                exitfeat = swFeatureManager.FeatureRevolveCut(PI * 2, False, 0, 0, 0, True, True)

                If exitfeat Is Nothing Then
                    swApp.AllowFailedFeatureCreation(False)
                    If Not flag Then
                        MsgBox(resManager.GetString("UnableToCreateCavity") & vbCrLf & _
                               resManager.GetString("CavityMayBeLyingOutsideManifoldBlock"), _
                               MsgBoxStyle.Critical, "MDTools")
                    End If
                    Return False
                End If

                swApp.AllowFailedFeatureCreation(False)

            Else
                If Not flag Then
                    MsgBox(resManager.GetString("SketchIsNotFitForThisFeature"), MsgBoxStyle.Critical, "MDTools")
                End If
                Return False
            End If

            portAppStr = cavityStructure.PortApplicationName

            If portAppStr.Trim = String.Empty Then
                portAppStr = UCaseN(cavityStructure.CavityType)
            End If

            ' Renames the cut from the footprint ID and port name (or cavity type); failure stops
            ' the method.
            If Not oCreateSlot.NameCavity(strComponentFootprintID, portAppStr, exitfeat, bSubRet) Then
                If Not flag Then
                    MsgBox(resManager.GetString("ErrorWhileNamingTheCavityFeature"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                End If
                Return False
            End If
            If cavityStructure.AngleBeta <> 0 Then
                ' oDimension still holds the work plane's D1 here, so the plane tilts to 90 −
                ' AngleBeta. For example, AngleBeta 30 gives 60.
                oDimension.Value = 90 - cavityStructure.AngleBeta
            End If


            attributeDef = swApp.DefineAttribute("MDToolsS / WCCavityAttributes6_1")

            attNum = 1
            AttVal = Attname
            ' Picks the first unused name among Attname, Attname-1, Attname-2 and so on. Example:
            ' if "Cav" and "Cav-1" exist, "Cav-2" is used and returned to the caller.
            While oPartDoc.FeatureManager.IsNameUsed(1, AttVal) = True
                AttVal = Attname & "-" & attNum
                attNum = attNum + 1
            End While
            Attname = AttVal

            attribute = attributeDef.CreateInstance5(oPartDoc, exitfeat, Attname, 1, swInConfigurationOpts_e.swThisConfiguration)

            ' If the instance cannot be created, the definition is rebuilt from the structure and
            ' creation is retried. A failure to fill it only shows a message and does not change
            ' the result.
            If attribute Is Nothing Then
                CreateAttributeFromCavityStructNew(cavityStructure, attributeDef)

                attribute = attributeDef.CreateInstance5(oPartDoc, exitfeat, Attname, 1, swInConfigurationOpts_e.swThisConfiguration)

                If AddAttributeFromCavityStruct(cavityStructure, oCreateSlot.oParametersName, attribute, cavID, dim2, plnName, planeDimName, dim3, oCreateSlot.oPortDimParametersName, IsStructure) = False Then
                    If Not flag Then
                        MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                    End If
                End If

            Else

                Dim attParameter As Parameter
                attParameter = attribute.GetParameter("CavityID")
                ' An existing instance without a CavityID parameter is deleted and rebuilt, so the
                ' filled attribute always carries the current parameter set.
                If attParameter Is Nothing Then

                    selSelected = attribute.Delete(True)

                    CreateAttributeFromCavityStructNew(cavityStructure, attributeDef)

                    attribute = attributeDef.CreateInstance5(oPartDoc, exitfeat, Attname, 1, swInConfigurationOpts_e.swThisConfiguration)

                    If AddAttributeFromCavityStruct(cavityStructure, oCreateSlot.oParametersName, attribute, cavID, dim2, plnName, planeDimName, dim3, oCreateSlot.oPortDimParametersName, IsStructure) = False Then
                        If Not flag Then
                            MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                        End If
                    End If


                Else
                    If AddAttributeFromCavityStruct(cavityStructure, oCreateSlot.oParametersName, attribute, cavID, dim2, plnName, planeDimName, dim3, oCreateSlot.oPortDimParametersName, IsStructure) = False Then
                        If Not flag Then
                            MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                        End If
                    End If
                End If

            End If

            attribute = Nothing
            attributeDef = Nothing

            ' Profile-sketch transform inverted, so the mark's coordinates map to the model-space
            ' cavity centre stored in the structure.
            oTransform = swSketch.ModelToSketchTransform

            oTransform = oTransform.Inverse

            body(0) = markposition.X
            body(1) = markposition.Y
            body(2) = markposition.Z
            oMathPoint1 = swMathUtility.CreatePoint((body))
            oMathPoint1 = oMathPoint1.MultiplyTransform(oTransform)



            Dim vCavAxis As MathVector
            vCavAxis = Nothing
            ' The cavity axis is taken from the profile segment returned earlier and stored with
            ' the centre point.
            oCreateSlot.GetCavityAxis(CreateInnerSketchSeg, vCavAxis, oTransform)
            cavityStructure.SetCavityAxis(vCavAxis)

            cavityStructure.SetCavityCenterModelCord(oMathPoint1)

            Dim isCavRegenError As Boolean = False

            ' A regeneration error is remembered, so the cavity is coloured again after the
            ' coincident relation below.
            If exitfeat.GetErrorCode <> 0 Then
                isCavRegenError = True
            End If
            'Coloring 
            Dim oColorCavity As New VESTColorCavity985.Coloring(swApp, oPartDoc, LengthUnit)
            If oColorCavity.ColorCavityWithCavityObject(exitfeat, "", Nothing, Nothing, True) Then
            End If

            ' The helper's parent feature and the caller's output both become the cut.
            oCreateSlot.parentFeature = exitfeat


            oCavFeat = exitfeat
            ' Both helper planes are blanked together, then the crosshair sketch is hidden.
            selSelected = oPlanefeat.Select2(False, 0)
            selSelected = oWorkPlaneFeat.Select2(True, 0)
            oPartDoc.BlankRefGeom()

            selSelected = oCrossHairFeature.Select2(False, 0)
            oPartDoc.BlankSketch()

            Dim objcavitydata As VESTReadCavityData985.Extensions.classes.CavityData
            objcavitydata = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, oCreateSlot.parentFeature, oPartDoc, LengthUnit)
            ' AngleAlpha is copied only when it rounds to nonzero at one decimal; 0.04 rounds to
            ' 0.0 and is skipped.
            If Round(cavityStructure.AngleAlpha, 1) <> 0 Then objcavitydata.AngleAlpha = cavityStructure.AngleAlpha
            objcavitydata = Nothing
            ReDim Preserve oFeatParentFeat(intParent)
            oFeatParentFeat(intParent) = exitfeat
            intParent = intParent + 1

            oDimension = Nothing
            If UCaseN(cavityStructure.Free8.Trim) = "FALSE" Then
                AddDimension = True
            Else
                AddDimension = False
            End If

            oPartDoc.ClearSelection2(False)

            ' The face point sketch is reopened so its point can be tied to the footprint.
            sketchFeat = lastrevFeature

            outerMostSketch = sketchFeat.GetSpecificFeature2()

            planeAngle = 0
            innerSketch = sourceSketch
            If Not DecideFlatFaceSide(oSelectionFace) Then
                pass = False
            End If

            ' Same rotation rule as before. Side C adds π here, and the envelope rotation
            ' subtracts π again, so the envelope always turns by the plain footprint angle.
            FootPrintRotation = evaluateCircleDia(cavityStructure.FPEnvelopeAngle)


            If CStr(FootPrintRotation) = "" Then
                angleRad = 0
            Else
                If IsNumeric(Trim(FootPrintRotation)) Then
                    angleRad = Trim(FootPrintRotation)
                    If angleRad <= 0 Then
                        While angleRad < 0
                            angleRad += 360
                        End While
                    End If
                    angleRad = angleRad * PI / 180
                Else
                    angleRad = 0
                End If
            End If

            selSelected = oSelectionSketchFeat.Select2(False, 0)
            If strSelectedSide = "C" Then
                angleRad += 180 * PI / 180
            End If
            oSelectionFaces = Nothing
            oSelectionFaces = outerMostSketch.GetSketchPoints2

            ' First point of the face point sketch, made coincident with the footprint point so
            ' the cavity anchor follows that point.
            SkPoint3 = oSelectionFaces(0)

            ' Tags the source sketch as the footprint reference for this cavity; failure aborts.
            If oCreateSlot.AddRefIDToFeature(oSelectionSketchFeat, "FOOTPRINTREFFEATUREID-" + strComponentFootprintID + "-" + cavityStructure.PortApplicationName, cavityStructure.CavityID) = True Then
            Else
                Return False
            End If

            oPartDoc.ClearSelection2(True)
            selSelected = sketchFeat.Select2(False, 0)

            oPartDoc.EditSketch()
            SkPoint1 = firstSketchPoint
            selSelected = SkPoint1.Select4(False, oSelData)
            selSelected = SkPoint3.Select4(True, oSelData)
            oPartDoc.SketchAddConstraints("sgCOINCIDENT")
            oPartDoc.InsertSketch2(True)

            If isCavRegenError Then
                oColorCavity.ColorCavityWithCavityObject(exitfeat, "", Nothing, Nothing, True)
            End If

            ' The envelope is drawn only when EnvelopDim is given. It is anchored on the face
            ' point sketch's first point.
            If EnvelopDim IsNot Nothing Then
                outerMostSketch = lastrevFeature.GetSpecificFeature2()
                oSelectionFaces = outerMostSketch.GetSketchPoints2
                lastSketchPoint = oSelectionFaces(0)

                ' After the cut the stored face may no longer be selectable. In that case the face
                ' is looked up again among the body's faces by its side letter.
                Try
                    oEntity = oSelectionFace
                    selSelected = oEntity.Select4(False, oSelData)
                    oEntity = Nothing
                    oPartDoc.InsertSketch2(True)
                Catch ex As Exception

                    vFaces = oCreateSlot.GetFacesFromExistingBody(oPartDoc)
                    oSelectionFace = oCreateSlot.getBlockFaceByName(vFaces, strSelectedSide)
                    oEntity = oSelectionFace
                    selSelected = oEntity.Select4(False, oSelData)
                    oEntity = Nothing
                    oPartDoc.InsertSketch2(True)

                End Try

                swSketch = oPartDoc.GetActiveSketch2()
                modelToSketchTransform1 = swSketch.ModelToSketchTransform

                ' A point is drawn at 0,0, and the sketch is closed so it becomes a feature that
                ' can be tagged and given zeroed material values.
                innerSketchPoint = oPartDoc.CreatePoint2(0, 0, 0)

                oPartDoc.InsertSketch2(True)

                sketchFeat = oPartDoc.Extension.GetLastFeatureAdded

                Dim toMaterial As Short

                For toMaterial = 0 To 8
                    m_strMaterial123(toMaterial) = 0
                Next
                sketchFeat.SetMaterialPropertyValues2(m_strMaterial123, swInConfigurationOpts_e.swAllConfiguration, "")

                ' The envelope sketch is tagged with the cavity ID under the EID prefix; failure
                ' aborts.
                If oCreateSlot.AddRefIDToFeature(sketchFeat, "EID-" + strComponentFootprintID + "-" + cavityStructure.PortApplicationName, strCavityId) = True Then
                Else
                    Return False
                End If

                oPartDoc.EditSketch()
                swSketch = oPartDoc.GetActiveSketch2()
                SkPoints = swSketch.GetSketchPoints
                ' The last point in the sketch is taken as the envelope origin and made coincident
                ' with the anchor before the envelope geometry is drawn.
                innerSketchPoint = SkPoints(UBound(SkPoints))

                selSelected = innerSketchPoint.Select4(False, oSelData)

                selSelected = lastSketchPoint.Select4(True, oSelData)

                oPartDoc.SketchAddConstraints("sgCOINCIDENT")
                oCreateSlot.CreateEnvelope(EnvelopDim, lastSketchPoint, strSelectedSide)
                oPartDoc.InsertSketch2(True)

                oPartDoc.ClearSelection2(True)
                ' The envelope sketch is rotated only for a nonzero footprint angle. For side C, π
                ' is removed again to offset the earlier addition.
                If Not FootPrintRotation = 0 Then
                    selSelected = sketchFeat.Select2(False, 0)
                    If strSelectedSide = "C" Then
                        oPartDoc.SketchModifyRotate(0, 0, angleRad - (180 * PI / 180))
                    Else
                        oPartDoc.SketchModifyRotate(0, 0, angleRad)
                    End If
                End If

            End If
        End If

        ' retVal was set True on entering the inclined branch, so reaching this line means every
        ' step succeeded.
        Return retVal
    End Function


#End Region


End Class
