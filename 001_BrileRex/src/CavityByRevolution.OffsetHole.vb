' Inserts an offset-hole cavity into the active part and can dimension it against a previously
' selected cavity or footprint point. CreateOffsetHole copies the cavity into a CCavityStructure
' and applies the two angles and the net name. It then builds the feature inside one undo record,
' with tree and graphics updates switched off. If the form's constrain box is checked, it passes
' the new feature's name to ConstrainCavity. The remaining helpers are called from outside this
' file: one tags a feature with a reference-ID attribute, and others build an intermediate plane
' or locate a horizontal profile line of a cavity.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985
Imports VelviNex
Imports VESTReadCavityData985.Extensions.classes

Partial Public Class CavityByRevolution

#Region "Variable Declaration"

#End Region

#Region "-------Offset Hole Functions----------"
    ''' <summary>
    ''' Returns True only when PortEnd lies strictly between CylinderDepth and TotalStepDepth and
    ''' IsTendsToZero does not hold for its difference from either bound. For example, cylinder 5,
    ''' step 12 and port 8 gives True, while a port at 5 or 12 gives False.
    ''' </summary>
    Private Function CheckPortExistsInBetwennStepAndEndInMiddleCone(ByVal CylinderDepth As Double, _
                                                                    ByVal TotalStepDepth As Double, _
                                                                    ByVal PortEnd As Double) As Boolean
        If TotalStepDepth > CylinderDepth Then
            If Not IsTendsToZero(PortEnd - CylinderDepth) And _
               Not IsTendsToZero(TotalStepDepth - PortEnd) Then
                If PortEnd > CylinderDepth And PortEnd < TotalStepDepth Then
                    Return True
                End If
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' The feature tree, graphics updates and DB-add mode are all changed at the start. Every exit
    ''' path (each early Exit Sub, the normal end and the Catch) restores them and closes the undo
    ''' record, so any new return path must do the same.
    ''' </summary>
    Private Sub CreateOffsetHole(ByRef oOffsetHoleFormObj As FInsertOffsetHole, ByRef offsetHoleCavity As Cavity, ByRef oface As Face2, _
                                 ByRef oPoint As MathPoint, ByVal netName As String, Optional ByRef dAngleBeta As Double = 0, _
                                 Optional ByRef dAngleAlpha As Double = 0)

        Try
            ' strComponentFootprintID is shared state. It names the created feature, the attribute
            ' ("Att" & ID & "-" & PortApplicationName) and the feature that ConstrainCavity later
            ' looks up.
            strComponentFootprintID = Trim(oOffsetHoleFormObj.txtComponentID.Text)

            Dim cavstructarr As New VESTCavityStructure985.CCavityStructure
            CopyDataInStructure(offsetHoleCavity, cavstructarr, False, True)
            cavstructarr.AngleAlpha = dAngleAlpha
            cavstructarr.AngleBeta = dAngleBeta
            cavstructarr.Port1NetName = netName
            partDoc.Extension.StartRecordingUndoObject()
            oModelView.SuppressWaitCursorDuringRedraw = False
            partDoc.SetAddToDB(True)
            partDoc.SetDisplayWhenAdded(False)
            partDoc.FeatureManager.EnableFeatureTree = False
            partDoc.FeatureManager.EnableFeatureTreeWindow = False
            oModelView.EnableGraphicsUpdate = False
            CreateAxisPlanes()
            Dim V1_BetaCavity As Boolean
            ' Any positive beta angle routes the cavity to CreateCavityFromStructureData in the
            ' newest version branch. Zero or negative beta, or a footprint, uses the Hole variant
            ' instead.
            If cavstructarr.AngleBeta > 0 Then
                V1_BetaCavity = True
            End If

            ' CavityVersion is compared as a string. If neither version test passes, no cavity is
            ' created here, but the constrain step below still runs.
            If CavityVersion > "5.0" Then
                If V1_BetaCavity = True And cavstructarr.IsFootPrint = False Then
                    ' On a failed creation the display and tree settings are restored and the undo
                    ' record is closed with the same resource label, so the partial work forms one
                    ' undo step.
                    If Not CreateCavityFromStructureData(oface, oPoint, cavstructarr, strComponentFootprintID, "Att" & strComponentFootprintID & "-" & cavstructarr.PortApplicationName, Nothing, False, Nothing, "", False) Then
                        partDoc.FeatureManager.EnableFeatureTree = True
                        partDoc.FeatureManager.EnableFeatureTreeWindow = True
                        oModelView.EnableGraphicsUpdate = True
                        partDoc.SetDisplayWhenAdded(True)
                        partDoc.SetAddToDB(False)
                        oModelView.SuppressWaitCursorDuringRedraw = True
                        partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOffsetHole"))
                        cavstructarr = Nothing
                        Exit Sub
                    End If
                Else
                    If Not CreateCavityFromStructureDataHole(oface, oPoint, cavstructarr, strComponentFootprintID, "Att" & strComponentFootprintID & "-" & cavstructarr.PortApplicationName, Nothing, False, Nothing, "", False, False) Then
                        partDoc.FeatureManager.EnableFeatureTree = True
                        partDoc.FeatureManager.EnableFeatureTreeWindow = True
                        oModelView.EnableGraphicsUpdate = True
                        partDoc.SetDisplayWhenAdded(True)
                        partDoc.SetAddToDB(False)
                        oModelView.SuppressWaitCursorDuringRedraw = True
                        partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOffsetHole"))
                        cavstructarr = Nothing
                        Exit Sub
                    End If
                End If
            ElseIf CavityVersion > "2.0" Then
                If Not CreateCavityFromStructureData(oface, oPoint, cavstructarr, strComponentFootprintID, "Att" & strComponentFootprintID & "-" & cavstructarr.PortApplicationName, Nothing, False, Nothing, "", False) Then
                    partDoc.FeatureManager.EnableFeatureTree = True
                    partDoc.FeatureManager.EnableFeatureTreeWindow = True
                    oModelView.EnableGraphicsUpdate = True
                    partDoc.SetDisplayWhenAdded(True)
                    partDoc.SetAddToDB(False)
                    oModelView.SuppressWaitCursorDuringRedraw = True
                    partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOffsetHole"))
                    cavstructarr = Nothing
                    Exit Sub
                End If
            End If

            ''==============================================================================================================

            ''To create Head First Cavity
            If oOffsetHoleFormObj.chkISConstrained.CheckState = CheckState.Checked Then
                ' The name must match the one given to the feature at creation: the trimmed ID, a
                ' dash, then the port application name.
                ConstrainCavity(Trim(strComponentFootprintID) & "-" & cavstructarr.PortApplicationName)
                partDoc.EditRebuild3()
            End If
            ''==============================================================================================================
            partDoc.SetDisplayWhenAdded(True)
            partDoc.SetAddToDB(False)
            partDoc.FeatureManager.EnableFeatureTree = True
            partDoc.FeatureManager.EnableFeatureTreeWindow = True
            oModelView.EnableGraphicsUpdate = True
            oModelView.SuppressWaitCursorDuringRedraw = True
            partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOffsetHole"))
            cavstructarr = Nothing
        Catch ex As Exception
            partDoc.SetDisplayWhenAdded(True)
            partDoc.SetAddToDB(False)
            partDoc.FeatureManager.EnableFeatureTree = True
            partDoc.FeatureManager.EnableFeatureTreeWindow = True
            oModelView.EnableGraphicsUpdate = True
            oModelView.SuppressWaitCursorDuringRedraw = True
            partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOffsetHole"))
            ' Err.Description carries the caught exception's message into the dialog after the
            ' document state has been restored.
            MsgBox(Err.Description, MsgBoxStyle.Critical, "MDTools")
        End Try

    End Sub


    ''' <summary>
    ''' The method does nothing if no feature has this name. Otherwise it dimensions the first point
    ''' of the new cavity's selection sketch against a reference point taken from
    ''' selectedCavityData, so it depends on that field being set before the call.
    ''' </summary>
    Private Sub ConstrainCavity(ByVal strFeatureName As String)
        Dim NewCavFeature As Feature
        Dim lngReturnedVal
        Dim Cavdata As CavityData
        Dim StartSkPt As SketchPoint
        Dim swSketchSegments As Object
        Dim skseg1 As SketchPoint = Nothing
        Dim oCavitySketch As Sketch = Nothing
        Dim objsketch As Sketch = Nothing
        Dim i As Short
        Dim myMathTrans As MathTransform
        Dim myMathPoint As MathPoint = Nothing
        NewCavFeature = partDoc.FeatureByName(strFeatureName)
        If Not NewCavFeature Is Nothing Then

            Cavdata = New CavityData(swApp, NewCavFeature, partDoc, LengthUnit)
            If Cavdata.PrepareCavityForRead Then
                ' The new cavity records the selected cavity's ID in Free1, but only when it was
                ' prepared for reading.
                Cavdata.Free1 = selectedCavityData.CavityID
            End If
            ' A footprint whose cavity ID differs from its footprint ID has no usable point of its
            ' own. The reference point is instead searched in the footprint selection sketch, at
            ' the cavity centre's position.
            If selectedCavityData.IsFootPrint And selectedCavityData.CavityID <> selectedCavityData.FootPrintID Then

                selectedCavityData.GetFootPrintSelectionSketch(objsketch)

                myMathTrans = objsketch.ModelToSketchTransform
                selectedCavityData.CavityCenterModelCord(myMathPoint)

                ' The centre is in model coordinates, so it is moved into the footprint sketch's
                ' space before it is compared with sketch point X, Y and Z.
                myMathPoint = myMathPoint.MultiplyTransform(myMathTrans)

                swSketchSegments = objsketch.GetSketchPoints

                ' Setting i past the upper bound ends the loop with skseg1 holding the matching
                ' point. If nothing matches, skseg1 is left as the last point examined.
                For i = 0 To UBound(swSketchSegments)

                    skseg1 = swSketchSegments(i)

                    If IsTendsToZero(myMathPoint.ArrayData(0) - skseg1.X) And IsTendsToZero(myMathPoint.ArrayData(1) - skseg1.Y) And IsTendsToZero(myMathPoint.ArrayData(2) - skseg1.Z) Then
                        i = UBound(swSketchSegments) + 1
                    End If
                Next
                myMathTrans = Nothing
                Cavdata.GetCavitySelectionSketch(oCavitySketch)
                swSketchSegments = oCavitySketch.GetSketchPoints
                StartSkPt = swSketchSegments(0)
                ' The sketch feature is selected and opened for editing so that the dimensions
                ' below are added inside it.
                otempFeat = CType(oCavitySketch, Feature)
                otempFeat.Select2(False, Nothing)
                partDoc.EditSketch()
                swSelData = swSelMgr.CreateSelectData()
                StartSkPt.Select4(False, swSelData)
                skseg1.Select4(True, swSelData)
                ' The dimension text is placed at the midpoint of the two points. For example,
                ' (0,0,0) and (0.01,0.02,0) place it at (0.005,0.01,0).
                lngReturnedVal = partDoc.AddHorizontalDimension2(((StartSkPt.X + skseg1.X) / 2), ((StartSkPt.Y + skseg1.Y) / 2), ((StartSkPt.Z + skseg1.Z) / 2))
                ' When no horizontal dimension is returned, the two points are reselected and
                ' given a vertical-points relation instead.
                If lngReturnedVal Is Nothing Then
                    StartSkPt.Select4(False, swSelData)
                    skseg1.Select4(True, swSelData)
                    partDoc.SketchAddConstraints("sgVERTPOINTS")
                End If
                swSelData = swSelMgr.CreateSelectData()
                StartSkPt.Select4(False, swSelData)
                skseg1.Select4(True, swSelData)
                lngReturnedVal = partDoc.AddVerticalDimension2(((StartSkPt.X + skseg1.X) / 2), ((StartSkPt.Y + skseg1.Y) / 2), ((StartSkPt.Z + skseg1.Z) / 2))
                ' The fallback mirrors the one above: without a vertical dimension, the two points
                ' are related as horizontal.
                If lngReturnedVal Is Nothing Then
                    StartSkPt.Select4(False, swSelData)
                    skseg1.Select4(True, swSelData)
                    partDoc.SketchAddConstraints("sgHORIZPOINTS")
                End If
            Else
                ' Outside the footprint case, the reference is simply the first point of the
                ' selected cavity's selection sketch.
                selectedCavityData.GetCavitySelectionSketch(objsketch)
                swSketchSegments = objsketch.GetSketchPoints
                skseg1 = swSketchSegments(0)
                Cavdata.GetCavitySelectionSketch(oCavitySketch)
                swSketchSegments = oCavitySketch.GetSketchPoints
                StartSkPt = swSketchSegments(0)
                otempFeat = CType(oCavitySketch, Feature)
                otempFeat.Select2(False, Nothing)
                partDoc.EditSketch()
                swSelData = swSelMgr.CreateSelectData()
                StartSkPt.Select4(False, swSelData)
                skseg1.Select4(True, swSelData)
                lngReturnedVal = partDoc.AddHorizontalDimension2(((StartSkPt.X + skseg1.X) / 2), ((StartSkPt.Y + skseg1.Y) / 2), ((StartSkPt.Z + skseg1.Z) / 2))
                If lngReturnedVal Is Nothing Then
                    StartSkPt.Select4(False, swSelData)
                    skseg1.Select4(True, swSelData)
                    partDoc.SketchAddConstraints("sgVERTPOINTS")
                End If
                swSelData = swSelMgr.CreateSelectData()
                StartSkPt.Select4(False, swSelData)
                skseg1.Select4(True, swSelData)
                lngReturnedVal = partDoc.AddVerticalDimension2(((StartSkPt.X + skseg1.X) / 2), ((StartSkPt.Y + skseg1.Y) / 2), ((StartSkPt.Z + skseg1.Z) / 2))
                If lngReturnedVal Is Nothing Then
                    StartSkPt.Select4(False, swSelData)
                    skseg1.Select4(True, swSelData)
                    partDoc.SketchAddConstraints("sgHORIZPOINTS")
                End If
                ' Only this branch rebuilds here. In the footprint branch the caller's
                ' EditRebuild3 follows.
                partDoc.EditRebuild3()
            End If

            ' Advanced-hole cavities are updated after dimensioning.
            If Cavdata.IsAdvanceHoleCavity Then
                Cavdata.Update(False)
            End If
        End If
        NewCavFeature = Nothing
        lngReturnedVal = Nothing
        Cavdata = Nothing
        StartSkPt = Nothing
        skseg1 = Nothing
        myMathTrans = Nothing
        myMathPoint = Nothing
        oCavitySketch = Nothing
        objsketch = Nothing

    End Sub
    ''' <summary>
    ''' Attaches a "VestMDTools" attribute instance to the feature and stores CavityID in its
    ''' REFFEATUREID string parameter across all configurations. It returns False only when the
    ''' feature cannot be selected.
    ''' </summary>
    Public Function AddRefIDToFeature(ByRef otempFeat As Feature, ByRef Attname As String, ByRef CavityID As String) As Boolean
        Dim bsuccess As Boolean
        Dim retVal As Boolean
        Dim swEnt As Entity
        Dim tmpAttName As String
        Dim k As Short
        k = 1
        tmpAttName = Attname
        ' The loop finds a free name by appending a counter. If Attname and Attname-1 are already
        ' taken, Attname-2 is used.
        While (partDoc.FeatureManager.IsNameUsed(swTreeControlItemType_e.swFeatureManagerItem_Feature, tmpAttName))
            tmpAttName = Attname & "-" & k
            k = k + 1
        End While
        swEnt = otempFeat
        ' Select2 is called with append set to True, so the feature is added to whatever is
        ' already selected.
        If otempFeat.Select2(True, Nothing) = True Then
            oSkAttSets = swApp.DefineAttribute("VestMDTools")
            oSkAtt = oSkAttSets.CreateInstance5(partDoc, swEnt, tmpAttName, 1, swInConfigurationOpts_e.swThisConfiguration)
            ' A Nothing instance is treated as an unregistered definition: the parameter is added,
            ' the definition is registered, and creation is tried again.
            If oSkAtt Is Nothing Then
                retVal = oSkAttSets.AddParameter("REFFEATUREID", swParamType_e.swParamTypeString, 0, 0)
                retVal = oSkAttSets.Register
                oSkAtt = oSkAttSets.CreateInstance5(partDoc, swEnt, tmpAttName, 1, swInConfigurationOpts_e.swThisConfiguration)
                oSkParam = oSkAtt.GetParameter("REFFEATUREID")
            Else
                oSkParam = oSkAtt.GetParameter("REFFEATUREID")
                ' An existing instance that lacks REFFEATUREID is deleted and recreated from the
                ' re-registered definition.
                If oSkParam Is Nothing Then
                    'delete the old attribute
                    retVal = oSkAtt.Delete(True)
                    retVal = oSkAttSets.AddParameter("REFFEATUREID", swParamType_e.swParamTypeString, 0, 0)
                    retVal = oSkAttSets.Register
                    oSkAtt = oSkAttSets.CreateInstance5(partDoc, swEnt, tmpAttName, 1, swInConfigurationOpts_e.swThisConfiguration)
                    oSkParam = oSkAtt.GetParameter("REFFEATUREID")
                Else

                    'ok, the attribute exists
                End If
            End If

            retVal = oSkParam.SetStringValue2(CavityID, swInConfigurationOpts_e.swAllConfiguration, "")
            bsuccess = True
            oSkAtt = Nothing
            oSkAttSets = Nothing
        Else
            bsuccess = False
        End If
        swEnt = Nothing

        AddRefIDToFeature = bsuccess
    End Function
#End Region

    ''' <summary>
    ''' The point is returned through the ByRef parameter. Its coordinates are the sketch point's X,
    ''' Y and Z copied as they are, so they stay in that sketch's space.
    ''' </summary>
    Public Sub ConvertSketchPointtoMathPoint(ByRef oSktPt As SketchPoint, ByRef oMathPt As MathPoint)

        Dim swPtArr(2) As Double
        swPtArr(0) = oSktPt.X
        swPtArr(1) = oSktPt.Y
        swPtArr(2) = oSktPt.Z
        oMathPt = swMathUtil.CreatePoint(swPtArr)

    End Sub

    ''' <summary>
    ''' Selects the two sketch points and the manifold face, appending them with marks 0, 1 and 2.
    ''' It then asks InsertRefPlane for a plane using one constraint per selection in that order,
    ''' and returns Nothing when no plane is made or an exception occurs.
    ''' </summary>
    Public Function CreateInterMediateFPPlane(ByVal oModelDoc As ModelDoc2, ByVal oCavitySketchPoint As SketchPoint, ByVal oLargestHorizontalLineEndPoint As SketchPoint, ByVal oManifoldFace As Face2) As RefPlane
        Dim bRet As Boolean = False
        Dim oRefPlane As RefPlane = Nothing
        Dim swEnt As Entity = oManifoldFace
        Try
            bRet = oCavitySketchPoint.Select2(True, 0)
            bRet = oLargestHorizontalLineEndPoint.Select2(True, 1)
            bRet = swEnt.Select2(True, 2)
            oRefPlane = oModelDoc.FeatureManager.InsertRefPlane(4, 0, 4, 0, 2, 0)
            If oRefPlane IsNot Nothing Then
                Return oRefPlane
            End If
            Return oRefPlane
        Catch ex As Exception
            Return oRefPlane
        End Try
    End Function

    ''' <summary>
    ''' Returns the first segment of the cavity's profile sketch that carries a horizontal relation,
    ''' storing it in oCylinderAxis and its end point in oEndSketchPoint. When none is found, the
    ''' outputs are left untouched and Nothing is returned.
    ''' </summary>
    Public Function GetSecondLargestHoriZontalLine(ByRef swApp As SldWorks, ByVal oCavData As CavityData, ByRef oCylinderAxis As SketchSegment, ByRef oEndSketchPoint As SketchPoint) As SketchSegment
        Try
            Dim oCavProfileSketchName As String = Nothing
            Dim oFeat As Feature
            Dim oSketch As Sketch
            Dim oSkSegs() As SketchSegment = Nothing
            Dim oStartSkPt As SketchPoint = Nothing
            Dim oTmparr As SketchLine = Nothing
            Dim i As Integer = 0
            Dim bflag As Boolean = False
            Dim oline As SketchLine = Nothing
            Dim oTmppt As SketchPoint = Nothing

            If oCavData.PrepareCavityForRead Then
                oCavProfileSketchName = oCavData.GetProfileSketchName()
            End If
            ' The profile sketch is looked up by name in the active document, which must be a part
            ' for this cast to succeed.
            oFeat = CType(swApp.ActiveDoc, PartDoc).FeatureByName(oCavProfileSketchName)
            oSketch = oFeat.GetSpecificFeature()
            For Each oSketchSeg As SketchSegment In oSketch.GetSketchSegments
                ' GetRelations can give Nothing for a segment with no relations. The empty array
                ' keeps For Each from failing.
                For Each SketchRelation As SketchRelation In If(oSketchSeg.GetRelations, New Object() {})
                    If SketchRelation.GetRelationType = swConstraintType_e.swConstraintType_HORIZONTAL Then
                        ReDim Preserve oSkSegs(i)
                        oSkSegs(i) = oSketchSeg
                        i = i + 1
                        bflag = True
                        Exit For
                    End If
                Next
                ' Searching stops at the first match, so oSkSegs never holds more than one
                ' segment.
                If bflag = True Then
                    oline = oSketchSeg
                    Exit For
                End If
            Next
            If Not oline Is Nothing Then
                oTmppt = oline.GetEndPoint2
                oEndSketchPoint = oTmppt
            End If
            If Not oSkSegs Is Nothing Then
                oCylinderAxis = oSkSegs(0)
                Return oCylinderAxis
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Any failure, for example no profile sketch by that name, returns Nothing. By that
            ' point oEndSketchPoint may already have been set.
            Return Nothing
        End Try
    End Function

End Class
