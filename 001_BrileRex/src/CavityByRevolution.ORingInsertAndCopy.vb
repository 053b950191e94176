' Adds O-ring grooves to cavities in the active SolidWorks part, copies undercuts and O-ring
' grooves from one cavity onto another, and moves a slot centre relative to a new point.
' CheckAndInsertORingForCavityStructure finds the port name and the add-on groove record, builds
' the groove through OringGroove, and writes up to two machining rows onto the new feature.
' CopyUCOringIfExistsForCavity goes through the undercut collection and then the O-ring
' collection, keeps the items whose parent cavity ID matches, and recreates each one on the
' destination cavity by a virtual or a real feature path. Each step reads and writes the class's
' shared swApp active document and LengthUnit, and the undercut copy also rebuilds partDoc. Values
' move between LengthUnit and SolidWorks internal units through Utility conversions.
Imports System.Xml.XPath
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swdocumentmgr
Imports VESTGraphics985
Imports VESTAssyEnvelope985
Imports IxmeMex
Imports VESTCavityStructure985
Imports FenleVio
Imports VESTReadCavityData985.Extensions.classes
Imports VESTReadCavityData985.CavityData.CordinateTypes
Imports VelviNex
Imports VESTVirtualFeature985
Imports VESTORingGroove985
Imports VestLocalization

Partial Public Class CavityByRevolution


    ''' <summary>
    ''' Inserts the O-ring groove that the cavity add-on data links to this cavity, if there is one.
    ''' It does nothing when no lookup information or no groove is found. Failures in the main body
    ''' show a localized message box. Failures while writing machining data are dropped silently.
    ''' </summary>
    Public Sub CheckAndInsertORingForCavityStructure(ByVal oCavityStruct As CCavityStructure, ByVal swFeat As Feature, ByVal oCavityLibrary As CavityLibrary, ByVal oCavityAddon As CavityAddOns)
        Dim sPortName As String
        sPortName = oCavityStruct.PortApplicationName
        ' For footprint cavities the lookup port name can become the upper-cased cavity type. Type
        ' BH always does this when the application name differs, and type DH only does it when
        ' ReplaceInfo is set. Both sides are upper-cased, so the comparison ignores case. For
        ' example, type "bh" with port "P1" gives sPortName "BH".
        If oCavityStruct.IsFootPrint Then
            If oCavityStruct.CavityType.ToUpperInvariant = "BH".ToUpperInvariant Then
                If Not oCavityStruct.PortApplicationName.ToUpperInvariant = oCavityStruct.CavityType.ToUpperInvariant Then
                    sPortName = oCavityStruct.CavityType.ToUpperInvariant
                End If
            ElseIf oCavityStruct.CavityType.ToUpperInvariant = "DH".ToUpperInvariant Then
                If Not ReplaceInfo Is Nothing Then
                    If Not oCavityStruct.PortApplicationName.ToUpperInvariant = oCavityStruct.CavityType.ToUpperInvariant Then
                        sPortName = oCavityStruct.CavityType.ToUpperInvariant
                    End If
                End If
            End If
        End If


        Dim oLayoutInfo As New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)
        Dim oCavityORingGroovePropertyInfo As CavityOringGrooveProperty
        Dim InformationExist As Boolean


        oCavityORingGroovePropertyInfo = New CavityOringGrooveProperty
        ' Everything after this depends on the returned flag. The property object passed in is
        ' then read for LibraryCode, CavityIndex, FootprintIndex and OringIndex.
        InformationExist = FindInformationNeededForThisCavity(oCavityStruct.CavityName, oCavityStruct.LibraryName, sPortName, oCavityORingGroovePropertyInfo, oCavityLibrary)
        Try
            If InformationExist Then
                ' The groove is keyed by library code, cavity index and footprint index, and those
                ' indexes are narrowed with CInt. The O-ring index found here selects both the
                ' groove geometry and the machining table.
                If oCavityAddon.IsOringGrooveExistForCavity(oCavityORingGroovePropertyInfo.LibraryCode, CInt(oCavityORingGroovePropertyInfo.CavityIndex), CInt(oCavityORingGroovePropertyInfo.FootprintIndex)) Then
                    oCavityORingGroovePropertyInfo.OringIndex = oCavityAddon.GetOringIndexForCavity(oCavityORingGroovePropertyInfo.LibraryCode, CInt(oCavityORingGroovePropertyInfo.CavityIndex), CInt(oCavityORingGroovePropertyInfo.FootprintIndex))
                    Dim oCavityORing As New OringGrooveProperty
                    Dim oCavityORingMachineDB As New DataTable
                    oCavityORing = oCavityAddon.GetOringGrooveInfo(CInt(oCavityORingGroovePropertyInfo.OringIndex))
                    oCavityAddon.GetOringMachiningInfo(oCavityORingMachineDB, oCavityORingGroovePropertyInfo.OringIndex)
                    Dim dOringGrooveDia As Double
                    Dim dOringGrooveWidth As Double
                    Dim dOringGrooveDepth As Double
                    Dim dOringGrooveRadius As Double
                    Dim bIsCounterBore As Boolean
                    ' All four groove dimensions go through EvaluateCircleDia before use.
                    ' GrooveLength is used as the groove depth.
                    dOringGrooveDia = EvaluateCircleDia(oCavityORing.GrooveOuterDia)
                    dOringGrooveWidth = EvaluateCircleDia(oCavityORing.GrooveWidth)
                    dOringGrooveDepth = EvaluateCircleDia(oCavityORing.GrooveLength)
                    dOringGrooveRadius = EvaluateCircleDia(oCavityORing.GrooveRadius)
                    bIsCounterBore = oCavityORing.IsCounterBore
                    Dim oCavityOringFeature As Feature
                    Dim strMachineData() As String
                    Dim oORingGrooveData As OringGroove = New OringGroove(Me.swApp, Me.swApp.ActiveDoc, Me.LengthUnit)
                    Dim osetFeatureData As VESTReadCavityData985.Extensions.classes.CavityData
                    osetFeatureData = New VESTReadCavityData985.Extensions.classes.CavityData(Me.swApp, swFeat, Me.swApp.ActiveDoc, Me.LengthUnit)
                    Dim sBuildInCavID As String = String.Empty
                    oORingGrooveData.OringInnerDia = oCavityORing.OringInnerDia
                    oORingGrooveData.OringOuterDia = oCavityORing.OringOuterDia
                    oORingGrooveData.OringWidth = oCavityORing.OringWidth
                    ' This builds the groove on the cavity feature described by osetFeatureData.
                    ' It passes an empty built-in cavity ID and "?" as the machining ID. The code
                    ' reads oCavityOringFeature afterwards as the newly created groove feature.
                    oORingGrooveData.CreateOringGroove(osetFeatureData, dOringGrooveRadius, dOringGrooveDia, dOringGrooveWidth, dOringGrooveDepth, oCavityORing.DashNumber, bIsCounterBore, EvaluateCircleDia(oCavityStruct.Circle0Dia), sBuildInCavID, oCavityOringFeature, False, "?", Nothing, True)
                    oORingGrooveData = Nothing

                    Try
                        ' Each table row i is flattened into slots 4i to 4i+3 in the order
                        ' operation, tool, diameter, depth. ReDim Preserve grows the array one row
                        ' at a time, and DBNull cells become "". For example, two rows give an
                        ' upper bound of 7.
                        If oCavityORingMachineDB.Rows.Count > 0 Then
                            For i As Integer = 0 To oCavityORingMachineDB.Rows.Count - 1
                                ReDim Preserve strMachineData(4 * i + 3)
                                If IsDBNull(oCavityORingMachineDB.Rows(i).Item("MachiningOperation")) Then
                                    strMachineData(4 * i + 0) = ""
                                Else
                                    strMachineData(4 * i + 0) = oCavityORingMachineDB.Rows(i).Item("MachiningOperation")
                                End If
                                If IsDBNull(oCavityORingMachineDB.Rows(i).Item("MachiningToolName")) Then
                                    strMachineData(4 * i + 1) = ""
                                Else
                                    strMachineData(4 * i + 1) = oCavityORingMachineDB.Rows(i).Item("MachiningToolName")
                                End If
                                If IsDBNull(oCavityORingMachineDB.Rows(i).Item("MachiningDiameter")) Then
                                    strMachineData(4 * i + 2) = ""
                                Else
                                    strMachineData(4 * i + 2) = oCavityORingMachineDB.Rows(i).Item("MachiningDiameter")
                                End If
                                If IsDBNull(oCavityORingMachineDB.Rows(i).Item("MachiningDepth")) Then
                                    strMachineData(4 * i + 3) = ""
                                Else
                                    strMachineData(4 * i + 3) = oCavityORingMachineDB.Rows(i).Item("MachiningDepth")
                                End If
                            Next
                        Else
                            ' With no rows, the array is sized to eight entries, upper bound 7, so
                            ' both bound checks below pass.
                            ReDim strMachineData(7)
                        End If
                        oCavityORingMachineDB = Nothing
                    Catch ex As Exception
                    End Try
                    Try
                        Dim oCreateOringMachineData As New CavityData(Me.swApp, oCavityOringFeature, DirectCast(swApp.ActiveDoc, ModelDoc2), LengthUnit)
                        ' Only the first two flattened rows reach the feature, as machining slots
                        ' 1 and 2. An upper bound of at least 3 means one row exists, and at least
                        ' 7 means two rows exist. Three rows (upper bound 11) still write only
                        ' slots 1 and 2.
                        If Not UBound(strMachineData) < 3 Then
                            oCreateOringMachineData.SetMachineOperation(CShort(1), strMachineData(0).Trim)
                            oCreateOringMachineData.SetMachineTool(CShort(1), strMachineData(1).Trim)
                            oCreateOringMachineData.SetMachineDia(CShort(1), strMachineData(2).Trim)
                            oCreateOringMachineData.SetMachineDepth(CShort(1), strMachineData(3).Trim)
                        End If
                        If Not UBound(strMachineData) < 7 Then
                            oCreateOringMachineData.SetMachineOperation(CShort(2), strMachineData(4).Trim)
                            oCreateOringMachineData.SetMachineTool(CShort(2), strMachineData(5).Trim)
                            oCreateOringMachineData.SetMachineDia(CShort(2), strMachineData(6).Trim)
                            oCreateOringMachineData.SetMachineDepth(CShort(2), strMachineData(7).Trim)
                        End If
                        oCreateOringMachineData = Nothing
                    Catch ex As Exception
                    End Try

                End If
            End If
        Catch ex As Exception
            ' The message joins a localized resource text with Err.Description from the failing
            ' call.
            MsgBox(resManager.GetString("TheFollowingErrorOccuredWhileInsertingTheCavityOringGroove") + vbCrLf + Err.Description, MsgBoxStyle.OkOnly, "MDTools")
        End Try
    End Sub

    ''' <summary>
    ''' Recreates on the destination cavity every undercut and O-ring whose ParentCavityID equals
    ''' oSourceCavID. Built-in items are skipped unless copyAllUC is True, and that flag covers
    ''' O-rings too. CutAndPaste keeps the source IDs; otherwise new component, cavity and machining
    ''' IDs are generated. Any exception ends all remaining copies and shows its message.
    ''' </summary>
    Public Sub CopyUCOringIfExistsForCavity(ByVal oSourceCavID As String, ByVal oDestinationCavData As CavityData, ByVal UCcoll As Collection, ByVal OringColl As Collection, ByVal copyAllUC As Boolean, ByVal CutAndPaste As Boolean)
        Try
            'Copy Undercut
            Dim j As Integer
            j = 1
            If UCcoll.Count > 0 Then
                Dim iCutOutNo As Short
                iCutOutNo = 0
                For Each ucData As VelviNex.CUnderCut In UCcoll
                    ' VB's And evaluates both sides. An item is copied only when its parent
                    ' matches and it is either not built-in or copyAllUC is set.
                    If ucData.ParentCavityID = oSourceCavID And (Not ucData.IsBuiltInCavity Or copyAllUC) Then
                        Dim dOffset As Double
                        Dim dUCDia As Double
                        Dim dUCDepth As Double
                        dOffset = EvaluateCircleDia(ucData.OffsetDistance)
                        dUCDia = EvaluateCircleDia(ucData.Diameter)
                        dUCDepth = EvaluateCircleDia(ucData.Depth)
                        ' For a sun cavity the undercut depth is re-based onto the destination.
                        ' The code subtracts the depth of circle LSCircleNumber and adds LSDepth.
                        ' For example, depth 10 with circle depth 4 and LSDepth 6 gives 12.
                        If oDestinationCavData.IsSunCavity Then
                            dUCDepth = dUCDepth - CDbl(oDestinationCavData.GetCircleDepth(CShort(oDestinationCavData.LSCircleNumber))) + EvaluateCircleDia(oDestinationCavData.LSDepth)
                        End If
                        Dim dUCHeight As Double
                        dUCHeight = EvaluateCircleDia(ucData.Height)
                        Dim sComponentID As String
                        Dim sCavityID As String
                        sComponentID = ucData.ComponentID
                        sCavityID = ucData.Free9
                        ' A copy (not cut-and-paste) gets a component ID built from the
                        ' destination and a running suffix that starts at 0. For example,
                        ' "V1-A_UC_0" is produced for footprint port A, and "V1_UC_0" otherwise.
                        ' It also gets a new GUID cavity ID. MachiningID is reset to "?" on the
                        ' source object itself. Cut-and-paste keeps ComponentID and takes the
                        ' cavity ID from Free9.
                        If Not CutAndPaste Then
                            If oDestinationCavData.IsFootPrint Then
                                sComponentID = oDestinationCavData.ComponentID + "-" + oDestinationCavData.PortApplicationName + "_UC_" + iCutOutNo.ToString
                            Else
                                sComponentID = oDestinationCavData.ComponentID + "_UC_" + iCutOutNo.ToString
                            End If
                            iCutOutNo += 1
                            sCavityID = GetGUID()
                            ucData.MachiningID = "?"
                        End If

                        Dim oCavityFeature As Feature
                        ' The virtual path receives values in LengthUnit and an evaluated
                        ' rotation. The real path converts them to internal units, halves the
                        ' diameter into a radius for DrawUndercutFeature, and passes Rotation
                        ' unevaluated.
                        If oDestinationCavData.IsVirtual Then
                            Dim oVirtualUC As New VirtualUC(swApp, DirectCast(swApp.ActiveDoc, ModelDoc2), LengthUnit, oDestinationCavData, dUCDia, dUCHeight, dOffset, dUCDepth, EvaluateCircleDia(ucData.Rotation), sComponentID, ucData.MachiningID, ucData.NetName, ucData.IsBuiltInCavity)
                            oVirtualUC.CavityID = sCavityID
                            oCavityFeature = oVirtualUC.CreateUC(True)
                            oVirtualUC = Nothing
                        Else
                            Dim oUtil As New VESTReadCavityData985.Extensions.classes.Utility
                            dOffset = oUtil.ChangeValueInInternalUnit(dOffset, LengthUnit)
                            dUCDia = oUtil.ChangeValueInInternalUnit(dUCDia, LengthUnit) / 2
                            dUCDepth = oUtil.ChangeValueInInternalUnit(dUCDepth, LengthUnit)
                            dUCHeight = oUtil.ChangeValueInInternalUnit(dUCHeight, LengthUnit)
                            oUtil = Nothing
                            Dim oSlot As New Slots(swApp, DirectCast(swApp.ActiveDoc, ModelDoc2), "1000")
                            oSlot.DrawUndercutFeature(oDestinationCavData.swFeature, sComponentID, dOffset, dUCHeight, dUCDepth, dUCDia, ucData.Rotation, ucData.NetName, sCavityID, ucData.MachiningID, False, oCavityFeature, ucData.IsBuiltInCavity, False)
                            oSlot = Nothing
                        End If
                        ' The part is rebuilt after each undercut, so the new feature exists
                        ' before its machining data is written.
                        partDoc.EditRebuild3()
                        'Write Machine Info in the created uc-----------------------------------------------
                        If Not oCavityFeature Is Nothing Then
                            Dim oUCMachiningData As New CavityData(Me.swApp, oCavityFeature, partDoc, Me.LengthUnit)
                            ' All seven machining slots are copied from the source undercut.
                            ' Update(True) runs even when PrepareCavityForRead returns False.
                            If oUCMachiningData.PrepareCavityForRead Then
                                For i As Short = 1 To 7
                                    oUCMachiningData.SetMachineOperation(i, ucData.GetMachineOperation(i))
                                    oUCMachiningData.SetMachineTool(i, ucData.GetMachineTool(i))
                                    oUCMachiningData.SetMachineDia(i, ucData.GetMachineDia(i))
                                    oUCMachiningData.SetMachineDepth(i, ucData.GetMachineDepth(i))
                                Next
                            End If
                            oUCMachiningData.Update(True)
                        End If
                        j += 1
                    End If
                Next
            End If

            j = 1
            If OringColl.Count > 0 Then
                ' O-rings use the same parent filter, with IsBuiltInOR taking the place of
                ' IsBuiltInCavity.
                For Each oData As VelviNex.CORing In OringColl
                    If oData.ParentCavityID = oSourceCavID And (Not oData.IsBuiltInOR Or copyAllUC) Then
                        Dim oCavityFeature As Feature

                        Dim oDestinationO_Ring As New OringGroove(swApp, DirectCast(swApp.ActiveDoc, ModelDoc2), LengthUnit)
                        ' The layout setting for a separate O-ring ID is read from the active
                        ' document for each O-ring and passed into groove creation.
                        Dim oLayoutInfo As New VESTReadCavityData985.Extensions.classes.LayoutVariables(Me.swApp, DirectCast(swApp.ActiveDoc, ModelDoc2))
                        Dim bIsSeparateID As Boolean = oLayoutInfo.IsSeparateIDForOring
                        oLayoutInfo = Nothing
                        oDestinationO_Ring.bIsBuiltInOR = oData.IsBuiltInOR
                        oDestinationO_Ring.OringInnerDia = oData.OringInnerDia
                        oDestinationO_Ring.OringOuterDia = oData.OringOuterDia
                        oDestinationO_Ring.OringWidth = oData.OringWidth

                        Dim sComponentID As String
                        Dim sMachiningID As String
                        sMachiningID = oData.MachiningID
                        sComponentID = oData.ComponentID
                        ' Copied O-rings are named after the destination component, such as "V1
                        ' O-ring", or "V1-A O-ring" for a footprint on port A. No counter is
                        ' added, so several O-rings on one destination share a name.
                        If Not CutAndPaste Then
                            If oDestinationCavData.IsFootPrint Then
                                sComponentID = oDestinationCavData.ComponentID + "-" + oDestinationCavData.PortApplicationName + " O-ring"
                            Else
                                sComponentID = oDestinationCavData.ComponentID + " O-ring"
                            End If
                        End If
                        ' The source machining ID survives only for cut-and-paste with a non-blank
                        ' ID; every other case becomes "?".
                        If sMachiningID.Trim = "" Or Not CutAndPaste Then sMachiningID = "?"

                        If oDestinationCavData.IsVirtual Then

                            ' The virtual groove takes its two machining rows packed as operation,
                            ' tool, diameter, depth for row 1 (slots 0 to 3) and then row 2 (slots
                            ' 4 to 7). Groove dimensions are passed unevaluated here, unlike the
                            ' insert method.
                            Dim VirtualMachineData(7) As String
                            VirtualMachineData(0) = oData.MachineOperation1
                            VirtualMachineData(1) = oData.MachineTool1
                            VirtualMachineData(2) = oData.MachineDia1
                            VirtualMachineData(3) = oData.MachineDepth1
                            VirtualMachineData(4) = oData.MachineOperation2
                            VirtualMachineData(5) = oData.MachineTool2
                            VirtualMachineData(6) = oData.MachineDia2
                            VirtualMachineData(7) = oData.MachineDepth2
                            Dim bOringCreated As Boolean
                            bOringCreated = oDestinationO_Ring.CreateOringVirtualGroove(oDestinationCavData, oData.GrooveRadius, oData.Diameter, oData.GrooveWidth, oData.GrooveDepth, oData.OringDashNumber, oData.IsCounterbore, EvaluateCircleDia(oDestinationCavData.Circle0Dia), sComponentID, oCavityFeature, VirtualMachineData, bIsSeparateID, sMachiningID, Nothing, True)
                            Try
                                ' The machining ID is stamped on the virtual groove only if a
                                ' feature came back and can be read. Errors here are ignored, so
                                ' the loop carries on.
                                If Not oCavityFeature Is Nothing Then
                                    Dim oCavityData As New CavityData(Me.swApp, oCavityFeature, DirectCast(swApp.ActiveDoc, ModelDoc2), LengthUnit)
                                    If oCavityData.PrepareCavityForRead Then
                                        oCavityData.CavityIDMachining = sMachiningID
                                    End If
                                End If
                            Catch ex As Exception
                            End Try

                        Else
                            ' The real groove is created first. Its two machining rows and
                            ' machining ID are then written through a fresh CavityData, because
                            ' creation only returns the feature.
                            oDestinationO_Ring.CreateOringGroove(oDestinationCavData, oData.GrooveRadius, oData.Diameter, oData.GrooveWidth, oData.GrooveDepth, oData.OringDashNumber, oData.IsCounterbore, EvaluateCircleDia(oDestinationCavData.Circle0Dia), sComponentID, oCavityFeature, bIsSeparateID, sMachiningID, Nothing, True)
                            oDestinationO_Ring = Nothing

                            If Not oCavityFeature Is Nothing Then
                                Dim oCavityData As New CavityData(Me.swApp, oCavityFeature, DirectCast(swApp.ActiveDoc, ModelDoc2), Me.LengthUnit)
                                If oCavityData.PrepareCavityForRead Then
                                    oCavityData.SetMachineOperation(CShort(1), oData.MachineOperation1)
                                    oCavityData.SetMachineTool(CShort(1), oData.MachineTool1)
                                    oCavityData.SetMachineDia(CShort(1), oData.MachineDia1)
                                    oCavityData.SetMachineDepth(CShort(1), oData.MachineDepth1)
                                    oCavityData.SetMachineOperation(CShort(2), oData.MachineOperation2)
                                    oCavityData.SetMachineTool(CShort(2), oData.MachineTool2)
                                    oCavityData.SetMachineDia(CShort(2), oData.MachineDia2)
                                    oCavityData.SetMachineDepth(CShort(2), oData.MachineDepth2)
                                    oCavityData.CavityIDMachining = sMachiningID
                                End If
                                oCavityData = Nothing

                            End If

                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' The Try covers both loops, so one failure stops every later undercut and O-ring
            ' copy.
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' A point counts as lying on the face when the face's closest point to it matches on each axis
    ''' under IsTendsToZero. The test works per coordinate, not by Euclidean distance. The point's
    ''' coordinates must be in the same units as the face geometry.
    ''' </summary>
    Private Function checkIfPointLiesOnFace(ByRef oface As Face2, ByRef oPoint As MathPoint) As Boolean
        Dim vClosestPoint As Object
        vClosestPoint = oface.GetClosestPointOn(oPoint.ArrayData(0), oPoint.ArrayData(1), oPoint.ArrayData(2))
        If IsTendsToZero(oPoint.ArrayData(0) - vClosestPoint(0)) And IsTendsToZero(oPoint.ArrayData(1) - vClosestPoint(1)) And IsTendsToZero(oPoint.ArrayData(2) - vClosestPoint(2)) Then
            checkIfPointLiesOnFace = True
        Else
            checkIfPointLiesOnFace = False
        End If
        vClosestPoint = Nothing
    End Function
    ''' <summary>
    ''' Moves the slot centre so it keeps its offset from the parent cavity centre but measured from
    ''' TargetPoint. The stored slot centre in LengthUnit is converted to internal units, and the
    ''' vector from the parent centre is added to TargetPoint. The result is converted back and
    ''' written into cSlotData. TargetPoint and the parent centre must therefore be in internal
    ''' units. For example, parent (0.01,0,0), slot (0.03,0.02,0) and target (0.1,0,0) give
    ''' (0.12,0.02,0) before conversion back.
    ''' </summary>
    Public Sub ChangeSlotCPAccordingToOffset(ByVal ParentCavityData As CavityData, ByVal cSlotData As CSlot, ByVal TargetPoint As MathPoint)
        Dim ParentCPoint As MathPoint
        Dim SCPoint As MathPoint
        Dim oUtil As New VESTReadCavityData985.Extensions.classes.Utility
        Dim swMath As MathUtility
        swMath = swApp.GetMathUtility
        ParentCavityData.CavityCenterModelCord(ParentCPoint)
        Dim dNewSCP(0 To 2) As Double
        dNewSCP(0) = oUtil.ChangeValueInInternalUnit(cSlotData.SlotCenterModelCord.X, LengthUnit)
        dNewSCP(1) = oUtil.ChangeValueInInternalUnit(cSlotData.SlotCenterModelCord.Y, LengthUnit)
        dNewSCP(2) = oUtil.ChangeValueInInternalUnit(cSlotData.SlotCenterModelCord.Z, LengthUnit)
        SCPoint = swMath.CreatePoint(dNewSCP)
        Dim swVector As MathVector
        swVector = SCPoint.ConvertToVector.Subtract(ParentCPoint.ConvertToVector)
        Dim SlotCenterWRTtarget As MathPoint
        SlotCenterWRTtarget = TargetPoint.AddVector(swVector)
        Dim dTermSCP(0 To 2) As Double
        dTermSCP(0) = oUtil.GetValueFromInternalUnit(SlotCenterWRTtarget.ArrayData(0), LengthUnit)
        dTermSCP(1) = oUtil.GetValueFromInternalUnit(SlotCenterWRTtarget.ArrayData(1), LengthUnit)
        dTermSCP(2) = oUtil.GetValueFromInternalUnit(SlotCenterWRTtarget.ArrayData(2), LengthUnit)
        ' The point is rebuilt from LengthUnit values, so MathPointToUnitPoint stores the centre
        ' in the same unit it was read in.
        SlotCenterWRTtarget = swMath.CreatePoint(dTermSCP)
        cSlotData.SlotCenterModelCord = oUtil.MathPointToUnitPoint(SlotCenterWRTtarget)
        oUtil = Nothing
        swMath = Nothing
    End Sub
End Class
