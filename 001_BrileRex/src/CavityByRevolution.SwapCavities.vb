' Swaps two selected cavities or footprints in the open part. Each one is read into in-memory
' structures, both features are deleted, and each structure is rebuilt on the face and point given
' for it. Its undercuts, o-rings, slots, engravings and envelope are then copied back. Data flows
' from the CavityData wrappers through CopyDataInStructureFromCavity, PopulateFPDataNew and
' PopulateDataForOringAndUnderCutsOfCavity into CCavityStructure and CCavityStructs objects and
' keyed collections, because the original features are gone once deletion starts. All reading must
' finish before the part is locked and the deletions run, and the feature tree, graphics updates
' and browser stay held off until both rebuilds are done. The method returns True only when it
' reaches its end; every earlier exit leaves the default False.
Imports VestLocalization
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports VESTReadCavityData985.Extensions
Imports VESTReadCavityData985.Extensions.classes
Imports VESTReadCavityData985.DrawingAnnotations

Imports VESTCavityStructure985
Imports VESTReadCavityData985
Imports FenleVio
Imports VelviNex
Imports VESTCavityGraphics985
Imports VESTAssyEnvelope985
Imports IxmeMex
Imports VESTVirtualFeature985

Partial Public Class CavityByRevolution
    ''' <summary>
    ''' The face and feature arguments are ByRef. On return, FaceObj1 and FaceObj2 hold the safe
    ''' entities taken before deletion, and CavityObj1 and CavityObj2 are set to Nothing because
    ''' their features no longer exist. FacePoint1 and FacePoint2 are the insertion points handed to
    ''' the rebuild of the first and second structure.
    ''' </summary>
    Public Function SwapTwoCavities(ByRef CavityObj1 As Feature, ByRef FacePoint1 As MathPoint, ByRef FaceObj1 As Face2, ByRef CavityObj2 As Feature, ByRef FacePoint2 As MathPoint, ByRef FaceObj2 As Face2) As Boolean
        'TWO CAVITIES,SELECTED BY USER WILL BE SWAPPED
        'CASES:
        '1. OPPOSITELY PLACED,BOTH SAME (BY DEFAULT)
        '2. OPPOSITELY PLACED, BOTH ARE REVERSE
        '3. OPPOSITELY PLACED,FIRST NORMAL,SECOND REVERSE
        '4. OPPOSITELY PLACED,FIRST REVERSE,SECOND NORMAL
        '
        'CAVITIES MAY BE FOOTPRINTS,INDIVIDUAL CAVITIES OR HYBRID.

        Dim CavityData1 As CavityData
        Dim CavityData2 As CavityData
        ' Holds the footprint parent wrapper while a footprint side is read. It is shared by both
        ' footprint branches and cleared at the end of each one.
        Dim FPCavityData As CavityData

        'Create Class Instance
        CavityData1 = New CavityData(swApp, CavityObj1, partDoc, LengthUnit)
        ' Both wrappers are built before either is validated. If either fails
        ' PrepareCavityForRead, the method stops with a message before anything in the part has
        ' changed.
        CavityData2 = New CavityData(swApp, CavityObj2, partDoc, LengthUnit)

        If CavityData1.PrepareCavityForRead = False Then
            MsgBox(resManager.GetString("TheSelectedCavityIsNotAValidCavity"), MsgBoxStyle.Critical, "MDTools")
            ' Leaving here returns the default False.
            Exit Function
        End If

        If CavityData2.PrepareCavityForRead = False Then
            MsgBox(resManager.GetString("TheSelectedCavityIsNotAValidCavity"), MsgBoxStyle.Critical, "MDTools")
            Exit Function
        End If

        ' Ends up True when the user answers anything but Yes to a preferred-face prompt, and that
        ' value triggers the jump to the end label.
        Dim bcontinue As Boolean

        Try
            Dim sMessage As String
            bcontinue = False

            ' Cavity 2's apparent face location is tested against cavity 1's preferred faces, and
            ' the next check does the reverse, so each cavity is validated for the place the other
            ' one occupies.
            If CommonFunctions.IsOnPreferredFace(CavityData2.ApparentFaceLocation, CavityData1.PreferredFaces) = False Then

                ' The prompt names the component whose preferred faces are not met, lists those
                ' faces, and asks whether to continue.
                sMessage = resManager.GetString("SelectedfaceinnotpreferredtoinsertthisCavity1") & " " & resManager.GetString("AS1") & " " & CavityData1.ComponentID & "."

                sMessage = sMessage & vbCrLf & vbCrLf & resManager.GetString("PreferredFaces") & resManager.GetString("AS1")
                sMessage = sMessage & vbCrLf & CommonFunctions.PreferredFaces(CavityData1.PreferredFaces)
                sMessage = sMessage & vbCrLf & vbCrLf & resManager.GetString("DoYouWantToContinue")

                ' Any answer other than Yes sets the flag that aborts the swap.
                bcontinue = MsgBox(sMessage, (MsgBoxStyle.Information + MsgBoxStyle.YesNo), "MDTools") <> MsgBoxResult.Yes

                If bcontinue = True Then
                    ' Jumps to the label just before End Function, so the part is left untouched
                    ' and False is returned. VB allows a GoTo out of a Try block.
                    GoTo Err_Handler_For_CavityByRevol_1
                End If
            End If

            If CommonFunctions.IsOnPreferredFace(CavityData1.ApparentFaceLocation, CavityData2.PreferredFaces) = False Then

                sMessage = resManager.GetString("SelectedfaceinnotpreferredtoinsertthisCavity1") & " " & resManager.GetString("AS1") & " " & CavityData2.ComponentID & "."

                sMessage = sMessage & vbCrLf & vbCrLf & resManager.GetString("PreferredFaces") & resManager.GetString("AS1")
                sMessage = sMessage & vbCrLf & CommonFunctions.PreferredFaces(CavityData2.PreferredFaces)
                sMessage = sMessage & vbCrLf & vbCrLf & resManager.GetString("DoYouWantToContinue")

                bcontinue = MsgBox(sMessage, (MsgBoxStyle.Information + MsgBoxStyle.YesNo), "MDTools") <> MsgBoxResult.Yes

                If bcontinue = True Then
                    GoTo Err_Handler_For_CavityByRevol_1
                End If
            End If


        Catch ex As Exception

        End Try


        'Prepare data structures in read format
        Dim CavityStruct1 As New CCavityStructure
        Dim FootPrintStruct1 As New CCavityStructs

        Dim CavityStruct2 As New CCavityStructure
        Dim FootPrintStruct2 As New CCavityStructs

        Dim colUndercutxyz As New Collection
        Dim colUndercutid_Lengths As New Collection
        Dim colOringid_Lengths As New Collection
        Dim colUCAndOringIDs As New Collection
        Dim colEngravingIDs As New Collection
        Dim colSlotsIDs As New Collection
        Dim colTextIDs As New Collection
        Dim allCollection As New Collection
        Dim collTextFaces As Collection
        Dim collFPCavities As Collection
        Dim ChildCavityData As CavityData

        Dim nNumberOfEmbossings As Short = 0

        ' The embossing count is read once, and every engraving read below is skipped when it is
        ' zero.
        nNumberOfEmbossings = GetNumberOfEmbossings(partDoc)

        ' layoutVariables is a shared field created on first use and reused by the delete and
        ' stamping calls later on.
        If layoutVariables Is Nothing Then
            layoutVariables = New LayoutVariables(swApp, partDoc)
        End If

        ' Collects cavity data for the whole part, which the undercut and o-ring helper searches
        ' for items related to each cavity being read.
        allCollection = layoutVariables.GetAllCavityDataCollection(swApp, partDoc, CType(-1, swLengthUnit_e))


        'First cavity data will be populated here with source data as it is always placed individually first
        'Then all cavity data collection are going to their assembly data,in assembly location
        'This case is an exception
        'We have to keep data read on before,so we have kept all data in structure first.
        If CavityData1.IsFootPrint = False Then
            ' A single, non-footprint cavity is copied straight into its structure, and its ID is
            ' then set explicitly on that structure.
            CopyDataInStructureFromCavity(CavityData1, CavityStruct1, False, False)
            CavityStruct1.CavityID = CavityData1.CavityID

            ' Adds this cavity's undercut positions and lengths and its o-ring lengths to the
            ' shared collections. These are the same collections every later call of this helper
            ' appends to, with the insertion point and the other cavity's ID passed along.
            PopulateDataForOringAndUnderCutsOfCavity(CavityData1.CavityID, allCollection, colUndercutid_Lengths, colUndercutxyz, colOringid_Lengths, False, True, FacePoint1, CavityData2.CavityID, True)

            ' VB Collection keys must be unique, so Add throws if a key is already present. This
            ' list later drives CopyUCAndOrings for the first rebuilt feature.
            colSlotsIDs.Add(CavityData1.CavityID, CavityData1.CavityID)


            'KEEP EMBOSSINGS DATA
            'MIGHT BE POSSIBLE THEY ARE ON TWO DIFFERENT SIDES
            'Read Embossing
            Try
                ' Virtual cavities use a different stamping lookup from solid ones. Both fill
                ' collTextFaces with the names of text faces tied to the cavity.
                If nNumberOfEmbossings > 0 Then
                    collTextFaces = New Collection

                    If CavityData1.IsVirtual = True Then
                        Call layoutVariables.IsStampingAttachedToVirtualCavity(swApp, partDoc, CavityData1, collTextFaces, LengthUnit, Nothing)
                    Else
                        Call layoutVariables.IsStampingAttachedToCavityOrFP(CavityData1, collTextFaces)
                    End If

                    If collTextFaces.Count > 0 Then
                        ' Each text face found is read into colEngravingIDs for re-creation after
                        ' the rebuild. Any exception is swallowed by the surrounding Catch, so
                        ' engravings may be missing without the swap stopping.
                        For Each sTextFaceName As String In collTextFaces
                            Call ReadEmbossTextAttachedToCavity(swApp, colEngravingIDs, CavityData1, partDoc, sTextFaceName)
                        Next
                    End If

                End If
            Catch ex As Exception

            End Try

        End If


        If CavityData2.IsFootPrint = False Then
            ' Mirrors the first cavity, except that its IDs go to colTextIDs, the list later used
            ' for the second rebuilt feature.
            CopyDataInStructureFromCavity(CavityData2, CavityStruct2, False, False)
            CavityStruct2.CavityID = CavityData2.CavityID

            PopulateDataForOringAndUnderCutsOfCavity(CavityData2.CavityID, allCollection, colUndercutid_Lengths, colUndercutxyz, colOringid_Lengths, False, True, FacePoint2, CavityData1.CavityID, True)

            colTextIDs.Add(CavityData2.CavityID, CavityData2.CavityID)

            Try
                If nNumberOfEmbossings > 0 Then
                    collTextFaces = New Collection

                    If CavityData2.IsVirtual = True Then
                        Call layoutVariables.IsStampingAttachedToVirtualCavity(swApp, partDoc, CavityData2, collTextFaces, LengthUnit, Nothing)
                    Else
                        Call layoutVariables.IsStampingAttachedToCavityOrFP(CavityData2, collTextFaces)
                    End If

                    If collTextFaces.Count > 0 Then
                        For Each sTextFaceName As String In collTextFaces
                            Call ReadEmbossTextAttachedToCavity(swApp, colEngravingIDs, CavityData2, partDoc, sTextFaceName)
                        Next
                    End If

                End If
            Catch ex As Exception

            End Try

        End If

        ' Only released at the end; nothing fills it.
        Dim CavityStructTemp As New CCavityStructure
        Dim FPFeature As Feature = Nothing

        ' These stay empty unless the matching side is a footprint, where they receive the
        ' footprint rotation angle.
        Dim strAngle1 As String = ""
        Dim strAngle2 As String = ""
        Dim strOringComponent As String

        ' A footprint side is read as a parent structure plus a CCavityStructs of its member
        ' cavities.
        If CavityData1.IsFootPrint = True Or CavityData2.IsFootPrint = True Then

            If CavityData1.IsFootPrint = True Then


                strOringComponent = CavityData1.FootPrintID

                'READ INCOMING FOOTPRINT DATA
                Call PopulateFPDataNew(swApp, partDoc, CavityData1, FootPrintStruct1, LengthUnit, False, False)

                'GET CURRENT AS PARENT CAVITY OR ITS PARENT CAVITY
                If CavityData1.FootPrintID = CavityData1.CavityID Then
                    ' Equal footprint and cavity IDs mean the selected cavity is itself the
                    ' footprint parent, so its wrapper is reused. Otherwise the parent feature is
                    ' looked up and wrapped.
                    FPCavityData = CavityData1
                Else
                    ' If no parent is found, the method leaves before the part is locked,
                    ' returning False with nothing changed.
                    If CavityData1.GetFootPrintParentCavity(FPFeature) = True Then
                        FPCavityData = New CavityData(swApp, FPFeature, partDoc, LengthUnit)
                    Else
                        Exit Function
                    End If
                End If

                'READ PARENT OR ITS PARENT DATA
                CopyDataInStructureFromCavity(FPCavityData, CavityStruct1, True, False)
                ' Setting FootPrintID to the structure's own CavityID marks it as the footprint
                ' parent, the same test the envelope step applies at the end.
                CavityStruct1.FootPrintID = CavityStruct1.CavityID

                'GET UNDERCUTS,ORINGS OF ITS PARENT CAVITY
                Call PopulateDataForOringAndUnderCutsOfCavity(FPCavityData.CavityID, allCollection, colUndercutid_Lengths, colUndercutxyz, colOringid_Lengths, False, True, FacePoint1, CavityData2.CavityID, True)

                ' Footprint entries are keyed "k-" plus the port application name. For example,
                ' port "P2" gives key "k-P2", so two entries with the same port name would
                ' collide.
                colSlotsIDs.Add(FPCavityData.CavityID, "k" & "-" & FPCavityData.PortApplicationName)
                CavityStruct1.CavityID = FPCavityData.CavityID
                ' The angle is applied after the rebuild. In the non-virtual branch it goes to
                ' RotateFootprintByAngle; in the virtual branch it is passed through
                ' evaluateCircleDia to InsertCavity.
                strAngle1 = FPCavityData.GetFootprintRotationAngle()

                'READ EMBOSSING ATTACHED WITH INDIVIDUAL OR ANY OF CHILD CAVITY
                Try
                    If nNumberOfEmbossings > 0 Then
                        collFPCavities = New Collection
                        collTextFaces = New Collection

                        ' Fills collFPCavities with every member feature of the footprint.
                        ' Engravings are then searched across all of them, not only the selected
                        ' one.
                        CavityData1.GetAllCavitiesOfFootprint(collFPCavities)

                        If CavityData1.IsVirtual = True Then
                            Call layoutVariables.IsStampingAttachedToVirtualCavity(swApp, partDoc, CavityData1, collTextFaces, LengthUnit, collFPCavities)
                        Else
                            Call layoutVariables.IsStampingAttachedToCavityOrFP(CavityData1, collTextFaces)
                        End If

                        ' Every text face is tried against every member. For example, two text
                        ' faces and three members give up to six reads, counting only members that
                        ' pass PrepareCavityForRead.
                        If collTextFaces.Count > 0 Then
                            For Each sTextFaceName As String In collTextFaces
                                For Each ChildFeature As Feature In collFPCavities
                                    ChildCavityData = New CavityData(swApp, ChildFeature, partDoc, LengthUnit)
                                    If ChildCavityData.PrepareCavityForRead Then
                                        Call ReadEmbossTextAttachedToCavity(swApp, colEngravingIDs, ChildCavityData, partDoc, sTextFaceName)
                                    End If
                                Next
                            Next
                        End If

                    End If
                Catch ex As Exception

                End Try


                'GET ALL CHILD CAVITIES STRUCTURE
                For i As Integer = 1 To FootPrintStruct1.Count
                    'USING INDIVIDUAL CAVITY GET UNDERCUT,ORINGS INFO
                    FootPrintStruct1.Item(i).FootPrintID = CavityStruct1.CavityID
                    ' Each member is re-parented to the parent's CavityID and its undercuts and
                    ' o-rings are appended to the same shared collections as the parent's.
                    Call PopulateDataForOringAndUnderCutsOfCavity(FootPrintStruct1.Item(i).CavityID, allCollection, colUndercutid_Lengths, colUndercutxyz, colOringid_Lengths, False, True, FacePoint1, CavityData2.CavityID, True)
                    colSlotsIDs.Add(FootPrintStruct1.Item(i).CavityID, "k" & "-" & FootPrintStruct1.Item(i).PortApplicationName)

                Next

                ' Cleared so the second footprint branch cannot pick up the first side's parent.
                FPCavityData = Nothing
                FPFeature = Nothing

            End If

            If CavityData2.IsFootPrint = True Then


                ' Mirrors the first footprint branch with the second side's point, the first
                ' cavity's ID as the other cavity, and colTextIDs as the key list.
                strOringComponent = CavityData2.FootPrintID

                'READ INCOMING FOOTPRINT DATA
                Call PopulateFPDataNew(swApp, partDoc, CavityData2, FootPrintStruct2, LengthUnit, False, False)

                'GET CURRENT AS PARENT CAVITY OR ITS PARENT CAVITY
                If CavityData2.FootPrintID = CavityData2.CavityID Then
                    FPCavityData = CavityData2
                Else
                    If CavityData2.GetFootPrintParentCavity(FPFeature) = True Then
                        FPCavityData = New CavityData(swApp, FPFeature, partDoc, LengthUnit)
                    Else
                        Exit Function
                    End If
                End If

                'READ PARENT OR ITS PARENT DATA
                CopyDataInStructureFromCavity(FPCavityData, CavityStruct2, True, False)
                CavityStruct2.FootPrintID = CavityStruct2.CavityID

                'GET UNDERCUTS,ORINGS OF ITS PARENT CAVITY
                Call PopulateDataForOringAndUnderCutsOfCavity(FPCavityData.CavityID, allCollection, colUndercutid_Lengths, colUndercutxyz, colOringid_Lengths, False, True, FacePoint2, CavityData1.CavityID, True)

                ' Same "k-" plus port name keying as the first side, in the second side's list.
                colTextIDs.Add(FPCavityData.CavityID, "k" & "-" & FPCavityData.PortApplicationName)
                CavityStruct2.CavityID = FPCavityData.CavityID
                ' Angle for the second footprint, applied after its rebuild.
                strAngle2 = FPCavityData.GetFootprintRotationAngle()

                'READ EMBOSSING ATTACHED WITH INDIVIDUAL OR ANY OF CHILD CAVITY
                Try
                    If nNumberOfEmbossings > 0 Then
                        collFPCavities = New Collection
                        collTextFaces = New Collection

                        CavityData2.GetAllCavitiesOfFootprint(collFPCavities)

                        If CavityData2.IsVirtual = True Then
                            Call layoutVariables.IsStampingAttachedToVirtualCavity(swApp, partDoc, CavityData2, collTextFaces, LengthUnit, collFPCavities)
                        Else
                            Call layoutVariables.IsStampingAttachedToCavityOrFP(CavityData2, collTextFaces)
                        End If

                        If collTextFaces.Count > 0 Then
                            For Each sTextFaceName As String In collTextFaces
                                For Each ChildFeature As Feature In collFPCavities
                                    ChildCavityData = New CavityData(swApp, ChildFeature, partDoc, LengthUnit)
                                    If ChildCavityData.PrepareCavityForRead Then
                                        Call ReadEmbossTextAttachedToCavity(swApp, colEngravingIDs, ChildCavityData, partDoc, sTextFaceName)
                                    End If
                                Next
                            Next
                        End If

                    End If
                Catch ex As Exception

                End Try


                'GET ALL CHILD CAVITIES STRUCTURE
                For i As Integer = 1 To FootPrintStruct2.Count
                    'USING INDIVIDUAL CAVITY GET UNDERCUT,ORINGS INFO
                    FootPrintStruct2.Item(i).FootPrintID = CavityStruct2.CavityID
                    ' Members of the second footprint are re-parented and their undercut and
                    ' o-ring data appended, as on the first side.
                    Call PopulateDataForOringAndUnderCutsOfCavity(FootPrintStruct2.Item(i).CavityID, allCollection, colUndercutid_Lengths, colUndercutxyz, colOringid_Lengths, False, True, FacePoint2, CavityData1.CavityID, True)
                    colTextIDs.Add(FootPrintStruct2.Item(i).CavityID, "k" & "-" & FootPrintStruct2.Item(i).PortApplicationName)

                Next

                FPCavityData = Nothing
                FPFeature = Nothing

            End If
        End If


        ' Component IDs are captured now, while the wrappers still describe live features. They
        ' name the rebuilt features and are used to find them again later.
        Dim sComponent1 As String = CavityData1.ComponentID
        Dim sComponent2 As String = CavityData2.ComponentID

        ' Locks the part and stops tree, graphics and display updates for the batch of edits. Each
        ' later exit, both failure paths and the normal end, restores these settings and unlocks
        ' the part.
        partDoc.Lock()

        Dim fm As FeatureManager = partDoc.FeatureManager

        oModelView.SuppressWaitCursorDuringRedraw = False
        partDoc.SetAddToDB(True)
        partDoc.SetDisplayWhenAdded(False)

        fm.EnableFeatureTree = False
        fm.EnableFeatureTreeWindow = False
        oModelView.EnableGraphicsUpdate = False


        Dim pSelectedEntity1 As Entity
        Dim pSelectedEntity2 As Entity

        ' Faces are held as Entity so GetSafeEntity can be called on them below.
        pSelectedEntity1 = FaceObj1
        pSelectedEntity2 = FaceObj2

        'Safe entities keep the face references valid while features are deleted
        pSelectedEntity1 = pSelectedEntity1.GetSafeEntity
        pSelectedEntity2 = pSelectedEntity2.GetSafeEntity

        'Prevent Assembly Browser to Rebuild while Grooves will be deleted
        If Not objMDToolsBrowser Is Nothing Then
            objMDToolsBrowser.differUpdate = True
        End If

        'DELETE CAVITY OR FOOTPRINT FROM CURRENT LOCATION
        Call layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, CavityObj1, True, True, True)
        ' Both features are removed only after every read above has finished. From here the
        ' structures and collections are the only source for the rebuild.
        Call layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, CavityObj2, True, True, True)

        'Prevent Assembly Browser to Rebuild while Grooves will be deleted
        Try
            ' Browser updates resume and the browser refreshes once, after both deletions rather
            ' than after each one.
            If Not objMDToolsBrowser Is Nothing Then
                objMDToolsBrowser.differUpdate = False
            End If

            If Not objMDToolsBrowser Is Nothing Then
                objMDToolsBrowser.UpdateBrowser()
            End If

        Catch ex As Exception

        End Try

        ' Hands the safe entities back through the ByRef face arguments, and both insertion paths
        ' below use these faces.
        FaceObj1 = pSelectedEntity1
        FaceObj2 = pSelectedEntity2

        ' The deleted features are cleared in the caller through the ByRef arguments.
        CavityObj1 = Nothing
        CavityObj2 = Nothing

        pSelectedEntity1 = Nothing
        pSelectedEntity2 = Nothing

        ' strComponentFootprintID is a shared field read by the creation helpers. It holds
        ' component 1 for the first rebuild and component 2 for the second.
        strComponentFootprintID = sComponent1

        ' Keeps component 1's ID after the field switches to component 2, and every later lookup
        ' of the first rebuilt feature uses it.
        Dim strAmount As String = strComponentFootprintID
        Dim Feat As Object

        'If it is virtual, insert virtual feature
        'Else insert in old way
        If CavityData1.IsVirtual = True Then
            ' Only CavityData1.IsVirtual is tested, and the choice applies to both sides: either
            ' both are rebuilt as VirtualFootprint objects or both by the structure-based
            ' creators.
            Dim pFPStruct1 As New CCavityStructs
            Dim VF1 As VirtualFootprint
            Dim arrFPStruct1() As CCavityStructure
            Dim arrFPStruct2() As CCavityStructure

            'Build Footprint structure
            If Not FootPrintStruct1 Is Nothing And CavityStruct1.IsFootPrint Then
                ' Collection items are 1-based and the array is 0-based, so item i goes to index i
                ' - 1, and ReDim Preserve grows the array by one each pass. For example, three
                ' members end in indexes 0 to 2. For a single cavity the array stays Nothing.
                For i As Integer = 1 To FootPrintStruct1.Count
                    Dim FPCavityStruct1 As New CCavityStructure
                    FPCavityStruct1 = FootPrintStruct1.Item(i)
                    ReDim Preserve arrFPStruct1(i - 1)
                    FPCavityStruct1.FootPrintID = CavityStruct1.CavityID 'Because parent cavity id here we have 
                    changePortInformation(FPCavityStruct1)
                    arrFPStruct1(i - 1) = FPCavityStruct1
                    pFPStruct1.Add(FPCavityStruct1, "")
                Next
            End If

            ' The parent's port information is adjusted like its members', and a footprint parent
            ' again gets its own CavityID as FootPrintID.
            changePortInformation(CavityStruct1)
            If CavityStruct1.IsFootPrint Then
                CavityStruct1.FootPrintID = CavityStruct1.CavityID
            End If
            ' The structure carries the component ID that the rebuilt features are named with.
            CavityStruct1.ComponentID = strComponentFootprintID


            'Now Call Virtuality here
            VF1 = New VirtualFootprint(swApp, partDoc, LengthUnit, CavityStruct1, arrFPStruct1)
            If Not VF1 Is Nothing Then
                VF1.ComponetID = strComponentFootprintID
                ' Inserts on the first face at the first point, passing the first footprint angle
                ' through evaluateCircleDia. For a single cavity that angle is the empty string.
                VF1.InsertCavity(FaceObj1, FacePoint1, MOrificePlug.evaluateCircleDia(strAngle1), True, True)
            End If
            VF1 = Nothing

            ' The part is rebuilt between insertions so the first cavity is in the model before
            ' the second is placed.
            partDoc.EditRebuild3()
            ' Switches the shared component ID to the second cavity before its structure is
            ' stamped with it.
            strComponentFootprintID = sComponent2

            'Build Footprint structure
            pFPStruct1 = Nothing
            pFPStruct1 = New CCavityStructs
            ' A separate array, arrFPStruct2, is filled here, so the first side's members are not
            ' passed to the second insertion.
            If Not FootPrintStruct2 Is Nothing And CavityStruct2.IsFootPrint Then
                For i As Integer = 1 To FootPrintStruct2.Count
                    Dim FPCavityStruct1 As New CCavityStructure
                    FPCavityStruct1 = FootPrintStruct2.Item(i)
                    ReDim Preserve arrFPStruct2(i - 1)
                    FPCavityStruct1.FootPrintID = CavityStruct2.CavityID 'Because parent cavity id here we have 
                    changePortInformation(FPCavityStruct1)
                    arrFPStruct2(i - 1) = FPCavityStruct1
                    pFPStruct1.Add(FPCavityStruct1, "")
                Next
            End If

            changePortInformation(CavityStruct2)
            If CavityStruct2.IsFootPrint Then
                CavityStruct2.FootPrintID = CavityStruct2.CavityID
            End If
            CavityStruct2.ComponentID = strComponentFootprintID

            'Now Call Virtuality here
            VF1 = New VirtualFootprint(swApp, partDoc, LengthUnit, CavityStruct2, arrFPStruct2)
            If Not VF1 Is Nothing Then
                VF1.ComponetID = strComponentFootprintID
                VF1.InsertCavity(FaceObj2, FacePoint2, MOrificePlug.evaluateCircleDia(strAngle2), True, True)
            End If
            VF1 = Nothing

            ' Rebuild after the second insertion.
            partDoc.EditRebuild3()

            Try
                'Prevent Assembly Browser to Rebuild while Grooves will be deleted
                If Not objMDToolsBrowser Is Nothing Then
                    ' Browser updates are released and the browser refreshed again once both
                    ' virtual insertions exist.
                    objMDToolsBrowser.differUpdate = False
                End If

                If Not objMDToolsBrowser Is Nothing Then
                    objMDToolsBrowser.UpdateBrowser()
                End If

            Catch ex As Exception

            End Try

        Else


            ' Axis planes are created before the first structure-based insertion; they are created
            ' again before the second.
            Call CreateAxisPlanes()

            'Prepare Cavity/FP Name for Memorizing Geometry
            Dim strName As String = "Att" & strComponentFootprintID & "-" & CavityStruct1.PortApplicationName

            Dim CreateCavityStatus As Boolean = False
            Dim IsAngleExist As Boolean = False

            ' Set when the parent, or any footprint member in the loop below, has an AngleBeta
            ' above zero.
            If CavityStruct1.AngleBeta > 0 Then
                IsAngleExist = True
            End If

            If IsAngleExist = False Then
                If Not FootPrintStruct1 Is Nothing Then
                    For j As Short = 1 To FootPrintStruct1.Count
                        If FootPrintStruct1.Item(j).AngleBeta > 0 Then
                            IsAngleExist = True
                            Exit For
                        End If
                    Next
                End If
            End If

            ' The builder is chosen by comparing CavityVersion as strings. Above "5.0", an angled
            ' non-footprint uses CreateCavityFromStructureData and every other case uses the hole
            ' builder. Above "2.0" only, CreateCavityFromStructureData is always used. Otherwise
            ' neither runs, the status stays False and the method exits.
            If EnumAndConst.CavityVersion > "5.0" Then
                If IsAngleExist = True And CavityStruct1.IsFootPrint = False Then
                    CreateCavityStatus = CreateCavityFromStructureData(FaceObj1, FacePoint1, CavityStruct1, strComponentFootprintID, strName, FootPrintStruct1, False, Nothing, "", False)
                Else
                    CreateCavityStatus = CreateCavityFromStructureDataHole(FaceObj1, FacePoint1, CavityStruct1, strComponentFootprintID, strName, FootPrintStruct1, False, Nothing, "", False, False)
                End If
            ElseIf EnumAndConst.CavityVersion > "2.0" Then
                CreateCavityStatus = CreateCavityFromStructureData(FaceObj1, FacePoint1, CavityStruct1, strComponentFootprintID, strName, FootPrintStruct1, False, Nothing, "", False)
            End If

            ' On failure the tree, graphics, display, database mode and wait cursor are restored
            ' and the part is unlocked before returning False.
            If CreateCavityStatus = False Then
                fm.EnableFeatureTree = True
                fm.EnableFeatureTreeWindow = True
                oModelView.EnableGraphicsUpdate = True
                partDoc.SetDisplayWhenAdded(True)
                partDoc.SetAddToDB(False)

                oModelView.SuppressWaitCursorDuringRedraw = True
                partDoc.UnLock()
                Exit Function
            Else
                ' After a successful first insertion the part is rebuilt and the locked,
                ' non-displaying settings are applied again, so the second insertion starts from
                ' the same document settings as the first.
                partDoc.EditRebuild3()

                oModelView.SuppressWaitCursorDuringRedraw = False

                partDoc.SetAddToDB(True)
                partDoc.SetDisplayWhenAdded(False)

                fm.EnableFeatureTree = False
                fm.EnableFeatureTreeWindow = False
                oModelView.EnableGraphicsUpdate = False
                Call CreateAxisPlanes()


                ' From here the shared component ID refers to the second cavity.
                strComponentFootprintID = sComponent2

            End If

            ' Second memorized name, built the same way from component 2 and the second
            ' structure's port name.
            strName = "Att" & strComponentFootprintID & "-" & CavityStruct2.PortApplicationName

            CreateCavityStatus = False
            IsAngleExist = False

            If CavityStruct2.AngleBeta > 0 Then
                IsAngleExist = True
            End If

            If IsAngleExist = False Then
                If Not FootPrintStruct2 Is Nothing Then
                    For j As Short = 1 To FootPrintStruct2.Count
                        If FootPrintStruct2.Item(j).AngleBeta > 0 Then
                            IsAngleExist = True
                            Exit For
                        End If
                    Next
                End If
            End If

            If EnumAndConst.CavityVersion > "5.0" Then
                If IsAngleExist = True And CavityStruct2.IsFootPrint = False Then
                    CreateCavityStatus = CreateCavityFromStructureData(FaceObj2, FacePoint2, CavityStruct2, strComponentFootprintID, strName, FootPrintStruct2, False, Nothing, "", False)
                Else
                    CreateCavityStatus = CreateCavityFromStructureDataHole(FaceObj2, FacePoint2, CavityStruct2, strComponentFootprintID, strName, FootPrintStruct2, False, Nothing, "", False, False)
                End If
            ElseIf EnumAndConst.CavityVersion > "2.0" Then
                CreateCavityStatus = CreateCavityFromStructureData(FaceObj2, FacePoint2, CavityStruct2, strComponentFootprintID, strName, FootPrintStruct2, False, Nothing, "", False)
            End If


            ' Same restore-and-return-False path as for the first insertion.
            If CreateCavityStatus = False Then
                fm.EnableFeatureTree = True
                fm.EnableFeatureTreeWindow = True
                oModelView.EnableGraphicsUpdate = True
                partDoc.SetDisplayWhenAdded(True)
                partDoc.SetAddToDB(False)
                oModelView.SuppressWaitCursorDuringRedraw = True
                partDoc.UnLock()
                Exit Function
            End If

            If CavityStruct1.IsFootPrint Then
                ' The first footprint is found by component 1's ID, kept in strAmount, plus its
                ' port name. The second lookup uses the field, which now holds component 2.
                Feat = partDoc.FeatureByName(strAmount & "-" & CavityStruct1.PortApplicationName)
                If Not Feat Is Nothing Then
                    ' "0" means no rotation, and any other angle string is passed on unchanged.
                    If Not strAngle1 = "0" Then
                        Call EnumAndConst.RotateFootprintByAngle(swApp, partDoc, Feat, strAngle1)
                    End If
                    Feat = Nothing
                End If
            End If

            If CavityStruct2.IsFootPrint Then
                Feat = partDoc.FeatureByName(strComponentFootprintID & "-" & CavityStruct2.PortApplicationName)
                If Not Feat Is Nothing Then
                    If Not strAngle2 = "0" Then
                        Call EnumAndConst.RotateFootprintByAngle(swApp, partDoc, Feat, strAngle2)
                    End If
                    Feat = Nothing
                End If
            End If

        End If


        ' These flags, with the others below, describe the swap for StoreChangeIdentifier at the
        ' end.
        Dim bHasGrooves10mmDepth As Boolean = False
        Dim bHasGroovesNon10mmDepth As Boolean = False
        Dim bHasUndercut As Boolean

        Try
            ' Undercuts are re-created for both rebuilt cavities. If the shared position
            ' collection holds any entries afterwards, the swap counts as having undercuts.
            Call CopyUnderCutIfExistForCavity(CavityStruct1.CavityID, CavityStruct1.ComponentID, True, colUndercutxyz, Nothing)
            Call CopyUnderCutIfExistForCavity(CavityStruct2.CavityID, CavityStruct2.ComponentID, True, colUndercutxyz, Nothing)
            If colUndercutxyz.Count > 0 Then bHasUndercut = True


            If CavityStruct1.IsFootPrint = True Or CavityStruct2.IsFootPrint Then
                ' bIsFootprint is a shared field; this method only ever sets it to True.
                bIsFootprint = True
            End If

        Catch ex As Exception

        End Try

        Dim bIsResize As Boolean
        Dim dResize As Double
        Dim bHasTip As Boolean
        'ADD ORING AND UNDERCUTS,USE MEGEMORIZOD NAME AND TYPE

        dResize = CommonFunctions.EvaluateToDoubleT(CavityStruct1.AngleBeta)
        ' The resize flag is set when the first structure's AngleBeta evaluates above zero; the
        ' second structure is checked only if the first did not set it.
        If dResize > 0 Then bIsResize = True

        ' Free6 equal to "1" marks a tip.
        bHasTip = IIf(CavityStruct1.Free6 = "1", True, False)

        If CavityStruct1.IsFootPrint = True Then
            ' The rebuilt footprint is looked up as component ID, dash, port name, falling back to
            ' the bare ID. For example, strAmount "X12" and port "P1" try "X12-P1", then "X12".
            Feat = partDoc.FeatureByName(strAmount & "-" & CavityStruct1.PortApplicationName)

            If Feat Is Nothing Then
                Feat = partDoc.FeatureByName(strAmount)
            End If

            If Not Feat Is Nothing Then

                'GET UNDERCUT,ORINGS OF ITS PARENT CAVITY
                Call CopyUCAndOrings(colSlotsIDs, Feat, colUCAndOringIDs, colUndercutid_Lengths, True, True)
                Try
                    ' Engravings read before deletion are placed on the first face. A failure here
                    ' is swallowed so the remaining copies still run.
                    Call CopyEngravings(Feat, FaceObj1, colEngravingIDs)
                Catch ex As Exception

                End Try
                Feat = Nothing
            End If
        Else
            ' A single cavity is named by component ID plus CavityType rather than port name, with
            ' the same fallback to the bare ID.
            Feat = partDoc.FeatureByName(strAmount & "-" & CavityStruct1.CavityType)
            If Feat Is Nothing Then Feat = partDoc.FeatureByName(strAmount)

            If Not Feat Is Nothing Then

                'GET UNDERCUT,ORINGS OF ITS PARENT CAVITY
                Call CopyUCAndOrings(colSlotsIDs, Feat, colUCAndOringIDs, colUndercutid_Lengths, True, True)
                Try
                    Call CopyEngravings(Feat, FaceObj1, colEngravingIDs)
                Catch ex As Exception

                End Try
                Feat = Nothing
            End If
        End If

        'This is checked because if footprint element copied flag is 1 so it will overide our flag
        If bHasTip = False Then
            bHasTip = IIf(CavityStruct2.Free6 = "1", True, False)
        End If

        ' The resize flag, like the tip flag, is True if either structure supplies it.
        If bIsResize = False Then
            dResize = CommonFunctions.EvaluateToDoubleT(CavityStruct2.AngleBeta)
            If dResize > 0 Then bIsResize = True
        End If

        Dim pFeature1 As Object = Nothing
        Dim pFeature2 As Object = Nothing

        ' The second feature is found through the shared field, which now holds component 2, and
        ' is handled with colTextIDs and the second face.
        If CavityStruct2.IsFootPrint = True Then
            Feat = partDoc.FeatureByName(strComponentFootprintID & "-" & CavityStruct2.PortApplicationName)
            If Feat Is Nothing Then
                Feat = partDoc.FeatureByName(strComponentFootprintID)
            End If

            If Not Feat Is Nothing Then

                'GET UNDERCUT,ORINGS OF ITS PARENT CAVITY
                Call CopyUCAndOrings(colTextIDs, Feat, colUCAndOringIDs, colUndercutid_Lengths, True, True)
                Try
                    Call CopyEngravings(Feat, FaceObj2, colEngravingIDs)
                Catch ex As Exception

                End Try
                pFeature1 = Feat
                Feat = Nothing
            End If
        Else
            Feat = partDoc.FeatureByName(strComponentFootprintID & "-" & CavityStruct2.CavityType)
            If Feat Is Nothing Then
                Feat = partDoc.FeatureByName(strComponentFootprintID)
            End If

            If Not Feat Is Nothing Then

                'GET UNDERCUT,ORINGS OF ITS PARENT CAVITY
                Call CopyUCAndOrings(colTextIDs, Feat, colUCAndOringIDs, colUndercutid_Lengths, True, True)
                Try
                    Call CopyEngravings(Feat, FaceObj2, colEngravingIDs)
                Catch ex As Exception

                End Try
                pFeature2 = Feat
                Feat = Nothing
            End If
        End If

        ' Slots are re-created for both sides from the shared o-ring length collection, each on
        ' its own face and point, with its footprint members.
        Call CopySlotIfExistForCavity(CavityStruct1, True, colOringid_Lengths, FaceObj1, FacePoint1, FootPrintStruct1)
        Call CopySlotIfExistForCavity(CavityStruct2, True, colOringid_Lengths, FaceObj2, FacePoint2, FootPrintStruct2)


        ' Settings are restored in reverse of how they were applied. The part is unlocked before
        ' the final rebuild, so that rebuild runs with display and tree updates enabled.
        partDoc.SetDisplayWhenAdded(True)
        partDoc.SetAddToDB(False)

        fm.EnableFeatureTree = True
        fm.EnableFeatureTreeWindow = True
        oModelView.EnableGraphicsUpdate = True

        oModelView.SuppressWaitCursorDuringRedraw = True

        partDoc.UnLock()
        partDoc.EditRebuild3()

        ' Each stamp with a cut depth of zero or less sets one groove flag and any positive depth
        ' sets the other, so both flags can end up True.
        If colEngravingIDs.Count > 0 Then
            For Each mInfo As stampinfo In colEngravingIDs
                If mInfo.DepthOfCut <= 0 Then
                    bHasGroovesNon10mmDepth = True
                Else
                    bHasGrooves10mmDepth = True
                End If
            Next
        End If

        'MACRO ENDS HERE

        pFeature1 = Nothing
        ' Both features are looked up again by name after the final rebuild, using the same naming
        ' and fallback rules as before, and not reused from the earlier lookups.
        pFeature2 = Nothing

        If CavityStruct1.IsFootPrint Then
            pFeature1 = partDoc.FeatureByName(strAmount & "-" & CavityStruct1.PortApplicationName)
            If pFeature1 Is Nothing Then
                pFeature1 = partDoc.FeatureByName(strAmount)
            End If
        Else
            pFeature1 = partDoc.FeatureByName(strAmount & "-" & CavityStruct1.CavityType)
            If pFeature1 Is Nothing Then
                pFeature1 = partDoc.FeatureByName(strAmount)
            End If
        End If

        If CavityStruct2.IsFootPrint Then
            pFeature2 = partDoc.FeatureByName(strComponentFootprintID & "-" & CavityStruct2.PortApplicationName)
            If pFeature2 Is Nothing Then
                pFeature2 = partDoc.FeatureByName(strComponentFootprintID)
            End If
        Else
            pFeature2 = partDoc.FeatureByName(strComponentFootprintID & "-" & CavityStruct2.CavityType)
            If pFeature2 Is Nothing Then
                pFeature2 = partDoc.FeatureByName(strComponentFootprintID)
            End If
        End If

        'Memorize Envelope
        'In case of footprint only for parent cavity
        If Not pFeature1 Is Nothing Then

            ' The envelope goes only on a single cavity or a footprint parent, where CavityID and
            ' FootPrintID match ignoring case. It is skipped when Free9 is empty.
            If CavityStruct1.IsFootPrint = False Or CavityStruct1.CavityID.ToLowerInvariant = CavityStruct1.FootPrintID.ToLowerInvariant Then
                ' A missing Free9 is treated as empty, so the following comparison never meets
                ' Nothing.
                If CavityStruct1.Free9 Is Nothing Then
                    CavityStruct1.Free9 = String.Empty
                End If

                If CavityStruct1.Free9 <> String.Empty Then
                    Dim NewEnvelope1 As CreateEnvelope
                    NewEnvelope1 = New CreateEnvelope(swApp, partDoc, LengthUnit)
                    NewEnvelope1.CreateEnvelope(pFeature1, CavityStruct1.Free9, False, True)
                    NewEnvelope1 = Nothing
                End If
            End If

        End If

        If Not pFeature2 Is Nothing Then

            ' Same envelope rule for the second rebuilt feature.
            If CavityStruct2.IsFootPrint = False Or CavityStruct2.CavityID.ToLowerInvariant = CavityStruct2.FootPrintID.ToLowerInvariant Then
                If CavityStruct2.Free9 Is Nothing Then
                    CavityStruct2.Free9 = String.Empty
                End If
                If CavityStruct2.Free9 <> String.Empty Then
                    Dim NewEnvelope2 As CreateEnvelope
                    NewEnvelope2 = New CreateEnvelope(swApp, partDoc, LengthUnit)
                    NewEnvelope2.CreateEnvelope(pFeature2, CavityStruct2.Free9, False, True)
                    NewEnvelope2 = Nothing
                End If
            End If

        End If

        Try
            'Prevent Assembly Browser to Rebuild while Grooves will be deleted


            If Not objMDToolsBrowser Is Nothing Then
                ' Browser updates are released and the browser refreshed once more after envelopes
                ' are added.
                objMDToolsBrowser.differUpdate = False
            End If


            If Not objMDToolsBrowser Is Nothing Then
                objMDToolsBrowser.UpdateBrowser()
            End If

        Catch ex As Exception

        End Try

        ' IsSame compares the two faces, so the same-side identifier is recorded only when
        ' both arguments refer to the same face.
        If swApp.IsSame(FaceObj1, FaceObj2) = swObjectEquality.swObjectSame Then
            ' Both calls pass the same flags; only the recorded change kind differs.
            Call StoreChangeIdentifier(swApp, partDoc, eChangeInPart.Cavity_Swap_on_same_side, bIsFootprint, bHasTip, bIsResize, False, bHasGroovesNon10mmDepth, bHasUndercut, bHasGrooves10mmDepth, False)
        Else
            Call StoreChangeIdentifier(swApp, partDoc, eChangeInPart.Cavity_Swap_on_opposite_side, bIsFootprint, bHasTip, bIsResize, False, bHasGroovesNon10mmDepth, bHasUndercut, bHasGrooves10mmDepth, False)
        End If


        ' The return value becomes True only here, after both rebuilds and all copies have been
        ' attempted.
        SwapTwoCavities = True

        ' Local references to wrappers, structures, features and collections are released before
        ' returning.
        CavityData1 = Nothing
        CavityData2 = Nothing

        CavityStruct1 = Nothing
        FootPrintStruct1 = Nothing

        CavityStruct2 = Nothing
        FootPrintStruct2 = Nothing

        CavityStructTemp = Nothing
        ChildCavityData = Nothing
        FPCavityData = Nothing
        FPFeature = Nothing

        fm = Nothing
        pSelectedEntity1 = Nothing
        pSelectedEntity2 = Nothing

        Feat = Nothing
        collTextFaces = Nothing
        collFPCavities = Nothing
        ' The embossing count is reset along with the other locals.
        nNumberOfEmbossings = 0

' Target of the preferred-face abort: reached before any lock or deletion, so the part is
' unchanged and False is returned.
Err_Handler_For_CavityByRevol_1:


    End Function

End Class
