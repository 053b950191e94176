' Recreates the undercut and slot features attached to a cavity when that cavity is copied or cut
' and pasted in the part. Undercut and slot records are tied to their parent through Free1, which
' holds the parent cavity ID and is compared without regard to case. Slots go through three steps:
' CopySlotIfExistForCavity picks the records, CreateSlotForCavity derives the IDs and the center
' point, and DrawSlot builds the feature and writes back the machining steps that
' GetMachiInfoInArray flattened. A copy gets new component IDs and GUIDs, while cut and paste
' keeps the stored ones. Each method catches its own errors and reports them in a message box.
Imports System.Collections.ObjectModel
Imports SolidWorks.Interop
Imports IxmeMex
Imports VESTReadCavityData985.Extensions.classes
Imports VESTDrc985
Imports LocalizationVest
Imports VESTColorCavity985
Imports VestManifold
Imports FenleVio
Imports VESTVirtualFeature985
Imports VESTCavityBrowser985
Imports VESTAssyEnvelope985
Imports VESTMDToolsSettings985
Imports VESTSelect985
Imports RalvoDor
Imports VESTEmbossText985
Imports VESTOrRing
Imports VESTCavityGraphics985
Imports VESTNetColor985
Imports VESTCavityStructure985

Partial Public Class CavityByRevolution


#Region "  Cut and Paste / Copy Code for UnderCuts and Slots "

    ''' <summary>
    ''' Walks every undercut record whose Free1 matches ParentCavityID and builds a matching
    ''' undercut on the target cavity. The target is ParentCavity if one is given, otherwise it is
    ''' looked up by GUID. A virtual target gets a VirtualUC, and any other target gets a feature
    ''' drawn through Slots. The source record's seven machining steps are then copied onto the new
    ''' feature. A Nothing collection does nothing.
    ''' </summary>
    Private Sub CopyUnderCutIfExistForCavity(ByVal ParentCavityID As String, ByVal ParentComponentID As String, ByVal CutAndPaste As Boolean, ByRef oUnderCutCavityColl As Collection, Optional ByVal ParentCavity As CavityData = Nothing)
        Dim UnderCutIndex, UnderCutCounter As Short
        Dim tempUnderCutCavity As CavityData
        UnderCutCounter = 0
        Try
            If (Not oUnderCutCavityColl Is Nothing) Then
                UnderCutIndex = oUnderCutCavityColl.Count
                For collIndex As Short = 1 To UnderCutIndex
                    ' Both sides are upper-cased with the invariant culture, so "abc" and "ABC"
                    ' name the same parent.
                    If ParentCavityID.ToUpperInvariant = oUnderCutCavityColl.Item(collIndex).Free1.ToString.ToUpperInvariant Then
                        If ParentCavity Is Nothing Then
                            tempUnderCutCavity = GetCavityDataWithGUID(swApp, partDoc, ParentCavityID)
                        Else
                            tempUnderCutCavity = ParentCavity
                        End If

                        Dim UnderCutCompID As String = oUnderCutCavityColl.Item(collIndex).ComponentID
                        Dim UnderCutCavID As String = oUnderCutCavityColl.Item(collIndex).CavityID
                        Dim swDimUtil As New VESTReadCavityData985.Extensions.classes.Utility
                        ' Depth comes from Free5, diameter from Circle0Dia, distance from the
                        ' cavity center from Circle0Depth and the angle from Circle0Angle, each
                        ' parsed by evaluateCircleDia.
                        Dim dblUnderCutDepth As Double = MOrificePlug.evaluateCircleDia(oUnderCutCavityColl.Item(collIndex).Free5)
                        Dim dblUnderCutDia As Double = MOrificePlug.evaluateCircleDia(oUnderCutCavityColl.Item(collIndex).Circle0Dia)
                        Dim dblUCDepthFromCenter As Double = MOrificePlug.evaluateCircleDia(oUnderCutCavityColl.Item(collIndex).Circle0Depth)
                        Dim dblUCAngleFromCavityAxis As Double = MOrificePlug.evaluateCircleDia(oUnderCutCavityColl.Item(collIndex).Circle0Angle)
                        ' On a copy, IDs are regenerated and the counter rises only for matching
                        ' records. For parent "M1", the first two matching undercuts become
                        ' "M1_UC_0" and "M1_UC_1", each with a fresh GUID. On cut and paste, the
                        ' record's own component and cavity IDs are kept.
                        If CutAndPaste = False Then
                            UnderCutCompID = ParentComponentID & "_UC_" & UnderCutCounter.ToString
                            UnderCutCounter = UnderCutCounter + 1
                            UnderCutCavID = GetGUID()
                        End If
                        Dim SlotsObject = New Slots(swApp, partDoc, "1000")
                        Dim tempSlot As SolidWorks.Interop.sldworks.Feature
                        Dim createdUC As SolidWorks.Interop.sldworks.Feature = Nothing
                        ' The virtual path passes the parsed values unconverted and doubles the
                        ' diameter value. The other path converts them to internal units and
                        ' halves the diameter.
                        If tempUnderCutCavity.IsVirtual = True Then
                            Dim vUC = New VirtualUC(swApp, swApp.ActiveDoc, LengthUnit, tempUnderCutCavity, dblUnderCutDia * 2, dblUCAngleFromCavityAxis,
                                                   dblUnderCutDepth, dblUCDepthFromCenter,
                                                   MOrificePlug.evaluateCircleDia(oUnderCutCavityColl.Item(collIndex).AngleAlpha), UnderCutCompID,
                                                   oUnderCutCavityColl.Item(collIndex).CavityIDMachining, oUnderCutCavityColl.Item(collIndex).Port1NetName,
                             oUnderCutCavityColl.Item(collIndex).IsBuiltInUC)
                            vUC.CavityID = UnderCutCavID
                            createdUC = vUC.CreateUC(True)
                            vUC = Nothing
                        Else
                            ' ChangeValueInInternalUnit scales from the document's LengthUnit, so
                            ' the geometry matches the model's internal units.
                            dblUnderCutDepth = swDimUtil.ChangeValueInInternalUnit(dblUnderCutDepth, LengthUnit)
                            dblUnderCutDia = swDimUtil.ChangeValueInInternalUnit(dblUnderCutDia, LengthUnit) / 2
                            dblUCDepthFromCenter = swDimUtil.ChangeValueInInternalUnit(dblUCDepthFromCenter, LengthUnit)
                            dblUCAngleFromCavityAxis = swDimUtil.ChangeValueInInternalUnit(dblUCAngleFromCavityAxis, LengthUnit)
                            Dim CompPort1NetName As String = oUnderCutCavityColl.Item(collIndex).Port1NetName
                            SlotsObject.DrawUndercutFeature(
                                tempUnderCutCavity.swFeature, UnderCutCompID, dblUCDepthFromCenter, dblUCAngleFromCavityAxis,
                                            dblUnderCutDepth, dblUnderCutDia,
                                         MOrificePlug.evaluateCircleDia(oUnderCutCavityColl.Item(collIndex).AngleAlpha),
                                        CompPort1NetName, (UnderCutCavID), oUnderCutCavityColl.Item(collIndex).CavityIDMachining, False, createdUC,
                                        oUnderCutCavityColl.Item(collIndex).IsBuiltInUC, True)
                            oUnderCutCavityColl.Item(collIndex).CavityIDMachining = oUnderCutCavityColl.Item(collIndex).CavityIDMachining
                            oUnderCutCavityColl.Item(collIndex).Port1NetName = CompPort1NetName
                            SlotsObject = Nothing
                        End If
                        ' createdUC stays Nothing if neither path produced a feature, and then no
                        ' machining data is written.
                        If createdUC Is Nothing = False Then
                            Dim tempUCCaviObj As VESTReadCavityData985.Extensions.classes.CavityData
                            tempUCCaviObj = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, createdUC, partDoc)
                            If tempUCCaviObj.PrepareCavityForRead Then
                                ' Machining data has exactly seven steps, each with an operation,
                                ' tool, diameter and depth, copied index for index from the source
                                ' record.
                                For topSeqCount As Short = 1 To 7
                                    tempUCCaviObj.SetMachineOperation(topSeqCount, oUnderCutCavityColl.Item(collIndex).GetMachineOperation(topSeqCount))
                                    tempUCCaviObj.SetMachineTool(topSeqCount, oUnderCutCavityColl.Item(collIndex).GetMachineTool(topSeqCount))
                                    tempUCCaviObj.SetMachineDia(topSeqCount, oUnderCutCavityColl.Item(collIndex).GetMachineDia(topSeqCount))
                                    tempUCCaviObj.SetMachineDepth(topSeqCount, oUnderCutCavityColl.Item(collIndex).GetMachineDepth(topSeqCount))
                                Next
                            End If
                            ' Update runs whether or not PrepareCavityForRead succeeded.
                            tempUCCaviObj.Update()
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any exception ends the loop, so undercuts after the failing one are not created. The
            ' error text is read from Err rather than from ex.
            MsgBox("The following error occurred while copying the Cavity UnderCut" & ControlChars.NewLine & Err.Description & ".", MsgBoxStyle.OkOnly, "MDTools")
        End Try
    End Sub

    ''' <summary>
    ''' Draws slots for one cavity. For a footprint cavity, each slot record is drawn against the
    ''' struct itself or against the first struct in oCavityStructColl whose CavityID matches its
    ''' Free1. For a plain cavity, only the first matching slot record is drawn. Nothing is passed
    ''' as the center, so CreateSlotForCavity reads it from the record.
    ''' </summary>
    Private Sub CopySlotIfExistForCavity(ByVal oCavityStruct As CCavityStructure, ByVal CutAndPaste As Boolean, ByRef oSlotCavityColl As Collection, _
                                         ByVal oFace As SolidWorks.Interop.sldworks.Face2, Optional ByVal CP As SolidWorks.Interop.sldworks.MathPoint = Nothing, _
                                         Optional ByRef oCavityStructColl As CCavityStructs = Nothing)
        Try
            If (Not oSlotCavityColl Is Nothing) Then
                If oCavityStruct.IsFootPrint = True Then
                    ' The footprint path needs both the struct collection and at least one slot
                    ' record. Otherwise it draws nothing.
                    If (Not oCavityStructColl Is Nothing) And oSlotCavityColl.Count > 0 Then
                        Dim slotIndex As Short
                        slotIndex = oSlotCavityColl.Count
                        ' There is no Exit For on this outer loop, so every slot record of a
                        ' footprint group is handled, each against its own member cavity.
                        For slotCounter1 As Short = 1 To slotIndex
                            If oSlotCavityColl.Item(slotCounter1).Free1.ToUpperInvariant = oCavityStruct.CavityID.ToUpperInvariant Then
                                CreateSlotForCavity(oSlotCavityColl.Item(slotCounter1).Free1, slotCounter1, oCavityStruct, CutAndPaste, oSlotCavityColl, oFace, Nothing)
                            Else
                                For footPrintCounter As Short = 1 To oCavityStructColl.Count
                                    If oSlotCavityColl.Item(slotCounter1).Free1.ToUpperInvariant = oCavityStructColl.Item(footPrintCounter).CavityID.ToUpperInvariant Then
                                        CreateSlotForCavity(oSlotCavityColl.Item(slotCounter1).Free1, slotCounter1, oCavityStructColl.Item(footPrintCounter), CutAndPaste, oSlotCavityColl, oFace, Nothing)
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                    End If
                Else ' For Non FootPrinted Cavity
                    Dim slotIndex As Short
                    slotIndex = oSlotCavityColl.Count
                    For slotCounter1 As Short = 1 To slotIndex
                        ' Exit For stops after the first match, so any further slots on the same
                        ' plain cavity are not drawn here.
                        If oSlotCavityColl.Item(slotCounter1).Free1.ToUpperInvariant = oCavityStruct.CavityID.ToUpperInvariant Then
                            CreateSlotForCavity(oSlotCavityColl.Item(slotCounter1).Free1, slotCounter1, oCavityStruct, CutAndPaste, oSlotCavityColl, oFace, Nothing)
                            Exit For
                        End If

                    Next
                End If
            End If
        Catch ex As Exception
            MsgBox("The following error occurred while copying the Cavity UnderCut" & ControlChars.NewLine & Err.Description & ".", MsgBoxStyle.OkOnly, "MDTools")
        End Try
    End Sub

    ''' <summary>
    ''' Builds one slot from record oSlotIndexInColl onto the cavity named by attachedToCavityID. If
    ''' that cavity cannot be found by GUID, nothing is drawn.
    ''' </summary>
    Private Sub CreateSlotForCavity(ByVal attachedToCavityID As String, ByVal oSlotIndexInColl As Short, ByVal oCavityStruct As CCavityStructure, ByVal CutAndPaste As Boolean, ByRef oSlotCavityColl As Collection, ByVal oFace As SolidWorks.Interop.sldworks.Face2, Optional ByVal CP As SolidWorks.Interop.sldworks.MathPoint = Nothing)
        Dim CompCounter As Short = 0
        Try
            Dim parentCavity As CavityData = GetCavityDataWithGUID(swApp, partDoc, attachedToCavityID)
            If (Not parentCavity Is Nothing) Then
                Dim CompID As String = oSlotCavityColl.Item(oSlotIndexInColl).ComponentID
                Dim SlotIDMachining As String = oSlotCavityColl.Item(oSlotIndexInColl).CavityID
                Dim isBuiltInUC As Boolean = oSlotCavityColl.Item(oSlotIndexInColl).IsBuiltInUC
                If CutAndPaste = False Then
                    ' CompCounter counts the earlier slots in the collection that belong to the
                    ' same cavity, so each copied slot gets its own component ID suffix. A
                    ' footprint's cavities share the component ID, so their slots also carry the
                    ' port application name, e.g. M1_A_SL_0.
                    For prevIndex As Integer = 1 To oSlotIndexInColl - 1
                        If oSlotCavityColl.Item(prevIndex).Free1.ToUpperInvariant = attachedToCavityID.ToUpperInvariant Then
                            CompCounter += 1
                        End If
                    Next
                    CompID = oCavityStruct.ComponentID & IIf(oCavityStruct.IsFootPrint, "_" & oCavityStruct.PortApplicationName, "") & "_SL_" & CompCounter.ToString
                    CompCounter += 1
                    SlotIDMachining = GetGUID()
                End If
                ' With no center given, the slot's position is taken from the record's stored
                ' cavity center in model coordinates.
                If CP Is Nothing Then
                    Call oSlotCavityColl.Item(oSlotIndexInColl).GetCavityCenterModelCord(CP)
                End If
                Dim SlotCavityAxis As SolidWorks.Interop.sldworks.MathVector = Nothing
                oCavityStruct.GetCavityAxis(SlotCavityAxis)
                If SlotCavityAxis Is Nothing Then
                    Call parentCavity.CavityAxis(SlotCavityAxis)
                End If
                ' The record's Circle0Dia, Circle0Depth and Circle0Angle fill DrawSlot's diameter,
                ' depth and width parameters in that order. The record's CavityIDMachining goes in
                ' as SlotIDMachining, and the derived or kept ID goes in as SlotCavityID.
                DrawSlot(CP, attachedToCavityID, oSlotCavityColl.Item(oSlotIndexInColl).Circle0Dia, oSlotCavityColl.Item(oSlotIndexInColl).Circle0Depth, _
                         oSlotCavityColl.Item(oSlotIndexInColl).Circle0Angle, oSlotCavityColl.Item(oSlotIndexInColl).AngleAlpha, _
                         oSlotCavityColl.Item(oSlotIndexInColl).Port1NetName, CompID, GetMachiInfoInArray(oSlotCavityColl.Item(oSlotIndexInColl)), _
                         oSlotCavityColl.Item(oSlotIndexInColl).CavityIDMachining, SlotIDMachining)

            End If
        Catch ex As Exception
            MsgBox("The following error occurred while copying the Cavity UnderCut" & ControlChars.NewLine & Err.Description & ".", MsgBoxStyle.OkOnly, "MDTools")
        End Try
    End Sub

    ''' <summary>
    ''' Creates a slot at SlotCenterPoint on the cavity with GUID ParentCavID. A virtual parent gets
    ''' a VirtualSlot, and any other parent gets a feature built by Slots.DrawSlotFeature.
    ''' MachiningSeq must use the 28-entry layout from GetMachiInfoInArray, because entries are read
    ''' by fixed offsets.
    ''' </summary>
    Friend Sub DrawSlot(ByVal SlotCenterPoint As SolidWorks.Interop.sldworks.MathPoint, ByVal ParentCavID As String, ByVal SlotDia As Double, ByVal SlotDepth As Double, _
                                ByVal SlotWidth As Double, ByVal SlotAplhaAngle As Double, ByVal SlotNet As String, _
                                ByVal SlotCompID As String, Optional ByVal MachiningSeq() As String = Nothing, Optional ByVal SlotIDMachining As String = "", Optional ByVal SlotCavityID As String = "")
        Try
            Dim newSlot As SolidWorks.Interop.sldworks.Feature
            Dim parentCavity As CavityData = GetCavityDataWithGUID(swApp, partDoc, ParentCavID)
            If parentCavity.IsVirtual = True Then
                If parentCavity Is Nothing = False Then
                    Dim vUC = New VirtualSlot(swApp, swApp.ActiveDoc, LengthUnit, parentCavity, SlotDia, SlotWidth, SlotDepth, SlotAplhaAngle, SlotCompID, SlotIDMachining, SlotNet)
                    newSlot = vUC.CreateSlotAtLocation(True, SlotCenterPoint, Nothing)
                End If
            Else
                ' Diameter, depth and width are converted from LengthUnit to internal units, while
                ' the alpha angle is passed through unchanged.
                Dim parentCavFeature = parentCavity.swFeature
                Dim dSlotDia, dSlotDepth, dSlotWidth As Double
                dSlotDia = utility.ChangeValueInInternalUnit(SlotDia, LengthUnit)
                dSlotDepth = utility.ChangeValueInInternalUnit(SlotDepth, LengthUnit)
                dSlotWidth = utility.ChangeValueInInternalUnit(SlotWidth, LengthUnit)

                Dim SlotsObject = New Slots(swApp, partDoc, "1000")
                SlotsObject.DrawSlotFeature(parentCavFeature, SlotCompID, _
                                dSlotWidth, dSlotDepth, dSlotDia, SlotAplhaAngle, SlotNet, SlotCavityID, SlotIDMachining, newSlot, Nothing, SlotCenterPoint)
                SlotsObject = Nothing
            End If

            If newSlot Is Nothing = False Then
                Dim tempCavObj As VESTReadCavityData985.Extensions.classes.CavityData
                ' The new feature is read with meters as its unit and no document.
                tempCavObj = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, newSlot, Nothing, swconst.swLengthUnit_e.swMETER)
                If tempCavObj.PrepareCavityForRead Then
                    ' Offsets follow the flattened layout. Step 1 reads entries 0, 7, 14 and 21
                    ' for operation, tool, diameter and depth. Step 7 reads entries 6, 13, 20 and
                    ' 27.
                    For topSeqCount As Short = 1 To 7
                        tempCavObj.SetMachineOperation(topSeqCount, MachiningSeq(topSeqCount - 1))
                        tempCavObj.SetMachineTool(topSeqCount, MachiningSeq(topSeqCount + 6))
                        tempCavObj.SetMachineDia(topSeqCount, MachiningSeq(topSeqCount + 13))
                        tempCavObj.SetMachineDepth(topSeqCount, MachiningSeq(topSeqCount + 20))
                    Next
                End If
                ' Update(False) is called only when the parent is virtual. A slot on a real cavity
                ' gets its machining values set without this call.
                If parentCavity.IsVirtual = True Then
                    tempCavObj.Update(False)
                End If

                tempCavObj = Nothing
            End If
            newSlot = Nothing
            parentCavity = Nothing
        Catch ex As Exception
            MsgBox("The following error occurred while creating the Cavity Slot" & ControlChars.NewLine & Err.Description & ".", MsgBoxStyle.OkOnly, "MDTools")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first feature in cavities whose CavityID matches cavityID after trimming and
    ''' UCaseN. Features that fail PrepareCavityForRead are skipped. With no match, the function
    ''' ends without a Return and yields Nothing.
    ''' </summary>
    Private Function GetCavityByID1(ByVal swApp As SolidWorks.Interop.sldworks.SldWorks, ByVal cavities As Collection, ByVal partDoc As SolidWorks.Interop.sldworks.ModelDoc2, ByVal cavityID As String) As SolidWorks.Interop.sldworks.Feature
        For Each cavity As SolidWorks.Interop.sldworks.Feature In cavities
            Dim tempCavityData = New CavityData(swApp, cavity, partDoc)
            If tempCavityData.PrepareCavityForRead() Then
                If (UCaseN(Trim(tempCavityData.CavityID)) = UCaseN(Trim(cavityID))) Then
                    Return cavity
                End If
            End If
            tempCavityData = Nothing
        Next
    End Function

    ''' <summary>
    ''' Flattens seven machining steps into one array of 28 strings: operations in 0 to 6, tools in
    ''' 7 to 13, diameters in 14 to 20 and depths in 21 to 27. CUnderCut is late bound, so any
    ''' object exposing GetMachineOperation, GetMachineTool, GetMachineDia and GetMachineDepth with
    ''' indices 1 to 7 works.
    ''' </summary>
    Friend Function GetMachiInfoInArray(ByVal CUnderCut As Object) As String()
        ' The upper bound of 27 gives 28 slots, four groups of seven, filled in order by the
        ' running index.
        Dim strArray(27) As String
        Dim index As Integer
        index = 0
        'get Machining parameters.
        For ctrmachining As Short = 1 To 7
            strArray(index) = CUnderCut.GetMachineOperation(ctrmachining)
            index = index + 1
        Next
        For ctrmachining As Short = 1 To 7
            strArray(index) = CUnderCut.GetMachineTool(ctrmachining)
            index = index + 1
        Next
        For ctrmachining As Short = 1 To 7
            strArray(index) = CUnderCut.GetMachineDia(ctrmachining)
            index = index + 1
        Next
        For ctrmachining As Short = 1 To 7
            strArray(index) = CUnderCut.GetMachineDepth(ctrmachining)
            index = index + 1
        Next
        Return strArray
    End Function
#End Region

End Class
