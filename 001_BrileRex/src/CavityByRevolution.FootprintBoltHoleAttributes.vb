' Tags the faces of a bolt-hole group feature with attribute instances that carry hole data, and
' provides helpers that read a cavity feature's sketch, flip a plane, forward cavity rebuild calls
' and build a rotation transform. AddAttributesForFPBHs finds circular edges on the feature's
' faces and maps each circle centre into sketch space. It then matches that centre against sketch
' points resolved from persistent IDs, and on a match writes the colon-separated key fields,
' footprint ID, cavity version and joined persistent ID into the attribute's parameters. It relies
' on the class fields partDoc, swApp, swMathUtil, swSketch and Transform being set before the
' call, and it resets the shared attribute fields oSkAttSets, oSkAtt and oSkParam to Nothing when
' it ends. Most other members either forward to CreateCavityWithParamHole, CopyCavity or
' PopulateFPDataNew, or search the sketch of the second sub-feature of a cavity feature.
Option Strict Off
Option Explicit On

Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985
Imports IxmeMex.IxmeMex
Imports VESTReadCavityData985.VESTReadCavityData985
Imports Vestlocalization
Imports VelviNex.VelviNex
Imports VESTColorCavity985.VESTColorCavity985
Imports VESTAssyEnvelope985.VESTAssyEnvelope985
Imports VESTEmbossText985.VESTEmbossText985
Imports FenleVio.FenleVio
Imports VESTORingGroove985.VESTORingGroove985
Imports VESTVirtualFeature985.VESTVirtualFeature985
Imports VESTCavityGraphics985.CavityGraphics
Imports CavityXSectionControl985.VESTCavityXSectionControl985
Imports VESTNetColor985.VESTColorClass985
Imports VESTCavityBrowser985.VESTCavityBrowser985
Imports VESTMDToolsSettings985.VESTMDSettingsForm985
Imports VESTDrc985.VESTDRCLib985
Imports VESTSelect985.VESTEntitySelect985
Imports RalvoDor.VESTCheckCavityLibrary985


Partial Public Class CavityByRevolution


    ''' <summary>
    ''' Each entry in PersistantIDColl maps a colon-separated key to a persistent reference of a
    ''' sketch point. The key needs at least six parts: cavity ID, port application name, machining
    ''' ID, X dim, Y dim and dimension flag. A face is tagged at most once, with the first of its
    ''' circles whose centre lands on one of those points.
    ''' </summary>
    Public Sub AddAttributesForFPBHs(ByRef otempFeat As SolidWorks.Interop.sldworks.Feature, ByRef Sketch As SolidWorks.Interop.sldworks.Sketch, ByRef PersistantIDColl As Dictionary(Of String, Object), ByRef FPID As String, ByRef CavityVersion As String, ByRef Face As String)


        Dim status As Boolean
        Dim sName As String
        Dim arr(2) As Double
        ' k is the running suffix for attribute names, and it persists across every face and match
        ' in one call.
        Dim k As Integer = 0
        Dim vArr As Object
        Dim val1 As Object
        Dim oFace As SolidWorks.Interop.sldworks.Face2
        Dim oEdge As SolidWorks.Interop.sldworks.Edge
        Dim oCircleCurve As SolidWorks.Interop.sldworks.Curve
        Dim vCenterPt As Object
        Dim oRefFp As SolidWorks.Interop.sldworks.Feature
        Dim sAttName As String


        vArr = otempFeat.GetFaces


        For Each val1 In vArr


            oFace = CType(val1, SolidWorks.Interop.sldworks.Face2)

            ' Faces whose owning feature has the same base name as otempFeat are skipped; the base
            ' name is the name with its last 9 characters (the length of "BHGroup" plus 2)
            ' removed. For example, "P5-BHGroup-3" and "p5-BHGroup-7" both reduce to "P5-" and are
            ' skipped, while "Fillet1" reduces to "" and is processed. Any two names of 9
            ' characters or fewer both reduce to "" and therefore also match.
            If Left(CType(oFace.GetFeature, Object).Name, Math.Max(0, Len(CType(oFace.GetFeature, Object).Name) - (Len(System.Convert.ToString("BHGroup")) + 2))).Trim.ToUpper = Left(otempFeat.Name, Math.Max(0, Len(otempFeat.Name) - (Len(System.Convert.ToString("BHGroup")) + 2))).Trim.ToUpper Then

            Else

                ' An exception anywhere inside this block is swallowed and ends work on the
                ' current face only. This covers a reference that does not resolve to a
                ' SketchPoint, and a key with fewer than six parts.
                Try

                    For Each oEdge In oFace.GetEdges

                        oCircleCurve = oEdge.GetCurve
                        If oCircleCurve Is Nothing OrElse Not oCircleCurve.IsCircle Then
                            Continue For
                        End If
                        ' CircleParams begins with the circle centre in model space; only those
                        ' first three values are used.
                        vCenterPt = oCircleCurve.CircleParams

                        arr(0) = vCenterPt(0)
                        arr(1) = vCenterPt(1)
                        arr(2) = vCenterPt(2)

                        Dim MPoint As SolidWorks.Interop.sldworks.MathPoint
                        MPoint = swMathUtil.CreatePoint(arr)

                        'Get transform matrix
                        Transform = swSketch.ModelToSketchTransform
                        Dim outMPoint As SolidWorks.Interop.sldworks.MathPoint

                        ' The centre is moved into the sketch's coordinate system so that it can
                        ' be compared with the sketch point's X and Y.
                        outMPoint = MPoint.MultiplyTransform(Transform)


                        For Each PID In PersistantIDColl

                            Dim oPoint As [Object] = partDoc.Extension.GetObjectByPersistReference3(PID.Value, Nothing)
                            Dim sp As SolidWorks.Interop.sldworks.SketchPoint = CType(oPoint, SolidWorks.Interop.sldworks.SketchPoint)

                            ' Only X and Y are compared, so a centre that is offset from the
                            ' sketch plane along its normal still matches.
                            If (MOrificePlug.IsTendsToZero(outMPoint.ArrayData(0) - sp.X) And MOrificePlug.IsTendsToZero(outMPoint.ArrayData(1) - sp.Y)) Then

                                Dim oFeature As SolidWorks.Interop.sldworks.Entity = CType(oFace, SolidWorks.Interop.sldworks.Entity)

                                ' Parts 0 to 5 of this key feed the HoleCavityID,
                                ' PortApplicationName, HoleMachiningID, CavityXDim, CavityYDim and
                                ' IsDimensionFromThisCavity parameters.
                                Dim sString() As String = PID.Key.Split(":")


                                ' The face must be selected before attribute instance creation on
                                ' it.
                                If oFeature.Select2(False, 0) Then

                                    sName = "MDToolsGroupBH1" & "-" & sString(0)

                                    ' On the first match only, the suffix 1 is appended and k
                                    ' moves to 2. For key "A:...", the name becomes
                                    ' "MDToolsGroupBH1-A-1". On later matches sAttName still holds
                                    ' the previous name, so if that name is taken the loop builds
                                    ' "MDToolsGroupBH1-B-2", then "-3", and so on.
                                    If k = 0 Then
                                        k = 1
                                        sName = sName & "-" & k
                                        k += 1
                                        sAttName = sName
                                    End If

                                    While (partDoc.FeatureManager.IsNameUsed(1, sAttName))
                                        sAttName = sName & "-" & k
                                        k += 1
                                    End While
                                    sName = sAttName


                                    ' oRefFp is not assigned in this method, so this definition
                                    ' check runs for every match.
                                    If oRefFp Is Nothing Then
                                        oSkAttSets = swApp.DefineAttribute("MDToolsGroupBH1")

                                        ' A Nothing result means the attribute definition has no
                                        ' registered parameters yet. The parameter list is then
                                        ' added and registered, and the instance is created
                                        ' further down.
                                        oSkAtt = oSkAttSets.CreateInstance5(partDoc, oFeature, sName, 1, swInConfigurationOpts_e.swThisConfiguration)

                                        If oSkAtt Is Nothing Then
                                            status = oSkAttSets.AddParameter("HoleCavityID", swParamType_e.swParamTypeString, 0, 0)
                                            status = oSkAttSets.AddParameter("PortApplicationName", swParamType_e.swParamTypeString, 0, 0)
                                            status = oSkAttSets.AddParameter("HoleFootprintID", swParamType_e.swParamTypeString, 0, 0)
                                            status = oSkAttSets.AddParameter("CavityVersion", swParamType_e.swParamTypeString, 0, 0)
                                            status = oSkAttSets.AddParameter("PersistentID", swParamType_e.swParamTypeString, 0, 0)
                                            status = oSkAttSets.AddParameter("HoleMachiningID", swParamType_e.swParamTypeString, 0, 0)
                                            status = oSkAttSets.AddParameter("CavityXDim", swParamType_e.swParamTypeString, 0, 0)
                                            status = oSkAttSets.AddParameter("CavityYDim", swParamType_e.swParamTypeString, 0, 0)
                                            status = oSkAttSets.AddParameter("IsDimensionFromThisCavity", swParamType_e.swParamTypeString, 0, 0)
                                            status = oSkAttSets.AddParameter("Free", swParamType_e.swParamTypeString, 0, 0)

                                            status = oSkAttSets.Register()
                                        Else
                                            oSkParam = CType(oSkAtt.GetParameter("HoleCavityID"), SolidWorks.Interop.sldworks.Parameter)
                                            ' An existing instance that lacks HoleCavityID is
                                            ' deleted, and its definition is given the full
                                            ' parameter list again, so that the later writes find
                                            ' every parameter.
                                            If oSkParam Is Nothing Then
                                                status = oSkAtt.Delete(True)
                                                oSkAtt = Nothing
                                                status = oSkAttSets.AddParameter("HoleCavityID", swParamType_e.swParamTypeString, 0, 0)
                                                status = oSkAttSets.AddParameter("PortApplicationName", swParamType_e.swParamTypeString, 0, 0)
                                                status = oSkAttSets.AddParameter("HoleFootprintID", swParamType_e.swParamTypeString, 0, 0)
                                                status = oSkAttSets.AddParameter("CavityVersion", swParamType_e.swParamTypeString, 0, 0)
                                                status = oSkAttSets.AddParameter("PersistentID", swParamType_e.swParamTypeString, 0, 0)
                                                status = oSkAttSets.AddParameter("HoleMachiningID", swParamType_e.swParamTypeString, 0, 0)
                                                status = oSkAttSets.AddParameter("CavityXDim", swParamType_e.swParamTypeString, 0, 0)
                                                status = oSkAttSets.AddParameter("CavityYDim", swParamType_e.swParamTypeString, 0, 0)
                                                status = oSkAttSets.AddParameter("IsDimensionFromThisCavity", swParamType_e.swParamTypeString, 0, 0)
                                                status = oSkAttSets.AddParameter("Free", swParamType_e.swParamTypeString, 0, 0)

                                                status = oSkAttSets.Register()
                                            End If
                                        End If
                                    End If


                                    ' Created here when no valid instance exists yet, so the
                                    ' writes below go to a valid instance.
                                    If oSkAtt Is Nothing Then
                                        oSkAtt = oSkAttSets.CreateInstance5(partDoc, oFeature, sName, 1, swInConfigurationOpts_e.swThisConfiguration)
                                    End If


                                    oSkParam = CType(oSkAtt.GetParameter("HoleCavityID"), SolidWorks.Interop.sldworks.Parameter)
                                    ' Every value is written for all configurations, even though
                                    ' the instance was created for this configuration only.
                                    status = oSkParam.SetStringValue2((sString(0)), swInConfigurationOpts_e.swAllConfiguration, "")


                                    oSkParam = CType(oSkAtt.GetParameter("PortApplicationName"), SolidWorks.Interop.sldworks.Parameter)
                                    status = oSkParam.SetStringValue2((sString(1)), swInConfigurationOpts_e.swAllConfiguration, "")

                                    oSkParam = CType(oSkAtt.GetParameter("HoleFootprintID"), SolidWorks.Interop.sldworks.Parameter)
                                    status = oSkParam.SetStringValue2(FPID, swInConfigurationOpts_e.swAllConfiguration, "")

                                    oSkParam = CType(oSkAtt.GetParameter("CavityVersion"), SolidWorks.Interop.sldworks.Parameter)
                                    status = oSkParam.SetStringValue2(CavityVersion, swInConfigurationOpts_e.swAllConfiguration, "")

                                    oSkParam = CType(oSkAtt.GetParameter("PersistentID"), SolidWorks.Interop.sldworks.Parameter)
                                    ' The persistent reference is saved as its elements joined by
                                    ' colons, for example "12:34:56".
                                    status = oSkParam.SetStringValue2((StorePersistantIDObjectValuesToString(PID.Value)), swInConfigurationOpts_e.swAllConfiguration, "")

                                    oSkParam = CType(oSkAtt.GetParameter("HoleMachiningID"), SolidWorks.Interop.sldworks.Parameter)
                                    status = oSkParam.SetStringValue2((sString(2)), swInConfigurationOpts_e.swAllConfiguration, "")

                                    oSkParam = CType(oSkAtt.GetParameter("CavityXDim"), SolidWorks.Interop.sldworks.Parameter)
                                    status = oSkParam.SetStringValue2((sString(3)), swInConfigurationOpts_e.swAllConfiguration, "")

                                    oSkParam = CType(oSkAtt.GetParameter("CavityYDim"), SolidWorks.Interop.sldworks.Parameter)
                                    status = oSkParam.SetStringValue2((sString(4)), swInConfigurationOpts_e.swAllConfiguration, "")

                                    oSkParam = CType(oSkAtt.GetParameter("IsDimensionFromThisCavity"), SolidWorks.Interop.sldworks.Parameter)
                                    status = oSkParam.SetStringValue2((sString(5)), swInConfigurationOpts_e.swAllConfiguration, "")

                                    oSkParam = CType(oSkAtt.GetParameter("Free"), SolidWorks.Interop.sldworks.Parameter)
                                    ' "Free" is always written as an empty string.
                                    status = oSkParam.SetStringValue2(("" & ""), swInConfigurationOpts_e.swAllConfiguration, "")

                                End If

                                ' The selection is cleared whether or not Select2 succeeded, so no
                                ' selection carries over to the next face.
                                partDoc.ClearSelection2(True)

                                ' The jump leaves both the point loop and the edge loop, so the
                                ' next face is processed.
                                GoTo ContinueCircleLoop

                            End If

                        Next

                    Next
ContinueCircleLoop:

                Catch ex As Exception

                End Try

            End If

        Next

        ' Setting these variables and the shared attribute fields to Nothing means that a later
        ' call never reuses an instance from this run.
        vArr = Nothing
        val1 = Nothing
        arr = Nothing
        oFace = Nothing
        oEdge = Nothing
        oCircleCurve = Nothing
        oCircleCurve = Nothing
        oSkAttSets = Nothing
        oSkAtt = Nothing
        oSkParam = Nothing
        oRefFp = Nothing

    End Sub


    ''' <summary>
    ''' Joins the elements of Val from index 0 to its upper bound with ":" between them. Leading
    ''' empty elements add no separator, because the check tests whether the result is still empty:
    ''' {"", 5, 7} gives "5:7". Val must be an array, or UBound throws.
    ''' </summary>
    Public Function StorePersistantIDObjectValuesToString(ByRef Val As Object) As String

        Dim sPersistantID As String = ""

        For ik As Integer = 0 To UBound(Val, 1)

            If sPersistantID = "" Then
                sPersistantID = sPersistantID & Val(ik)
            Else
                sPersistantID = sPersistantID & ":" & Val(ik)
            End If


        Next

        StorePersistantIDObjectValuesToString = sPersistantID

    End Function


    ''' <summary>
    ''' Searches the sketch of the parent feature's second sub-feature, and stores the first
    ''' construction segment found in oCylinderAxis. The function returns True whenever
    ''' oCylinderAxis is not Nothing afterwards, which includes a value the caller passed in;
    ''' otherwise it returns the default False.
    ''' </summary>
    Public Function GetCavityAxisForAdvHole(ByRef oApp As SolidWorks.Interop.sldworks.SldWorks, ByVal oParentFeat As SolidWorks.Interop.sldworks.Feature, ByRef oCylinderAxis As Object) As Boolean

        Dim oSubFeature As SolidWorks.Interop.sldworks.Feature
        Dim oSubFeatureSketch As SolidWorks.Interop.sldworks.Sketch

        Dim swSketchSeg As SolidWorks.Interop.sldworks.SketchSegment

        ' A failure here or on the next line is outside the Try, so it reaches the caller.
        oSubFeature = oParentFeat.GetFirstSubFeature().GetNextSubFeature()

        oSubFeatureSketch = oSubFeature.GetSpecificFeature

        Try

            For Each swSketchSeg In oSubFeatureSketch.GetSketchSegments()

                ' A segment that throws while being checked is skipped, and the search goes on to
                ' the next segment.
                Try
                    If swSketchSeg.ConstructionGeometry = True Then
                        oCylinderAxis = swSketchSeg
                        Exit For
                    End If
                Catch ex As Exception

                End Try



            Next

        Catch ex As Exception

        End Try

        If Not oCylinderAxis Is Nothing Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' Selects RefPlane, then runs command 3113 on that selection. The result reflects only
    ''' RunCommand, because it overwrites the Select2 outcome.
    ''' </summary>
    Public Function FlipPlaneNormal(ByVal swApp As SolidWorks.Interop.sldworks.SldWorks, ByVal RefPlane As SolidWorks.Interop.sldworks.Feature) As Boolean


        FlipPlaneNormal = RefPlane.Select2(False, 0)

        FlipPlaneNormal = swApp.RunCommand(3113, "")

    End Function

    ''' <summary>
    ''' IsFeatureFailedCutOrCopy takes the value of IsFeatureFailedCCR only for the duration of the
    ''' CopyCavity call. The reset to False runs only when CopyCavity returns normally.
    ''' </summary>
    Public Sub ReCreateCavityForInclination(ByVal swapp As SolidWorks.Interop.sldworks.SldWorks, ByVal partDoc As SolidWorks.Interop.sldworks.ModelDoc2, _
                                            ByVal oCav As Object, _
                                            ByVal oPointToInsert As SolidWorks.Interop.sldworks.MathPoint, _
                                            ByVal oFaceToInsert As SolidWorks.Interop.sldworks.Face2, _
                                            ByVal LengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e, ByVal oCavityStruct As CCavityStructure, ByVal oCavityStructureColl As CCavityStructs)

        IsFeatureFailedCutOrCopy = Me.IsFeatureFailedCCR


        CopyCavity(swapp, partDoc, oCav, oPointToInsert, oFaceToInsert, LengthUnit, "", True, oCavityStruct, oCavityStructureColl, True)

        IsFeatureFailedCutOrCopy = False

    End Sub


    ''' <summary>
    ''' IncludeParent and IsChangeGuid are not passed on; False is given for both flags of
    ''' PopulateFPDataNew.
    ''' </summary>
    Public Sub PopulateFPDataNewForInclination(ByVal swApp As SolidWorks.Interop.sldworks.SldWorks, ByVal partDoc As SolidWorks.Interop.sldworks.ModelDoc2, ByVal oCavity As Object, _
    ByRef oCavityStructColl As CCavityStructs, ByVal LengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e, Optional ByVal IncludeParent As Boolean = True, Optional ByVal IsChangeGuid As Boolean = False)


        PopulateFPDataNew(swApp, partDoc, oCavity, oCavityStructColl, LengthUnit, False, False)

    End Sub


    ''' <summary>
    ''' Looks in the second sub-feature's sketch for the first segment that has a relation of type
    ''' 5, and returns that segment in oCenterLine. The result is True if one was found and the
    ''' default False otherwise. A failure while searching leaves oCenterLine as Nothing.
    ''' </summary>
    Public Function GetCavityCenterPoint(ByRef oApp As SolidWorks.Interop.sldworks.SldWorks, ByVal oParentFeat As SolidWorks.Interop.sldworks.Feature, ByRef oCenterLine As Object) As Boolean

        Dim oSubFeature As SolidWorks.Interop.sldworks.Feature
        Dim oSubFeatureSketch As SolidWorks.Interop.sldworks.Sketch

        Dim swSketchRelation As SolidWorks.Interop.sldworks.SketchRelation
        Dim bRet As Boolean
        Dim swConstRelationPoint As SolidWorks.Interop.sldworks.SketchPoint = Nothing
        Dim swCSSkelSketch As SolidWorks.Interop.sldworks.SketchSegment = Nothing
        Dim swSketchLine As SolidWorks.Interop.sldworks.SketchLine = Nothing

        Dim swCSSkelSketchSegment As SolidWorks.Interop.sldworks.SketchSegment

        oSubFeature = oParentFeat.GetFirstSubFeature().GetNextSubFeature()

        oSubFeatureSketch = oSubFeature.GetSpecificFeature

        bRet = False

        Try

            For Each swCSSkelSketchSegment In oSubFeatureSketch.GetSketchSegments()

                ' A segment whose GetRelations returns Nothing is given an empty array instead, so
                ' the For Each does not fail.
                For Each swSketchRelation In If(swCSSkelSketchSegment.GetRelations(), New Object() {})

                    If swSketchRelation.GetRelationType = 5 Then

                        swCSSkelSketch = swCSSkelSketchSegment
                        bRet = True
                        Exit For

                    End If

                Next

                ' The inner Exit For leaves only the relation loop; this check stops the segment
                ' loop as well.
                If swCSSkelSketch Is Nothing = False Then
                    Exit For
                End If

            Next


        Catch ex As Exception

        End Try


        oCenterLine = swCSSkelSketch

        If Not oCenterLine Is Nothing Then
            Return True
        End If
    End Function

    Public Function EditCreateCavityWithParamHole(ByRef FeatureCavityStructure As CCavityStructure, Optional foredit As Boolean = False, Optional ByRef newNearArr() As SolidWorks.Interop.sldworks.AdvancedHoleElementData = Nothing) As Boolean
        ' foredit is not used; the call always passes True, together with newNearArr and 0, and
        ' every other argument is Nothing.
        CreateCavityWithParamHole(FeatureCavityStructure, Nothing, Nothing, Nothing, Nothing, Nothing, True, newNearArr, 0, Nothing)
    End Function

    'Function to get Rotation Transform Matrix
    Public Function GetRotationTransformMatrix(ByVal oPoint As SolidWorks.Interop.sldworks.MathPoint, ByVal RotationAngle As Double, ByVal MathUtil As SolidWorks.Interop.sldworks.MathUtility, ByVal FaceNormal As SolidWorks.Interop.sldworks.MathVector) As SolidWorks.Interop.sldworks.MathTransform

        ' The transform rotates by RotationAngle about the FaceNormal direction, through oPoint.
        GetRotationTransformMatrix = MathUtil.CreateTransformRotateAxis(oPoint, FaceNormal, RotationAngle)

    End Function

End Class
