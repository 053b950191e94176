' Attaches an orifice plug cavity to the cavity held in selectedCavityData, either by stacking it
' on top of that cavity or by merging both step tables into a single CV cavity. The merge path
' builds a combined diameter/depth/angle table, records the added orifice and operations, and lets
' the user confirm a machining sequence. It then collects undercut and O-ring data, deletes the
' old geometry and rebuilds through CreateOrificePlugOnCavityHI, and finally re-attaches the
' collected undercuts and O-rings. The plain path only deepens the plug by the parent's height and
' rounds its depths before the same creation call. The face and centre point read at the start are
' used as the insertion target in both paths.
Imports System.Math
Imports VelviNex
Imports VESTReadCavityData985.Extensions.classes
Imports VESTCavityStructure985

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Partial Public Class CavityByRevolution
    Private Function CreatePlaneOrificePlugOnCavityHI(ByRef oOrificePlugFormObj As frmSelectOrificeCavity,
                                                     ByRef orificePlugCavity As Cavity,
                                                     Optional ByRef dAngleBeta As Double = 0,
                                                     Optional ByRef dAngleAlpha As Double = 0,
                                                     Optional ByRef oEmbossText As EmbossText = Nothing) As Boolean

        ' Step table with rows 0 to 12, each holding diameter, depth and angle in columns 0, 1 and
        ' 2; it is filled only on the merge path and passed to UpdateMergeOrificeCavityDataV1.
        Dim asDimensions(,) As String
        Dim dAngle As Double
        Dim iCounter As Short
        Dim iCircleLimit As Short
        Dim swTmpFace As Face2 = Nothing
        Dim swTmpMathPoint As MathPoint = Nothing

        Dim dNewDia As Double
        Dim dUpdateOrificeStepDepth As Double
        Dim iOrificePlugCircle As Short
        Dim iStepCounter As Integer
        Dim k As Short

        Dim dOrificeCavityHeight As Double

        Dim i As Short
        Dim iTotalSteps As Short

        Dim swTmpEnt As Entity
        Dim TmpCavityData As CavityData
        Dim swTmpFeature As Feature

        Dim oCavityData As CavityData

        Dim swSketch As Sketch
        Dim swSkFeat As Feature

        ' Both lookups must succeed before anything is changed, so a missing face or insertion
        ' point ends the call with False and leaves the model untouched.
        If Not selectedCavityData.GetCavityFace(swTmpFace) Then
            MsgBox(resManager.GetString("CouldNotFindFaceObject"), MsgBoxStyle.Critical, "MDTools")
            Return False
        End If
        swTmpMathPoint = selectedCavityData.getCavityCenterPointOnFace(swApp.GetMathUtility())
        If swTmpMathPoint Is Nothing Then
            MsgBox(resManager.GetString("CouldNotFindInsertionPoint"), MsgBoxStyle.Critical, "MDTools")
            Return False
        End If

        ' NetNameColl is a fresh collection on each call, so net names from an earlier plug never
        ' carry over; the plug's nets are added first and the parent's after them.
        NetNameColl = New Collection

        ' A Port plug contributes only port 1, a CV plug contributes all of its ports, and any
        ' other plug type contributes none.
        If UCaseN(orificePlugCavity.CavityType) = UCaseN("Port") Then
            NetNameColl.Add(orificePlugCavity.GetPortNetName(1))
        ElseIf UCaseN(orificePlugCavity.CavityType) = UCaseN("CV") Then
            For iPort As Integer = 1 To orificePlugCavity.NumberOfPorts
                NetNameColl.Add(orificePlugCavity.GetPortNetName(iPort))
            Next
        End If

        ' DH and PORT parents contribute only port 1; other parents contribute every port, in
        ' ascending order when port 1's diameter evaluates to 0 and in descending order otherwise.
        If UCaseN(Trim(selectedCavityData.CavityType)) = "DH" Or UCaseN(Trim(selectedCavityData.CavityType)) = "PORT" Then
            'insert net name of port
            NetNameColl.Add(selectedCavityData.GetPortNetName(1))
        Else
            If evaluateCircleDia(selectedCavityData.GetPortDiameter(1).Trim()) = 0 Then
                For k = 1 To selectedCavityData.NumberOfPorts
                    NetNameColl.Add(selectedCavityData.GetPortNetName(k))
                Next k
            Else
                For k = selectedCavityData.NumberOfPorts To 1 Step -1
                    NetNameColl.Add(selectedCavityData.GetPortNetName(k))
                Next k
            End If
        End If

        ' Original plug height, kept so the amount added to Circle0Depth by the adjustments below
        ' can later be passed to UpdateLastStepDepth as a difference.
        dOrificeCavityHeight = EvaluateToDoubleT(orificePlugCavity.Circle0Depth)
        dNewDia = 0
        iCounter = 1
        ' Finds the first circle from index 1 upward whose diameter evaluates to non-zero; for
        ' example, if circle 1 is blank and circle 2 is "8", dNewDia becomes 8 and iCounter ends
        ' at 3.
        While dNewDia = 0
            dNewDia = evaluateCircleDia(orificePlugCavity.GetCircleDia(iCounter))
            iCounter = iCounter + 1
        End While

        'this code is for adjusting the area of bottom step in orifice plug
        ' for adjusting dimension between bottom step of orifice with next top step
        Dim dMaxAngle As Double
        ' Angle in degrees of the line from the bottom step's outer edge to the next step's edge;
        ' for example, depth 3, Circle0Dia 10 and dNewDia 4 give atan(3 / 3) = 45.
        dMaxAngle = ATan((evaluateCircleDia(orificePlugCavity.Circle0Depth) / ((evaluateCircleDia(orificePlugCavity.Circle0Dia) - dNewDia) / 2))) * 180 / 3.14159265358979
        iCircleLimit = 12

        ' Walks down from circle 12 to the last circle of the parent that has an angle entered;
        ' the parent is expected to have at least one.
        Do While selectedCavityData.GetCircleAngle(iCircleLimit) = ""
            iCircleLimit -= 1
        Loop
        ' The angle is measured from the axis, so 90 minus it gives the wall slope that the plug's
        ' bottom step has to clear.
        dAngle = 90 - evaluateCircleDia(selectedCavityData.GetCircleAngle(iCircleLimit))
        ' Deepens the plug only when the parent's slope is steeper than the plug's bottom step;
        ' for example, parent angle 30 gives dAngle 60 > 45, so the millimetre depth becomes 0.254
        ' + 3 × tan 60 ≈ 5.45.
        If dAngle > dMaxAngle Then
            If LengthUnit = swLengthUnit_e.swINCHES Then
                ' 0.01 in inches and 0.254 in the other unit are the same clearance added on top
                ' of the slope height.
                orificePlugCavity.Circle0Depth = 0.01 + ((evaluateCircleDia(orificePlugCavity.Circle0Dia) - dNewDia) / 2) * Math.Tan(dAngle * 3.14159265358979 / 180)
            Else
                orificePlugCavity.Circle0Depth = 0.254 + ((evaluateCircleDia(orificePlugCavity.Circle0Dia) - dNewDia) / 2) * Math.Tan(dAngle * 3.14159265358979 / 180)
            End If
        End If

        ' ReDim makes the table 13 by 3 and clears any earlier content.
        ReDim asDimensions(12, 2)
        Dim tmpStructureOfCavityOnWhichOPisAppiled As CCavityStructure = New CCavityStructure()
        swTmpFeature = Nothing
        Dim tmpOrList As CCavityStructs = New CCavityStructs()

        ' Merge path: each validation failure below shows a message and returns True, the same
        ' result as cancelling the machining dialog.
        If oOrificePlugFormObj.optMergeCavities.CheckState = CheckState.Checked Then

            ' The parent needs at least as many free steps as the plug has filled steps.
            If NumberOfFreeStepsInParent(selectedCavityData) < NumberOfFilledStepsInCavity(orificePlugCavity) Then
                MsgBox(resManager.GetString("CannotMergeCavities"), MsgBoxStyle.Critical, "MDTools")
                Return True
            End If

            ' A merged cavity may hold at most 6 ports: two CV cavities are summed, and when only
            ' one side is CV, that side may have at most 5 so that one more port still fits.
            If UCaseN(selectedCavityData.CavityType) = "CV" Then
                If UCaseN(orificePlugCavity.CavityType) = "CV" Then
                    If selectedCavityData.NumberOfPorts + orificePlugCavity.NumberOfPorts > 6 Then
                        MsgBox(resManager.GetString("CannotMergeCavities"), MsgBoxStyle.Critical, "MDTools")
                        Return True
                    End If
                Else
                    If selectedCavityData.NumberOfPorts > 5 Then
                        MsgBox(resManager.GetString("CannotMergeCavities"), MsgBoxStyle.Critical, "MDTools")
                        Return True
                    End If
                End If
            ElseIf UCaseN(orificePlugCavity.CavityType) = "CV" Then
                If orificePlugCavity.NumberOfPorts > 5 Then
                    MsgBox(resManager.GetString("CannotMergeCavities"), MsgBoxStyle.Critical, "MDTools")
                    Return True
                End If
            End If

            ' Counts machining slots 1 to 7 on both cavities that have any of diameter, depth,
            ' tool or operation filled; the merged cavity has only 7 slots, so a total of 8 or
            ' more is refused.
            Dim iNoMachiningSteps As Short = 0
            For j As Short = 1 To 7
                If Trim(selectedCavityData.GetMachineDia(j)) <> "" Or Trim(selectedCavityData.GetMachineDepth(j)) <> "" Or Trim(selectedCavityData.GetMachineTool(j)) <> "" Or Trim(selectedCavityData.GetMachineOperation(j)) <> "" Then
                    iNoMachiningSteps = iNoMachiningSteps + 1
                End If
            Next
            For j As Short = 1 To 7
                If Trim(orificePlugCavity.GetMachineDia(j)) <> "" Or Trim(orificePlugCavity.GetMachineDepth(j)) <> "" Or Trim(orificePlugCavity.GetMachineTool(j)) <> "" Or Trim(orificePlugCavity.GetMachineOperation(j)) <> "" Then
                    iNoMachiningSteps = iNoMachiningSteps + 1
                End If
            Next
            If iNoMachiningSteps > 7 Then
                MsgBox(resManager.GetString("CannotMergeCavities"), MsgBoxStyle.Critical, "MDTools")
                Return True
            End If


            Dim iCurrentCavSteps As Short
            k = 0
            'total circles in current parent cavity
            Dim iTotalCircleInCavity As Short = 0

            ' Non-DH parents copy every non-blank circle into consecutive rows, so gaps in the
            ' parent's circle numbering close up.
            If UCaseN(selectedCavityData.CavityType) <> "DH" Then
                While k <= 12
                    If Trim(selectedCavityData.GetCircleDia(k)) <> "" Then
                        asDimensions(iTotalCircleInCavity, 0) = selectedCavityData.GetCircleDia(k)
                        If Not k = 12 Then
                            asDimensions(iTotalCircleInCavity, 1) = selectedCavityData.GetCircleDepth(k)
                        Else
                            ' Circle 12's stored depth is reduced by circle 0's depth before
                            ' copying; for example, depths 25 and 5 give a row depth of 20.
                            asDimensions(iTotalCircleInCavity, 1) = evaluateCircleDia(Trim(selectedCavityData.GetCircleDepth(k))) - utility.EvaluateCircleDia(Trim(selectedCavityData.GetCircleDepth(0)))
                        End If
                        asDimensions(iTotalCircleInCavity, 2) = selectedCavityData.GetCircleAngle(k)
                        iTotalCircleInCavity += 1
                    End If
                    k += 1
                End While
            Else
                ' DH parents get a synthetic row 0 just 0.1 percent wider than circle 0, with
                ' depth 0 and a square (90) angle.
                asDimensions(0, 0) = 1.001 * utility.EvaluateCircleDia(Trim(selectedCavityData.GetCircleDia(0)))
                asDimensions(0, 1) = 0
                asDimensions(0, 2) = 90

                ' With no circle 12, circle 0 becomes row 1; otherwise the loop starts with k
                ' still 0 and copies circles 0 to 12 from row 1 onward.
                If selectedCavityData.GetCircleDia(12) = "" Then
                    asDimensions(1, 0) = selectedCavityData.GetCircleDia(0)
                    asDimensions(1, 1) = selectedCavityData.GetCircleDepth(0)
                    asDimensions(1, 2) = selectedCavityData.GetCircleAngle(0)
                    iTotalCircleInCavity = 2
                    k = 1
                Else
                    iTotalCircleInCavity = 1
                    While k <= 12
                        If Trim(selectedCavityData.GetCircleDia(k)) <> "" Then
                            asDimensions(iTotalCircleInCavity, 0) = selectedCavityData.GetCircleDia(k)
                            asDimensions(iTotalCircleInCavity, 1) = selectedCavityData.GetCircleDepth(k)
                            asDimensions(iTotalCircleInCavity, 2) = selectedCavityData.GetCircleAngle(k)
                            iTotalCircleInCavity += 1
                        End If
                        k += 1
                    End While
                End If

            End If
            ' Number of rows taken by the parent, passed to UpdateMergeOrificeCavityDataV1 to mark
            ' where the plug rows begin.
            iCurrentCavSteps = iTotalCircleInCavity

            'update orifice plug cavity data to new cavity data
            UpdateLastStepDepth(orificePlugCavity, CDbl(orificePlugCavity.Circle0Depth) - dOrificeCavityHeight)
            ' After UpdateLastStepDepth has applied the deepening from the slope check, the height
            ' is re-read so the plug rows below are offset by the adjusted value.
            dOrificeCavityHeight = evaluateCircleDia(orificePlugCavity.Circle0Depth)

            'Adjust Orifice Plug Depth i.e 1st step of orifice plug depth to merge it with parent cavity step depth
            If utility.IsTendsToZero(evaluateCircleDia(asDimensions(iTotalCircleInCavity - 1, 2)) - 90) Then
                ' A square (90 degree) last parent step puts the plug's top at that step's depth.
                dUpdateOrificeStepDepth = evaluateCircleDia(asDimensions(iTotalCircleInCavity - 1, 1))
            Else
                ' A sloped last step is extended down to where its cone narrows to the plug's
                ' Circle0Dia, rounded to 5 places; for example, depth 20, diameter 10, angle 45
                ' and plug diameter 6 give 20 + 4 / 2 = 22.
                dUpdateOrificeStepDepth = Math.Round(evaluateCircleDia(asDimensions(iTotalCircleInCavity - 1, 1)) + ((evaluateCircleDia(asDimensions(iTotalCircleInCavity - 1, 0)) - evaluateCircleDia(orificePlugCavity.Circle0Dia)) / (2 * Math.Tan(evaluateCircleDia(asDimensions(iTotalCircleInCavity - 1, 2)) * Math.PI / 180))), 5)
            End If

            ' First row index of the plug; AddNewOrificeData and the remapping of added operations
            ' both rely on it.
            iStepCounter = iTotalCircleInCavity ' for orificePlugCavity step to be added on parent cavity

            'add Orifice plug steps to parent cavity
            For i = 0 To 12
                ' Only non-blank plug circles are appended; circles 0 and 12 are offset by the
                ' plug's top depth only, while middle circles also add the plug height because
                ' their depths are stored from the plug's bottom step.
                If Trim(orificePlugCavity.GetCircleDia(i)) <> "" Then
                    If i = 0 Or i = 12 Then
                        asDimensions(iTotalCircleInCavity, 0) = orificePlugCavity.GetCircleDia(i)

                        If Not i = 12 Then
                            asDimensions(iTotalCircleInCavity, 1) = CDbl(orificePlugCavity.GetCircleDepth(i)) + dUpdateOrificeStepDepth
                        Else
                            If UCaseN(selectedCavityData.CavityType) <> "DH" Then
                                ' For a non-DH parent, circle 12 also gets the parent's circle 0
                                ' depth added back, because the parent's circle 12 row above was
                                ' stored with that depth removed.
                                asDimensions(iTotalCircleInCavity, 1) = CDbl(orificePlugCavity.GetCircleDepth(i)) + dUpdateOrificeStepDepth + evaluateCircleDia(selectedCavityData.GetCircleDepth(0))
                            Else
                                asDimensions(iTotalCircleInCavity, 1) = CDbl(orificePlugCavity.GetCircleDepth(i)) + dUpdateOrificeStepDepth
                            End If
                        End If

                        asDimensions(iTotalCircleInCavity, 2) = orificePlugCavity.GetCircleAngle(i)

                    Else
                        asDimensions(iTotalCircleInCavity, 0) = orificePlugCavity.GetCircleDia(i)
                        asDimensions(iTotalCircleInCavity, 1) = evaluateCircleDia(orificePlugCavity.GetCircleDepth(i)) + dUpdateOrificeStepDepth + dOrificeCavityHeight
                        asDimensions(iTotalCircleInCavity, 2) = orificePlugCavity.GetCircleAngle(i)
                    End If
                    iTotalCircleInCavity += 1
                End If
            Next

            ' When the plug has a circle 12 and the table did not end exactly at row 12, the last
            ' row is moved into slot 12 and its old row zeroed, so circle 12 always sits in the
            ' final slot.
            If Not iTotalCircleInCavity = 13 And orificePlugCavity.Circle12Dia <> "" Then
                asDimensions(12, 0) = asDimensions(iTotalCircleInCavity - 1, 0)
                asDimensions(12, 1) = asDimensions(iTotalCircleInCavity - 1, 1)
                asDimensions(12, 2) = asDimensions(iTotalCircleInCavity - 1, 2)
                asDimensions(iTotalCircleInCavity - 1, 0) = 0
                asDimensions(iTotalCircleInCavity - 1, 1) = 0
                asDimensions(iTotalCircleInCavity - 1, 2) = 0
            End If

            Dim tmpSelectedAddedOrificeData As String
            ' The parent's added-orifice record is extended on a copy, which is later stored on
            ' tmpStructureToStoreAddedOP.
            tmpSelectedAddedOrificeData = selectedCavityData.AddedOrificeData

            AddNewOrificeData(tmpSelectedAddedOrificeData, orificePlugCavity.CavityName, iStepCounter, orificePlugCavity.NumberOfSteps, orificePlugCavity.NumberOfPorts, True, orificePlugCavity.CavityID)
            ' The merged table is written into orificePlugCavity here, before the machining dialog
            ' opens on that same object.
            UpdateMergeOrificeCavityDataV1(orificePlugCavity, asDimensions, dUpdateOrificeStepDepth, dOrificeCavityHeight, iCurrentCavSteps)
            Dim smForm As frmMachiningSequence
            frmMachiningSequence.SetResourceManager(resManager)
            smForm = New frmMachiningSequence(orificePlugCavity)
            smForm.SWHandle = swApp.ActiveDoc.ActiveView.GetViewHWnd()
            smForm.SWApp = swApp

            ' The dialog is shown modal to the plug form and disposed as soon as it closes;
            ' anything other than OK ends the merge with True before any model change.
            Dim smResult As System.Windows.Forms.DialogResult = smForm.ShowDialog(oOrificePlugFormObj)
            smForm.Dispose()
            If (smResult = System.Windows.Forms.DialogResult.OK) Then
                ' A safe entity is taken so the face can still be used after the parent feature is
                ' deleted; it is restored into swTmpFace just before the new cavity is created.
                swTmpEnt = CType(swTmpFace, Entity)
                swTmpEnt = swTmpEnt.GetSafeEntity()
            Else
                Return True
            End If

            ' A non-footprint parent gives a combined name such as "Parent-Plug", or
            ' "Parent-Orifice" when the plug name is blank; footprint parents keep their names
            ' unchanged.
            If selectedCavityData.IsFootPrint = False Then
                orificePlugCavity.CavityName = selectedCavityData.CavityName & IIf(Trim(orificePlugCavity.CavityName) <> "", "-" & orificePlugCavity.CavityName, "Orifice")
                orificePlugCavity.FootPrintOEMName = selectedCavityData.FootPrintOEMName & IIf(Trim(orificePlugCavity.FootPrintOEMName) <> "", "-" & orificePlugCavity.FootPrintOEMName, "Orifice")
            Else
                orificePlugCavity.CavityName = selectedCavityData.CavityName
                orificePlugCavity.FootPrintOEMName = selectedCavityData.FootPrintOEMName
            End If
            ' The merged cavity takes the parent's identity: type CV, with component, cavity and
            ' footprint IDs copied so the rebuilt feature replaces the parent.
            orificePlugCavity.CavityType = "CV"
            orificePlugCavity.PortApplicationName = "CV"
            orificePlugCavity.ComponentID = selectedCavityData.ComponentID
            orificePlugCavity.CavityID = selectedCavityData.CavityID
            orificePlugCavity.FootPrintID = selectedCavityData.FootPrintID
            ' This assignment replaces the "CV" set two lines above with the parent's port
            ' application name.
            orificePlugCavity.PortApplicationName = selectedCavityData.PortApplicationName
            orificePlugCavity.Free6 = selectedCavityData.Free6 'Orignal Edge In case of mergecavity option
            If selectedCavityData.IsFootPrint Then
                ' For a footprint member that is not the footprint's own cavity, the footprint's
                ' parent cavity is read into tmpStructureOfCavityOnWhichOPisAppiled, and its
                ' centre point and face replace the ones read at the start.
                If Not selectedCavityData.CavityID = selectedCavityData.FootPrintID Then
                    selectedCavityData.GetFootPrintParentCavity(swTmpFeature)
                    TmpCavityData = New CavityData(swApp, swTmpFeature, partDoc, LengthUnit)
                    CopyDataInStructureFromCavity(TmpCavityData, tmpStructureOfCavityOnWhichOPisAppiled, True, False)
                    tmpStructureOfCavityOnWhichOPisAppiled.FPEnvelopeAngle = (TmpCavityData.GetFootprintRotationAngle())
                    TmpCavityData.CavityCenterModelCord(swTmpMathPoint)
                    TmpCavityData.GetCavityFace(swTmpFace)
                    swTmpFeature = Nothing
                    TmpCavityData = Nothing
                End If
                ' The merge option is checked on this path, so only IsAdvanceHoleCavity decides
                ' which flag PopulateFPDataNew receives.
                If Not (oOrificePlugFormObj.optMergeCavities.Checked And selectedCavityData.IsAdvanceHoleCavity) Then
                    PopulateFPDataNew(swApp, partDoc, selectedCavityData, tmpOrList, LengthUnit, False, False)
                Else
                    PopulateFPDataNew(swApp, partDoc, selectedCavityData, tmpOrList, LengthUnit, True, False)
                End If

            End If

            ' Collects the parent's added orifice data, added operations, footprint angle and
            ' sun-cavity depth so CreateOrificePlugOnCavityHI can restore them.
            tmpStructureToStoreAddedOP = New CCavityStructure()
            tmpStructureToStoreAddedOP.AddedOrificeData = tmpSelectedAddedOrificeData
            tmpStructureToStoreAddedOP.NoOfAddedOperation = selectedCavityData.NoOfOperationsAdded
            ' Slots with StepIndex -1 are empty and are skipped.
            For k = 1 To 12
                Dim oAddedOperation As CCavityStructure.AddedOperation
                oAddedOperation = selectedCavityData.GetAddedOperation(k)
                If Not oAddedOperation.StepIndex = -1 Then
                    ' An operation on the parent's circle 12 is moved to iStepCounter - 1, the
                    ' last parent row, because slot 12 now holds the plug's final step.
                    If oAddedOperation.StepIndex = 12 Then
                        oAddedOperation.StepIndex = iStepCounter - 1
                    End If
                    tmpStructureToStoreAddedOP.SetAddedOperation(k, oAddedOperation)
                End If
            Next
            ' For non-advance-hole cavities, the stored angle value names a dimension in the
            ' parent's offset sketch; its system value is read in radians and converted, and any
            ' failure leaves the angle at 0.
            If selectedCavityData.IsAdvanceHoleCavity = False Then
                Try
                    tmpStructureToStoreAddedOP.FPEnvelopeAngle = 0
                    Dim sFPAngle As String
                    ' A footprint member reads the rotation from the footprint, while the
                    ' footprint's own cavity uses its stored envelope angle.
                    If Not selectedCavityData.CavityID = selectedCavityData.FootPrintID Then
                        sFPAngle = selectedCavityData.GetFootprintRotationAngle()
                    Else
                        sFPAngle = selectedCavityData.FPEnvelopeAngle
                    End If
                    Dim dFPAngle As Double = 0
                    If sFPAngle = "" Then
                        dFPAngle = 0
                    Else
                        Dim swDim As Dimension
                        If selectedCavityData.GetParentCavityOffsetSketchForFootPrint(swSketch) Then
                            swSkFeat = swSketch
                            swDim = swSkFeat.Parameter(sFPAngle)
                            If swDim IsNot Nothing Then
                                Dim vAngle
                                ' GetSystemValue3 returns an array of values; the first entry is
                                ' the value for this configuration.
                                vAngle = swDim.GetSystemValue3(swInConfigurationOpts_e.swThisConfiguration, "")

                                If Not IsNothing(vAngle) Then
                                    ' Radians to degrees: for example, 1.5708 gives about 90.
                                    dFPAngle = (vAngle(0) * 180) / Math.PI 'in degree
                                Else
                                    dFPAngle = 0
                                End If
                            Else
                                dFPAngle = 0
                            End If
                        Else
                            dFPAngle = 0
                        End If

                        swSketch = Nothing
                        swSkFeat = Nothing
                        swDim = Nothing
                    End If

                    ' The degrees value is passed through GetCorrectFPEnvelopeAngle and stored as
                    ' text.
                    tmpStructureToStoreAddedOP.FPEnvelopeAngle = selectedCavityData.GetCorrectFPEnvelopeAngle(dFPAngle, True).ToString()
                Catch ex As Exception

                End Try
            Else
                ' Advance-hole cavities copy the stored envelope angle only when the cavity is the
                ' footprint's own.
                If selectedCavityData.CavityID = selectedCavityData.FootPrintID Then
                    tmpStructureToStoreAddedOP.FPEnvelopeAngle = selectedCavityData.FPEnvelopeAngle

                End If
            End If
            Try
                tmpStructureToStoreAddedOP.IsSunCavity = selectedCavityData.IsSunCavity
                tmpStructureToStoreAddedOP.LSCircleNumber = selectedCavityData.LSCircleNumber
                tmpStructureToStoreAddedOP.LSDepth = selectedCavityData.LSDepth
                ' Free3 keeps the sun-cavity reference depth with the offset removed; with a
                ' non-zero LSCircleNumber the circle 0 depth is added, because that circle's depth
                ' does not include it.
                If Not tmpStructureToStoreAddedOP.LSCircleNumber = 0 Then
                    tmpStructureToStoreAddedOP.Free3 = evaluateCircleDia(selectedCavityData.Circle0Depth) + evaluateCircleDia(selectedCavityData.GetCircleDepth(tmpStructureToStoreAddedOP.LSCircleNumber)) - evaluateCircleDia(selectedCavityData.OffsetDistance)
                Else
                    tmpStructureToStoreAddedOP.Free3 = evaluateCircleDia(selectedCavityData.GetCircleDepth(tmpStructureToStoreAddedOP.LSCircleNumber)) - evaluateCircleDia(selectedCavityData.OffsetDistance)
                End If
            Catch ex As Exception

            End Try

            Dim dPreviousLength As Double
            Dim dPreviousWid As Double

            Dim allORingsGrooveCFeat As Collection = New Collection
            Dim allUnderCutsCFeat As Collection = New Collection
            Dim allORingGrooveData As Collection = New Collection
            Dim allUnderCutsData As Collection = New Collection
            Dim allCavitiesOfFootprintCFeat As Collection = New Collection
            Dim allCavityNames As Collection = New Collection

            ' Tree and graphics updates stay off while features are read and deleted; the Finally
            ' block turns them back on even if an exception escapes.
            partDoc.FeatureManager.EnableFeatureTree = False
            partDoc.FeatureManager.EnableFeatureTreeWindow = False
            partDoc.ActiveView.EnableGraphicsUpdate = False
            ' Without a Catch, an exception here still propagates after the Finally re-enables the
            ' display.
            Try

            ' The parent's X and Y values are read before any deletion and passed to
            ' CreateOrificePlugOnCavityHI.
            dPreviousLength = evaluateCircleDia(selectedCavityData.CavityXDim)      'dPreviousLength is X coord of selected feature
            dPreviousWid = evaluateCircleDia(selectedCavityData.CavityYDim)         'dPreviousWid is y coord of selected feature

            ' Every member cavity of a footprint is visited; each one's ID is stored under the key
            ' "k-" plus its port application name, for CopyUCAndOrings to match later.
            If selectedCavityData.IsFootPrint Then
                selectedCavityData.GetAllCavitiesOfFootprint(allCavitiesOfFootprintCFeat)
                If allCavitiesOfFootprintCFeat.Count > 0 Then
                    For Each swFootprintFeature As Feature In allCavitiesOfFootprintCFeat
                        oCavityData = New CavityData(swApp, swFootprintFeature, partDoc, LengthUnit)
                        If oCavityData.PrepareCavityForRead Then
                            '********************get underCuts and Ring_Grooves for added operation *************
                            allCavityNames.Add(oCavityData.CavityID, "k-" & oCavityData.PortApplicationName)
                            allUnderCutsCFeat = oCavityData.GetAllUnderCutsAttachedToCavity()
                            allORingsGrooveCFeat = oCavityData.GetAllORingGroovesAttachedToCavity()

                            For Each swUnderCutFeature As Feature In allUnderCutsCFeat
                                TmpCavityData = New CavityData(swApp, swUnderCutFeature, partDoc, LengthUnit)
                                Dim tmpUnderCut As CUnderCut
                                tmpUnderCut = New CUnderCut
                                TmpCavityData.PopulateCavityObject(tmpUnderCut)
                                ' Built-in undercuts of advance-hole cavities are not copied; each
                                ' copied undercut records its source cavity ID in Free9 and keeps
                                ' its rotation.
                                If Not (oCavityData.IsAdvanceHoleCavity And tmpUnderCut.IsBuiltInCavity) Then
                                    tmpUnderCut.Free9 = TmpCavityData.CavityID
                                    tmpUnderCut.Rotation = TmpCavityData.AngleAlpha
                                    allUnderCutsData.Add(tmpUnderCut)
                                End If
                            Next

                            For Each oORingData As CavityData In allORingsGrooveCFeat
                                Dim tmpCORing As CORing
                                tmpCORing = New CORing
                                oORingData.PopulateCavityObject(tmpCORing)
                                ' O-ring grooves are collected only from cavities that are not
                                ' advance holes.
                                If Not oCavityData.IsAdvanceHoleCavity Then
                                    tmpCORing.IsBuiltInOR = oORingData.IsBulitInOR
                                    allORingGrooveData.Add(tmpCORing)
                                End If
                            Next
                        End If
                    Next
                End If
            Else
                ' A single cavity is keyed by its cavity type instead of its port application
                ' name.
                allCavityNames.Add(selectedCavityData.CavityID, "k-" & selectedCavityData.CavityType)

                allUnderCutsCFeat = selectedCavityData.GetAllUnderCutsAttachedToCavity()
                allORingsGrooveCFeat = selectedCavityData.GetAllORingGroovesAttachedToCavity()

                For Each swUnderCutFeature As Feature In allUnderCutsCFeat
                    TmpCavityData = New CavityData(swApp, swUnderCutFeature, partDoc, LengthUnit)
                    Dim tmpUnderCut As CUnderCut
                    tmpUnderCut = New CUnderCut
                    TmpCavityData.PopulateCavityObject(tmpUnderCut)
                    If Not (selectedCavityData.IsAdvanceHoleCavity And tmpUnderCut.IsBuiltInCavity) Then
                        tmpUnderCut.Free9 = TmpCavityData.CavityID
                        ' Undercuts on apparent faces E and F keep their raw AngleAlpha; on other
                        ' faces the angle is corrected through GetCorrectFPEnvelopeAngle.
                        If TmpCavityData.ApparentFaceLocation = "E" Or TmpCavityData.ApparentFaceLocation = "F" Then
                            tmpUnderCut.Rotation = TmpCavityData.AngleAlpha
                        Else
                            tmpUnderCut.Rotation = TmpCavityData.GetCorrectFPEnvelopeAngle(TmpCavityData.AngleAlpha, True)
                        End If
                        allUnderCutsData.Add(tmpUnderCut)
                    End If
                Next
                For Each oORingData As CavityData In allORingsGrooveCFeat
                    Dim tmpCORing As CORing
                    tmpCORing = New CORing
                    oORingData.PopulateCavityObject(tmpCORing)
                    If Not (selectedCavityData.IsAdvanceHoleCavity) Then
                        tmpCORing.IsBuiltInOR = oORingData.IsBulitInOR
                        allORingGrooveData.Add(tmpCORing)
                    End If
                Next
            End If

            'Remove Old Data here

            If Not (oOrificePlugFormObj.optMergeCavities.Checked And selectedCavityData.IsAdvanceHoleCavity) Then
                ' Outside the advance-hole case, the whole selected feature is deleted together
                ' with the features attached to it.
                layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, selectedFeature, True, True, True)
            Else
                ' Advance holes keep their feature and lose only non-built-in undercuts, and Port
                ' parents skip even that.
                If Not selectedCavityData.CavityType.ToUpper = "Port".ToUpper Then ''Code added for avoiding the cavity list to remove from the Layoutvariable
                    allUnderCutsCFeat = selectedCavityData.GetAllUnderCutsAttachedToCavity()
                    For Each swUnderCutFeature As Feature In allUnderCutsCFeat
                        TmpCavityData = New CavityData(swApp, swUnderCutFeature, partDoc, LengthUnit)
                        If Not TmpCavityData.IsBulitInUC Then
                            layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, swUnderCutFeature, True, True, False)
                        End If
                        TmpCavityData = Nothing
                    Next
                End If

                ' O-ring deletion errors are ignored so the rest of the merge still runs.
                Try

                    If selectedCavityData.IsFootPrint Then
                        selectedCavityData.GetAllCavitiesOfFootprint(allCavitiesOfFootprintCFeat)
                        If allCavitiesOfFootprintCFeat.Count > 0 Then
                            For Each swFootprintFeature As Feature In allCavitiesOfFootprintCFeat
                                oCavityData = New CavityData(swApp, swFootprintFeature, partDoc, LengthUnit)
                                If oCavityData.PrepareCavityForRead Then
                                    allORingsGrooveCFeat = oCavityData.GetAllORingGroovesAttachedToCavity()
                                    For Each oTmpCVData As CavityData In allORingsGrooveCFeat
                                        If Not oCavityData.IsAdvanceHoleCavity Then
                                            If Not oTmpCVData.IsBulitInOR Then
                                                layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, oTmpCVData.swFeature, True, True, False)
                                            End If
                                        End If
                                        oTmpCVData = Nothing
                                    Next
                                End If
                            Next
                        End If
                    Else
                        allORingsGrooveCFeat = selectedCavityData.GetAllORingGroovesAttachedToCavity()
                        For Each oTmpCVData As CavityData In allORingsGrooveCFeat
                            If Not selectedCavityData.IsAdvanceHoleCavity Then
                                If Not oTmpCVData.IsBulitInOR Then
                                    layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, oTmpCVData.swFeature, True, True, False)
                                End If
                            End If
                            oTmpCVData = Nothing
                        Next
                    End If
                Catch ex As Exception
                    'nothing to do
                End Try

                ' AttachedStampings is rebuilt on each call, and each of its keys is used below as
                ' a sketch name to select.
                AttachedStampings = New Dictionary(Of String, String)
                ' For a footprint plug, the entry whose cavity ID equals its footprint ID is the
                ' footprint's own cavity; it is removed from tmpOrList after stampings are read
                ' from every entry.
                If orificePlugCavity.IsFootPrint Then
                    iTotalSteps = tmpOrList.Count
                    For k = 1 To iTotalSteps
                        If tmpOrList.Item(k).CavityID.Trim.ToUpperInvariant = tmpOrList.Item(k).FootPrintID.Trim.ToUpperInvariant Then
                            iOrificePlugCircle = k
                        End If
                        'Below Code is for to store the sketch information of the stamping
                        ReadEmbossText(AttachedStampings, partDoc, tmpOrList.Item(k))
                    Next
                    tmpOrList.Remove(iOrificePlugCircle)
                Else
                    'Below Code is for to store the sketch information of the stamping
                    ReadEmbossText(AttachedStampings, partDoc, orificePlugCavity)
                End If
                'Below code is to delete the Stampings attached to the Orifice Plug Cavity and which are passed form orifice plug cavity.
                For k = 0 To AttachedStampings.Count - 1
                    ' Each stamping sketch is selected by name and deleted with absorbed and child
                    ' features; the selection is cleared after each one so the next SelectByID2
                    ' starts empty.
                    Dim bTmpSel As Boolean = partDoc.Extension.SelectByID2(AttachedStampings.Keys(k), "SKETCH", 0, 0, 0, False, 0, Nothing, 0)
                    bTmpSel = partDoc.Extension.DeleteSelection2(swDeleteSelectionOptions_e.swDelete_Absorbed Or swDeleteSelectionOptions_e.swDelete_Children)
                    partDoc.ClearSelection2(True)
                Next
            End If

            Finally
            partDoc.FeatureManager.EnableFeatureTree = True
            partDoc.FeatureManager.EnableFeatureTreeWindow = True
            partDoc.ActiveView.EnableGraphicsUpdate = True
            End Try

            ' The safe entity from the confirmed dialog becomes the target face for the rebuilt
            ' cavity.
            swTmpFace = swTmpEnt
            swTmpEnt = Nothing

            ' The merged data, the footprint list and the parent's saved position are passed in so
            ' the rebuild replaces the deleted parent.
            CreateOrificePlugOnCavityHI(oOrificePlugFormObj, orificePlugCavity, swTmpFace, swTmpMathPoint, dAngleBeta, dAngleAlpha, tmpOrList, tmpStructureOfCavityOnWhichOPisAppiled, dPreviousLength, dPreviousWid, oEmbossText)

            Dim ofirstBottom As Object
            If orificePlugCavity.IsFootPrint = True Then
                ' The rebuilt feature is looked up as strComponentFootprintID plus "-" and the
                ' port application name (footprint) or cavity type; if that name is not found,
                ' strComponentFootprintID alone is tried.
                ofirstBottom = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & orificePlugCavity.PortApplicationName)
            Else
                ofirstBottom = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & orificePlugCavity.CavityType)
            End If
            If ofirstBottom Is Nothing Then
                ofirstBottom = CObj(partDoc).FeatureByName(strComponentFootprintID)
            End If

            'Now call the Add option here

            Try
                ' Collected undercuts and O-rings are re-attached to the found feature; a failure
                ' is only reported, and the redraw and rebuild still run.
                CopyUCAndOrings(allCavityNames, ofirstBottom, allUnderCutsData, allORingGrooveData, False, True)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
            End Try

            UpdatedSolidworksGraphicRedraw(partDoc)
            partDoc.EditRebuild3()

            tmpOrList = Nothing
            tmpStructureOfCavityOnWhichOPisAppiled = Nothing
            smForm = Nothing
        Else
            ' Non-merge path: the plug is deepened by the parent's height at the plug diameter, or
            ' takes that height as its depth when Circle0Depth is blank.
            If Trim(orificePlugCavity.Circle0Depth) <> "" Then
                orificePlugCavity.Circle0Depth = evaluateCircleDia(orificePlugCavity.Circle0Depth) + GetCavityHeightForOrifice(swApp, partDoc, LengthUnit, evaluateCircleDia(orificePlugCavity.Circle0Dia), selectedCavityData)
            Else
                orificePlugCavity.Circle0Depth = GetCavityHeightForOrifice(swApp, partDoc, LengthUnit, evaluateCircleDia(orificePlugCavity.Circle0Dia), selectedCavityData)
            End If
            ' Real footprints use the cavity centre in model coordinates instead of the point on
            ' the face.
            If (selectedCavityData.IsFootPrint And Not selectedCavityData.IsVirtual) Then
                selectedCavityData.CavityCenterModelCord(swTmpMathPoint)
            End If
            ' Only the growth of Circle0Depth over the original height is passed to
            ' UpdateLastStepDepth.
            UpdateLastStepDepth(orificePlugCavity, CDbl(orificePlugCavity.Circle0Depth) - dOrificeCavityHeight)

            ' for Sun cavity
            If selectedCavityData.IsSunCavity And selectedCavityData.IsVirtual Then
                ' Virtual sun cavities subtract the offset distance from any positive circle 12
                ' and circle 0 depths.
                Dim dOffsetDistance = evaluateCircleDia(selectedCavityData.OffsetDistance)
                If dOffsetDistance > 0 Then
                    If evaluateCircleDia(orificePlugCavity.Circle12Depth) > 0 Then
                        orificePlugCavity.Circle12Depth = Math.Round(evaluateCircleDia(orificePlugCavity.Circle12Depth) - dOffsetDistance, nDecimalDepth)
                    End If
                    If evaluateCircleDia(orificePlugCavity.Circle0Depth) > 0 Then
                        ' This test sees the circle 12 depth already reduced above; circle 0 is
                        ' rounded to 4 places when a circle 12 depth remains and to nDecimalDepth
                        ' otherwise.
                        If evaluateCircleDia(orificePlugCavity.Circle12Depth) > 0 Then
                            orificePlugCavity.Circle0Depth = Math.Round(evaluateCircleDia(orificePlugCavity.Circle0Depth) - dOffsetDistance, 4)
                        Else
                            orificePlugCavity.Circle0Depth = Math.Round(evaluateCircleDia(orificePlugCavity.Circle0Depth) - dOffsetDistance, nDecimalDepth)
                        End If
                    End If
                End If
            Else
                ' The same rounding rule applies without the offset.
                If evaluateCircleDia(orificePlugCavity.Circle12Depth) > 0 Then
                    orificePlugCavity.Circle12Depth = Math.Round(evaluateCircleDia(orificePlugCavity.Circle12Depth), nDecimalDepth)
                    If evaluateCircleDia(orificePlugCavity.Circle0Depth) > 0 Then
                        orificePlugCavity.Circle0Depth = Math.Round(evaluateCircleDia(orificePlugCavity.Circle0Depth), 4)
                    End If
                Else
                    If evaluateCircleDia(orificePlugCavity.Circle0Depth) > 0 Then
                        orificePlugCavity.Circle0Depth = Math.Round(evaluateCircleDia(orificePlugCavity.Circle0Depth), nDecimalDepth)
                    End If
                End If
            End If
            ' No footprint list, parent structure or saved position is passed, so the plug is
            ' placed on the original face and point.
            CreateOrificePlugOnCavityHI(oOrificePlugFormObj, orificePlugCavity, swTmpFace, swTmpMathPoint, dAngleBeta, dAngleAlpha, Nothing, Nothing, 0, 0, oEmbossText)
        End If

        tmpOrList = Nothing
        swTmpFace = Nothing
        swTmpMathPoint = Nothing
        swTmpEnt = Nothing
        TmpCavityData = Nothing
        tmpStructureOfCavityOnWhichOPisAppiled = Nothing
        swTmpFeature = Nothing
        ' Reached by both paths after the plug has been created; the merge checks and the
        ' cancelled dialog also return True, and only the two lookups at the start return False.
        Return True
    End Function

End Class
