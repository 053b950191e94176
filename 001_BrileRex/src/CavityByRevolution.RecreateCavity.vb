' Rebuilds a cavity in the active part from a saved cavity structure, and carries user-set
' parameters from an old cavity over to its replacement. ReCreateCavity locks the part and
' suspends tree and graphics updates. It then either inserts a virtual footprint or builds real
' features through CreateCavityFromStructureData or CreateCavityFromStructureDataHole. It turns
' the suspended settings back on at both its failure exit and its success exit. The two GetBack
' functions copy identity, angles, port nets, spot face, drill depth and drill diameter into a new
' structure, clamping copied values to limits of the new cavity. The methods depend on class state
' such as partDoc, oModelView, swApp and LengthUnit, which must be set before they are called.
Imports SolidWorks.Interop.swcommands
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished
Imports System.Runtime.InteropServices
Imports CavityXSectionControl985
Imports VESTReadCavityData985
Imports VESTCavityStructure985
Imports RalvoDor
Imports IxmeMex
Imports VESTDRC985
Imports VESTSelect985
Imports FenleVio
Imports VESTColorCavity985
Imports VESTMDToolsSettings985
Imports VESTAssyEnvelope985
Imports VelviNex
Imports VESTCavityGraphics985
Imports VESTCavityBrowser985
Imports VestNetColor985
Imports VESTEmbossText985
Imports VESTORingGroove985
Imports VESTVirtualFeature985
Partial Public Class CavityByRevolution

    ''===================================================================================================
    ''    Procedure
    ''        Name: GetCavityDataByID()
    ''
    ''        Function:
    ''            First find the active document & call the function to get the cavity data info
    ''===================================================================================================
    Public Sub GetCavityDataByID(ByVal StrID As String, ByVal oApp As SldWorks, ByRef oCavData As VESTReadCavityData985.Extensions.classes.CavityData)

        ' The layout reader is built for whichever document is active at call time, so only that
        ' document's cavities are searched, and the whole collection is read again on every call.
        Dim olayout As New VESTReadCavityData985.Extensions.classes.LayoutVariables(oApp, CType(oApp.ActiveDoc, SolidWorks.Interop.sldworks.ModelDoc2))
        Dim collData As Microsoft.VisualBasic.Collection

        collData = olayout.GetAllCavityDataCollection(oApp, CType(oApp.ActiveDoc, SolidWorks.Interop.sldworks.ModelDoc2), LengthUnit)

        Dim oCavDat As VESTReadCavityData985.Extensions.classes.CavityData
        For Each oCavDat In collData
            ' IDs match case-insensitively and the first match wins; if nothing matches, oCavData
            ' keeps whatever value the caller passed in.
            If oCavDat.CavityID.ToUpperInvariant() = StrID.ToUpperInvariant() Then
                oCavData = oCavDat
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs finalization, then forces a full collection and waits for pending finalizers before
    ''' returning.
    ''' </summary>
    Public Sub ForceFinalize()
        Me.Finalize()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    '''<summary>
    ''' This Function recreate the cavity using the saved cavity structure.
    ''' </summary>
    Public Function ReCreateCavity(ByVal oface As Face2, ByVal oPoint As MathPoint, _
                                   ByRef oCavityStruct As CCavityStructure, _
                                   ByRef StrComponentID As String, _
                                   ByRef oCavityStructColl As CCavityStructs, _
                                   Optional ByVal skipRebuild As Boolean = False, Optional ByVal IsVirtualDesignMode As Boolean = False) As Boolean


        ' Exit Function here returns False, the Boolean default; these checks come before Lock, so
        ' nothing has to be restored.
        If partDoc Is Nothing Then
            Exit Function
        ElseIf partDoc.GetType <> swDocumentTypes_e.swDocPART Then
            Exit Function
        End If
        partDoc.Lock()

        Dim swFeatMgr As FeatureManager = partDoc.FeatureManager

        oModelView.SuppressWaitCursorDuringRedraw = False

        ' SetAddToDB(True) adds sketch entities straight to the model database, and
        ' SetDisplayWhenAdded(False) stops them being drawn one by one; both, with the tree and
        ' graphics flags below, are turned back on at each exit after Lock.
        partDoc.SetAddToDB(True)
        partDoc.SetDisplayWhenAdded(False)


        swFeatMgr.EnableFeatureTree = False
        swFeatMgr.EnableFeatureTreeWindow = False
        oModelView.EnableGraphicsUpdate = False


        ' Virtual mode inserts a VirtualFootprint instead of real features; this branch has no
        ' success check, so it always continues to the common restore code and returns True.
        If IsVirtualDesignMode = True Then

            Dim oOtherCavs() As VESTCavityStructure985.CCavityStructure
            Dim oVirCav As VirtualFootprint

            ' For a footprint, each cavity in the collection gets the footprint's CavityID as
            ' FootPrintID and is copied into a zero-based array; the collection is one-based, so k
            ' = 1..3 fills indices 0..2, and with no collection oOtherCavs stays Nothing.
            If Not oCavityStructColl Is Nothing And oCavityStruct.IsFootPrint = True Then

                Dim n As Integer = oCavityStructColl.Count()

                For k = 1 To n
                    Dim oCavStruct1 As New CCavityStructure()
                    oCavStruct1 = oCavityStructColl.Item(k)

                    ReDim Preserve oOtherCavs(k - 1)
                    oCavStruct1.FootPrintID = oCavityStruct.CavityID
                    changePortInformation(oCavStruct1)
                    oOtherCavs(k - 1) = oCavStruct1
                Next
            End If

            ' The main structure gets the same port handling, a footprint points FootPrintID at
            ' its own CavityID, and ComponentID is set before the structure is passed to
            ' VirtualFootprint.
            changePortInformation(oCavityStruct)
            If oCavityStruct.IsFootPrint = True Then
                oCavityStruct.FootPrintID = oCavityStruct.CavityID
            End If
            oCavityStruct.ComponentID = StrComponentID

            oVirCav = New VirtualFootprint(swApp, partDoc, LengthUnit, oCavityStruct, oOtherCavs)
            If Not oVirCav Is Nothing Then
                oVirCav.ComponetID = StrComponentID
                oVirCav.InsertCavity(oface, oPoint, evaluateCircleDia(oCavityStruct.FPEnvelopeAngle), True, True)
            End If
            oVirCav = Nothing

        Else

            CreateAxisPlanes()

            ' Name built from component ID and application name, e.g. ID "12" and application "P1"
            ' give "Att12-P1".
            Dim StrComponent As String = "Att" & StrComponentID & "-" & oCavityStruct.PortApplicationName
            Dim BlnSuccess As Boolean = False
            Dim BlnEPRoutine As Boolean = False

            ' The angled builder is chosen when the main cavity or any cavity in the collection
            ' has AngleBeta > 0; CavityVersion comes from the main cavity first, otherwise from
            ' the first such collection item.
            If (oCavityStruct.AngleBeta > 0) Then
                BlnEPRoutine = True
                CavityVersion = oCavityStruct.CavityVersion
            End If

            If BlnEPRoutine = False Then
                If Not oCavityStructColl Is Nothing Then
                    For k As Short = 1 To CShort(oCavityStructColl.Count)
                        If oCavityStructColl.Item(k).AngleBeta > 0 Then
                            BlnEPRoutine = True
                            CavityVersion = oCavityStructColl.Item(k).CavityVersion
                            Exit For
                        End If
                    Next
                End If
            End If

            ' Footprints always go to the hole builder, even when an angled cavity was found; only
            ' the hole builder receives skipRebuild.
            If (BlnEPRoutine = True) And oCavityStruct.IsFootPrint = False Then
                BlnSuccess = CreateCavityFromStructureData(oface, oPoint, oCavityStruct, StrComponentID, StrComponent, oCavityStructColl, False, Nothing, "", False)
            Else
                BlnSuccess = CreateCavityFromStructureDataHole(oface, oPoint, oCavityStruct, StrComponentID, StrComponent, oCavityStructColl, False, Nothing, "", False, skipRebuild)
            End If

            ' The failure exit restores the same settings as the success path and unlocks the
            ' part, but skips the change identifier and the rebuild, and returns False.
            If BlnSuccess = False Then
                swFeatMgr.EnableFeatureTree = True
                swFeatMgr.EnableFeatureTreeWindow = True
                oModelView.EnableGraphicsUpdate = True
                partDoc.SetDisplayWhenAdded(True)
                partDoc.SetAddToDB(False)
                oModelView.SuppressWaitCursorDuringRedraw = True
                partDoc.UnLock()
                Exit Function
            End If

        End If


        ' Records a cavity change on the part while display is still suspended; this runs after
        ' both virtual and real creation.
        VESTReadCavityData985.DrawingAnnotations.StoreChangeIdentifier(swApp, partDoc, VESTReadCavityData985.DrawingAnnotations.eChangeInPart.ECHANGEINCAVITY, False, False, False, False, False, False, False, False)
        partDoc.SetDisplayWhenAdded(True)
        partDoc.SetAddToDB(False)
        swFeatMgr.EnableFeatureTree = True
        swFeatMgr.EnableFeatureTreeWindow = True
        oModelView.EnableGraphicsUpdate = True
        oModelView.SuppressWaitCursorDuringRedraw = True

        partDoc.UnLock()
        ' With skipRebuild True, the part is unlocked but not rebuilt here.
        If skipRebuild = False Then
            partDoc.EditRebuild3()
        End If

        swFeatMgr = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Copies user-set parameters from the old cavity onto its replacement, keeping only values
    ''' that fit the new cavity. It returns True once it gets through the final CavityID copy; any
    ''' exception, including a Nothing structure reaching that copy, ends it with False, the Boolean
    ''' default.
    ''' </summary>
    Private Function GetBackCavityParameterFromOldcavityToNewcavity(ByVal oOldCavityStruct As VESTCavityStructure985.CCavityStructure, _
    ByRef newCavStructure As VESTCavityStructure985.CCavityStructure, ByVal RetainSpotFace As Boolean, ByVal RetainDrillDia As Boolean, _
    ByVal RetainDrillDepth As Boolean) As Boolean

        Try

            If Not oOldCavityStruct Is Nothing And Not newCavStructure Is Nothing Then

                newCavStructure.CavityIDMachining = oOldCavityStruct.CavityIDMachining

                newCavStructure.AngleAlpha = oOldCavityStruct.AngleAlpha
                newCavStructure.AngleBeta = oOldCavityStruct.AngleBeta

                ' Non-"CV" cavities copy port 1 only, while "CV" cavities copy ports 1 to the new
                ' structure's NumberofPorts; a failing type or flow copy is ignored for that port,
                ' and its net name stays copied.
                If newCavStructure.CavityType <> "CV" Then
                    newCavStructure.SetPortNetName(1, oOldCavityStruct.GetPortNetName(1))
                    Try
                        newCavStructure.SetPortType(1, oOldCavityStruct.GetPortType(1))
                        newCavStructure.SetPortFlow(1, oOldCavityStruct.GetPortFlow(1))
                    Catch ex As Exception

                    End Try
                Else
                    For i = 1 To newCavStructure.NumberofPorts
                        newCavStructure.SetPortNetName(i, oOldCavityStruct.GetPortNetName(i))
                        Try
                            newCavStructure.SetPortType(i, oOldCavityStruct.GetPortType(i))
                            newCavStructure.SetPortFlow(i, oOldCavityStruct.GetPortFlow(i))
                        Catch ex As Exception

                        End Try
                    Next
                End If

                ' Spot-face data moves only between CV or PORT cavities that have the same sun
                ' state: when neither is sun, Circle0Depth is copied; when both are sun, Free3 is
                ' set; when the states differ, nothing is copied.
                If RetainSpotFace Then
                    If UCaseN(oOldCavityStruct.CavityType) = "CV" Or UCaseN(oOldCavityStruct.CavityType) = "PORT" Then
                        If UCaseN(newCavStructure.CavityType) = "CV" Or UCaseN(newCavStructure.CavityType) = "PORT" Then
                            If Not oOldCavityStruct.IsSunCavity And Not newCavStructure.IsSunCavity Then
                                newCavStructure.Circle0Depth = oOldCavityStruct.Circle0Depth
                            ElseIf oOldCavityStruct.IsSunCavity And newCavStructure.IsSunCavity Then
                                ' The old ladder, less OffsetDistance, is clamped between LSDepth
                                ' and the new ladder: with LSDepth 6 and a new ladder of 8, an old
                                ' value of 5 gives 6, 9 gives 8, and 7 stays 7.
                                Dim oldSpotFaceLahder As Double = evaluateCircleDia(oOldCavityStruct.Circle0Depth) + evaluateCircleDia(oOldCavityStruct.GetCircleDepth(oOldCavityStruct.LSCircleNumber)) - evaluateCircleDia(oOldCavityStruct.OffsetDistance)
                                Dim newSpotFaceLahder As Double = evaluateCircleDia(newCavStructure.Circle0Depth) + evaluateCircleDia(newCavStructure.GetCircleDepth(newCavStructure.LSCircleNumber))
                                If oldSpotFaceLahder < newCavStructure.LSDepth Then
                                    newCavStructure.Free3 = newCavStructure.LSDepth
                                ElseIf oldSpotFaceLahder > newSpotFaceLahder Then
                                    newCavStructure.Free3 = newSpotFaceLahder
                                Else
                                    newCavStructure.Free3 = oldSpotFaceLahder
                                End If
                            End If
                        End If
                    End If
                End If

                ' ----------------------------------------------------------------------------------------------
                '    Backup drill depth to new cavity structure
                If RetainDrillDepth Then
                    ' Button-hole and LP footprints keep the new structure's own depth.
                    If (UCaseN(oOldCavityStruct.CavityType) = "BH" Or UCaseN(oOldCavityStruct.CavityType) = "LP") _
                                            And oOldCavityStruct.IsFootPrint Then
                        'just backup button holes footprint at this moment
                    Else
                        MDToolslengthUnit = LengthUnit
                        ' The copied depth is never set below GetMinDrillDepth of the new cavity.
                        Dim maxDepth As Double = GetMinDrillDepth(newCavStructure)
                        Dim OldDrillDepth As Double = evaluateCircleDia(oOldCavityStruct.GetDrillDepth())
                        Dim newDrillDepth As Double = evaluateCircleDia(newCavStructure.GetDrillDepth())

                        ' For an old sun cavity, the spot-face ladder is subtracted first; here
                        ' the ladder is reduced by Free3 rather than by OffsetDistance.
                        If oOldCavityStruct.IsSunCavity Then
                            Dim oldSpotFaceLahder As Double = evaluateCircleDia(oOldCavityStruct.Circle0Depth) + evaluateCircleDia(oOldCavityStruct.GetCircleDepth(oOldCavityStruct.LSCircleNumber)) - evaluateCircleDia(oOldCavityStruct.Free3)
                            OldDrillDepth = OldDrillDepth - oldSpotFaceLahder
                        End If

                        If newCavStructure.IsSunCavity = False Then
                            If OldDrillDepth > maxDepth Then
                                newCavStructure.SetDrillDepth(OldDrillDepth)
                            Else
                                newCavStructure.SetDrillDepth(maxDepth)
                            End If
                        Else
                            ' Sun cavities compare against the floor less the offset and then add
                            ' the offset back: with floor 10 and offset 2, an old depth of 9 gives
                            ' 11, and 7 gives 10.
                            If OldDrillDepth > maxDepth - evaluateCircleDia(newCavStructure.OffsetDistance) Then
                                newCavStructure.SetDrillDepth(OldDrillDepth + evaluateCircleDia(newCavStructure.OffsetDistance))
                            Else
                                newCavStructure.SetDrillDepth(maxDepth)
                            End If
                        End If

                    End If

                Else

                End If

                '-------------------------------------------------------------------------
                '     backup drill Diameter to new cavity structure
                If RetainDrillDia Then
                    If (UCaseN(oOldCavityStruct.CavityType) = "BH" Or UCaseN(oOldCavityStruct.CavityType) = "LP") _
                        And oOldCavityStruct.IsFootPrint Then
                        'just copy back Button hole footprint's drill Dia.
                    Else
                        Dim oldDrillDia As Double = evaluateCircleDia(oOldCavityStruct.GetDrillDia())
                        Dim maxDia As Double = evaluateCircleDia(newCavStructure.MaxCircle12Dia)
                        ' The old diameter is copied only if it does not exceed the new cavity's
                        ' MaxCircle12Dia: 8 against a limit of 10 is copied, while 12 leaves the
                        ' new diameter in place.
                        If oldDrillDia <= maxDia Then
                            newCavStructure.SetDrillDia(oldDrillDia)
                        End If
                    End If
                End If

                newCavStructure.Free6 = oOldCavityStruct.Free6
            End If

            newCavStructure.CavityID = oOldCavityStruct.CavityID

            Return True
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Copies footprint identity, rotation angle, machining ID, angles and the six port net names
    ''' from stored cavity data. Drill depth is copied only when the old one is deeper, comparing
    ''' through evaluateCircleDia. Returns True in every case, including when either argument is
    ''' Nothing and nothing is copied.
    ''' </summary>
    Private Function GetBackCavityParameterForFpCavity(ByVal oOldCavityData As VESTReadCavityData985.Extensions.classes.CavityData, _
        ByRef newCavStructure As VESTCavityStructure985.CCavityStructure) As Boolean

        If Not oOldCavityData Is Nothing And Not newCavStructure Is Nothing Then

            newCavStructure.IsFootPrint = oOldCavityData.IsFootPrint
            newCavStructure.FootPrintID = oOldCavityData.FootPrintID
            newCavStructure.CavityID = oOldCavityData.CavityID
            newCavStructure.PortApplicationName = oOldCavityData.PortApplicationName
            newCavStructure.FootPrintOEMName = oOldCavityData.FootPrintOEMName
            newCavStructure.FPEnvelopeAngle = oOldCavityData.GetFootprintRotationAngle()
            newCavStructure.CavityIDMachining = oOldCavityData.CavityIDMachining
            newCavStructure.AngleAlpha = oOldCavityData.AngleAlpha
            newCavStructure.AngleBeta = oOldCavityData.AngleBeta

            newCavStructure.Port1NetName = oOldCavityData.Port1NetName
            newCavStructure.Port2NetName = oOldCavityData.Port2NetName
            newCavStructure.Port3NetName = oOldCavityData.Port3NetName
            newCavStructure.Port4NetName = oOldCavityData.Port4NetName
            newCavStructure.Port5NetName = oOldCavityData.Port5NetName
            newCavStructure.Port6NetName = oOldCavityData.Port6NetName

            If evaluateCircleDia(oOldCavityData.GetDrillDepth()) > evaluateCircleDia(newCavStructure.GetDrillDepth()) Then
                newCavStructure.SetDrillDepth(oOldCavityData.GetDrillDepth())
            End If

        End If
        Return True

    End Function

End Class
