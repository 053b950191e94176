' Replaces a cavity already in the SolidWorks part with a new cavity definition, carrying over
' chosen parameters of the old one. InsertCavityReplace first reads the selected cavity, its
' footprint parent and the footprint members into CCavityStructure objects. It then decides
' whether the old feature is deleted and rebuilt, or an existing advanced hole feature is edited
' in place. With the document locked and one undo record open, it deletes the old feature or the
' items attached to it, then creates a virtual footprint, a revolve or hole cavity, or a changed
' advanced hole. It then reattaches embossed text or stamping children and adds O-rings and
' undercuts. Class-level state is read and written along the way, including partDoc, oModelView,
' ReplaceInfo, strComponentFootprintID and the selection held in MOrificePlug.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes

Partial Public Class CavityByRevolution
    ''' <summary>
    ''' Returns False only when the active document is not a part. Every other exit returns True,
    ''' including the early ones for a missing face or centre point and a failed cavity creation;
    ''' exceptions raised after the document is locked are rethrown. selCavityData is the cavity
    ''' being replaced and replacingCavity the new definition. footPrintCavities holds the members
    ''' of a new footprint, and the three retain flags are passed on to decide which spot-face and
    ''' drill values move from old to new. OptFP sends a footprint selection down the
    ''' footprint-to-footprint path and keeps ReplaceInfo from being set.
    ''' </summary>
    Friend Function InsertCavityReplace(ByRef selCavityData As CavityData, ByVal replacingCavity As VelviNex.Cavity, ByVal strComponentFootprintID_ As String, ByRef strCavityName As String _
                            , ByRef OptFP As Boolean _
                            , ByVal retainSpotFaceDepth As Boolean _
                            , ByVal retainDrillDia As Boolean _
                            , ByVal retainDrillDepth As Boolean _
                            , Optional ByRef footPrintCavities As VelviNex.Cavity() = Nothing _
                            , Optional ByRef dAngleBeta As Double = Nothing _
                            , Optional ByRef dAngleAlpha As Double = Nothing _
                            ) As Boolean

        Dim swFeatureManager As FeatureManager
        Dim Ent As Entity
        Dim sharedName As String
        Dim sFPEnvelopeAngle As String
        Dim objParentFeature As Object
        Dim iPointCount As Short
        Dim DataIndex As Integer
        Dim iFPIndex As Integer
        Dim bResultOfVestCodeWithMajorChange As Boolean
        Dim cFPparentCavData As CavityData
        Dim swFPParentFeature As Feature
        ' IDs of stamping child features of a virtual cavity, saved before the old feature is
        ' deleted and appended afterwards to the new parent's VirtualChildFeatureID attribute;
        ' stays empty on every other path.
        Dim lstStampingIDs As New List(Of String)
        ' Zero-based array of footprint members handed to the virtual footprint; it stays Nothing
        ' when the new cavity is not a footprint.
        Dim cCavArray() As CCavityStructure
        Dim cCavInfo1 As CCavityStructure
        Dim strFPAngle As String
        Dim swFeatureData As AdvancedHoleFeatureData
        Dim swHoleElements As AdvancedHoleElementData()
        Dim RevcutCavityObject As CavityData
        Dim oSwAppearance As VESTColorCavity985.Coloring
        Dim bResult As Boolean
        Dim embossTextData As CavityData
        Dim swSketch As Sketch
        Dim swSketchSeg As SketchSegment
        Dim swSketchLine As SketchLine
        Dim swSketchPointstart As SketchPoint
        Dim swSketchPointend As SketchPoint
        Dim bSucessCreate As Boolean
        Dim swSketchSub As SolidWorks.Interop.sldworks.Attribute
        Dim swParaDept As Parameter
        Dim swDisplayDim As DisplayDimension

        ' Inputs are copied into class-level fields; strComponentFootprintID is the one used below
        ' to name and find the created features.
        strComponentFootprintID = strComponentFootprintID_
        strCavName = strCavityName

        ' Only part documents are handled; leaving here returns the default False before anything
        ' is changed.
        If partDoc.GetType <> swDocumentTypes_e.swDocPART Then
            MsgBox(resManager.GetString("APartDocumentShouldBeOpenedForThisCommandToRunProperly"), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "MDTools")
            Exit Function
        End If

        ' ReplaceInfo is a class-level field, so it is cleared first and a footprint mode from an
        ' earlier call cannot carry into this one.
        ReplaceInfo = Nothing
        Dim dicORings As Dictionary(Of String, List(Of VelviNex.CORing)) = Nothing
        Dim dicUnderCuts As Dictionary(Of String, List(Of VelviNex.CUnderCut)) = Nothing
        Dim swFace As Face2 = Nothing
        Dim vCenter As MathPoint = Nothing
        ' cCavityStruct becomes the main structure of the new cavity, cFPStructs collects the
        ' members handed to creation, and cRevCutFPStructs holds the old members as read from the
        ' part.
        Dim cCavityStruct As New CCavityStructure
        Dim cFPStructs As New CCavityStructs
        Dim cReplacingCoreFP As New CCavityStructure
        Dim cFPCavityDataForInstatnce As New CCavityStructure
        Dim cRevCutFPStructs As New CCavityStructs
        Dim cRevCutCavStruct As New CCavityStructure
        Dim swFeat8 As Feature = Nothing
        ' True means the old feature is deleted and a new cavity built; False means the existing
        ' advanced hole feature in swFeat1 is edited in place and only the items attached to it
        ' are deleted.
        Dim bCreateCavityRevolve As Boolean = False
        Dim bReplacingCavityIsSuncavity As Boolean = False
        ' Emboss texts read from an old sun cavity before it is deleted; CopyEngravings puts them
        ' on the new feature.
        Dim cFpcavity As New Collection
        Dim allCavityFP As New Collection
        ' Core cavity structure used for the in-place hole edit and for restoring O-rings and
        ' undercuts when ReplaceInfo is set; it is filled only when a footprint is replaced by a
        ' plain cavity.
        Dim cReplaceCoreFP As CCavityStructure = Nothing
        ' The selected cavity's feature; it may be switched to the footprint parent below, and it
        ' is the feature whose definition is edited when no new cavity is built.
        Dim swFeat1 As Feature = selCavityData.swFeature

        ' Any feature that is not an advanced hole is always rebuilt. A revolve cut or base body
        ' footprint replaced by a plain cavity also records its mode, so that the old footprint's
        ' O-rings and undercuts can be restored later.
        If swFeat1.GetTypeName.ToUpperInvariant <> "AdvHoleWzd".ToUpperInvariant Then
            If swFeat1.GetTypeName.ToUpperInvariant = "RevCut".ToUpperInvariant AndAlso selCavityData.IsFootPrint AndAlso Not replacingCavity.IsFootPrint AndAlso Not OptFP Then
                ReplaceInfo = New ReplacingCavityFootprintInfo With {.SelectedFeatMode = ReplacingCavityFootprintInfo.SelectedFeatureMode.Revolve}
            ElseIf swFeat1.GetTypeName.ToUpperInvariant = "BaseBody".ToUpperInvariant AndAlso selCavityData.IsFootPrint AndAlso Not replacingCavity.IsFootPrint AndAlso Not OptFP Then
                ReplaceInfo = New ReplacingCavityFootprintInfo With {.SelectedFeatMode = ReplacingCavityFootprintInfo.SelectedFeatureMode.Virtual}
            End If
            bCreateCavityRevolve = True
        Else
            ' For advanced holes, a footprint of version 6.0 or later replaced by a plain cavity
            ' is edited in place in AdvancedHole mode. Otherwise the feature is rebuilt when the
            ' footprint or sun flags of old and new differ, or when both are sun cavities or both
            ' footprints. Only two plain, non-sun advanced holes leave bCreateCavityRevolve False.
            If selCavityData.IsFootPrint AndAlso selCavityData.CavityVersion >= "6.0" AndAlso Not replacingCavity.IsFootPrint AndAlso Not OptFP Then
                ReplaceInfo = New ReplacingCavityFootprintInfo With {.SelectedFeatMode = ReplacingCavityFootprintInfo.SelectedFeatureMode.AdvancedHole}
                bCreateCavityRevolve = False
            ElseIf swFeat1.GetTypeName2.ToLowerInvariant <> "AdvHoleWzd".ToLowerInvariant Then
                bCreateCavityRevolve = True
            ElseIf Not (selCavityData.IsFootPrint = replacingCavity.IsFootPrint) Then
                bCreateCavityRevolve = True
            ElseIf Not (selCavityData.IsSunCavity = replacingCavity.IsSunCavity) Then
                bCreateCavityRevolve = True
            ElseIf selCavityData.IsSunCavity And replacingCavity.IsSunCavity Then
                bCreateCavityRevolve = True
            ElseIf selCavityData.IsFootPrint And replacingCavity.IsFootPrint Then
                bCreateCavityRevolve = True
            End If
        End If

        'If replaceCavity is footprint
        If selCavityData.IsFootPrint = True Then

            ' Footprint replaced by another footprint, or with OptFP. The centre point comes from
            ' the footprint parent, and each new member is matched to an old member to keep its
            ' values.
            If OptFP Or replacingCavity.IsFootPrint Then
                ' For a virtual footprint, the parent (FootPrintID equal to CavityID) gives its
                ' own face centre, while a child reads its parent feature and uses that face
                ' centre. A non-virtual footprint asks for the parent centre directly.
                If selCavityData.IsVirtual Then

                    If selCavityData.FootPrintID = selCavityData.CavityID Then

                        vCenter = selCavityData.getCavityCenterPointOnFace(CType(swApp.GetMathUtility, MathUtility))
                    Else
                        Dim swplanefeat As Feature = Nothing
                        If selCavityData.GetFootPrintParentCavity(swplanefeat) Then
                            ' The parent feature is wrapped in a CavityData and must be prepared
                            ' for reading before its centre can be taken.
                            Dim cf As New CavityData(swApp, swplanefeat, partDoc, LengthUnit)
                            If cf.PrepareCavityForRead Then
                                vCenter = cf.getCavityCenterPointOnFace(CType(swApp.GetMathUtility, MathUtility))
                            End If
                            cf = Nothing
                            swplanefeat = Nothing
                        End If
                    End If
                Else
                    selCavityData.GetParentCavityCenterPoint(swApp, vCenter)
                End If
                selCavityData.GetCavityFace(swFace)

                ' The old members go into cRevCutFPStructs so their parameters can be matched
                ' below by PortApplicationName.
                mdlInsertCavity.PopulateFPDataNew(swApp, partDoc, selCavityData, cRevCutFPStructs, LengthUnit, False, False)

                CopyDataInStructure(replacingCavity, cCavityStruct, False, True)
                ' The envelope angle is the footprint rotation angle, read from the selected
                ' cavity when it is the parent and from its parent feature otherwise.
                If selCavityData.FootPrintID = selCavityData.CavityID Then

                    cCavityStruct.FPEnvelopeAngle = CStr(selCavityData.GetFootprintRotationAngle)
                Else
                    Dim swplanefeat As Feature = Nothing
                    If selCavityData.GetFootPrintParentCavity(swplanefeat) Then
                        cFPparentCavData = New CavityData(swApp, swplanefeat, partDoc, LengthUnit)
                        If cFPparentCavData.PrepareCavityForRead Then
                            cCavityStruct.FPEnvelopeAngle = CStr(cFPparentCavData.GetFootprintRotationAngle)
                        End If
                    End If
                End If


                ' Each new member gets the selected footprint's ID and envelope angle, then takes
                ' retained values from an old member with the same PortApplicationName. The search
                ' moves on when retention reports False and stops at the first True. For example,
                ' new members P and T against old P, T and A: P and T each find their match, and A
                ' is never used.
                If footPrintCavities IsNot Nothing Then
                    For DataIndex = LBound(footPrintCavities) To UBound(footPrintCavities)
                        CopyDataInStructure(footPrintCavities(DataIndex), cReplacingCoreFP, True, True)
                        cReplacingCoreFP.FootPrintID = selCavityData.FootPrintID


                        If selCavityData.FootPrintID = selCavityData.CavityID Then
                            cReplacingCoreFP.FPEnvelopeAngle = CStr(selCavityData.GetFootprintRotationAngle)
                        Else

                            ' cFPparentCavData is the parent read just above, when the selected
                            ' cavity is not the parent itself.
                            cReplacingCoreFP.FPEnvelopeAngle = CStr(cFPparentCavData.GetFootprintRotationAngle)

                        End If

                        For iPointCount = 1 To cRevCutFPStructs.Count
                            If cReplacingCoreFP.PortApplicationName = cRevCutFPStructs.Item(iPointCount).PortApplicationName Then

                                If GetBackCavityParameterFromOldcavityToNewcavity(cRevCutFPStructs.Item(iPointCount), cReplacingCoreFP, retainSpotFaceDepth, retainDrillDia, retainDrillDepth) = True Then

                                    bResultOfVestCodeWithMajorChange = True

                                    Exit For
                                End If
                            End If
                        Next iPointCount

                        ' A fresh structure is created after each Add, so the next member does not
                        ' overwrite the one just stored in the collection.
                        cFPStructs.Add(cReplacingCoreFP)
                        cReplacingCoreFP = New CCavityStructure
                    Next DataIndex
                End If

                ' When any member took over old values, the new footprint as a whole also takes
                ' retained values from the old footprint parent. On success it inherits that
                ' parent's FootPrintID and envelope angle.
                If bResultOfVestCodeWithMajorChange Then
                    If selCavityData.FootPrintID = selCavityData.CavityID Then
                        cFPparentCavData = selCavityData

                    Else
                        If selCavityData.GetFootPrintParentCavity(swFeat8) Then
                            cFPparentCavData = New CavityData(swApp, swFeat8, partDoc, LengthUnit)

                            If cFPparentCavData.PrepareCavityForRead Then

                            End If
                        End If

                    End If

                    cReplacingCoreFP = Nothing
                    cReplacingCoreFP = New CCavityStructure
                    ' The parent's data is copied into a new structure, with its CavityID set
                    ' explicitly, to serve as the source of the retained values.
                    mdlCutOrCopyAndPasteCavity.CopyDataInStructureFromCavity(cFPparentCavData, cReplacingCoreFP, False, False)
                    cReplacingCoreFP.CavityID = cFPparentCavData.CavityID
                    cReplacingCoreFP.FPEnvelopeAngle = CStr(cFPparentCavData.GetFootprintRotationAngle)
                    If GetBackCavityParameterFromOldcavityToNewcavity(cReplacingCoreFP, cCavityStruct, retainSpotFaceDepth, retainDrillDia, retainDrillDepth) = True Then

                        cCavityStruct.FootPrintID = cFPparentCavData.FootPrintID
                        cCavityStruct.FPEnvelopeAngle = cReplacingCoreFP.FPEnvelopeAngle
                    End If
                End If
                ' For an in-place edit of a child advanced hole inside a footprint, swFeat1 is
                ' switched to swFeat8, the footprint parent feature if one was looked up above.
                ' The hole definition edited later is then the parent's.
                If bCreateCavityRevolve = False And MOrificePlug.selectedCavityData.IsFootPrint = True And MOrificePlug.selectedCavityData.IsAdvanceHoleCavity = True And MOrificePlug.selectedCavityData.CavityID <> MOrificePlug.selectedCavityData.FootPrintID Then

                    swFeat1 = swFeat8
                End If
            Else

                ' Footprint replaced by a plain cavity: the new cavity takes the old cavity's
                ' place within the existing footprint.
                selCavityData.CavityCenterModelCord(vCenter)
                selCavityData.GetCavityFace(swFace)
                CopyDataInStructure(replacingCavity, cRevCutCavStruct, False, True)
                ' When the selected cavity is the footprint parent, the new cavity becomes the
                ' parent structure, and the existing members are reread and tagged with the old
                ' footprint ID. In Revolve or Virtual mode the read also gathers each member's
                ' O-rings and undercuts into the two dictionaries, so they can be restored later.
                If selCavityData.FootPrintID = selCavityData.CavityID Then
                    ' cCavityStruct and cRevCutCavStruct now refer to the same structure, so
                    ' retained values land in both.
                    cCavityStruct = cRevCutCavStruct
                    GetBackCavityParameterForFpCavity(selCavityData, cCavityStruct)
                    If ReplaceInfo IsNot Nothing AndAlso (ReplaceInfo.SelectedFeatMode = ReplacingCavityFootprintInfo.SelectedFeatureMode.Revolve Or ReplaceInfo.SelectedFeatMode = ReplacingCavityFootprintInfo.SelectedFeatureMode.Virtual) Then
                        dicORings = New Dictionary(Of String, List(Of VelviNex.CORing))
                        dicUnderCuts = New Dictionary(Of String, List(Of VelviNex.CUnderCut))

                        PopulateFPDataReplaceForRevolve(swApp, partDoc, selCavityData, cFPStructs, LengthUnit, dicORings, dicUnderCuts, False, False, False)
                    Else
                        mdlInsertCavity.PopulateFPDataNew(swApp, partDoc, selCavityData, cFPStructs, LengthUnit, False, False)
                    End If
                    For iPointCount = 1 To cFPStructs.Count
                        cFPStructs.Item(iPointCount).FootPrintID = selCavityData.FootPrintID
                    Next
                    cCavityStruct.FPEnvelopeAngle = CStr(selCavityData.GetFootprintRotationAngle)
                    ' The new parent is the core structure used by the later O-ring, undercut and
                    ' hole-definition steps.
                    cReplaceCoreFP = cCavityStruct
                Else
                    ' When the selected cavity is a member, the footprint parent stays the main
                    ' structure, and its data is copied into cCavityStruct.
                    If selCavityData.GetFootPrintParentCavity(swFeat8) Then
                        cFPparentCavData = New CavityData(swApp, swFeat8, partDoc, LengthUnit)
                        If cFPparentCavData.PrepareCavityForRead Then

                        End If
                    End If


                    mdlCutOrCopyAndPasteCavity.CopyDataInStructureFromCavity(cFPparentCavData, cCavityStruct, False, False)
                    cCavityStruct.CavityID = cFPparentCavData.CavityID


                    ' The parent's model-space centre becomes the insertion point, so the rebuilt
                    ' footprint is placed at the old parent's centre.
                    cFPparentCavData.CavityCenterModelCord(vCenter)

                    swFPParentFeature = Nothing
                    ' The parent is read a second time to take its rotation angle as the envelope
                    ' angle.
                    If selCavityData.GetFootPrintParentCavity(swFPParentFeature) Then
                        cFPparentCavData = New CavityData(swApp, swFPParentFeature, partDoc, LengthUnit)
                        If cFPparentCavData.PrepareCavityForRead Then
                            cCavityStruct.FPEnvelopeAngle = CStr(cFPparentCavData.GetFootprintRotationAngle)
                        End If

                    End If


                    If ReplaceInfo IsNot Nothing AndAlso (ReplaceInfo.SelectedFeatMode = ReplacingCavityFootprintInfo.SelectedFeatureMode.Revolve Or ReplaceInfo.SelectedFeatMode = ReplacingCavityFootprintInfo.SelectedFeatureMode.Virtual) Then
                        dicORings = New Dictionary(Of String, List(Of VelviNex.CORing))
                        dicUnderCuts = New Dictionary(Of String, List(Of VelviNex.CUnderCut))

                        PopulateFPDataReplaceForRevolve(swApp, partDoc, selCavityData, cRevCutFPStructs, LengthUnit, dicORings, dicUnderCuts, True, False, False)
                    Else
                        mdlInsertCavity.PopulateFPDataNew(swApp, partDoc, selCavityData, cRevCutFPStructs, LengthUnit, False, False)
                    End If

                    ' The member with the selected cavity's PortApplicationName is replaced by the
                    ' new cavity, which keeps the old retained values and the old member's X and Y
                    ' dimensions. All other members are kept and given the footprint ID. For
                    ' example, old members A, B, C with B selected give A, new B, C in that order.
                    For iPointCount = 1 To cRevCutFPStructs.Count
                        If cRevCutFPStructs.Item(iPointCount).PortApplicationName = selCavityData.PortApplicationName Then

                            GetBackCavityParameterForFpCavity(selCavityData, cRevCutCavStruct)
                            cRevCutCavStruct.CavityXDim = cRevCutFPStructs.Item(iPointCount).CavityXDim
                            cRevCutCavStruct.CavityYDim = cRevCutFPStructs.Item(iPointCount).CavityYDim
                            cFPStructs.Add(cRevCutCavStruct)
                            cReplaceCoreFP = cRevCutCavStruct
                        Else
                            cRevCutFPStructs.Item(iPointCount).FootPrintID = selCavityData.FootPrintID
                            cFPStructs.Add(cRevCutFPStructs.Item(iPointCount))
                        End If

                    Next


                    ' The parent's footprint and cavity IDs are both taken from the first
                    ' collected member.
                    cCavityStruct.FootPrintID = cFPStructs.Item(1).FootPrintID
                    cCavityStruct.CavityID = cFPStructs.Item(1).FootPrintID
                End If
                ' Clearing cRevCutFPStructs here means the AngleBeta scan of old members further
                ' down is skipped on this path.
                cFPparentCavData = Nothing
                swFeat8 = Nothing
                cRevCutCavStruct = Nothing
                cRevCutFPStructs = Nothing


            End If


        Else

            ' Selected cavity is not a footprint. The new cavity sits on the old face centre and
            ' takes retained values from the selected instance; members of a new footprint are
            ' added as given, without matching.
            vCenter = selCavityData.getCavityCenterPointOnFace(swMathUtil)
            selCavityData.GetCavityFace(swFace)
            CopyDataInStructure(replacingCavity, cCavityStruct, False, True)
            strFPAngle = cCavityStruct.Circle12Depth
            'Assign from selected feature
            mdlCutOrCopyAndPasteCavity.CopyDataInStructureFromCavity(selCavityData, cFPCavityDataForInstatnce, False, False)

            ' The CavityID is set on the copied structure before it serves as the source of
            ' retained values.
            cFPCavityDataForInstatnce.CavityID = selCavityData.CavityID
            'pass the selected instance to restore the data of the instance
            GetBackCavityParameterFromOldcavityToNewcavity(cFPCavityDataForInstatnce, cCavityStruct, retainSpotFaceDepth, retainDrillDia, retainDrillDepth)

            If footPrintCavities IsNot Nothing Then
                For iFPIndex = LBound(footPrintCavities) To UBound(footPrintCavities)
                    CopyDataInStructure(footPrintCavities(iFPIndex), cReplacingCoreFP, True, True)
                    cFPStructs.Add(cReplacingCoreFP)
                    cReplacingCoreFP = Nothing
                    cReplacingCoreFP = New CCavityStructure
                Next iFPIndex
            End If

        End If
        cReplacingCoreFP = Nothing
        cFPCavityDataForInstatnce = Nothing

        ' Without a face or a centre point nothing can be placed, so the function stops here
        ' before locking the document, still returning True.
        If swFace Is Nothing Then
            MsgBox(resManager.GetString("CouldNotFindFaceObject"), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "MDTools")
            InsertCavityReplace = True
            Exit Function
        End If
        If vCenter Is Nothing Then
            MsgBox(resManager.GetString("NoPointSelected"), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "MDTools")
            InsertCavityReplace = True
            Exit Function
        End If
        ' From here to the end the document is locked, one undo record is open, and tree and
        ' graphics updates are off. Every exit below restores this state, and the Catch rethrows
        ' after doing so.
        partDoc.Lock()
        Try
        swFeatureManager = partDoc.FeatureManager
        partDoc.Extension.StartRecordingUndoObject()
        oModelView.SuppressWaitCursorDuringRedraw = False
        partDoc.SetAddToDB(True)
        partDoc.SetDisplayWhenAdded(False)
        swFeatureManager.EnableFeatureTree = False
        swFeatureManager.EnableFeatureTreeWindow = False
        oModelView.EnableGraphicsUpdate = False
        ' A safe entity of the face is taken before any feature is deleted, so the face can still
        ' be used to place the new cavity afterwards. If that call fails, the plain face is kept.
        Ent = swFace
        Try
            Ent = Ent.GetSafeEntity()
        Catch ex As Exception
        End Try

        ''''''Delete another selected cavities
        If bCreateCavityRevolve Then
            ' differUpdate holds off browser refreshes while the old feature is deleted.
            If mdlInsertCavity.objMDToolsBrowser IsNot Nothing Then
                mdlInsertCavity.objMDToolsBrowser.differUpdate = True
            End If
            Try
                If MOrificePlug.selectedFeature IsNot Nothing Then

                    ' A non-virtual sun cavity replaced by a non-sun cavity has its attached
                    ' emboss texts read into cFpcavity before deletion, when the part has any
                    ' embossings. Errors while reading are ignored so the deletion still happens.
                    If selCavityData.IsSunCavity = True And replacingCavity.IsSunCavity = False And selCavityData.IsVirtual = False Then

                        Try
                            If GetNumberOfEmbossings(partDoc) > 0 Then
                                If selCavityData.IsVirtual = False Then
                                    If layoutVariables.IsStampingAttachedToCavityOrFP(selCavityData, allCavityFP) = True Then

                                    End If
                                End If

                                ' Each name found for the cavity or its footprint is used to read
                                ' the emboss text attached under that name.
                                If allCavityFP.Count > 0 Then


                                    For Each varTempName As String In allCavityFP

                                        ReadEmbossTextAttachedToCavity(swApp, cFpcavity, selCavityData, partDoc, varTempName)
                                    Next varTempName
                                End If

                                allCavityFP = Nothing

                            End If
                        Catch ex As Exception
                        End Try

                        ' The old sun cavity is deleted only after its texts have been read.
                        layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, MOrificePlug.selectedFeature, True, True, True)
                    Else
                        ' For a virtual cavity, the IDs of attached stamping features are saved
                        ' before deletion. For a footprint these are gathered over all of its
                        ' cavities, so they can be linked to the new parent afterwards.
                        If selCavityData.IsVirtual Then
                            If selCavityData.IsFootPrint Then



                                Dim allCavityFPVirtual As New Collection
                                selCavityData.GetAllCavitiesOfFootprint(allCavityFPVirtual)
                                lstStampingIDs = layoutVariables.GetAttachedStampingChildFeatureIDs(swApp, partDoc, selCavityData, LengthUnit, allCavityFPVirtual)
                            Else
                                lstStampingIDs = layoutVariables.GetAttachedStampingChildFeatureIDs(swApp, partDoc, selCavityData, LengthUnit, Nothing)
                            End If
                        End If
                        layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, MOrificePlug.selectedFeature, True, True, False)
                    End If
                End If
            Catch ex As Exception
            End Try
            ' The browser is refreshed once after the deletion, then deferred updating is turned
            ' back on for the creation steps.
            If mdlInsertCavity.objMDToolsBrowser IsNot Nothing Then
                mdlInsertCavity.objMDToolsBrowser.differUpdate = False
            End If
            If mdlInsertCavity.objMDToolsBrowser IsNot Nothing Then
                mdlInsertCavity.objMDToolsBrowser.UpdateBrowser()
            End If
            If mdlInsertCavity.objMDToolsBrowser IsNot Nothing Then
                mdlInsertCavity.objMDToolsBrowser.differUpdate = True
            End If
        Else

            'Deleting An impliedFp also deletes the other impliedCavities that sit on the FP

            Try   'Delete Underucts attached to cavity

                ' In-place edit: the feature itself stays, so only the items attached to it are
                ' removed. Each kind is deleted in its own Try, so a failure with one kind does
                ' not stop the others.
                Dim swUnderCutFeatures As Collection = selCavityData.GetAllUnderCutsAttachedToCavity()
                If swUnderCutFeatures IsNot Nothing Then
                    If swUnderCutFeatures.Count > 0 Then
                        For Each swnFeature As Feature In swUnderCutFeatures
                            layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, swnFeature, False, True, True)
                        Next
                    End If
                End If

            Catch ex As Exception
            End Try

            Try   'Delete ORinggrooves attached to cavity
                Dim swORingFeatures As Collection = selCavityData.GetAllORingGroovesAttachedToCavity()
                If swORingFeatures IsNot Nothing Then
                    If swORingFeatures.Count > 0 Then
                        For Each swnORing As CavityData In swORingFeatures
                            layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, swnORing.swFeature, False, True, True)
                        Next
                    End If
                End If


            Catch ex As Exception
            End Try


            Try  'Delete slotSketches attached to cavity
                Dim swSlotSketchFeatures As Collection = selCavityData.GetAllSlotSketchesAttachedToCavity()
                If swSlotSketchFeatures IsNot Nothing Then
                    If swSlotSketchFeatures.Count > 0 Then
                        For Each swnFeature As Feature In swSlotSketchFeatures
                            layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, swnFeature, False, True, True)
                        Next
                    End If
                End If


            Catch ex As Exception
            End Try
            ' Orifice plugs are picked from all orifice cavities by comparing Free1 with the
            ' selected CavityID, trimmed and case-insensitive.
            Try   'Delete Orifice Plugs attached to cavity
                Dim swOrificeFeatures As Collection = layoutVariables.GetAllOrificeCavityCollection(swApp, partDoc, LengthUnit)
                If swOrificeFeatures IsNot Nothing Then
                    If swOrificeFeatures.Count > 0 Then
                        For Each tempOrificeCavityDt As CavityData In swOrificeFeatures
                            'first checks if its parent cavity or not i.e. Free1 has the parent CavityID
                            If tempOrificeCavityDt.Free1.Trim.ToUpperInvariant = selCavityData.CavityID.Trim.ToUpperInvariant Then
                                layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, tempOrificeCavityDt.swFeature, False, True, True)
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
        ' The selected feature may have been deleted above, so the reference is dropped here.
        MOrificePlug.selectedFeature = Nothing
        '******************************
        swFace = Ent
        '******************************
        'Use swFPEnvAngle after revolve
        sFPEnvelopeAngle = cCavityStruct.FPEnvelopeAngle
        ' Virtual cavities are recreated as a virtual footprint; all others go through revolve
        ' creation, hole creation or the in-place edit.
        If selCavityData.IsVirtual Then


            'Final Code For virtual
            '*********************************************************
            If cFPStructs IsNot Nothing And cCavityStruct.IsFootPrint = True Then
                ' Builds a zero-based array from the one-based collection, growing it by one per
                ' member, with each member pointing to the new parent's CavityID. Three members
                ' fill indices 0 to 2.
                For iCavIndex As Integer = 1 To cFPStructs.Count
                    cCavInfo1 = New CCavityStructure
                    cCavInfo1 = cFPStructs.Item(iCavIndex)

                    ReDim Preserve cCavArray(iCavIndex - 1)
                    cCavInfo1.FootPrintID = cCavityStruct.CavityID

                    mdlCutOrCopyAndPasteCavity.changePortInformation(cCavInfo1)

                    cCavArray(iCavIndex - 1) = cCavInfo1
                Next
            End If


            mdlCutOrCopyAndPasteCavity.changePortInformation(cCavityStruct)
            '10819
            cCavityStruct.FootPrintID = cCavityStruct.CavityID
            ' The new structure is made its own footprint parent and tagged with the component
            ' footprint ID.
            cCavityStruct.ComponentID = strComponentFootprintID
            '***********************************************************************
            Dim swVirtualFoot As New VESTVirtualFeature985.VirtualFootprint(swApp, partDoc, LengthUnit, cCavityStruct, cCavArray)
            ' The virtual footprint is placed on the safe face at the old centre. The envelope
            ' angle saved before deletion is passed through MOrificePlug.evaluateCircleDia.
            If swVirtualFoot IsNot Nothing Then
                swVirtualFoot.ComponetID = strComponentFootprintID
                swVirtualFoot.InsertCavity(swFace, vCenter, MOrificePlug.evaluateCircleDia(sFPEnvelopeAngle), True, False)
            End If
            Try
                ' In Virtual mode the O-rings and undercuts read from the old footprint are
                ' restored on the core cavity; otherwise the mandatory ones are added for the new
                ' structure and its members. A failure here leaves the inserted footprint in
                ' place.
                If ReplaceInfo IsNot Nothing AndAlso ReplaceInfo.SelectedFeatMode = ReplacingCavityFootprintInfo.SelectedFeatureMode.Virtual Then
                    InsertOringAndUndercutInReplaceIfReplacingCavityisNotFP(cReplaceCoreFP, dicORings, dicUnderCuts)
                Else
                    mdlCutOrCopyAndPasteCavity.InsertMandatoryORingIfExistForVirtualCavity(swApp, cCavityStruct, cFPStructs)
                    mdlCutOrCopyAndPasteCavity.InsertMandatoryUnderCutIfExistForVirtualCavity(swApp, cCavityStruct, cFPStructs)
                End If
            Catch ex As Exception

            End Try
            swVirtualFoot = Nothing
        Else
            Dim bcloseAngleReplacingCavity As Boolean
            bcloseAngleReplacingCavity = False
            ' bcloseAngleReplacingCavity selects revolve-based creation below; it is set when the
            ' old cavity has a positive AngleBeta.
            If selCavityData.AngleBeta > 0 Then
                bcloseAngleReplacingCavity = True
            End If

            ' For a footprint, a positive AngleBeta on any old member also sets the flag, but only
            ' when the replacement is itself a footprint; a plain replacement drops the
            ' member-derived flag again. A flag set by the selected cavity's own AngleBeta is
            ' never reset.
            If selCavityData.IsFootPrint Then
                If bcloseAngleReplacingCavity = False Then
                    If Not cRevCutFPStructs Is Nothing Then
                        For iBetaIndex As Short = 1 To cRevCutFPStructs.Count
                            If cRevCutFPStructs.Item(iBetaIndex).AngleBeta > 0 Then
                                bcloseAngleReplacingCavity = True
                                Exit For
                            End If
                        Next iBetaIndex
                    End If

                    If bcloseAngleReplacingCavity = True And replacingCavity.IsFootPrint = False Then

                        bcloseAngleReplacingCavity = False
                    End If
                End If
            End If
            ''''''Delete FP which has no landing Cavity
            cCavityStruct.ComponentID = strComponentFootprintID
            If bCreateCavityRevolve Then
                'Final code for actual cavity

                CreateAxisPlanes()
                ' sharedName joins the component footprint ID and PortApplicationName; for
                ' example, component X1 and port P give "AttX1-P".
                sharedName = "Att" & strComponentFootprintID & "-" & cCavityStruct.PortApplicationName
                Dim eRepCavNamethread As String
                ' Every member is tagged with the new parent's CavityID, and the first non-empty
                ' EnvelopDimensions among them is kept. The New before each assignment is
                ' discarded, so the members in cFPStructs are changed in place.
                If cFPStructs IsNot Nothing And cCavityStruct.IsFootPrint Then
                    cCavityStruct.FootPrintID = cCavityStruct.CavityID
                    For iCavIndex As Integer = 1 To cFPStructs.Count
                        cCavInfo1 = New CCavityStructure
                        cCavInfo1 = cFPStructs.Item(iCavIndex)
                        cCavInfo1.FootPrintID = cCavityStruct.CavityID
                        If eRepCavNamethread = "" And cCavInfo1.EnvelopDimensions <> "" Then
                            eRepCavNamethread = cCavInfo1.EnvelopDimensions
                        End If
                    Next
                End If

                Dim Cavity As CCavityStructure
                If cFPStructs IsNot Nothing And cCavityStruct.IsFootPrint Then
                    For iCavIndex As Integer = 1 To cFPStructs.Count
                        Cavity = New CCavityStructure
                        Cavity = cFPStructs.Item(iCavIndex)
                        ' Any member whose port name, passed through UCaseN, equals BH1 gets the
                        ' kept value. For example, members with EnvelopDimensions "", "D1" and
                        ' "D2" give "D1" to BH1.
                        If CommonFunctions.UCaseN(Cavity.PortApplicationName) = "BH1" Then
                            Cavity.EnvelopDimensions = eRepCavNamethread ''F762021
                        End If

                    Next iCavIndex
                End If
                ' Revolve creation runs only when the angle flag is set and the new cavity is
                ' either below version 6 or not a footprint. For example, a version 5 footprint
                ' with a positive AngleBeta takes this path, while a version 6 footprint takes the
                ' hole path.
                If bcloseAngleReplacingCavity = True And (CommonFunctions.EvaluateToDoubleT(cCavityStruct.CavityVersion) < 6 Or cCavityStruct.IsFootPrint = False) Then


                    ' On failure the UI and document state are restored and the undo record closed
                    ' before leaving, because the Catch below does not run for Exit Function.
                    If CreateCavityFromStructureData(swFace, vCenter, cCavityStruct, strComponentFootprintID, sharedName, cFPStructs, False, Nothing, "", False) = False Then

                        swFeatureManager.EnableFeatureTree = True
                        swFeatureManager.EnableFeatureTreeWindow = True
                        oModelView.EnableGraphicsUpdate = True
                        partDoc.SetDisplayWhenAdded(True)
                        partDoc.SetAddToDB(False)
                        oModelView.SuppressWaitCursorDuringRedraw = True
                        If mdlInsertCavity.objMDToolsBrowser IsNot Nothing Then
                            mdlInsertCavity.objMDToolsBrowser.differUpdate = False
                        End If
                        partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("ReplaceCavity"))
                        partDoc.UnLock()
                        InsertCavityReplace = True
                        Exit Function
                    End If
                    ' A new footprint is rotated by the envelope angle saved before creation. Its
                    ' feature is found by the component footprint ID and port name, the same
                    ' pattern as sharedName without the prefix.
                    If cCavityStruct.IsFootPrint Then
                        objParentFeature = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & cCavityStruct.PortApplicationName)
                        If Not objParentFeature Is Nothing Then
                            If Not sFPEnvelopeAngle = "" Then

                                EnumAndConst.RotateFootprintByAngle(swApp, partDoc, objParentFeature, sFPEnvelopeAngle)
                            End If

                            objParentFeature = Nothing
                        End If
                    End If
                Else
                    ' Hole-based creation with the same inputs; its failure handling matches the
                    ' revolve branch.
                    If CreateCavityFromStructureDataHole(swFace, vCenter, cCavityStruct, strComponentFootprintID, sharedName, cFPStructs, False, Nothing, "", False, False) = False Then

                        swFeatureManager.EnableFeatureTree = True
                        swFeatureManager.EnableFeatureTreeWindow = True
                        oModelView.EnableGraphicsUpdate = True
                        partDoc.SetDisplayWhenAdded(True)
                        partDoc.SetAddToDB(False)
                        oModelView.SuppressWaitCursorDuringRedraw = True
                        If mdlInsertCavity.objMDToolsBrowser IsNot Nothing Then
                            mdlInsertCavity.objMDToolsBrowser.differUpdate = False
                        End If
                        partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("ReplaceCavity"))
                        partDoc.UnLock()
                        InsertCavityReplace = True
                        Exit Function
                    End If

                End If

            Else
                ' In-place edit: AccessSelections is called on the hole data before it is changed,
                ' and ModifyDefinition applies the new near-side elements. The elements are
                ' rebuilt from the chosen structure by a separate CavityByRevolution instance.
                swFeatureData = CType(swFeat1.GetDefinition, AdvancedHoleFeatureData)
                swFeatureData.AccessSelections(partDoc, Nothing)
                swHoleElements = Nothing
                'cavity creation for implied cavity footprint

                Dim cVcavity As New CavityByRevolution(swApp, partDoc, LengthUnit)
                'Hole wizard implied cavity from advanced fp shows weird envelope dimesion
                If ReplaceInfo IsNot Nothing AndAlso ReplaceInfo.SelectedFeatMode = ReplacingCavityFootprintInfo.SelectedFeatureMode.AdvancedHole Then
                    ' In AdvancedHole mode the hole is built from the core cavity structure
                    ' instead of the full structure.
                    cVcavity.EditCreateCavityWithParamHole(cReplaceCoreFP, True, swHoleElements)
                Else
                    cVcavity.EditCreateCavityWithParamHole(cCavityStruct, True, swHoleElements)
                End If
                swFeatureData.SetNearSideElements(swHoleElements)
                swFeat1.ModifyDefinition(swFeatureData, partDoc, Nothing)
                If ReplaceInfo IsNot Nothing AndAlso ReplaceInfo.SelectedFeatMode = ReplacingCavityFootprintInfo.SelectedFeatureMode.AdvancedHole Then
                    ' The structure string stored on the feature matches the one the hole was
                    ' built from, so later reads of the feature see the new data.
                    CommonFunctions.SetVirtualCavAttribute(swApp, partDoc, swFeat1, "FeatureCavityStructure", If(cReplaceCoreFP Is Nothing, Nothing, cReplaceCoreFP.GetString))
                Else
                    CommonFunctions.SetVirtualCavAttribute(swApp, partDoc, swFeat1, "FeatureCavityStructure", cCavityStruct.GetString)
                End If

                RevcutCavityObject = New CavityData(swApp, swFeat1, partDoc, LengthUnit)
                RevcutCavityObject.ComponentID = strComponentFootprintID
                '''''' Update bodFolder color of the parent revolve cut
                ''''''
                Try
                    ' The old feature is recoloured, and any error is ignored.
                    If selCavityData.swFeature Is Nothing = False Then
                        oSwAppearance = New VESTColorCavity985.Coloring(swApp, partDoc, LengthUnit)
                        bResult = oSwAppearance.ColorCavityWithCavityObject(selCavityData.swFeature, "", Nothing, Nothing, True)
                        oSwAppearance = Nothing
                    End If
                Catch ex As Exception
                End Try

            End If
        End If
        If bCreateCavityRevolve Then

            ' The new parent feature is looked up by name to reattach stamping or emboss items.
            ' Virtual mode names a plain cavity by its ComponentID alone, while non-virtual mode
            ' appends CavityType.
            If layoutVariables.IsVirtualMode(swApp, partDoc, False) = True Then
                If cCavityStruct.IsFootPrint Then
                    objParentFeature = CObj(partDoc).FeatureByName(cCavityStruct.ComponentID & "-" & cCavityStruct.PortApplicationName)
                Else
                    objParentFeature = CObj(partDoc).FeatureByName(cCavityStruct.ComponentID)
                End If
                If Not objParentFeature Is Nothing Then
                    embossTextData = New CavityData(swApp, objParentFeature, partDoc, LengthUnit)
                    Dim strChildIDs As String = CommonFunctions.GetStoredVirtualCavAttribute(swApp, partDoc, embossTextData.swFeature, "VirtualChildFeatureID")
                    ' VirtualChildFeatureID is a semicolon-separated list, and the saved stamping
                    ' IDs are appended to it. For example, stored "12;15" with saved "20" gives
                    ' "12;15;20"; an empty stored value gives just "20".
                    Dim lstVURevcut As List(Of String) = If(Not String.IsNullOrWhiteSpace(strChildIDs), strChildIDs.Split(";"c).ToList(), New List(Of String))
                    For Each strRevId As String In lstStampingIDs
                        lstVURevcut.Add(strRevId)
                    Next
                    strChildIDs = String.Join(";", lstVURevcut)
                    Try
                        ' Each stamping feature's first sub-feature has its VESTPARAM_2 parameter
                        ' set to the new CavityID. A failure stops the remaining ones, but the
                        ' joined list is still stored.
                        For Each revFeatname As String In lstStampingIDs
                            Dim revFeat As Feature = CType(partDoc, PartDoc).FeatureById(CInt(revFeatname))
                            Dim revFeatSketch As Feature = revFeat.GetFirstSubFeature
                            Dim revFeatSketchSub As SolidWorks.Interop.sldworks.Attribute = revFeatSketch.GetSpecificFeature2
                            Dim revFeatSketchDepthParam As Parameter = revFeatSketchSub.GetParameter("VESTPARAM_2")
                            revFeatSketchDepthParam.SetStringValue2(embossTextData.CavityID, swInConfigurationOpts_e.swThisConfiguration, "")
                        Next
                    Catch ex As Exception
                    End Try
                    CommonFunctions.SetVirtualCavAttribute(swApp, partDoc, embossTextData.swFeature, "VirtualChildFeatureID", strChildIDs)
                End If

            Else
                'Changes to handle Free1 Data-Change Request
                If cCavityStruct.IsFootPrint = True Then
                    objParentFeature = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & cCavityStruct.PortApplicationName)
                Else
                    objParentFeature = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & cCavityStruct.CavityType)
                End If


                If Not objParentFeature Is Nothing Then
                    embossTextData = New CavityData(swApp, objParentFeature, partDoc, LengthUnit)

                    'For a general sketch in a component that was embossed, If the component is replaced via anoter cmp the spotface dim is lost. When doing insertSketch should be Created in new component with all Dims
                    If selCavityData.IsSunCavity And embossTextData.IsSunCavity = False Then

                        CopyEngravings(objParentFeature, swFace, cFpcavity)
                    Else

                        Dim EmbosText3DFeature As Feature = layoutVariables.EmbossFeature
                        If EmbosText3DFeature IsNot Nothing Then

                            Try
                                swSketch = EmbosText3DFeature.GetSpecificFeature2

                                'Code to get the Sketch in which sketch Text is inserted

                                Dim EmbText_SketchParent As Feature = Nothing
                                ' The sketch holding the text is the footprint selection sketch
                                ' for a footprint and the cavity selection sketch for a sun
                                ' cavity. For other cavities, the parent is the cavity feature
                                ' itself.
                                Dim InsertTextSketch_1 As Sketch = Nothing
                                If embossTextData.IsFootPrint Then
                                    If embossTextData.GetFootPrintSelectionSketch(InsertTextSketch_1) Then
                                        EmbText_SketchParent = InsertTextSketch_1
                                    End If
                                Else
                                    If embossTextData.GetCavitySelectionSketch(InsertTextSketch_1) Then
                                        If embossTextData.IsSunCavity Then
                                            EmbText_SketchParent = InsertTextSketch_1
                                        Else
                                            EmbText_SketchParent = embossTextData.swFeature
                                        End If
                                    End If
                                End If

                                ' With a single child, that child's sketch is pointed at the new
                                ' CavityID. With several children, the first Cut child is kept to
                                ' be moved, and the sketches of all the others are pointed at the
                                ' new CavityID.
                                If EmbText_SketchParent IsNot Nothing Then
                                    Dim subfeatures() As Object
                                    subfeatures = EmbosText3DFeature.GetChildren
                                    Dim currentcav As Feature = Nothing
                                    Dim sktFeat_1 As Feature = Nothing
                                    Dim isSketchCutfound As Boolean = False
                                    If Not subfeatures Is Nothing Then
                                        If UBound(subfeatures) = 0 Then
                                            currentcav = subfeatures(0)
                                            sktFeat_1 = currentcav.GetFirstSubFeature
                                            swSketchSub = sktFeat_1.GetSpecificFeature2
                                            swParaDept = swSketchSub.GetParameter("VESTPARAM_2")
                                            swParaDept.SetStringValue2(embossTextData.CavityID, swInConfigurationOpts_e.swThisConfiguration, "")
                                        Else

                                            For Each selfeate As Feature In subfeatures
                                                If selfeate.GetTypeName.ToUpperInvariant = "Cut".ToUpperInvariant And isSketchCutfound = False Then
                                                    currentcav = selfeate
                                                    isSketchCutfound = True
                                                Else
                                                    sktFeat_1 = selfeate.GetFirstSubFeature
                                                    swSketchSub = sktFeat_1.GetSpecificFeature2
                                                    swParaDept = swSketchSub.GetParameter("VESTPARAM_2")
                                                    swParaDept.SetStringValue2(embossTextData.CavityID, swInConfigurationOpts_e.swThisConfiguration, "")
                                                End If

                                            Next
                                        End If
                                    End If
                                    ' The cut and then the emboss feature are reordered relative
                                    ' to the text parent, and the part is rebuilt so the new order
                                    ' takes effect.
                                    partDoc.Extension.ReorderFeature(currentcav.Name, EmbText_SketchParent.Name, 3)
                                    partDoc.Extension.ReorderFeature(EmbosText3DFeature.Name, EmbText_SketchParent.Name, 3)
                                    partDoc.EditRebuild3()
                                End If

                                Dim swTextsketchSegaray As Object
                                ' Each segment of the emboss sketch is treated as a line. With the
                                ' emboss sketch open for editing, its end points are passed with
                                ' the text sketch to attachTextToCavityCenterPoint.
                                swTextsketchSegaray = swSketch.GetSketchSegments()

                                If swTextsketchSegaray IsNot Nothing Then
                                    Dim counter As Short
                                    For counter = 0 To UBound(swTextsketchSegaray)
                                        swSketchSeg = swTextsketchSegaray(counter)
                                        swSketchLine = swSketchSeg
                                        swSketchPointstart = swSketchLine.GetStartPoint2
                                        swSketchPointend = swSketchLine.GetEndPoint2
                                        bSucessCreate = swSketchPointstart.Select4(True, Nothing)
                                        bSucessCreate = swSketchPointend.Select4(True, Nothing)

                                        partDoc.ClearSelection2(True)

                                        partDoc.Extension.SelectByID2(EmbosText3DFeature.Name, "SKETCH", 0, 0, 0, False, 0, Nothing, 0)
                                        partDoc.EditSketch()

                                        attachTextToCavityCenterPoint(partDoc, InsertTextSketch_1, swSketchPointstart, swSketchPointend, swDisplayDim)

                                    Next

                                End If
                                ' Hides the sketch, clears the selection and leaves sketch
                                ' editing, so the document is not left inside the emboss sketch.
                                partDoc.BlankSketch()
                                partDoc.ClearSelection2(True)
                                partDoc.InsertSketch2(True)




                            Catch ex As Exception

                            End Try

                        End If
                    End If


                End If

            End If
        End If

        'Change made to insert the Oring  for the parent advancedbit after replacing the footprint cavity so that the Oring function checks for the ccb of the replace and replaced cavity
        Try
            ' Only one of three insertions runs: AdvancedHole mode works on the edited feature and
            ' its core structure, and Revolve mode restores the saved dictionaries. Every other
            ' case adds the mandatory items for the new structure and its members.
            If ReplaceInfo IsNot Nothing AndAlso ReplaceInfo.SelectedFeatMode = ReplacingCavityFootprintInfo.SelectedFeatureMode.AdvancedHole Then
                InsertMandatoryOringAndUndercutInReplace(swFeat1, cReplaceCoreFP)
            Else

                If ReplaceInfo IsNot Nothing AndAlso ReplaceInfo.SelectedFeatMode = ReplacingCavityFootprintInfo.SelectedFeatureMode.Revolve Then

                    InsertOringAndUndercutInReplaceIfReplacingCavityisNotFP(cReplaceCoreFP, dicORings, dicUnderCuts)


                Else
                    InsertMandatoryORingIfExistForCavity(cCavityStruct, cFPStructs)
                    InsertMandatoryUnderCutIfExistForCavity(cCavityStruct, cFPStructs)

                End If

            End If

        Catch ex As Exception

        End Try

        Catch
            ' On an exception, the same state as on the normal exit is restored, without the
            ' rebuild or browser refresh, and the exception is rethrown.
            If swFeatureManager IsNot Nothing Then
                swFeatureManager.EnableFeatureTree = True
                swFeatureManager.EnableFeatureTreeWindow = True
            End If
            oModelView.EnableGraphicsUpdate = True
            partDoc.SetDisplayWhenAdded(True)
            partDoc.SetAddToDB(False)
            oModelView.SuppressWaitCursorDuringRedraw = True
            If mdlInsertCavity.objMDToolsBrowser IsNot Nothing Then
                mdlInsertCavity.objMDToolsBrowser.differUpdate = False
            End If
            partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("ReplaceCavity"))
            partDoc.UnLock()
            Throw
        End Try
        ' Normal exit: the document state is restored and the document unlocked before the
        ' rebuild, then graphics and browser updates are turned back on.
        partDoc.SetDisplayWhenAdded(True)
        partDoc.SetAddToDB(False)
        swFeatureManager.EnableFeatureTree = True
        swFeatureManager.EnableFeatureTreeWindow = True
        oModelView.SuppressWaitCursorDuringRedraw = True
        partDoc.UnLock()
        partDoc.EditRebuild3()
        oModelView.EnableGraphicsUpdate = True
        If mdlInsertCavity.objMDToolsBrowser IsNot Nothing Then
            mdlInsertCavity.objMDToolsBrowser.differUpdate = False
        End If
        If mdlInsertCavity.objMDToolsBrowser IsNot Nothing Then
            mdlInsertCavity.objMDToolsBrowser.UpdateBrowser()
        End If
        ' Change identifiers are stored only for non-virtual cavities.
        If selCavityData IsNot Nothing Then
            If selCavityData.IsVirtual = False Then
                DrawingAnnotations.StoreChangeIdentifier(swApp, partDoc, DrawingAnnotations.eChangeInPart.InsertCavity, False, False, False, True, False, False, False, False)
            End If
        End If
        ' Closing the undo record last makes the deletion, creation and reattachment one undo
        ' step.
        partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("ReplaceCavity"))

        ' References are released and ReplaceInfo cleared, so the next call starts without a mode
        ' left from this one.
        swFeatureManager = Nothing
        vCenter = Nothing
        swFace = Nothing

        Ent = Nothing
        cCavityStruct = Nothing

        cFPStructs = Nothing
        objParentFeature = Nothing
        cReplacingCoreFP = Nothing
        cFPCavityDataForInstatnce = Nothing
        cFPparentCavData = Nothing
        cRevCutCavStruct = Nothing
        swFeat8 = Nothing

        cRevCutFPStructs = Nothing

        ReplaceInfo = Nothing
        cReplaceCoreFP = Nothing
        dicORings = Nothing
        InsertCavityReplace = True
    End Function

End Class
