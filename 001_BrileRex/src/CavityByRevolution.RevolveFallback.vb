Imports System.Text
Imports System.Runtime.InteropServices
Imports VESTCavityStructure985

Imports VESTReadCavityData985

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports MDTools.SWAPI

Partial Public Class CavityByRevolution

#Region "Create Rotational Cavity"


    ''' <summary>
    ''' Trying to create rotational cavitiy, assuming, Advance offset as zero
    ''' </summary>
    ''' <param name="oSelectionFace">Face selected by user, on which cavity to be inserted</param>
    ''' <param name="oSelectionPoint">Point selected by user over the face on which cavity to be inserted</param>
    ''' <param name="cavityStructure">Cavity structure object holding cavity definition</param>
    ''' <param name="strComponentFootprintID">Footprint Part number to which cavity is to be created</param>
    ''' <param name="Attname">Attributename to which cavity data to be stored</param>
    ''' <param name="oMathPt">MathPoint holding selected point colordinates</param>
    ''' <param name="oOffsetPlane">Home plane which is used to specify angle alpha of cavity</param>
    ''' <param name="oOffsetPlaneFeature">HomePlane feature</param>
    ''' <param name="oFaceNorm">paramater holding the face normal at user selected point</param>
    ''' <param name="oAxis">Just dommy param</param>
    ''' <param name="strPAN">Port applicatio name</param>
    ''' <param name="fCount">Count of a feature which is created in cavity body</param>
    ''' <param name="altFeature">Just dummy param</param>
    ''' <param name="oWorkPlaneFeature">WorkingPlane feature for cavity</param>
    ''' <param name="strFootPID">partnumber to be stored as an attribute</param>
    ''' <param name="bIsFootprint">Cmef command or cmtf command flag</param>
    ''' <param name="oCavityStructColl">Cavitystructures collection</param>
    ''' <param name="IsDataFromXML">Fatahs generator flag</param>
    ''' <param name="strFPcavitiesNames">Cavities name</param>
    ''' <param name="SketchName">Sketchname for cavity body sketch</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateIntoRevolveIfAdvancefailed(ByRef oSelectionFace As Face2,
                                                            ByRef oSelectionPoint As MathPoint,
                                                            ByRef cavityStructure As CCavityStructure,
                                                            ByRef strComponentFootprintID As String,
                                                            ByRef Attname As String,
                                                            ByRef oMathPt As MathPoint,
                                                            ByRef oOffsetPlane As RefPlane,
                                                            ByRef oOffsetPlaneFeature As Feature,
                                                            ByRef oFaceNorm As MathVector,
                                                            ByRef oAxis As SketchSegment,
                                                            ByVal strPAN As String,
                                                            ByRef fCount As Integer,
                                                            ByRef altFeature As [Feature],
                                                            ByRef oWorkPlaneFeature As Feature,
                                                            ByVal strFootPID As String,
                                                            ByVal bIsFootprint As Boolean,
                                                    Optional ByVal oCavityStructColl As CCavityStructs = Nothing,
                                               Optional ByRef IsDataFromXML As Boolean = False,
                                                Optional ByRef strFPcavitiesNames As Object = Nothing,
                                                Optional ByRef SketchName As String = "",
                                                Optional ByVal SuppressCavityFailureMsg As Boolean = False,
                                                Optional ByVal skipRebuild As Boolean = False) As Boolean


        '***********************************************************************************
        'This module will create conventional cavity profiles on the FAH decline face
        '    and brings the cavity are further an advance offset.
        '***********************************************************************************

        Dim myParameter As Dimension
        Dim myparamname As String
        Dim oPnt As SketchPoint
        Dim strPrevPointName As String
        Dim nExtStatus, nFeatureStatus As Integer
        Dim nState As Boolean
        Dim CavArr(2) As Double
        Dim Entitytmp As Entity
        Dim oFaceSketch As Sketch

        Dim newConvertedPt As MathPoint
        Dim DESDim As Dimension
        Dim angDim As Double 'footprint rotation and sketch rotation angle
        Dim pl3, pl4, pl1, pl2 As MathPoint
        Dim fpmovePnt As MathPoint


        Dim maxAng As Double

        ' For a sun cavity the offset plane distance is the summed depth of circle 0 and circle
        ' LSCircleNumber, less Free3 when it is filled in, or else less LSDepth. For example,
        ' depths 2 and 8 with LSDepth 3 give 7, converted by ChangeValueInInternalUnit. All other
        ' cavities use 0.
        If cavityStructure.IsSunCavity Then
            Dim lsDepth As Double = 0, LSCircleDep As Double = 0, cmefo As Double
            If MOrificePlug.evaluateCircleDia(cavityStructure.LSDepth) > 0 Then
                lsDepth = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.LSDepth), LengthUnit)
            Else
                lsDepth = 0
            End If
            cmefo = cavityStructure.LSCircleNumber
            LSCircleDep = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.Circle0Depth) + MOrificePlug.evaluateCircleDia(cavityStructure.GetCircleDepth(cmefo)), LengthUnit)
            If cavityStructure.Free3 <> "" Then
                maxAng = LSCircleDep - utility.ChangeValueInInternalUnit(cavityStructure.Free3, LengthUnit)
            Else
                maxAng = LSCircleDep - lsDepth
            End If
        Else
            maxAng = 0
        End If

        '****************************************************
        '    step 1 to create revolve profile using two lines.
        '****************************************************

        'Select the decline/fah face and create a sketch on that face
        'to which will be revolve cut.
        partDoc.ClearSelection2(True)
        Entitytmp = oSelectionFace
        nState = Entitytmp.Select4(False, swSelData)
        Entitytmp = Nothing
        partDoc.InsertSketch2(True)

        'Declare all sketch segments required for constructing the sketch
        Dim cirCenPt As SketchPoint
        Dim cirCenMathPt As MathPoint

        ' For footprint cavities oMathPt is used exactly as passed in. The caller must supply it
        ' already in the coordinates of this face sketch.
        If Not cavityStructure.IsFootPrint Then
            oFaceSketch = partDoc.GetActiveSketch2()
            Transform = oFaceSketch.ModelToSketchTransform()
            oMathPt = oSelectionPoint.MultiplyTransform(Transform)
        End If

        oPnt = partDoc.CreatePoint2(oMathPt.ArrayData(0), oMathPt.ArrayData(1), oMathPt.ArrayData(2))

        'Insert a sketch on the selected face(created above) and move the sketch
        'onto to the selected point of the face. Then select the sketch
        'and create a feature from the sketch. The feature created from sketch will
        'serve as placement sketch for the rotational cavity and so can be used to
        'locate the featuress for further cavity body construction. So adding RefID
        'for the sketch feature.
        partDoc.InsertSketch2(True)
        otempFeat = partDoc.Extension.GetLastFeatureAdded()
        altFeature = otempFeat
        nState = otempFeat.Select2(False, 0)
        SketchName = otempFeat.Name

        'Add ID to the feature to locate later. This ID is the placement sketch
        'to locate the remaining features of the feature
        If AddRefIDToFeature(otempFeat, "Cavity-ID-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName, cavityStructure.CavityID) = False Then
            Return False
        End If

        ' Selection was cleared after the placement sketch, and CreatePlaneAtOffset3 needs the
        ' face to be selected again.
        partDoc.ClearSelection2(True)
        Entitytmp = oSelectionFace
        nState = Entitytmp.Select4(False, swSelData)
        Entitytmp = Nothing

        'Create the offset plane on which to create cavity body sketch to
        'eventually revolve cut
        oOffsetPlane = partDoc.CreatePlaneAtOffset3(utility.ChangeValueInInternalUnit(0, LengthUnit), False, False)
        oOffsetPlaneFeature = partDoc.Extension.GetLastFeatureAdded()

        'Get the offset plane sketch placement (angle) dimension
        myParameter = oOffsetPlaneFeature.Parameter("D1")
        myparamname = myParameter.Name
        ' D1 is the offset distance of the plane, despite the name maxAng. SetSystemValue3 takes
        ' system units, which is why maxAng was converted earlier.
        myParameter.SetSystemValue3(maxAng, swSETValue_e.swSetValue_InThisConfiguration, "")
        myParameter = Nothing

        ' Add RefID to the created offset plane feature
        If AddRefIDToFeature(oOffsetPlaneFeature, "OFFSETPLANEID-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName, cavityStructure.CavityID) = False Then
            Return False
        End If

        oOffsetPlaneFeature.SetUIState(swUIStates_e.swIsHiddenInFeatureMgr, True)

        'Deselect the objects selected before offset plane creation
        partDoc.ClearSelection2(True)
        ' Exit Function here returns False, the Boolean default.
        If Not oOffsetPlaneFeature.Select2(False, 0) Then Exit Function

        partDoc.InsertSketch2(True)

        swSketch = partDoc.GetActiveSketch2()
        swSketchRelMan = swSketch.RelationManager
        Transform = swSketch.ModelToSketchTransform()
        oMathPt = oSelectionPoint.MultiplyTransform(Transform)

        'Create the center point of the cavity including cavity angle alpha
        'and insert the cavity sketch on the offset plane offset plane which 
        'was selected earlier. Now the cavity body sketch is placed on
        'the offset plane. Move the sketch to user selected point (oMathPt).
        cirCenPt = partDoc.CreatePoint2(0, 0, 0)
        partDoc.InsertSketch2(True)

        otempFeat = partDoc.Extension.GetLastFeatureAdded()
        otempFeat.Select2(False, 0)

        partDoc.SketchModifyTranslate(0, 0, oMathPt.ArrayData(0), oMathPt.ArrayData(1))

        Transform = swSketch.ModelToSketchTransform()
        Dim AxisProjected As String
        AxisProjected = AxisToProject(swSketch)

        Dim axisPoint As MathPoint
        ' Rotating the body sketch by PI is decided from the sign of a transformed test point and
        ' the face side from DecideFaceSide. For X the test point is one unit past the picked x;
        ' for Z it is (0, 0, 1). Axis "Y" gets no rotation.
        If AxisProjected = "X" Then
            CavArr(0) = oSelectionPoint.ArrayData(0) + 1
            CavArr(1) = 0
            CavArr(2) = 0
            axisPoint = swMathUtil.CreatePoint(CavArr)
            axisPoint = axisPoint.MultiplyTransform(Transform)

            If CommonFunctions.DecideFaceSide(oSelectionFace) = "F" Then
                If axisPoint.ArrayData(0) > 0 Then
                    otempFeat.Select2(False, 0)
                    partDoc.SketchModifyRotate(0, 0, PI)
                End If
            ElseIf axisPoint.ArrayData(0) < 0 Then
                otempFeat.Select2(False, 0)
                partDoc.SketchModifyRotate(0, 0, PI)
            End If
        ElseIf AxisProjected = "Y" Then
        ElseIf AxisProjected = "Z" Then
            CavArr(0) = 0
            CavArr(1) = 0
            CavArr(2) = 1
            axisPoint = swMathUtil.CreatePoint(CavArr)
            axisPoint = axisPoint.MultiplyTransform(Transform)

            If CommonFunctions.DecideFaceSide(oSelectionFace) = "E" Then
                If axisPoint.ArrayData(0) > 0 Then
                    otempFeat.Select2(False, 0)
                    partDoc.SketchModifyRotate(0, 0, PI)
                End If
            ElseIf axisPoint.ArrayData(0) < 0 Then
                otempFeat.Select2(False, 0)
                partDoc.SketchModifyRotate(0, 0, PI)
            End If
        End If

        axisPoint = Nothing

        'Open the cavity body sketch for modification
        partDoc.EditSketch()
        swSketch = partDoc.GetActiveSketch2()
        Transform = swSketch.ModelToSketchTransform()
        InvTransform = Transform.Inverse

        Dim cs As SketchPoint
        cs = cirCenPt
        ' Tying the body sketch centre to the placement point oPnt makes the cavity follow that
        ' point in the other sketch.
        swsketchrel = AddRelationOfType(cirCenPt, oPnt, swConstraintType_e.swConstraintType_COINCIDENT)

        CavArr(0) = cirCenPt.X
        CavArr(1) = cirCenPt.Y
        CavArr(2) = cirCenPt.Z

        cirCenMathPt = swMathUtil.CreatePoint(CavArr)
        cirCenMathPt = cirCenMathPt.MultiplyTransform(InvTransform)

        Dim cLine As SketchSegment
        Dim ca As Double
        Dim cb As Double

        Dim centerSketchPt As MathPoint = cirCenMathPt
        Dim cHMPtCurve As MathPoint
        cHMPtCurve = GetPointPerToFace(centerSketchPt, oFaceNorm, 1)

        ca = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.Circle0Dia), LengthUnit)  'Radius
        ' cb is 10 degrees, about 0.1745 rad. The starting lines are half of the evaluated
        ' Circle0Dia long, at 10, 100 and 70 degrees (cb + PI/3), with cCLine drawn horizontally.
        ' These are only the starting positions before relations and dimensions are added.
        cb = 10.0 * PI / 180 'Angle of line


        'Create a line on the cavity sketch 
        cLine = partDoc.CreateLine2(cirCenPt.X, cirCenPt.Y, 0, cirCenPt.X + ca * Math.Cos(cb) / 2, cirCenPt.Y + ca * Math.Sin(cb) / 2, 0)

        'Declare points 
        Dim SegSketchPt1 As SketchPoint = cLine.GetStartPoint2()
        Dim SegSketchPt2 As SketchPoint = cLine.GetEndPoint2()
        ' Each CreateDimensionNew call is retried, and if it still gives Nothing the function
        ' returns False. Any features, planes and sketches already made stay in the model.
        swDisplayDimension = CreateDimensionNew(SegSketchPt1, SegSketchPt2, (SegSketchPt1.X + SegSketchPt2.X) / 2, (SegSketchPt1.Y + SegSketchPt2.Y) / 2, 0.0, InvTransform, False)
        If IsNothing(swDisplayDimension) Then
            swDisplayDimension = CreateDimensionNew(SegSketchPt1, SegSketchPt2, (SegSketchPt1.X + SegSketchPt2.X) / 2, (SegSketchPt1.Y + SegSketchPt2.Y) / 2, 0.0, InvTransform, False)
        End If
        If IsNothing(swDisplayDimension) Then Return False


        'Make the line start point coincident with the sketch center point
        swsketchrel = AddRelationOfType(SegSketchPt1, cirCenPt, swConstraintType_e.swConstraintType_COINCIDENT)

        'Draw a line to sketch center point to construct a triangle for 
        'the cavity
        Dim cLine1 As SketchSegment = partDoc.CreateLine2(SegSketchPt1.X, SegSketchPt1.Y, 0, cirCenPt.X + ca * Math.Cos(PI / 2 + cb) / 2, cirCenPt.Y + ca * Math.Sin(PI / 2 + cb) / 2, 0)
        ' cCLine becomes a construction reference for the axis-parallel relation and the two angle
        ' dimensions. FPConLn carries the footprint rotation angle.
        Dim cCLine As SketchSegment = partDoc.CreateLine2(SegSketchPt1.X, SegSketchPt1.Y, 0, SegSketchPt2.X + ca / 2, SegSketchPt2.Y, 0)
        FPConLn = partDoc.CreateLine2(SegSketchPt1.X, SegSketchPt1.Y, 0, SegSketchPt1.X + ca * Math.Cos(cb + PI / 3) / 2, SegSketchPt1.Y + ca * Math.Sin(cb + PI / 3) / 2, 0)

        'Now the outer cavity is created and 3 dimension are created
        'Select the cavity lines and create 3 dimensions accordingly
        'and provide perpendiculr constraint to cavity axis

        SegSketchPt1 = cLine1.GetStartPoint2()
        SegSketchPt2 = cLine1.GetEndPoint2()

        swDisplayDimension = CreateDimensionNew(SegSketchPt1, SegSketchPt2, (SegSketchPt1.X + SegSketchPt2.X) / 2, (SegSketchPt1.Y + SegSketchPt2.Y) / 2, 0.0, InvTransform, False)
        If IsNothing(swDisplayDimension) Then
            swDisplayDimension = CreateDimensionNew(SegSketchPt1, SegSketchPt2, (SegSketchPt1.X + SegSketchPt2.X) / 2, (SegSketchPt1.Y + SegSketchPt2.Y) / 2, 0.0, InvTransform, False)
        End If
        If IsNothing(swDisplayDimension) Then Return False

        SegSketchPt1 = cCLine.GetStartPoint2()
        SegSketchPt2 = cCLine.GetEndPoint2()

        swDisplayDimension = CreateDimensionNew(SegSketchPt1, SegSketchPt2, (SegSketchPt1.X + SegSketchPt2.X) / 2, (SegSketchPt1.Y + SegSketchPt2.Y) / 2, 0.0, InvTransform, False)
        If IsNothing(swDisplayDimension) Then
            swDisplayDimension = CreateDimensionNew(SegSketchPt1, SegSketchPt2, (SegSketchPt1.X + SegSketchPt2.X) / 2, (SegSketchPt1.Y + SegSketchPt2.Y) / 2, 0.0, InvTransform, False)
        End If
        If IsNothing(swDisplayDimension) Then Return False

        SegSketchPt1 = FPConLn.GetStartPoint2()
        SegSketchPt2 = FPConLn.GetEndPoint2()

        swDisplayDimension = CreateDimensionNew(SegSketchPt1, SegSketchPt2, (SegSketchPt1.X + SegSketchPt2.X) / 2, (SegSketchPt1.Y + SegSketchPt2.Y) / 2, 0.0, InvTransform, False)
        If IsNothing(swDisplayDimension) Then
            swDisplayDimension = CreateDimensionNew(SegSketchPt1, SegSketchPt2, (SegSketchPt1.X + SegSketchPt2.X) / 2, (SegSketchPt1.Y + SegSketchPt2.Y) / 2, 0.0, InvTransform, False)
        End If
        If IsNothing(swDisplayDimension) Then Return False


        'Make this line a construction line, and add a relation so
        'the rotate dimension/angle can be made 0 to make it parallel
        'to model axis
        cCLine.ConstructionGeometry = True
        ' The construction line must be made parallel to the model axis picked by AxisToProject.
        ' Any other result is treated as bad model data and ends with False.
        If AxisProjected = "X" Then
            AddRelationOfType(XAxis, cCLine, swConstraintType_e.swConstraintType_PARALLEL)
        ElseIf AxisProjected = "Y" Then
            AddRelationOfType(YAxis, cCLine, swConstraintType_e.swConstraintType_PARALLEL)
        ElseIf AxisProjected = "Z" Then
            AddRelationOfType(ZAxis, cCLine, swConstraintType_e.swConstraintType_PARALLEL)
        Else
            If SuppressCavityFailureMsg = False Then
                MsgBox(resManager.GetString("ProblemWithModelData"), MsgBoxStyle.Critical, "MDTools")
            End If
            Return False
        End If

        ' Keeping cLine perpendicular to cLine1 lets the profile direction follow the axis line.
        AddRelationOfType(cLine, cLine1, swConstraintType_e.swConstraintType_PERPENDICULAR)

        SegSketchPt1 = cLine.GetEndPoint2
        SegSketchPt2 = cCLine.GetEndPoint2

        ' This angle between the construction line and cLine is the alpha parameter. Its name is
        ' kept for the attribute data, and its value is set to 0 so that cLine lies along the
        ' model axis.
        swDisplayDimension = CreateDimensionNew(cCLine, cLine, (SegSketchPt1.X + SegSketchPt2.X) / 2, (SegSketchPt1.Y + SegSketchPt2.Y) / 2, 0.0, InvTransform, False)
        If IsNothing(swDisplayDimension) Then
            swDisplayDimension = CreateDimensionNew(cCLine, cLine, (SegSketchPt1.X + SegSketchPt2.X) / 2, (SegSketchPt1.Y + SegSketchPt2.Y) / 2, 0.0, InvTransform, False)
        End If
        If IsNothing(swDisplayDimension) Then
            swDisplayDimension = CreateDimensionNew(cCLine, cLine, (SegSketchPt1.X + SegSketchPt2.X) / 2, (SegSketchPt1.Y + SegSketchPt2.Y) / 2, 0.0, InvTransform, False)
        End If
        If IsNothing(swDisplayDimension) Then Return False

        AngAlphaParameter = swDisplayDimension.GetDimension()
        strAngAlphaParamName = AngAlphaParameter.Name

        Dim c_dimension As Dimension
        c_dimension = swDisplayDimension.GetDimension
        DESDim = c_dimension
        ' DESDim and AngAlphaParameter both point to this angle dimension.
        DESDim.Value = 0

        SegSketchPt1 = cCLine.GetEndPoint2()
        SegSketchPt2 = FPConLn.GetEndPoint2()
        swDisplayDimension = CreateDimensionNew(cCLine, FPConLn, SegSketchPt1.X, (SegSketchPt1.Y + SegSketchPt2.Y) / 2, 0.0, InvTransform, False)
        If IsNothing(swDisplayDimension) Then
            swDisplayDimension = CreateDimensionNew(cCLine, FPConLn, SegSketchPt1.X, (SegSketchPt1.Y + SegSketchPt2.Y) / 2, 0.0, InvTransform, False)
        End If
        If IsNothing(swDisplayDimension) Then
            swDisplayDimension = CreateDimensionNew(cCLine, FPConLn, SegSketchPt1.X, (SegSketchPt1.Y + SegSketchPt2.Y) / 2, 0.0, InvTransform, False)
        End If
        If IsNothing(swDisplayDimension) Then Return False
        FPAngParam = swDisplayDimension.GetDimension()
        strFPConLn = FPAngParam.Name
        ' The footprint angle starts at 0 and is set to the footprint rotation further down.
        FPAngParam.Value = 0

        FootPrintRotation = MOrificePlug.evaluateCircleDia(cavityStructure.FPEnvelopeAngle)
        ' An empty or non-numeric footprint angle becomes 0. Negative values are wrapped into
        ' 0..360 and then converted to radians, so -90 becomes 270, which is about 4.712 rad.
        ' Values above 360 are kept as they are.
        If CStr(FootPrintRotation) = "" Then
            angDim = 0
        Else
            If IsNumeric(Trim(FootPrintRotation)) Then
                angDim = Trim(FootPrintRotation)
                If angDim <= 0 Then
                    Do While angDim < 0
                        angDim = angDim + 360
                    Loop
                End If
                angDim = angDim * PI / 180
            Else
                angDim = 0
            End If
        End If

        'Select the distance dimension that was just created above
        'and change the dimension value to footprint rotation (angDim)
        If FPAngParam.SetSystemValue3(angDim, swSETValue_e.swSetValue_InThisConfiguration, "") = 0 Then
        End If

        'Now select the cavtiy sketch points and create 4 points (pl1 - pl4)
        '
        '  |---------------------/
        '  | \  
        '  | _\_ |---------------------/
        '  |    |  
        '  |____|
        '

        'create the math points with selected data
        CavArr(0) = cLine1.GetStartPoint2.X
        CavArr(1) = cLine1.GetStartPoint2.Y
        CavArr(2) = cLine1.GetStartPoint2.Z
        pl2 = swMathUtil.CreatePoint(CavArr)
        pl2 = pl2.MultiplyTransform(InvTransform)

        CavArr(0) = cLine1.GetEndPoint2.X
        CavArr(1) = cLine1.GetEndPoint2.Y
        CavArr(2) = cLine1.GetEndPoint2.Z
        pl4 = swMathUtil.CreatePoint(CavArr)
        pl4 = pl4.MultiplyTransform(InvTransform)

        CavArr(0) = FPConLn.GetStartPoint2.X
        CavArr(1) = FPConLn.GetStartPoint2.Y
        CavArr(2) = FPConLn.GetStartPoint2.Z
        pl3 = swMathUtil.CreatePoint(CavArr)
        pl3 = pl3.MultiplyTransform(InvTransform)

        CavArr(0) = FPConLn.GetEndPoint2.X
        CavArr(1) = FPConLn.GetEndPoint2.Y
        CavArr(2) = FPConLn.GetEndPoint2.Z
        pl1 = swMathUtil.CreatePoint(CavArr)
        pl1 = pl1.MultiplyTransform(InvTransform)

        fpmovePnt = pl1
        newConvertedPt = pl3

        'Close the cavity sketch
        partDoc.InsertSketch2(True)

        'Create a feature from the placement sketch(oTempFeat - created above)
        Dim pFeat As Feature
        pFeat = Me.otempFeat

        If AddRefIDToFeature(otempFeat, "PLANEPLACEMENTSKETCH-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName, cavityStructure.CavityID) = False Then
            Return False
        End If

        'Direction vector (Y direction) of the placement sketch in model space
        Dim tMathTra As MathTransform
        Dim vndirMathPt As MathPoint
        Dim arrayVec() As Double = {0, 1, 0}
        vndirMathPt = swMathUtil.CreatePoint(arrayVec)

        tMathTra = pFeat.GetSpecificFeature2.ModelToSketchTransform
        vndirMathPt = vndirMathPt.MultiplyTransform(tMathTra.Inverse)

        'Select the cavity body sketch line
        nState = cLine1.Select4(False, swSelData)

        'select the offset plane again(This is the second offset plane)
        'and create another offset plane which is at an angle equal to footpring rotation(Angle dimension)
        nState = partDoc.Extension.SelectByID2(oOffsetPlaneFeature.Name, "PLANE", 0, 0, 0, True, 0, Nothing, 0)
        Dim oWorkPlane As RefPlane
        oWorkPlane = partDoc.CreatePlaneAtAngle3(PI / 2, False, False)
        oWorkPlaneFeature = partDoc.Extension.GetLastFeatureAdded()

        'Get Angle beta dimension from the work plane created above
        AngBetaDimension = oWorkPlaneFeature.Parameter("D1")
        strAngBetaParamName = AngBetaDimension.Name

        ' Add RefID to the created offset plane feature
        If AddRefIDToFeature(oWorkPlaneFeature, "WORKPLANEID-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName, cavityStructure.CavityID) = False Then
            Return False
        End If

        oWorkPlaneFeature.SetUIState(swUIStates_e.swIsHiddenInFeatureMgr, True)

        If oWorkPlaneFeature.Select2(False, 0) Then
            partDoc.InsertSketch2(True)
            swSketch = partDoc.GetActiveSketch2()
            Transform = swSketch.ModelToSketchTransform()

            'Move the cavity center point on to the sketch plane
            oMathPt = cirCenMathPt.MultiplyTransform(Transform)

            'Move the first two points of the profile into the offset plane
            'which got created at an angle equal to footpring rotation(Angle
            'dimension value). Create a vector out of the moved points.
            '
            '  \             /
            '   \          p2/
            '    p1   --   /
            '   / \       p3
            '  '-  /
            '     -
            '

            pl2 = pl2.MultiplyTransform(Transform)
            pl4 = pl4.MultiplyTransform(Transform)

            ' pl2 and pl4 are the ends of cLine1, already taken to model space and now into this
            ' work plane sketch. Their difference is the profile direction the new sketch must be
            ' rotated to follow.
            CavArr(0) = (pl4.ArrayData(0) - pl2.ArrayData(0))
            CavArr(1) = (pl4.ArrayData(1) - pl2.ArrayData(1))
            CavArr(2) = (pl4.ArrayData(2) - pl2.ArrayData(2))

            Dim swVector As MathVector
            swVector = swMathUtil.CreateVector(CavArr)
            swVector = swVector.Normalise
            ' Rounding to 7 digits keeps the ArcCos argument inside [-1, 1] when the normalised x
            ' component carries floating error just past 1 or -1.
            angDim = utility.ArcCos(Math.Round(swVector.ArrayData(0), 7))

            'This angle will be used to rotate the sketch of the
            'cavity body to again back to user selected point(oMathPt).
            If MOrificePlug.IsTendsToZero(Math.Round(utility.CosAngle(angDim), 5) - Math.Round(swVector.ArrayData(0), 5)) Then
            Else
                angDim = PI - angDim
            End If

            ' ArcCos only returns 0..PI, so a vector pointing below the sketch x axis needs the
            ' reflex angle. For example, vector (0, -1) gives ArcCos(0) = PI/2, but sin(PI/2) = 1
            ' does not match -1, so angDim becomes 2*PI - PI/2 = 3*PI/2.
            If MOrificePlug.IsTendsToZero(Math.Round(utility.SinAngle(angDim), 5) - Math.Round(swVector.ArrayData(1), 5)) Then
            Else
                angDim = (2 * PI) - angDim
            End If

            Dim ln1MidPt As SketchPoint
            ln1MidPt = partDoc.CreatePoint2(0, 0, 0)

            'Insert the sketch on the offset plane﴾with angle alpha created earlier﴿.
            'Move the cavity body sketch to oMathPt (user selected point on face)
            Dim pnt_Vector As MathPoint

            CavArr(0) = 0
            CavArr(1) = 1
            CavArr(2) = 0
            pnt_Vector = swMathUtil.CreatePoint(CavArr)

            partDoc.InsertSketch2(True)
            otempFeat = partDoc.Extension.GetLastFeatureAdded()
            nState = otempFeat.Select2(False, 0)
            partDoc.SketchModifyTranslate(0, 0, oMathPt.ArrayData(0), oMathPt.ArrayData(1))

            ' Orient the sketch in the eVeDirection vector direction (Y-Direction)
            ' Need to represent the inDirection in the sketch's coordinate space
            If angDim = 0 Then
                ' we are rotating at a zero angle so either 
                ' We are already in the correct direction
                ' or we are in the completely opposite direction
                If MOrificePlug.IsTendsToZero(Math.Round(swVector.ArrayData(0), 5) - 1) Then
                    ' we must be in the correct orientation at the moment
                Else
                    ' we are in the opposite direction - we CAN swap a plane at zero degrees from XY like this
                    partDoc.SketchModifyFlip(1)
                End If
            Else
                partDoc.SketchModifyRotate(0, 0, angDim)
            End If

            swSketch = otempFeat.GetSpecificFeature2()
            Transform = swSketch.ModelToSketchTransform()

            'Move the projected point into the sketch space.
            cHMPtCurve = cHMPtCurve.MultiplyTransform(Transform)
            If IsPointsEqual(cHMPtCurve, pnt_Vector) Then
            Else
            End If
            nState = otempFeat.Select2(False, 0)
            partDoc.EditSketch()

            'Create cavity body sketch according to its definition﴾Diameters,Radius,Depths etc.﴿ 
            If CreateCavityWithParam(cavityStructure, cirCenPt, oAxis, cLine1) = False Then Return False

        Else
            If SuppressCavityFailureMsg = False Then
                MsgBox(resManager.GetString("WorkPlaneDoesNotExist"), MsgBoxStyle.Critical, "MDTools")
            End If

            Return False
        End If

        'The below is revolve failed block
        '*********************************
        'Select the cavity body sketch and create an feature from it and the created
        'feature will be displayed in feature manager design tree.
        otempFeat = partDoc.Extension.GetLastFeatureAdded()
        strPrevPointName = otempFeat.Name

        swSketch = otempFeat.GetSpecificFeature2()

        ' Only a zero result from CheckFeatureUse goes on to the revolve cut. Any other result
        ' shows a message unless suppressed and returns False.
        If swSketch.CheckFeatureUse(13, nExtStatus, nFeatureStatus) = 0 Then

            swfeatmngr = partDoc.FeatureManager

            partDoc.ClearSelection2(True)
            ' With failed feature creation allowed, a cut that does not rebuild can still be
            ' created. A Nothing result here means no feature was made at all.
            swApp.AllowFailedFeatureCreation(True)
            swSelMgr.EnableContourSelection = True

            'Select the cavity body sketch with contoursekectionenabled
            nState = partDoc.Extension.SelectByID2(strPrevPointName, "SKETCH", 0, 0, 0, False, 0, Nothing, swSelectOption_e.swSelectOptionDefault)

            swSelMgr.EnableContourSelection = False

            ' Line1 of the body sketch is appended with mark 4 as the second selection used by the
            ' revolve cut.
            nState = partDoc.Extension.SelectByID2("Line1@" & strPrevPointName, "EXTSKETCHSEGMENT", 0, 0, 0, True, 4, Nothing, swSelectOption_e.swSelectOptionDefault)

            'create revolve cut feature using selected sketch and lines
            oRevfeature = swfeatmngr.FeatureRevolveCut(2 * PI, False, 0, 0, 0, True, True)

            If oRevfeature Is Nothing Then
                swApp.AllowFailedFeatureCreation(False)
                If SuppressCavityFailureMsg = False Then
                    MsgBox(resManager.GetString("UnableToCreateCavity") & vbNewLine & resManager.GetString("CavityMayBeLyingOutsideManifoldBlock"), MsgBoxStyle.Critical, "MDTools")
                End If

                Return False
            End If

            '************************************
            '      update the feature status
            '************************************ 
            swApp.AllowFailedFeatureCreation(False)
        Else
            If SuppressCavityFailureMsg = False Then
                MsgBox(resManager.GetString("SketchIsNotFitForThisFeature"), MsgBoxStyle.Critical, "MDTools")
            End If

            Return False
        End If

        '*********************************
        'name cavity body
        '*********************************        
        strPAN = cavityStructure.PortApplicationName
        If strPAN.Trim = String.Empty Then
            strPAN = CommonFunctions.UCaseN(cavityStructure.CavityType)
        End If

        If Not NameCavity(strComponentFootprintID, strPAN, oRevfeature, IsDataFromXML) Then
            If SuppressCavityFailureMsg = False Then
                MsgBox(resManager.GetString("ErrorWhileNamingTheCavityFeature"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
            End If

            Return False
        End If

        ' Beta 0 leaves the work plane at 90 degrees. Otherwise the plane angle becomes 90 minus
        ' beta, so beta 30 gives 60.
        If Not cavityStructure.AngleBeta = 0 Then AngBetaDimension.Value = 90 - cavityStructure.AngleBeta

        '***********************
        ' Store DATA of the above modeled cavity directly to this module by
        ' directly passing the cavityStructure,structure object.
        '
        Dim CavityAttribute As AttributeDef

        CavityAttribute = swApp.DefineAttribute("MDToolsS / WCCavityAttributes6_1")
        Dim i1 As Short
        Dim newAttName As String


        i1 = 1
        newAttName = Attname

        ' Candidate names are always built from the original Attname, never from the previous
        ' candidate. So if "Cav" and "Cav-1" are taken, the next tries are "Cav-2" and so on.
        ' Names are checked against feature names.
        Do While partDoc.FeatureManager.IsNameUsed(swNameType_e.swFeatureName, newAttName) = True
            newAttName = Attname & "-" & i1
            i1 = i1 + 1
        Loop

        Attname = newAttName


        Dim Attr As Attribute
        Dim Parameter As Parameter


        Attr = CavityAttribute.CreateInstance5(partDoc, oRevfeature, Attname, 1, 1)

        ' When no attribute instance could be made, the attribute definition is filled from the
        ' cavity structure and the instance is created again.
        If Attr Is Nothing Then
            EnumAndConst.CreateAttributeFromCavityStructNew(cavityStructure, CavityAttribute)
            Attr = CavityAttribute.CreateInstance5(partDoc, oRevfeature, Attname, 1, 1)
            ' A failure to write the data only shows a message, and the function still goes on and
            ' returns True.
            If EnumAndConst.AddAttributeFromCavityStruct(cavityStructure, oParametersName, Attr, strFootPID, strAngAlphaParamName, strAngBetaParamName, myparamname, strFPConLn, oPortDimParametersName, bIsFootprint) = False Then
                If SuppressCavityFailureMsg = False Then
                    MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                End If
            End If
        Else
            Parameter = Attr.GetParameter("CavityID")
            ' An existing instance without a CavityID parameter is deleted and rebuilt. One that
            ' has CavityID gets the cavity data written to it.
            If Parameter Is Nothing Then
                nState = Attr.Delete(True)
                EnumAndConst.CreateAttributeFromCavityStructNew(cavityStructure, CavityAttribute)

                Attr = CavityAttribute.CreateInstance5(partDoc, oRevfeature, Attname, 1, 1)
                If EnumAndConst.AddAttributeFromCavityStruct(cavityStructure, oParametersName, Attr, strFootPID, strAngAlphaParamName, strAngBetaParamName, myparamname, strFPConLn, oPortDimParametersName, bIsFootprint) = False Then
                    If SuppressCavityFailureMsg = False Then
                        MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                    End If
                End If
            ElseIf EnumAndConst.AddAttributeFromCavityStruct(cavityStructure, oParametersName, Attr, strFootPID, strAngAlphaParamName, strAngBetaParamName, myparamname, strFPConLn, oPortDimParametersName, bIsFootprint) = False Then
                If SuppressCavityFailureMsg = False Then
                    MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                End If
            End If
        End If

        Attr = Nothing
        CavityAttribute = Nothing

        '***********************
        'end
        '******************************************************************


        '************************************************
        'Step 5 find and store head point in part file
        '************************************************

        'Calculate the cavity coordinates in part space(cavityHeadPnt)
        'First get the model to sketch transform, then inverse the transform
        Transform = swSketch.ModelToSketchTransform()
        ' swSketch still refers to the body sketch taken before the cut, and its inverse transform
        ' brings cirCenPt into model space.
        Transform = Transform.Inverse

        CavArr(0) = cirCenPt.X
        CavArr(1) = cirCenPt.Y
        CavArr(2) = cirCenPt.Z
        Dim cavityHeadPnt As MathPoint
        cavityHeadPnt = swMathUtil.CreatePoint(CavArr)
        cavityHeadPnt = cavityHeadPnt.MultiplyTransform(Transform)

        Dim axisVec As MathVector = Nothing

        'Get the cavity axis in model space
        GetCavityAxis(oAxis, axisVec, Transform)

        'Set the cavity axis vector and center point to the cavity structure object
        cavityStructure.SetCavityAxis(axisVec)
        cavityStructure.SetCavityCenterModelCord(cavityHeadPnt)

        '************************************************
        'Coloring the cavity based on the colors settings
        '************************************************

        If IsCallFromConvert = False Then
            Dim sColor = New VESTColorCavity985.Coloring(swApp, partDoc, LengthUnit)
            If sColor.ColorCavityWithCavityObject(oRevfeature, "", Nothing, Nothing, True) Then
            End If
            sColor = Nothing
        End If

        'Hide the created offset planes and the placement sketch.

        parentFeature = oRevfeature 'Assign oRevfeature to parentFeature to access at the function;"GetConfigUsingOffsetPlane"

        ' The offset plane starts a new selection and the work plane is appended, so one
        ' BlankRefGeom hides both. The placement sketch is blanked on its own.
        nState = oOffsetPlaneFeature.Select2(False, 0)

        nState = oWorkPlaneFeature.Select2(True, 0)
        partDoc.BlankRefGeom()

        nState = pFeat.Select2(False, 0)
        partDoc.BlankSketch()

        'Step 7.2: Angle alpha read & set
        Dim cavData As VESTReadCavityData985.Extensions.classes.CavityData

        cavData = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, parentFeature, partDoc, LengthUnit)

        ' Alpha is written only when it is not 0 after rounding to one decimal, so 0.04 is skipped
        ' and 0.2 is stored.
        If Not Math.Round(cavityStructure.AngleAlpha, 1) = 0 Then
            'Set the angle alpha value from CCavityStructure to the parent vessel custom property
            cavData.AngleAlpha = cavityStructure.AngleAlpha
        End If
        cavData = Nothing

        'When vessel is converted in one solid body into block and cavities, revolve cut features
        'has to be filterd and separated out into different feature based 
        'on the shape (lines,circle, revolve cut etc.). So that cavityobjectmapping
        'is done only for conventioanl cavities.
        'So we need to add the current cavityrevolveCut into the featurecollection variable
        'so that this feature is also filtered and put into respective revolvecollection.
        ReDim Preserve featureColl(fCount)
        featureColl(fCount) = oRevfeature
        fCount = fCount + 1

        DESDim = Nothing

        Return True

    End Function


#End Region


End Class
