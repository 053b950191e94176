' Inserts an orifice-plug cavity into the open SolidWorks part. Without the merge option, it
' builds a separate cavity on the picked face and point, then ties it to the selected cavity with
' a coincident sketch relation. With the merge option, it rewrites the selected cavity's or
' footprint's structure data and rebuilds it. Data flows from the form and the passed Cavity
' through CopyDataInStructure into a CCavityStructure. That structure then goes to a virtual
' footprint, to CreateCavityFromStructureData or CreateCavityFromStructureDataHole, or to an edit
' of an advanced-hole definition. Each branch wraps its model changes in one undo record and
' suspends feature-tree and graphics updates while building. The module state in
' MOrificePlug.selectedCavityData, tmpStructureToStoreAddedOP and NetNameColl must be filled
' before the call.
#Region "Imports" 
Imports VestLocalization
Imports CALRATRO

Imports VeldeRo
Imports Microsoft.Win32
Imports System.Collections.ObjectModel
Imports VESTReadCavityData985.Extensions.classes
Imports FendeLia
Imports VESTCavityStructure985
Imports VelviNex
Imports VESTColorCavity985
Imports SolidWorks.Interop.sldworks

#End Region ' Imports

#Region "Class CavityByRevolution"

Partial Public Class CavityByRevolution

    ''' <summary>
    ''' Creates or merges the plug for the cavity held in MOrificePlug.selectedCavityData. oFPColl
    ''' is required in the footprint merge cases, and parentCavityStructure is required when the
    ''' selection is a non-base footprint member. Because the parameters are ByRef, the caller sees
    ''' oPoint after it is transformed into sketch space and oFPColl after it is set to Nothing. Any
    ''' exception is caught at the end, where the display state and toggle 196 are put back and the
    ''' message is shown in a box rather than rethrown.
    ''' </summary>
    Private Sub CreateOrificePlugOnCavity(ByRef oOrificePlugFormObj As FInsertOrificePlugOnCavity,
                                      ByRef orificePlugCavity As Cavity, _
                                      ByRef oface As Face2, ByRef oPoint As MathPoint, _
                                      Optional ByRef dAngleBeta As Double = 0, _
                                      Optional ByRef dAngleAlpha As Double = 0, _
                                      Optional ByRef oFPColl As CCavityStructs = Nothing, _
                                      Optional ByRef parentCavityStructure As CCavityStructure = Nothing, _
                                      Optional ByRef CavityXDim As Double = 0, _
                                      Optional ByRef CavityYDim As Double = 0)

        ' These flags tell the Catch block what to undo. bRecordingUndo means an undo record is
        ' open, and bRestoreAutoDim means toggle 196 was changed and bSavedAutoDim holds its
        ' earlier value.
        Dim bRecordingUndo As Boolean = False
        Dim bRestoreAutoDim As Boolean = False, bSavedAutoDim As Boolean = False
        Try
            ' strComponentFootprintID is a class field set here on both branches. The features
            ' built below are named "<ID>-<PortApplicationName>", so later lookups by
            ' FeatureByName depend on this trimmed text.
            If oOrificePlugFormObj.optMergeCavities.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                strComponentFootprintID = Trim(oOrificePlugFormObj.txtComponentID.Text)
            Else
                strComponentFootprintID = Trim(oOrificePlugFormObj.txtComponentID.Text)
            End If

            ' Leaving here happens before any undo record is opened or display setting is changed,
            ' so nothing needs restoring.
            If oface Is Nothing Then Exit Sub
            ' sCavityData is the working structure that gets passed to the creators. CavStrucCol
            ' gathers the footprint member structures that go with it.
            Dim sCavityData As CCavityStructure = New CCavityStructure
            Dim CavStrucCol As CCavityStructs = New CCavityStructs
            Dim oSketchpoint As SketchPoint
            Dim oSketchMainPoint As SketchPoint = Nothing
            Dim oProfileSketch As Sketch = Nothing
            Dim ocylindersketch As Sketch = Nothing
            Dim vSketchpointsArray As Object
            Dim transform As MathTransform

            ' Unchecked means the plug becomes its own cavity. The Else branch below merges it
            ' into the selected cavity instead.
            If oOrificePlugFormObj.optMergeCavities.Checked = False Then

                ' In this path the last CopyDataInStructure flag is True, while every merge case
                ' passes False, False.
                CopyDataInStructure(orificePlugCavity, sCavityData, False, True)
                sCavityData.AngleAlpha = dAngleAlpha
                sCavityData.AngleBeta = dAngleBeta
                ' Net names are copied by cavity type. A "Port" cavity takes its single
                ' Port1NetName, and a "CV" cavity copies ports 1 to NumberofPorts one by one. With
                ' zero ports the loop does not run.
                If UCaseN(sCavityData.CavityType) = UCaseN("Port") Then
                    sCavityData.Port1NetName = orificePlugCavity.Port1NetName
                ElseIf UCaseN(sCavityData.CavityType) = UCaseN("CV") Then
                    For i As Integer = 1 To sCavityData.NumberofPorts
                        sCavityData.SetPortNetName(CShort(i), orificePlugCavity.GetPortNetName(CShort(i)))
                    Next
                End If
                ' The drill depth is rounded by GetDrillDepthAccToPrecision before any feature is
                ' made, so the feature is built with the rounded value. The rounding uses the
                ' evaluated drill diameter, the circle angle at the drill index and nDecimalDepth.
                sCavityData.SetDrillDepth(layoutVariables.GetDrillDepthAccToPrecision(sCavityData.GetDrillDepth(), MOrificePlug.evaluateCircleDia(sCavityData.GetDrillDia()), sCavityData.GetCircleAngle(layoutVariables.GetDrillIndexFromStructure(sCavityData)), nDecimalDepth))
                ' From here on, every exit must close this undo record. bRecordingUndo lets the
                ' Catch block close it if an exception is thrown.
                partDoc.Extension.StartRecordingUndoObject()
                bRecordingUndo = True
                ' When the selected cavity is virtual, the plug becomes a VirtualFootprint, and
                ' Free1 records the parent cavity's ID in its structure.
                If MOrificePlug.selectedCavityData.IsVirtual Then
                    sCavityData.Free1 = MOrificePlug.selectedCavityData.CavityID
                    sCavityData.ComponentID = strComponentFootprintID
                    Dim vf As VESTVirtualFeature985.VirtualFootprint = New VESTVirtualFeature985.VirtualFootprint(swApp, partDoc, LengthUnit, sCavityData, Nothing)
                    vf.ComponetID = strComponentFootprintID
                    ' The cavity is inserted at the picked face and point with a rotation of 0.
                    vf.InsertCavity(oface, oPoint, 0, True, True)
                    Dim swFeatCav As Feature
                    swFeatCav = vf.GetFeature
                    ' The parent and child are linked both ways. The new feature gets an attribute
                    ' holding the parent's feature ID, and the parent records the new feature's
                    ' ID.
                    SetVirtualCavAttribute(swApp, partDoc, swFeatCav, "VirtualParentFeatureID", CStr(MOrificePlug.selectedCavityData.swFeature.GetID))
                    vf.UpdateChildInfoInParent(CStr(MOrificePlug.selectedCavityData.swFeature.GetID), CStr(swFeatCav.GetID))
                    ' The undo record is closed and then the whole undo list is cleared, so this
                    ' insertion cannot be undone step by step afterwards.
                    partDoc.Extension.FinishRecordingUndoObject2(resManager.GetString("InsertOrificePlug"), True)
                    bRecordingUndo = False
                    partDoc.ClearUndoList()
                    vf = Nothing
                Else

                    ' Display is suspended while geometry is built: features go straight into the
                    ' database without being shown, and tree and graphics updates are off. The
                    ' same six settings are put back on each exit below.
                    oModelView.SuppressWaitCursorDuringRedraw = False
                    partDoc.SetAddToDB(True)
                    partDoc.SetDisplayWhenAdded(False)
                    partDoc.FeatureManager.EnableFeatureTree = False
                    partDoc.FeatureManager.EnableFeatureTreeWindow = False
                    oModelView.EnableGraphicsUpdate = False
                    CreateAxisPlanes()
                    Dim bIsAngled As Boolean = False
                    ' Only a strictly positive AngleBeta counts as angled; zero or a negative
                    ' value is treated as straight.
                    If sCavityData.AngleBeta > 0 Then bIsAngled = True

                    ' CavityVersion is compared as text. Above "5.0", an angled non-footprint
                    ' cavity uses CreateCavityFromStructureData and every other case uses the Hole
                    ' variant. Above "2.0" and up to "5.0", the non-Hole creator is always used.
                    ' At other values no feature is created here, and the lookup by name further
                    ' down finds whatever already exists.
                    If (CavityVersion > "5.0") Then
                        If bIsAngled And Not sCavityData.IsFootPrint Then
                            ' On failure the display settings are restored and the undo record is
                            ' closed under the same name before leaving. Toggle 196 has not been
                            ' changed yet at this point.
                            If Not CreateCavityFromStructureData(oface, oPoint, sCavityData, strComponentFootprintID, "Att" & strComponentFootprintID & "-" & sCavityData.PortApplicationName, CavStrucCol, False, Nothing, "", False) Then
                                partDoc.FeatureManager.EnableFeatureTree = True
                                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                                oModelView.EnableGraphicsUpdate = True
                                partDoc.SetDisplayWhenAdded(True)
                                partDoc.SetAddToDB(False)
                                oModelView.SuppressWaitCursorDuringRedraw = True
                                partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
                                sCavityData = Nothing
                                CavStrucCol = Nothing
                                Exit Sub
                            End If
                        Else
                            ' This is the same failure handling for the Hole creator, whose extra
                            ' final argument is False.
                            If Not CreateCavityFromStructureDataHole(oface, oPoint, sCavityData, strComponentFootprintID, "Att" & strComponentFootprintID & "-" & sCavityData.PortApplicationName, CavStrucCol, False, Nothing, "", False, False) Then
                                partDoc.FeatureManager.EnableFeatureTree = True
                                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                                oModelView.EnableGraphicsUpdate = True
                                partDoc.SetDisplayWhenAdded(True)
                                partDoc.SetAddToDB(False)
                                oModelView.SuppressWaitCursorDuringRedraw = True
                                partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
                                sCavityData = Nothing
                                CavStrucCol = Nothing
                                Exit Sub
                            End If
                        End If
                    ElseIf CavityVersion > "2.0" Then
                        ' For versions from "2.0" to "5.0", a failed creation is unwound in the
                        ' same way.
                        If Not CreateCavityFromStructureData(oface, oPoint, sCavityData, strComponentFootprintID, "Att" & strComponentFootprintID & "-" & sCavityData.PortApplicationName, CavStrucCol, False, Nothing, "", False) Then
                            partDoc.FeatureManager.EnableFeatureTree = True
                            partDoc.FeatureManager.EnableFeatureTreeWindow = True
                            oModelView.EnableGraphicsUpdate = True
                            partDoc.SetDisplayWhenAdded(True)
                            partDoc.SetAddToDB(False)
                            oModelView.SuppressWaitCursorDuringRedraw = True
                            partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
                            sCavityData = Nothing
                            CavStrucCol = Nothing
                            Exit Sub
                        End If
                    End If
                    ' Display is restored for a short time, then toggle 196 is saved and switched
                    ' off before the sketch edit. bRestoreAutoDim is set before the switch so the
                    ' Catch block can put the saved value back. After that, display is suspended
                    ' again for the constraint step.
                    partDoc.FeatureManager.EnableFeatureTree = True
                    partDoc.FeatureManager.EnableFeatureTreeWindow = True
                    oModelView.EnableGraphicsUpdate = True
                    partDoc.SetDisplayWhenAdded(True)
                    partDoc.SetAddToDB(False)
                    oModelView.SuppressWaitCursorDuringRedraw = True
                    Dim isAutoDimEnable As Boolean = swApp.GetUserPreferenceToggle(196)
                    bSavedAutoDim = isAutoDimEnable
                    bRestoreAutoDim = True
                    swApp.SetUserPreferenceToggle(196, False)

                    oModelView.SuppressWaitCursorDuringRedraw = False
                    partDoc.SetAddToDB(True)
                    partDoc.SetDisplayWhenAdded(False)
                    partDoc.FeatureManager.EnableFeatureTree = False
                    partDoc.FeatureManager.EnableFeatureTreeWindow = False
                    oModelView.EnableGraphicsUpdate = False
                    Dim swobj As Feature

                    ' The new feature is looked up by the same "<ID>-<PortApplicationName>" name
                    ' given to the creator. If it is not found, the coincident constraint is
                    ' skipped without any message.
                    swobj = partDoc.FeatureByName(strComponentFootprintID & "-" & sCavityData.PortApplicationName)
                    If Not swobj Is Nothing Then
                        Dim data As CavityData = New CavityData(swApp, swobj, partDoc, LengthUnit)
                        If data.PrepareCavityForRead Then
                        End If
                        ' Free1 on the reader object takes the selected cavity's ID, matching what
                        ' sCavityData.Free1 carries on the virtual path.
                        data.Free1 = MOrificePlug.selectedCavityData.CavityID

                        ' For a footprint member that is not the base (CavityID differs from
                        ' FootPrintID), the anchor point has to be found in the footprint
                        ' selection sketch. In all other cases the first point of the selected
                        ' cavity's selection sketch is used.
                        If MOrificePlug.selectedCavityData.IsFootPrint And Not MOrificePlug.selectedCavityData.CavityID = MOrificePlug.selectedCavityData.FootPrintID Then
                            Dim i As Short
                            MOrificePlug.selectedCavityData.GetFootPrintSelectionSketch(ocylindersketch)
                            ' The picked model point is mapped into the sketch's coordinates so it
                            ' can be compared with sketch point X, Y and Z. Because oPoint is
                            ' ByRef, the caller also gets the transformed point.
                            transform = ocylindersketch.ModelToSketchTransform
                            oPoint = oPoint.MultiplyTransform(transform)
                            vSketchpointsArray = ocylindersketch.GetSketchPoints
                            Dim nUpperBound As Short = UBound(vSketchpointsArray)
                            ' The loop looks for the sketch point that matches oPoint within
                            ' IsTendsToZero on all three axes. Setting i past the upper bound ends
                            ' the loop with oSketchMainPoint left on that match. If no point
                            ' matches, oSketchMainPoint is left on the last point in the array.
                            For i = 0 To nUpperBound
                                oSketchMainPoint = vSketchpointsArray(i)
                                If IsTendsToZero(oPoint.ArrayData(0) - oSketchMainPoint.X) And IsTendsToZero(oPoint.ArrayData(1) - oSketchMainPoint.Y) And IsTendsToZero(oPoint.ArrayData(2) - oSketchMainPoint.Z) Then
                                    i = UBound(vSketchpointsArray) + 1
                                End If
                            Next
                            transform = Nothing
                            ' The plug's own selection sketch supplies the point that is
                            ' constrained, which is its first sketch point.
                            data.GetCavitySelectionSketch(oProfileSketch)
                            vSketchpointsArray = oProfileSketch.GetSketchPoints
                            oSketchpoint = vSketchpointsArray(0)
                            ' Selecting the sketch feature through the otempFeat field is what
                            ' makes EditSketch open that sketch.
                            otempFeat = oProfileSketch
                            otempFeat.Select2(False, 0)

                            partDoc.EditSketch()
                            ' The plug's point is selected first and the anchor point is appended,
                            ' then a coincident relation joins them. This makes the plug's
                            ' position follow the selected cavity's point when the part rebuilds.
                            ' InsertSketch2(True) closes the sketch again.
                            swSelData = swSelMgr.CreateSelectData
                            oSketchpoint.Select4(False, swSelData)
                            oSketchMainPoint.Select4(True, swSelData)
                            partDoc.SketchAddConstraints("sgCOINCIDENT")

                            partDoc.InsertSketch2(True)
                        Else
                            ' For a non-footprint cavity or a footprint base, the anchor is the
                            ' first point of the selected cavity's selection sketch, with no
                            ' coordinate search.
                            MOrificePlug.selectedCavityData.GetCavitySelectionSketch(ocylindersketch)
                            vSketchpointsArray = ocylindersketch.GetSketchPoints
                            oSketchMainPoint = vSketchpointsArray(0)
                            data.GetCavitySelectionSketch(oProfileSketch)
                            vSketchpointsArray = oProfileSketch.GetSketchPoints
                            oSketchpoint = vSketchpointsArray(0)
                            otempFeat = oProfileSketch
                            otempFeat.Select2(False, 0)

                            partDoc.EditSketch()
                            swSelData = swSelMgr.CreateSelectData
                            oSketchpoint.Select4(False, swSelData)
                            oSketchMainPoint.Select4(True, swSelData)
                            partDoc.SketchAddConstraints("sgCOINCIDENT")

                            partDoc.InsertSketch2(True)
                        End If


                        ' Only advanced-hole cavities get data.Update(True) after the relation is
                        ' added.
                        If data.IsAdvanceHoleCavity Then
                            data.Update(True)
                        End If
                    End If

                    ' Display is restored and toggle 196 goes back to its saved value.
                    ' bRestoreAutoDim is cleared so the Catch block does not restore it a second
                    ' time. The part is rebuilt before the undo record is closed.
                    partDoc.SetDisplayWhenAdded(True)
                    partDoc.SetAddToDB(False)
                    partDoc.FeatureManager.EnableFeatureTree = True
                    partDoc.FeatureManager.EnableFeatureTreeWindow = True
                    oModelView.EnableGraphicsUpdate = True
                    oModelView.SuppressWaitCursorDuringRedraw = True
                    swApp.SetUserPreferenceToggle(196, isAutoDimEnable)
                    bRestoreAutoDim = False
                    partDoc.EditRebuild3()
                    oSketchpoint = Nothing : oSketchMainPoint = Nothing : oProfileSketch = Nothing : ocylindersketch = Nothing : swSelData = Nothing
                    partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
                    bRecordingUndo = False
                End If
            Else

                ' if it is a footprint then assign the footprintid of the 
                ' corresponding cavity to all the merging cavities if is is the 
                ' footprint cavity

                If MOrificePlug.selectedCavityData.IsFootPrint And Not MOrificePlug.selectedCavityData.IsAdvanceHoleCavity Then
                    ' In the merge branch there are three cases: a footprint that is not an
                    ' advanced hole, a footprint that is an advanced hole, and a plain cavity.
                    Dim i As Short
                    ' Base footprint cavity: the new structure replaces the base data and takes
                    ' the stored added-orifice data and the footprint rotation. Every member in
                    ' oFPColl is copied into CavStrucCol unchanged.
                    If MOrificePlug.selectedCavityData.CavityID = MOrificePlug.selectedCavityData.FootPrintID Then
                        CopyDataInStructure(orificePlugCavity, sCavityData, False, False)
                        sCavityData.AddedOrificeData = tmpStructureToStoreAddedOP.AddedOrificeData
                        sCavityData.AngleAlpha = dAngleAlpha
                        sCavityData.AngleBeta = dAngleBeta
                        sCavityData.FPEnvelopeAngle = MOrificePlug.selectedCavityData.GetFootprintRotationAngle()

                        ' oFPColl must not be Nothing here, or the exception goes to the Catch
                        ' block. Setting it to Nothing afterwards also clears the caller's
                        ' variable, because it is ByRef.
                        For i = 1 To oFPColl.Count
                            CavStrucCol.Add(oFPColl.Item(i), "")
                        Next
                        sCavityData.FootPrintID = MOrificePlug.selectedCavityData.FootPrintID
                        oFPColl = Nothing
                    Else
                        ' Non-base member: the member whose PortApplicationName matches is
                        ' replaced by the new structure, and the others are kept. For example,
                        ' with members A, B and C and a plug named B, CavStrucCol becomes A, new
                        ' B, C.
                        CopyDataInStructure(orificePlugCavity, sCavityData, False, False)
                        sCavityData.AngleAlpha = dAngleAlpha
                        sCavityData.AngleBeta = dAngleBeta
                        sCavityData.CavityXDim = CStr(CavityXDim)
                        sCavityData.CavityYDim = CStr(CavityYDim)
                        sCavityData.IsFootPrint = True

                        For i = 1 To oFPColl.Count
                            If oFPColl.Item(i).PortApplicationName = sCavityData.PortApplicationName Then
                                sCavityData.AddedOrificeData = tmpStructureToStoreAddedOP.AddedOrificeData
                                sCavityData.FootPrintID = MOrificePlug.selectedCavityData.FootPrintID
                                CavStrucCol.Add(sCavityData, "")
                            Else
                                CavStrucCol.Add(oFPColl.Item(i), "")
                            End If
                        Next
                        ' parentCavityStructure must be supplied for this case. Once sCavityData
                        ' points at the parent, the remaining steps work on the footprint parent,
                        ' and the changed member lives only in CavStrucCol.
                        parentCavityStructure.FootPrintID = MOrificePlug.selectedCavityData.FootPrintID
                        sCavityData = parentCavityStructure
                        oFPColl = Nothing
                    End If
                ElseIf MOrificePlug.selectedCavityData.IsFootPrint And MOrificePlug.selectedCavityData.IsAdvanceHoleCavity Then
                    ' Advanced-hole footprint: the matching member is replaced in the same way,
                    ' but sCavityData stays the member and is not swapped for the parent. The base
                    ' cavity also takes the added-orifice data here.
                    CopyDataInStructure(orificePlugCavity, sCavityData, False, False)
                    sCavityData.AngleAlpha = dAngleAlpha
                    sCavityData.AngleBeta = dAngleBeta
                    sCavityData.CavityXDim = CStr(CavityXDim)
                    sCavityData.CavityYDim = CStr(CavityYDim)
                    sCavityData.IsFootPrint = True
                    If MOrificePlug.selectedCavityData.CavityID = MOrificePlug.selectedCavityData.FootPrintID Then
                        sCavityData.AddedOrificeData = tmpStructureToStoreAddedOP.AddedOrificeData
                    End If
                    For i As Short = 1 To oFPColl.Count
                        If oFPColl.Item(i).PortApplicationName = sCavityData.PortApplicationName Then
                            sCavityData.AddedOrificeData = tmpStructureToStoreAddedOP.AddedOrificeData
                            CavStrucCol.Add(sCavityData, "")
                        Else
                            CavStrucCol.Add(oFPColl.Item(i), "")
                        End If
                    Next
                Else
                    ' Plain cavity: the new structure only takes the added-orifice data and the
                    ' two angles.
                    CopyDataInStructure(orificePlugCavity, sCavityData, False, False)
                    sCavityData.AddedOrificeData = tmpStructureToStoreAddedOP.AddedOrificeData
                    sCavityData.AngleAlpha = dAngleAlpha
                    sCavityData.AngleBeta = dAngleBeta

                End If
                ' These two values come from orificePlugCavity in all merge cases. In the non-base
                ' footprint case they are set on the parent structure.
                sCavityData.ComponentID = orificePlugCavity.ComponentID
                sCavityData.Free6 = orificePlugCavity.Free6

                Dim revolveAngle As Double
                ' revolveAngle is taken before tmpStructureToStoreAddedOP is cleared below. It
                ' later rotates non-advanced-hole results, and a value of 0 means no rotation.
                revolveAngle = MOrificePlug.evaluateCircleDia(tmpStructureToStoreAddedOP.FPEnvelopeAngle)

                ' to store number of added operation in the structure
                Try
                    ' Added-operation slots 1 to 12 are copied across. A slot whose StepIndex is
                    ' -1 is skipped, so sCavityData keeps whatever it already held at that index.
                    sCavityData.NoOfAddedOperation = tmpStructureToStoreAddedOP.NoOfAddedOperation
                    Dim i As Integer
                    For i = 1 To 12
                        Dim addedOp As CCavityStructure.AddedOperation = tmpStructureToStoreAddedOP.GetAddedOperation(i)
                        If Not addedOp.StepIndex = -1 Then
                            sCavityData.SetAddedOperation(i, addedOp)
                        End If
                    Next

                    If MOrificePlug.selectedCavityData.IsFootPrint And MOrificePlug.selectedCavityData.IsAdvanceHoleCavity Then

                        sCavityData.FPEnvelopeAngle = tmpStructureToStoreAddedOP.FPEnvelopeAngle
                    End If
                    ' A failure while reading these fields is ignored and does not stop the clear
                    ' below. A failure in the outer block skips the clear.
                    Try
                        sCavityData.IsSunCavity = tmpStructureToStoreAddedOP.IsSunCavity
                        sCavityData.LSCircleNumber = tmpStructureToStoreAddedOP.LSCircleNumber
                        sCavityData.LSDepth = tmpStructureToStoreAddedOP.LSDepth
                        sCavityData.Free3 = tmpStructureToStoreAddedOP.Free3
                    Catch ex As Exception

                    End Try

                    ' After this point the module-level structure is Nothing, so nothing later in
                    ' this call may read it.
                    tmpStructureToStoreAddedOP = Nothing
                Catch ex As Exception

                End Try
                ' update the net number in the footprint sub cavity structure. 
                If Not sCavityData Is Nothing And Not NetNameColl Is Nothing Then
                    ' NetNameColl is read from index 1. For a non-base footprint member, the
                    ' member is found by PortApplicationName and its ports are named from the end
                    ' backwards. For example, 5 ports and 2 names give port 5 name 2 and port 4
                    ' name 1. With zero ports, only port 1 receives name 1.
                    If MOrificePlug.selectedCavityData.IsFootPrint And Not MOrificePlug.selectedCavityData.CavityID = MOrificePlug.selectedCavityData.FootPrintID Then
                        'If cavity is footprint and not is not the base cavity The iterate for all footprint and find the corresponding cavity first
                        For i As Short = 1 To CShort(CavStrucCol.Count)
                            If CavStrucCol.Item(i).PortApplicationName = MOrificePlug.selectedCavityData.PortApplicationName Then
                                ' if corresponding cavity is found then check its number of ports If it is zero then set the port name
                                ' else it and all below are incremented by one so now you need to iterate the port related to the port application name
                                If CavStrucCol.Item(i).NumberofPorts = 0 Then
                                    CavStrucCol.Item(i).SetPortNetName(CShort(1), NetNameColl(1))
                                Else
                                    Dim nOPNum As Integer = NetNameColl.Count, nCount As Integer
                                    Dim nFPSPort As Integer = CavStrucCol.Item(i).NumberofPorts
                                    ' When there are more names than ports, steps at or below zero
                                    ' are skipped. For example, 1 port and 3 names gives nCount 1,
                                    ' 0 and -1, and only port 1 receives name 3.
                                    For nCount = nFPSPort To nFPSPort - NetNameColl.Count + 1 Step -1
                                        If nCount > 0 Then
                                            CavStrucCol.Item(i).SetPortNetName(CShort(nCount), NetNameColl.Item(nOPNum))
                                            nOPNum = nOPNum - 1
                                        End If
                                    Next
                                End If
                                Exit For
                            End If
                        Next
                    Else
                        ' The same backward naming applies to sCavityData itself. That is the
                        ' base, the advanced-hole member or the plain cavity, depending on the
                        ' case above.
                        If sCavityData.NumberofPorts = 0 Then
                            sCavityData.SetPortNetName(CShort(1), NetNameColl(1))
                        Else
                            Dim nOPNum As Integer = NetNameColl.Count, nCount As Short
                            Dim nSCPort As Short = sCavityData.NumberofPorts, nEndPort As Short = sCavityData.NumberofPorts - NetNameColl.Count + 1
                            For nCount = nSCPort To nEndPort Step -1
                                If nCount > 0 Then
                                    sCavityData.SetPortNetName(nCount, NetNameColl.Item(nOPNum))
                                    nOPNum = nOPNum - 1
                                End If
                            Next


                        End If
                    End If
                End If
                ' A new undo record covers the merge, and the display is suspended as on the
                ' standalone path.
                partDoc.Extension.StartRecordingUndoObject()
                bRecordingUndo = True
                oModelView.SuppressWaitCursorDuringRedraw = False
                partDoc.SetAddToDB(True)
                partDoc.SetDisplayWhenAdded(False)
                partDoc.FeatureManager.EnableFeatureTree = False
                partDoc.FeatureManager.EnableFeatureTreeWindow = False
                oModelView.EnableGraphicsUpdate = False
                ' For a virtual selection, each member structure is stamped with the footprint ID
                ' and passed through changePortInformation into an array. When the plug is not a
                ' footprint, vFPColl1 stays Nothing.
                If MOrificePlug.selectedCavityData.IsVirtual Then

                    Dim vFPColl1() As CCavityStructure

                    If Not CavStrucCol Is Nothing And sCavityData.IsFootPrint Then
                        Dim i As Integer, TempCcavStruct As CCavityStructure
                        For i = 1 To CavStrucCol.Count
                            TempCcavStruct = New CCavityStructure
                            ' This assignment makes TempCcavStruct refer to the collection item
                            ' itself, so the footprint ID is changed on the items in CavStrucCol.
                            ' The object created on the line above is discarded.
                            TempCcavStruct = CavStrucCol.Item(i)
                            TempCcavStruct.FootPrintID = MOrificePlug.selectedCavityData.FootPrintID
                            ReDim Preserve vFPColl1(i - 1)
                            changePortInformation(TempCcavStruct)
                            vFPColl1(i - 1) = TempCcavStruct
                        Next i
                    End If



                    sCavityData.ComponentID = strComponentFootprintID
                    sCavityData.FootPrintID = MOrificePlug.selectedCavityData.FootPrintID
                    ' A plug that is not a footprint is renamed to the "CV" application, which is
                    ' the name the non-virtual path looks up as "<ID>-CV".
                    If Not sCavityData.IsFootPrint Then
                        sCavityData.PortApplicationName = "CV"
                    End If

                    Dim vf As VESTVirtualFeature985.VirtualFootprint = New VESTVirtualFeature985.VirtualFootprint(swApp, partDoc, LengthUnit, sCavityData, vFPColl1)
                    vf.ComponetID = strComponentFootprintID
                    ' Here the insertion angle comes from FPEnvelopeAngle instead of the 0 used on
                    ' the standalone virtual path.
                    vf.InsertCavity(oface, oPoint, MOrificePlug.evaluateCircleDia(sCavityData.FPEnvelopeAngle), True, True)

                    Try
                        Dim i As Short
                        ' After insertion, each member whose Free7 is "FALSE" (ignoring case) and
                        ' whose feature is not suppressed goes through
                        ' SupressUnSupressBodiesUsingParent. The fourth argument is True only for
                        ' the first member. Errors such as a feature missing by name are caught
                        ' for each member and skipped.
                        For i = 1 To CavStrucCol.Count
                            Try
                                If CavStrucCol.Item(i).Free7.ToUpperInvariant = "FALSE".ToUpperInvariant Then
                                    If partDoc.FeatureByName(strComponentFootprintID & "-" & CavStrucCol.Item(i).PortApplicationName).IsSuppressed = False Then
                                        layoutVariables.SupressUnSupressBodiesUsingParent(partDoc.FeatureByName(strComponentFootprintID & "-" & CavStrucCol.Item(i).PortApplicationName), partDoc, True, IIf(i <> 1, False, True), True)

                                    End If
                                End If

                            Catch ex As Exception

                            End Try
                        Next
                    Catch ex As Exception

                    End Try
                    ' The new feature is linked to its parent as on the standalone virtual path.
                    ' The undo record is then closed, the undo list is cleared and the method
                    ' returns.
                    Dim cavityfeatureSTemp As Feature = vf.GetFeature
                    SetVirtualCavAttribute(swApp, partDoc, cavityfeatureSTemp, "VirtualParentFeatureID", CStr(MOrificePlug.selectedCavityData.swFeature.GetID))
                    vf.UpdateChildInfoInParent(MOrificePlug.selectedCavityData.swFeature.GetID, cavityfeatureSTemp.GetID)
                    vf = Nothing
                    partDoc.FeatureManager.EnableFeatureTree = True
                    partDoc.FeatureManager.EnableFeatureTreeWindow = True
                    oModelView.EnableGraphicsUpdate = True
                    partDoc.SetDisplayWhenAdded(True)
                    partDoc.SetAddToDB(False)
                    oModelView.SuppressWaitCursorDuringRedraw = True

                    partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
                    bRecordingUndo = False
                    partDoc.ClearUndoList()
                    sCavityData = Nothing
                    CavStrucCol = Nothing
                    Exit Sub
                End If

                ' On the non-virtual merge path the same "CV" renaming applies before creation.
                If Not sCavityData.IsFootPrint Then
                    sCavityData.PortApplicationName = "CV"
                End If


                CreateAxisPlanes()
                Dim bIsAngled As Boolean = False
                If sCavityData.AngleBeta > 0 Then bIsAngled = True
                Dim bIsCVoffset As Boolean = False
                ' The IsOffsetHole class field is reset before the creators run.
                IsOffsetHole = False
                ' This is the same depth rounding as the standalone path, except that the drill
                ' index is passed as a string.
                sCavityData.SetDrillDepth(layoutVariables.GetDrillDepthAccToPrecision(sCavityData.GetDrillDepth(), MOrificePlug.evaluateCircleDia(sCavityData.GetDrillDia()), sCavityData.GetCircleAngle(CStr(layoutVariables.GetDrillIndexFromStructure(sCavityData))), nDecimalDepth))

                If CavityVersion > "5.0" Then
                    If bIsAngled And Not sCavityData.IsFootPrint Then
                        If Not CreateCavityFromStructureData(oface, oPoint, sCavityData, strComponentFootprintID, "Att" & strComponentFootprintID & "-" & sCavityData.PortApplicationName, CavStrucCol, False, Nothing, "", False) Then
                            partDoc.FeatureManager.EnableFeatureTree = True
                            partDoc.FeatureManager.EnableFeatureTreeWindow = True
                            oModelView.EnableGraphicsUpdate = True
                            partDoc.SetDisplayWhenAdded(True)
                            partDoc.SetAddToDB(False)
                            oModelView.SuppressWaitCursorDuringRedraw = True
                            partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
                            sCavityData = Nothing
                            CavStrucCol = Nothing
                            Exit Sub
                        End If
                    Else
                        ' An existing advanced hole is edited instead of being recreated.
                        ' AccessSelections is called before the elements are replaced, and
                        ' ModifyDefinition applies the new definition to the feature.
                        If MOrificePlug.selectedCavityData.IsAdvanceHoleCavity Then
                            Dim swAdvHoleFeat As Feature
                            Dim isDimensionUpdated As Boolean = False
                            swAdvHoleFeat = partDoc.FeatureByName(Trim(MOrificePlug.selectedCavityData.ComponentID & "-" & MOrificePlug.selectedCavityData.PortApplicationName))
                            Dim advHoleFeatData As AdvancedHoleFeatureData = CType(swAdvHoleFeat.GetDefinition(), AdvancedHoleFeatureData)
                            advHoleFeatData.AccessSelections(partDoc, Nothing)
                            Dim elementsData As AdvancedHoleElementData() = Nothing
                            ' EditCreateCavityWithParamHole fills elementsData from sCavityData,
                            ' and those elements become the hole's near-side elements.
                            EditCreateCavityWithParamHole(sCavityData, True, elementsData)
                            advHoleFeatData.SetNearSideElements(elementsData)
                            If swAdvHoleFeat.ModifyDefinition(advHoleFeatData, partDoc, Nothing) Then
                                isDimensionUpdated = True
                            End If
                            If MOrificePlug.selectedCavityData.IsFootPrint Then
                                ' For a footprint, every cavity in the part is scanned, and each
                                ' one's updated structure string is written back as its attribute.
                                Dim layoutVars As LayoutVariables = New LayoutVariables(swApp, partDoc)
                                ' GetAllCavityDataCollectionUsing flagIncludeSketch for the virtual cavities which are already in updated state.

                                Dim allCavities As Collection = layoutVars.GetAllCavityDataCollection(swApp, partDoc, -1)

                                For Each oCavData As CavityData In allCavities
                                    'Merge code
                                    Dim ssCavityData As CCavityStructure
                                    ' ssCavityData is reset to Nothing after each mismatch, and
                                    ' Exit For skips that reset. After the loop it is therefore
                                    ' either the member with the same CavityID (ignoring case) or
                                    ' Nothing.
                                    For i As Integer = 1 To CavStrucCol.Count
                                        ssCavityData = New CCavityStructure
                                        ssCavityData = CavStrucCol.Item(i)
                                        If oCavData.CavityID.ToUpperInvariant() = ssCavityData.CavityID.ToUpperInvariant() Then

                                            Exit For
                                        End If
                                        ssCavityData = Nothing

                                    Next

                                    'End Merge
                                    Try
                                        ' A footprint member with a matching structure gets its
                                        ' own updated string. A member of the same footprint with
                                        ' no match causes sCavityData to be written onto the
                                        ' advanced-hole feature instead.
                                        If oCavData.FootPrintID.ToUpperInvariant = MOrificePlug.selectedCavityData.FootPrintID.ToUpperInvariant() And oCavData.IsFootPrint And Not ssCavityData Is Nothing Then
                                            oCavData.ComponentID = strComponentFootprintID
                                            ssCavityData.FootPrintID = MOrificePlug.selectedCavityData.FootPrintID
                                            SetVirtualCavAttribute(swApp, partDoc, oCavData.swFeature, "FeatureCavityStructure", ssCavityData.GetString)
                                        ElseIf oCavData.FootPrintID.ToUpperInvariant = MOrificePlug.selectedCavityData.FootPrintID.ToUpperInvariant And oCavData.IsFootPrint Then
                                            oCavData.ComponentID = strComponentFootprintID
                                            sCavityData.FootPrintID = MOrificePlug.selectedCavityData.FootPrintID
                                            SetVirtualCavAttribute(swApp, partDoc, swAdvHoleFeat, "FeatureCavityStructure", sCavityData.GetString)
                                        End If
                                    Catch ex As Exception

                                    End Try
                                Next
                            Else
                                ' For a non-footprint hole, the feature is renamed to the new
                                ' component ID and its structure attribute is rewritten.
                                MOrificePlug.selectedCavityData.ComponentID = strComponentFootprintID
                                swAdvHoleFeat.Name = strComponentFootprintID & "-" & sCavityData.PortApplicationName
                                SetVirtualCavAttribute(swApp, partDoc, swAdvHoleFeat, "FeatureCavityStructure", sCavityData.GetString)
                            End If

                            'Update undercut circle depth with cut pattern circle depth 
                            Dim undercuts As Collection
                            ' Built-in undercuts attached to the cavity have their depth equation
                            ' re-pointed. A dimension is chosen when its direction equals the
                            ' cavity axis and its value equals Circle0Depth in internal units.
                            undercuts = MOrificePlug.selectedCavityData.GetAllUnderCutsAttachedToCavity
                            If undercuts.Count > 0 Then
                                Dim ecadUtil As VESTReadCavityData985.Extensions.classes.Utility = New VESTReadCavityData985.Extensions.classes.Utility()
                                Dim swFeat As Feature, dim0 As Dimension, dimVal0 As DisplayDimension, vectDirection As MathVector, vectHoleAxis As MathVector
                                For Each swFeat In undercuts
                                    Dim ucCavData As New VESTReadCavityData985.Extensions.classes.CavityData(swApp, swFeat, partDoc, LengthUnit)
                                    If ucCavData.IsBulitInUC Then
                                        dimVal0 = CType(swFeat.GetFirstDisplayDimension, DisplayDimension)
                                        MOrificePlug.selectedCavityData.CavityAxis(vectHoleAxis)
                                        While Not dimVal0 Is Nothing
                                            dim0 = dimVal0.GetDimension
                                            If Not dim0 Is Nothing Then
                                                vectDirection = dim0.DimensionLineDirection
                                                If ecadUtil.IsTendsToZero(vectDirection.ArrayData(0) - vectHoleAxis.ArrayData(0)) And ecadUtil.IsTendsToZero(vectDirection.ArrayData(1) - vectHoleAxis.ArrayData(1)) _
                                                   And ecadUtil.IsTendsToZero(vectDirection.ArrayData(2) - vectHoleAxis.ArrayData(2)) Then
                                                    ' Only the first dimension that passes both the
                                                    ' direction test and the value test is handled,
                                                    ' because Exit While stops the scan of that
                                                    ' undercut.
                                                    If ecadUtil.IsTendsToZero(ecadUtil.ChangeValueInInternalUnit(MOrificePlug.selectedCavityData.Circle0Depth, LengthUnit) - dim0.SystemValue) Then
                                                        Dim swSelection As Boolean
                                                        partDoc.ClearSelection2(True)
                                                        Dim EquMgr As EquationMgr = partDoc.GetEquationMgr()
                                                        swSelection = partDoc.Extension.SelectByID2(dimVal0.GetNameForSelection(), "DIMENSION", 0.0, 0.0, 0.0, False, 0, Nothing, 0)
                                                        Dim sParamName As String = MOrificePlug.selectedCavityData.GetCircleDepthParamName(0)
                                                        If sParamName <> String.Empty Then
                                                            If ucCavData.PrepareCavityForRead Then
                                                                If Not ucCavData.Free10 = "" Then
                                                                    ' The equation index is stored in ucCavData.Free10.
                                                                    ' The equation is deleted and added again at the
                                                                    ' same index, and it is skipped when Free10 is
                                                                    ' empty.
                                                                    EquMgr.Delete(CInt(ucCavData.Free10))
                                                                    ' Chr(34) is a double quote, so the text has the
                                                                    ' form "dimension" = "param@sketch". This ties the
                                                                    ' undercut depth to the cavity's circle-0 depth
                                                                    ' parameter.
                                                                    Dim sEqu As String = "" & Chr(34) & dimVal0.GetNameForSelection() & Chr(34) & " = " & Chr(34) & sParamName & "@" & MOrificePlug.selectedCavityData.GetProfileSketchName & Chr(34)
                                                                    EquMgr.Add2(CInt(ucCavData.Free10), sEqu, True)

                                                                End If
                                                            End If
                                                            ucCavData = Nothing
                                                        End If

                                                        EquMgr = Nothing

                                                        Exit While
                                                    End If
                                                End If
                                            End If
                                            dimVal0 = CType(swFeat.GetNextDisplayDimension(dimVal0), DisplayDimension)

                                        End While

                                    End If
                                Next
                                ' The part is rebuilt once after all the undercuts are handled.
                                partDoc.EditRebuild3()
                            End If

                            undercuts = Nothing

                        Else
                            IsOffsetHole = False
                            ' Non-advanced-hole cavities above "5.0" are created with the Hole
                            ' creator, and a failure is unwound as on the other paths.
                            If Not CreateCavityFromStructureDataHole(oface, oPoint, sCavityData, strComponentFootprintID, "Att" & strComponentFootprintID & "-" & sCavityData.PortApplicationName, CavStrucCol, False, Nothing, "", False, False) Then
                                partDoc.FeatureManager.EnableFeatureTree = True
                                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                                oModelView.EnableGraphicsUpdate = True
                                partDoc.SetDisplayWhenAdded(True)
                                partDoc.SetAddToDB(False)
                                oModelView.SuppressWaitCursorDuringRedraw = True
                                partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
                                sCavityData = Nothing
                                CavStrucCol = Nothing
                                Exit Sub
                            End If

                        End If
                    End If
                ElseIf CavityVersion > "2.0" Then
                    ' For versions from "2.0" to "5.0", the merged cavity is always created with
                    ' the non-Hole creator.
                    If Not CreateCavityFromStructureData(oface, oPoint, sCavityData, strComponentFootprintID, "Att" & strComponentFootprintID & "-" & sCavityData.PortApplicationName, CavStrucCol, False, Nothing, "", False) Then
                        partDoc.FeatureManager.EnableFeatureTree = True
                        partDoc.FeatureManager.EnableFeatureTreeWindow = True
                        oModelView.EnableGraphicsUpdate = True
                        partDoc.SetDisplayWhenAdded(True)
                        partDoc.SetAddToDB(False)
                        oModelView.SuppressWaitCursorDuringRedraw = True
                        partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
                        sCavityData = Nothing
                        CavStrucCol = Nothing
                        Exit Sub
                    End If
                End If
                partDoc.SetDisplayWhenAdded(True)
                partDoc.SetAddToDB(False)
                partDoc.FeatureManager.EnableFeatureTree = True
                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                oModelView.EnableGraphicsUpdate = True
                oModelView.SuppressWaitCursorDuringRedraw = True

                Dim swObj2 As Feature
                ' The result feature name follows the renaming above: "<ID>-CV" for a
                ' non-footprint plug, and otherwise the selected cavity's application name.
                If MOrificePlug.selectedCavityData.IsFootPrint = False Then
                    swObj2 = partDoc.FeatureByName(strComponentFootprintID & "-CV")
                Else
                    swObj2 = partDoc.FeatureByName(strComponentFootprintID & "-" & MOrificePlug.selectedCavityData.PortApplicationName)
                End If
                Dim data2 As CavityData = New CavityData(swApp, swObj2, partDoc, LengthUnit)

                If data2.PrepareCavityForRead Then
                End If

                If Not MOrificePlug.selectedCavityData.IsAdvanceHoleCavity Then
                    ' Rotation is applied only to non-advanced-hole results and only when
                    ' revolveAngle is not 0.
                    If Not revolveAngle = 0 Then
                        RotateFootprintByAngle(swApp, partDoc, swObj2, revolveAngle)
                    End If
                End If
                ' The rebuild happens before coloring. Display is suspended again while the
                ' coloring is applied, then restored before the undo record is closed.
                partDoc.EditRebuild3()
                oModelView.SuppressWaitCursorDuringRedraw = False
                partDoc.SetAddToDB(True)
                partDoc.SetDisplayWhenAdded(False)
                partDoc.FeatureManager.EnableFeatureTree = False
                partDoc.FeatureManager.EnableFeatureTreeWindow = False
                oModelView.EnableGraphicsUpdate = False

                Dim swColorCav As Coloring = New Coloring(swApp, partDoc, LengthUnit)
                swColorCav.ColorCavityWithCavityObject(swObj2, "", Nothing, Nothing, True)
                swColorCav = Nothing

                partDoc.SetDisplayWhenAdded(True)
                partDoc.SetAddToDB(False)
                partDoc.FeatureManager.EnableFeatureTree = True
                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                oModelView.EnableGraphicsUpdate = True
                oModelView.SuppressWaitCursorDuringRedraw = True
                partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
                bRecordingUndo = False

            End If
            ' All local references are released on the normal exit; early exits release only
            ' sCavityData and CavStrucCol.
            sCavityData = Nothing : CavStrucCol = Nothing : oSketchpoint = Nothing : oSketchMainPoint = Nothing : oProfileSketch = Nothing : ocylindersketch = Nothing : transform = Nothing
        Catch ex As Exception
            ' The display is restored and the undo record closed only when one is still open.
            ' Toggle 196 is put back only between the switch and its normal restore.
            If bRecordingUndo Then
                partDoc.FeatureManager.EnableFeatureTree = True
                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                oModelView.EnableGraphicsUpdate = True
                partDoc.SetDisplayWhenAdded(True)
                partDoc.SetAddToDB(False)
                oModelView.SuppressWaitCursorDuringRedraw = True
                partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
            End If
            If bRestoreAutoDim Then swApp.SetUserPreferenceToggle(196, bSavedAutoDim)
            MsgBox(Err.Description, MsgBoxStyle.Critical, "MDTools")
        End Try
    End Sub

End Class

#End Region ' Class CavityByRevolution
