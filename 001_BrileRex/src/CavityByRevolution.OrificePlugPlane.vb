' Inserts an orifice plug cavity into a cavity or footprint cavity selected in a SolidWorks part.
' The plug is either merged with the selected cavity's circle profile into one cavity, or placed
' on its own with a computed depth. A single method checks the selection and the plug, fills
' class-level state such as NetNameColl, AttachedStampings and tmpStructureToStoreAddedOP, and
' edits the plug's depth strings in place. The merge path gathers attached undercuts, O-rings and
' stampings, deletes the old features while updates are suspended, creates the new cavity, then
' re-attaches those items to its sketch. Both paths end by calling CreateOrificePlugOnCavity and
' recording a change identifier in the part.
Imports UtilityFunctions = VESTDRC985.modFunctions
Imports swscon = SolidWorks.Interop.swconst
Imports VariableNameStore = VESTReadCavityData985.LayoutVariableNames
Imports MacroVariableNames = VESTDRC985.MacroVariableNames
Imports CavityXSectionControl985

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTReadCavityData985.Extensions
Imports VESTCavityStructure985
Imports VESTAssyEnvelope985
Imports IxmeMex
Imports VelviNex
Imports VESTReadCavityData985.modMDETable
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Partial Public Class CavityByRevolution

    ''' <summary>
    ''' Returns False only when the face, the insertion point or one of the plug checks before the
    ''' merge choice fails. Every later stop still returns True, as does success: a merge rejection
    ''' shows a message and a cancelled machining dialog just closes. orificePlugCavity is edited in
    ''' place, so its depths, IDs and step data may already have changed when a later stop occurs.
    ''' The angle arguments are only passed on to CreateOrificePlugOnCavity.
    ''' </summary>
    Private Function CreatePlaneOrificePlugOnCavity(ByRef oOrificePlugFormObj As FInsertOrificePlugOnCavity, _
                                                    ByRef orificePlugCavity As Cavity, _
                                                    Optional ByRef dAngleBeta As Double = 0, _
                                                    Optional ByRef dAngleAlpha As Double = 0) As Boolean
        Dim oFace As Face2 = Nothing
        Dim iCnt As Short, iDepth As Double, dDia As Double, _
        dCircleHeight As Double, dGivenEndAngle As Double, iCircleIndex As Short
        Dim iPartSketchDataCount As Short
        Dim iDimsCount As Short
        Dim addedStepDepth As Double
        Dim insertionPoint As MathPoint = Nothing
        Dim addedStepCount As Short
        Dim newSketch As Object
        Dim alignEntity As Entity
        Dim parentCavityData As classes.CavityData
        Dim partCavityStructure As CCavityStructure
        Dim sketchFeature As Feature
        Dim allAddedCavityStruct As CCavityStructs

        ' The selected cavity's face serves two uses: on the merge path it becomes the alignment
        ' entity, and on both paths it is the target face passed to CreateOrificePlugOnCavity.
        If Not MOrificePlug.selectedCavityData.GetCavityFace(oFace) Then
            MsgBox(resManager.GetString("CouldNotFindFaceObject"), vbCritical, "MDTools") 'Could not find face object.
            Return False
        End If
        ' The centre point is built through the math utility so it can be passed on as a
        ' MathPoint. On the footprint paths it may later be replaced by the parent's or
        ' footprint's centre.
        insertionPoint = MOrificePlug.selectedCavityData.getCavityCenterPointOnFace(swApp.GetMathUtility())
        If insertionPoint Is Nothing Then
            MsgBox(resManager.GetString("CouldNotFindInsertionPoint"), MsgBoxStyle.Critical, "MDTools") 'Could not find the insertion point.
            Return False
        End If
        '-----------------------------------------------------
        'Check whether if the port of the cavity can be inserted as the first 
        'cavity.
        '-----------------------------------------------------
        NetNameColl = New Collection
        ' The plug's own net names go in first: one for a Port, one per port for a CV, none for
        ' other types. Other types are rejected just below, after the collection has already been
        ' rebuilt.
        If UCaseN(orificePlugCavity.CavityType) = UCaseN("Port") Then
            NetNameColl.Add(orificePlugCavity.GetPortNetName(1))
        ElseIf UCaseN(orificePlugCavity.CavityType) = UCaseN("CV") Then
            For iPort As Integer = 1 To orificePlugCavity.NumberOfPorts
                NetNameColl.Add(orificePlugCavity.GetPortNetName(iPort))
            Next
        End If
        ' The selected cavity's names are appended after the plug's. DH and PORT add port 1 only.
        ' Otherwise, when port 1's diameter evaluates to zero, ports are added from 1 upward. When
        ' it has a diameter they are added from the highest down, so three ports give 3, 2, 1.
        If UCaseN(Trim(MOrificePlug.selectedCavityData.CavityType)) = "DH" Or UCaseN(Trim(MOrificePlug.selectedCavityData.CavityType)) = "PORT" Then
            NetNameColl.Add(MOrificePlug.selectedCavityData.GetPortNetName(1))
        ElseIf EvaluateToDoubleT(MOrificePlug.selectedCavityData.GetPortDiameter(1).Trim) = 0 Then
            For iCnt = 1 To MOrificePlug.selectedCavityData.NumberOfPorts
                NetNameColl.Add(MOrificePlug.selectedCavityData.GetPortNetName(iCnt))
            Next
        Else
            For iCnt = MOrificePlug.selectedCavityData.NumberOfPorts To 1 Step -1
                NetNameColl.Add(MOrificePlug.selectedCavityData.GetPortNetName(iCnt))
            Next
        End If
        '-----------------------------------------------------
        '-----------------------------------------------------
        If UCaseN(orificePlugCavity.CavityType) <> "CV" And UCaseN(orificePlugCavity.CavityType) <> "PORT" Then
            MsgBox(resManager.GetString("OrificePlugCanBeOnlyPortTypesOrCartridgeValveTypes"), MsgBoxStyle.Information, "MDTools") 'Orifice plug can be inserted only on Port or Cartridge valve cavity.
            Return False
        End If
        ' Written as Not (a > b), so equal diameters are also rejected: the existing cavity's
        ' smallest diameter must be strictly larger than the plug's largest.
        If Not GetMinDiaExistingCavity(MOrificePlug.selectedCavityData) > GetMaxDiaOrificePlug(orificePlugCavity) Then
            MsgBox(resManager.GetString("OrificePlugSpotFaceDiameterCannotBeGreaterThanMinDiameterOfTheFirstCavity"), MsgBoxStyle.Information, "MDTools") 'Orifice plug spot face diameter should be less than the minimum diameter of the first cavity.
            Return False
        End If
        If orificePlugCavity.IsSunCavity = True Then
            MsgBox(resManager.GetString("SunCavityCannotBeUsedAsOrificePlug"), MsgBoxStyle.Information, "MDTools") 'Sun cavity cannot be used as the orifice plug cavity.
            Return False
        End If
        If orificePlugCavity.IsFootPrint = True Then
            MsgBox(resManager.GetString("CannotInsertAFootprintAsOrificePlug"), MsgBoxStyle.Information, "MDTools") 'Cannot insert a footprint as the orifice plug.
            Return False
        End If
        ' iDepth keeps the plug's Circle0Depth as first read, before any adjustment below, so
        ' later differences against it give the depth that was added.
        iDepth = evaluateCircleDia(orificePlugCavity.Circle0Depth)
        dDia = 0
        iCnt = 1
        ' Takes the first circle from index 1 upward with a non-zero diameter as the diameter the
        ' plug's first step narrows to. The loop relies on the plug having at least one such
        ' circle.
        Do While dDia = 0
            dDia = evaluateCircleDia(orificePlugCavity.GetCircleDia(iCnt))
            iCnt = iCnt + 1
        Loop
        ' Wall angle in degrees of the plug's first step: atan(depth / radial step). For
        ' Circle0Depth 1, Circle0Dia 10 and next diameter 8, the radial step is (10 - 8) / 2 = 1
        ' and the angle is atan(1) = 45.
        dGivenEndAngle = Math.Atan(evaluateCircleDia(orificePlugCavity.Circle0Depth) / ((evaluateCircleDia(orificePlugCavity.Circle0Dia) - dDia) / 2)) * 180 / 3.14159265358979

        ' Walks circle angles down from 12 to the selected cavity's last non-empty one. Ninety
        ' minus that angle is then compared with the plug's wall angle.
        iCnt = 12
        Do While MOrificePlug.selectedCavityData.GetCircleAngle(iCnt) = ""
            iCnt = iCnt - 1
        Loop
        dCircleHeight = 90 - evaluateCircleDia(MOrificePlug.selectedCavityData.GetCircleAngle(iCnt))
        ' When that value exceeds the plug's wall angle, Circle0Depth is recomputed as radial step
        ' × tan(dCircleHeight) plus a small allowance. For radial step 1 and dCircleHeight 60 in
        ' inches: 0.01 + 1 × 1.732 = 1.742.
        If dCircleHeight > dGivenEndAngle Then

            If LengthUnit = swLengthUnit_e.swINCHES Then
                orificePlugCavity.Circle0Depth = 0.01 + ((evaluateCircleDia(orificePlugCavity.Circle0Dia) - dDia) / 2) * Math.Tan(dCircleHeight * 3.14159265358979 / 180)
            Else
                ' 0.254 is 0.01 × 25.4, the inch allowance expressed in millimetres.
                orificePlugCavity.Circle0Depth = 0.254 + ((evaluateCircleDia(orificePlugCavity.Circle0Dia) - dDia) / 2) * Math.Tan(dCircleHeight * 3.14159265358979 / 180)
            End If
        End If


        ' AttachedStampings is class-level. It is reset on every call but filled only on the merge
        ' path, by ReadEmbossTextOrificePlug, so it stays empty when the plug is placed
        ' separately.
        AttachedStampings = New Dictionary(Of String, String)
        ' Holds at most 13 rows (indices 0 to 12) of diameter, depth and angle for the merged
        ' profile: the selected cavity's circles first, then the plug's. Slot 12 is where a plug
        ' circle 12 must end up.
        Dim arrStampingData(12, 2) As String
        Dim iCavityCircleDefCound As Short
        Dim sAddedOrificeData As String
        partCavityStructure = New CCavityStructure
        sketchFeature = Nothing
        allAddedCavityStruct = New CCavityStructs
        ' Merge path: the plug's circles are appended to the parent's profile, and the parent is
        ' replaced by one new cavity. The merge is refused when the parent has fewer free steps
        ' than the plug has filled steps.
        If oOrificePlugFormObj.optMergeCavities.CheckState = CheckState.Checked Then
            '========================================
            'Merge Cavities
            '========================================
            If NumberOfFreeStepsInParent(MOrificePlug.selectedCavityData) < NumberOfFilledStepsInCavity(orificePlugCavity) Then
                MsgBox(resManager.GetString("CannotMergeCavities"), MsgBoxStyle.Critical, "MDTools") 'Cannot merge cavities.
                Return True
            End If
            ' Port limits when merging. Two CVs may have at most 6 ports combined. A CV parent
            ' with a Port plug may have at most 5. A CV plug on a non-CV parent may have at most
            ' 5. Other pairings have no port limit here.
            If UCaseN(MOrificePlug.selectedCavityData.CavityType) = "CV" Then
                If UCaseN(orificePlugCavity.CavityType) = "CV" Then
                    If MOrificePlug.selectedCavityData.NumberOfPorts + orificePlugCavity.NumberOfPorts > 6 Then
                        MsgBox(resManager.GetString("CannotMergeCavities"), MsgBoxStyle.Critical, "MDTools") 'Cannot merge cavities.
                        Return True
                    End If
                Else
                    If MOrificePlug.selectedCavityData.NumberOfPorts > 5 Then
                        MsgBox(resManager.GetString("CannotMergeCavities"), MsgBoxStyle.Critical, "MDTools") 'Cannot merge cavities.
                        Return True
                    End If

                End If
            Else
                If UCaseN(orificePlugCavity.CavityType) = "CV" Then
                    If orificePlugCavity.NumberOfPorts > 5 Then
                        MsgBox(resManager.GetString("CannotMergeCavities"), MsgBoxStyle.Critical, "MDTools") 'Cannot merge cavities.
                        Return True
                    End If
                End If
            End If
            ' A machining row (1 to 7) counts as used when any of diameter, depth, tool or
            ' operation is non-blank. The merged cavity may hold at most 7 used rows in total, so
            ' 4 in the parent plus 4 in the plug is refused.
            iDimsCount = 0
            For iCnt = 1 To 7
                If Trim(MOrificePlug.selectedCavityData.GetMachineDia(iCnt)) <> "" Or _
                   Trim(MOrificePlug.selectedCavityData.GetMachineDepth(iCnt)) <> "" Or _
                Trim(MOrificePlug.selectedCavityData.GetMachineTool(iCnt)) <> "" Or _
                Trim(MOrificePlug.selectedCavityData.GetMachineOperation(iCnt)) <> "" Then
                    iDimsCount = iDimsCount + 1
                End If
            Next
            For iCnt = 1 To 7
                If Trim(orificePlugCavity.GetMachineDia(iCnt)) <> "" Or _
                Trim(orificePlugCavity.GetMachineDepth(iCnt)) <> "" Or _
                Trim(orificePlugCavity.GetMachineTool(iCnt)) <> "" Or _
                Trim(orificePlugCavity.GetMachineOperation(iCnt)) <> "" Then
                    iDimsCount = iDimsCount + 1
                End If
            Next
            If iDimsCount > 7 Then
                MsgBox(resManager.GetString("CannotMergeCavities"), MsgBoxStyle.Critical, "MDTools") 'Cannot merge cavities.
                Return True
            End If
            '========================================
            'This will gather all the circle information from the cavity
            'on which user want to create plug.
            '========================================
            iCnt = 0
            iPartSketchDataCount = 0
            ' For non-DH parents, each non-empty circle from 0 to 12 becomes the next row in
            ' order. Circle 12's depth is stored relative to circle 0, so depths 5 and 1 give 4.
            If UCaseN(MOrificePlug.selectedCavityData.CavityType) <> "DH" Then
                Do While iCnt <= 12
                    If Trim(MOrificePlug.selectedCavityData.GetCircleDia(iCnt)) <> "" Then
                        arrStampingData(iPartSketchDataCount, 0) = MOrificePlug.selectedCavityData.GetCircleDia(iCnt)
                        If iCnt <> 12 Then
                            arrStampingData(iPartSketchDataCount, 1) = MOrificePlug.selectedCavityData.GetCircleDepth(iCnt)
                        Else
                            arrStampingData(iPartSketchDataCount, 1) = evaluateCircleDia(Trim(MOrificePlug.selectedCavityData.GetCircleDepth(iCnt))) - utility.EvaluateCircleDia(Trim(MOrificePlug.selectedCavityData.GetCircleDepth(0)))
                        End If
                        arrStampingData(iPartSketchDataCount, 2) = MOrificePlug.selectedCavityData.GetCircleAngle(iCnt)
                        iPartSketchDataCount = iPartSketchDataCount + 1
                    End If
                    iCnt = iCnt + 1
                Loop
            Else
                ' A DH parent starts with a synthetic flat row: 1.001 times circle 0's diameter,
                ' at depth 0 and angle 90, so slightly wider than the hole.
                arrStampingData(0, 0) = 1.001 * utility.EvaluateCircleDia(Trim(MOrificePlug.selectedCavityData.GetCircleDia(0)))
                arrStampingData(0, 1) = 0
                arrStampingData(0, 2) = 90
                '========================================
                'validate if do the 12 circle exists then take it other wise 
                '    take the trim circle 0.
                '========================================
                If MOrificePlug.selectedCavityData.GetCircleDia(12) = "" Then
                    ' Without a circle 12 the DH profile is just the synthetic row plus circle 0.
                    ' iCnt is set to 1, but the copy loop below is not run in this case.
                    arrStampingData(1, 0) = MOrificePlug.selectedCavityData.GetCircleDia(0)
                    arrStampingData(1, 1) = MOrificePlug.selectedCavityData.GetCircleDepth(0)
                    arrStampingData(1, 2) = MOrificePlug.selectedCavityData.GetCircleAngle(0)
                    iPartSketchDataCount = 2
                    iCnt = 1
                Else
                    ' With a circle 12, iCnt is still 0 from before the branch. Circles 0 to 12
                    ' are therefore copied starting at row 1, after the synthetic row.
                    iPartSketchDataCount = 1
                    Do While iCnt <= 12
                        If Trim(MOrificePlug.selectedCavityData.GetCircleDia(iCnt)) <> "" Then
                            '========================================
                            'Validate if-
                            'the circle on the cavity is active
                            '========================================
                            arrStampingData(iPartSketchDataCount, 0) = MOrificePlug.selectedCavityData.GetCircleDia(iCnt)
                            arrStampingData(iPartSketchDataCount, 1) = MOrificePlug.selectedCavityData.GetCircleDepth(iCnt)
                            arrStampingData(iPartSketchDataCount, 2) = MOrificePlug.selectedCavityData.GetCircleAngle(iCnt)
                            iPartSketchDataCount = iPartSketchDataCount + 1
                        End If
                        iCnt = iCnt + 1
                    Loop
                End If
            End If
            ' Number of rows belonging to the parent. It is used below to remap step indices and
            ' is passed to AddNewOrificeData and UpdateMergeOrificeCavityData as the split point.
            iCavityCircleDefCound = iPartSketchDataCount
            '========================================
            MOrificePlug.UpdateLastStepDepth(orificePlugCavity, evaluateCircleDia(orificePlugCavity.Circle0Depth) - iDepth)
            ' The step update above received the depth added by the angle check, which is zero
            ' when that check did not fire. iDepth then takes the adjusted plug depth used for the
            ' plug's middle circles.
            iDepth = evaluateCircleDia(orificePlugCavity.Circle0Depth)

            ' addedStepDepth is the depth within the parent's last row where the plug begins. A
            ' flat last step (angle about 90) uses its depth as is. A conical one adds the
            ' distance its wall needs to narrow to the plug's Circle0Dia. For depth 2, diameter
            ' 10, plug diameter 8 and angle 45: 2 + (10 - 8) / (2 × tan 45) = 3.
            If utility.IsTendsToZero(evaluateCircleDia(arrStampingData(iPartSketchDataCount - 1, 2)) - 90) Then
                addedStepDepth = evaluateCircleDia(arrStampingData(iPartSketchDataCount - 1, 1))
            Else
                addedStepDepth = Math.Round(evaluateCircleDia(arrStampingData(iPartSketchDataCount - 1, 1)) + _
                            (evaluateCircleDia(arrStampingData(iPartSketchDataCount - 1, 0)) - evaluateCircleDia(orificePlugCavity.Circle0Dia)) / _
                            (2 * Math.Tan(evaluateCircleDia(arrStampingData(iPartSketchDataCount - 1, 2)) * Math.PI / 180)), 5)
            End If
            '========================================
            '16-12-2010
            '-----------------------
            iCavityCircleDefCound = iPartSketchDataCount

            ' Plug circles are appended after the parent's rows, skipping empty diameters. Circle
            ' 0 is shifted by addedStepDepth. Circle 12 is also shifted by the parent's circle 0
            ' depth unless the parent is DH. Circles 1 to 11 are shifted by addedStepDepth plus
            ' the adjusted plug depth iDepth.
            For iCircleIndex = 0 To 12
                If Trim(orificePlugCavity.GetCircleDia(iCircleIndex)) = "" Then
                    Continue For
                End If
                If iCircleIndex = 0 Or iCircleIndex = 12 Then
                    arrStampingData(iPartSketchDataCount, 0) = orificePlugCavity.GetCircleDia(iCircleIndex)
                    If iCircleIndex <> 12 Then
                        arrStampingData(iPartSketchDataCount, 1) = CDbl(orificePlugCavity.GetCircleDepth(iCircleIndex)) + addedStepDepth
                    Else
                        '===================================
                        'If circle12 in block have a diameter.
                        If UCaseN(MOrificePlug.selectedCavityData.CavityType) <> "DH" Then
                            arrStampingData(iPartSketchDataCount, 1) = CDbl(orificePlugCavity.GetCircleDepth(iCircleIndex)) + addedStepDepth + evaluateCircleDia(MOrificePlug.selectedCavityData.GetCircleDepth(0))
                        Else
                            arrStampingData(iPartSketchDataCount, 1) = CDbl(orificePlugCavity.GetCircleDepth(iCircleIndex)) + addedStepDepth
                        End If
                    End If
                    arrStampingData(iPartSketchDataCount, 2) = orificePlugCavity.GetCircleAngle(iCircleIndex)
                Else
                    arrStampingData(iPartSketchDataCount, 0) = orificePlugCavity.GetCircleDia(iCircleIndex)
                    arrStampingData(iPartSketchDataCount, 1) = evaluateCircleDia(orificePlugCavity.GetCircleDepth(iCircleIndex)) + addedStepDepth + iDepth
                    arrStampingData(iPartSketchDataCount, 2) = orificePlugCavity.GetCircleAngle(iCircleIndex)
                End If
                iPartSketchDataCount = iPartSketchDataCount + 1

            Next

            ' When the rows do not already end at index 12 and the plug has a circle 12, that last
            ' row is moved into slot 12. The slot it left is zeroed, so circle 12 is always found
            ' at index 12.
            If iPartSketchDataCount <> 13 And orificePlugCavity.Circle12Dia <> "" Then
                arrStampingData(12, 0) = arrStampingData(iPartSketchDataCount - 1, 0)
                arrStampingData(12, 1) = arrStampingData(iPartSketchDataCount - 1, 1)
                arrStampingData(12, 2) = arrStampingData(iPartSketchDataCount - 1, 2)
                arrStampingData(iPartSketchDataCount - 1, 0) = 0
                arrStampingData(iPartSketchDataCount - 1, 1) = 0
                arrStampingData(iPartSketchDataCount - 1, 2) = 0
            End If

            ' The parent's AddedOrificeData string is combined with the plug's name, the parent
            ' row count and the plug's step and port counts. sAddedOrificeData is later stored on
            ' tmpStructureToStoreAddedOP.
            sAddedOrificeData = MOrificePlug.selectedCavityData.AddedOrificeData
            AddNewOrificeData(sAddedOrificeData, orificePlugCavity.CavityName, iCavityCircleDefCound, orificePlugCavity.NumberOfSteps, orificePlugCavity.NumberOfPorts, False, Nothing)

            ' Writes the merged rows back into the plug cavity, split at the parent row count.
            ' From here orificePlugCavity describes the whole merged profile.
            UpdateMergeOrificeCavityData(orificePlugCavity, arrStampingData, addedStepDepth, iDepth, iCavityCircleDefCound)

            '----------------------------------
            '20-01-2009
            '===========================================
            'Read the machining sequence information
            '===========================================
            frmMachiningSequence.SetResourceManager(resManager)
            ' The machining sequence dialog is modal over the insert form and opens before
            ' anything in the part is deleted. Cancelling returns True with the part's features
            ' untouched.
            Dim MachiningSeqForm As New frmMachiningSequence(orificePlugCavity)
            MachiningSeqForm.SWHandle = swApp.ActiveDoc.ActiveView.GetViewHWnd()
            MachiningSeqForm.SWApp = swApp

            Dim MachiningSeqResult As Windows.Forms.DialogResult = MachiningSeqForm.ShowDialog(oOrificePlugFormObj)
            MachiningSeqForm.Dispose()
            If MachiningSeqResult = Windows.Forms.DialogResult.OK Then
                ' A safe entity of the face stays valid across the rebuilds that the deletions
                ' below cause. It is turned back into oFace just before the new cavity is created.
                alignEntity = oFace
                alignEntity = alignEntity.GetSafeEntity
            Else
                Return True
            End If
            '-------------------------------------------


            'ORD :Displaying/Naming added cavity
            orificePlugCavity.CavityID = MOrificePlug.selectedCavityData.CavityID
            ' The merged cavity takes over the parent's cavity, footprint and port application
            ' identifiers, so it replaces the parent under the same names.
            orificePlugCavity.FootPrintID = MOrificePlug.selectedCavityData.FootPrintID
            orificePlugCavity.PortApplicationName = MOrificePlug.selectedCavityData.PortApplicationName
            orificePlugCavity.Free6 = MOrificePlug.selectedCavityData.Free6

            If MOrificePlug.selectedCavityData.IsFootPrint Then
                ' Differing IDs mean a cavity inside a footprint was picked. The footprint's
                ' parent cavity then supplies the structure data, envelope angle, insertion point
                ' and face.
                If MOrificePlug.selectedCavityData.CavityID <> MOrificePlug.selectedCavityData.FootPrintID Then
                    'CAVITY OF FOOT PRINT IS SELECTED
                    MOrificePlug.selectedCavityData.GetFootPrintParentCavity(sketchFeature)
                    parentCavityData = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, sketchFeature, partDoc, LengthUnit)
                    CopyDataInStructureFromCavity(parentCavityData, partCavityStructure, True, False)
                    partCavityStructure.FPEnvelopeAngle = parentCavityData.GetFootprintRotationAngle
                    parentCavityData.CavityCenterModelCord(insertionPoint)
                    parentCavityData.GetCavityFace(oFace)
                    sketchFeature = Nothing
                    parentCavityData = Nothing
                End If

                ' Collects the data of the cavities attached to the footprint into
                ' allAddedCavityStruct, which is handed to CreateOrificePlugOnCavity.
                PopulateFPDataNew(swApp, partDoc, MOrificePlug.selectedCavityData, allAddedCavityStruct, LengthUnit, False, False)
            End If
            ' tmpStructureToStoreAddedOP is class-level and rebuilt on each merge. It carries the
            ' parent's added operations, envelope angle and LS data.
            tmpStructureToStoreAddedOP = New CCavityStructure
            tmpStructureToStoreAddedOP.AddedOrificeData = sAddedOrificeData
            tmpStructureToStoreAddedOP.NoOfAddedOperation = MOrificePlug.selectedCavityData.NoOfOperationsAdded
            'start from 1 to store the Added operation
            For addedStepCount = 1 To 12
                Dim structCircledef As CCavityStructure.AddedOperation
                structCircledef = MOrificePlug.selectedCavityData.GetAddedOperation(addedStepCount)
                ' StepIndex -1 marks an unused slot. Index 12 pointed at the parent's circle 12,
                ' which in the merged profile is the parent's last row. It is therefore remapped
                ' to iCavityCircleDefCound - 1, so with 5 parent rows it becomes 4.
                If (structCircledef.StepIndex <> -1) Then
                    If (structCircledef.StepIndex = 12) Then
                        structCircledef.StepIndex = iCavityCircleDefCound - 1
                    End If
                    tmpStructureToStoreAddedOP.SetAddedOperation(addedStepCount, structCircledef)
                End If
            Next addedStepCount

            ' The envelope angle name comes from the footprint rotation when a cavity of a
            ' footprint is selected, and otherwise from the cavity's own FPEnvelopeAngle.
            If Not (MOrificePlug.selectedCavityData.IsAdvanceHoleCavity) Then
                Try
                    tmpStructureToStoreAddedOP.FPEnvelopeAngle = 0
                    Dim sFPEnvelAngle As String
                    If MOrificePlug.selectedCavityData.CavityID <> MOrificePlug.selectedCavityData.FootPrintID Then
                        sFPEnvelAngle = MOrificePlug.selectedCavityData.GetFootprintRotationAngle
                    Else
                        sFPEnvelAngle = MOrificePlug.selectedCavityData.FPEnvelopeAngle
                    End If
                    Dim dFPEnvelopeAngle As Double = 0.0
                    If sFPEnvelAngle = "" Then
                        dFPEnvelopeAngle = 0
                    Else
                        Dim structureSketch As Sketch = Nothing
                        Dim structureFeature As Feature = Nothing
                        Dim footPrintEnvelopeDim As SolidWorks.Interop.sldworks.Dimension = Nothing
                        If MOrificePlug.selectedCavityData.GetParentCavityOffsetSketchForFootPrint(structureSketch) Then
                            structureFeature = structureSketch
                            ' The name is looked up as a dimension in the parent offset sketch.
                            ' GetSystemValue3 returns system units, so element 0 is converted from
                            ' radians to degrees. Any missing piece leaves the angle at 0, and an
                            ' exception leaves FPEnvelopeAngle at the 0 set above.
                            footPrintEnvelopeDim = structureFeature.Parameter(sFPEnvelAngle)
                            If Not (footPrintEnvelopeDim Is Nothing) Then
                                Dim dimValue As Object = footPrintEnvelopeDim.GetSystemValue3(1, "")
                                If Not (IsNothing(dimValue)) Then
                                    dFPEnvelopeAngle = CDbl(dimValue(0) * 180 / Math.PI)
                                Else
                                    dFPEnvelopeAngle = 0
                                End If
                            Else
                                dFPEnvelopeAngle = 0
                            End If
                        Else
                            dFPEnvelopeAngle = 0
                        End If
                        structureSketch = Nothing
                        structureFeature = Nothing
                        footPrintEnvelopeDim = Nothing
                    End If
                    tmpStructureToStoreAddedOP.FPEnvelopeAngle = MOrificePlug.selectedCavityData.GetCorrectFPEnvelopeAngle(dFPEnvelopeAngle, True).ToString
                Catch ex As Exception

                End Try
            Else
                ' For advance hole cavities the stored angle is copied unchanged, and only when
                ' the selected cavity is itself the footprint.
                If MOrificePlug.selectedCavityData.CavityID = MOrificePlug.selectedCavityData.FootPrintID Then
                    tmpStructureToStoreAddedOP.FPEnvelopeAngle = MOrificePlug.selectedCavityData.FPEnvelopeAngle
                End If
            End If

            Try
                tmpStructureToStoreAddedOP.IsSunCavity = MOrificePlug.selectedCavityData.IsSunCavity
                tmpStructureToStoreAddedOP.LSCircleNumber = MOrificePlug.selectedCavityData.LSCircleNumber
                tmpStructureToStoreAddedOP.LSDepth = MOrificePlug.selectedCavityData.LSDepth
                ' Free3 holds the LS depth less the offset distance. A non-zero LSCircleNumber
                ' adds circle 0's depth to that circle's depth; otherwise only circle 0's depth is
                ' used. Circle0Depth 1, LS circle depth 2 and offset 0.5 give 2.5. Failures are
                ' ignored.
                If tmpStructureToStoreAddedOP.LSCircleNumber <> 0 Then
                    tmpStructureToStoreAddedOP.Free3 = evaluateCircleDia(MOrificePlug.selectedCavityData.Circle0Depth) + evaluateCircleDia(MOrificePlug.selectedCavityData.GetCircleDepth(tmpStructureToStoreAddedOP.LSCircleNumber)) - evaluateCircleDia(MOrificePlug.selectedCavityData.OffsetDistance)
                Else
                    tmpStructureToStoreAddedOP.Free3 = evaluateCircleDia(MOrificePlug.selectedCavityData.GetCircleDepth(tmpStructureToStoreAddedOP.LSCircleNumber)) - evaluateCircleDia(MOrificePlug.selectedCavityData.OffsetDistance)
                End If
            Catch ex As Exception

            End Try
            ' The feature tree and graphics stay off while undercuts, O-rings and stampings are
            ' read and the old features are deleted. They are switched back on before the new
            ' cavity is created.
            partDoc.FeatureManager.EnableFeatureTree = False
            partDoc.FeatureManager.EnableFeatureTreeWindow = False
            partDoc.ActiveView.EnableGraphicsUpdate = False

            '-----------------------------
            '17 april 2007
            '===========================================
            'Populate the list intended to be inserted as underCut entities
            '===========================================
            Dim cavityXDim As Double = evaluateCircleDia(MOrificePlug.selectedCavityData.CavityXDim)
            ' The parent's X and Y sizes are read now because the parent may be deleted below.
            ' They are passed on to CreateOrificePlugOnCavity.
            Dim cavityYDim As Double = evaluateCircleDia(MOrificePlug.selectedCavityData.CavityYDim)

            ' orificeSlotGrooveColl maps keys of the form "k-" plus a name to cavity IDs.
            ' orificeUCColl and orificeORingCollColl hold undercut and O-ring copies to re-attach
            ' to the new sketch.
            Dim orificeORingOpColl As New Collection
            Dim orificeORingCollColl As New Collection
            Dim orificeSlotGrooveColl As New Collection
            Dim orificeUCColl As New Collection
            Dim orificeOpFeatureColl As New Collection
            Dim orificeUCOpCollColl As New Collection

            If MOrificePlug.selectedCavityData.IsFootPrint Then

                MOrificePlug.selectedCavityData.GetAllCavitiesOfFootprint(orificeOpFeatureColl)

                'in case of orifice plug
                'if there is no cavity attached to fp, then no need to place orifice plug also
                'for DH ORD  
                ' the part where created single DH cavity
                If (orificeOpFeatureColl.Count > 0) Then
                    For Each dhOpFeature As Feature In orificeOpFeatureColl

                        'ORD "Port names and automatic naming in multicavity FP"
                        Dim dhCavityData As New classes.CavityData(swApp, dhOpFeature, partDoc, LengthUnit)

                        If dhCavityData.PrepareCavityForRead = True Then


                            ' Collection keys must be unique, so only the first footprint cavity
                            ' with a given PortApplicationName is added.
                            If Not orificeSlotGrooveColl.Contains("k-" & dhCavityData.PortApplicationName) Then
                                orificeSlotGrooveColl.Add(dhCavityData.CavityID, "k-" & dhCavityData.PortApplicationName)
                            End If

                            orificeUCOpCollColl = dhCavityData.GetAllUnderCutsAttachedToCavity

                            orificeORingOpColl = dhCavityData.GetAllORingGroovesAttachedToCavity

                            For Each ucOpFeature As Feature In orificeUCOpCollColl
                                Dim cavityData As New classes.CavityData(swApp, ucOpFeature, partDoc, LengthUnit)

                                Dim orificeNewUCData As New CUnderCut
                                cavityData.PopulateCavityObject(orificeNewUCData)
                                ' Built-in undercuts of advance hole cavities are skipped. For the
                                ' others, Free9 records the undercut's own ID and Rotation takes
                                ' its alpha angle unchanged.
                                If Not (dhCavityData.IsAdvanceHoleCavity And orificeNewUCData.IsBuiltInCavity) Then
                                    orificeNewUCData.Free9 = cavityData.CavityID
                                    orificeNewUCData.Rotation = CDbl(cavityData.AngleAlpha)

                                    orificeUCColl.Add(orificeNewUCData)

                                End If
                            Next

                            For Each oRingOpFeature As classes.CavityData In orificeORingOpColl
                                Dim newOrificeORingData As New CORing
                                oRingOpFeature.PopulateCavityObject(newOrificeORingData)
                                ' O-rings of advance hole cavities are not copied at all, whether
                                ' built in or not. For other cavities the built-in flag is carried
                                ' over.
                                If Not (dhCavityData.IsAdvanceHoleCavity) Then

                                    newOrificeORingData.IsBuiltInOR = oRingOpFeature.IsBulitInOR

                                    orificeORingCollColl.Add(newOrificeORingData)
                                End If
                            Next


                        End If
                        '----------------------------------
                    Next 'dhOpFeature
                End If
            Else
                ' A single cavity is keyed by its CavityType rather than by a port application
                ' name.
                orificeSlotGrooveColl.Add(MOrificePlug.selectedCavityData.CavityID, "k-" & MOrificePlug.selectedCavityData.CavityType)

                orificeUCOpCollColl = MOrificePlug.selectedCavityData.GetAllUnderCutsAttachedToCavity
                orificeORingOpColl = MOrificePlug.selectedCavityData.GetAllORingGroovesAttachedToCavity

                For Each ucOpFeature As Feature In orificeUCOpCollColl
                    Dim cavityData As New classes.CavityData(swApp, ucOpFeature, partDoc, LengthUnit)

                    Dim orificeNewUCData As New CUnderCut
                    cavityData.PopulateCavityObject(orificeNewUCData)
                    If Not (MOrificePlug.selectedCavityData.IsAdvanceHoleCavity And orificeNewUCData.IsBuiltInCavity) Then

                        orificeNewUCData.Free9 = cavityData.CavityID

                        ' Undercuts whose apparent face location is E or F keep their alpha angle.
                        ' All others pass it through GetCorrectFPEnvelopeAngle.
                        If cavityData.ApparentFaceLocation = "E" Or cavityData.ApparentFaceLocation = "F" Then
                            orificeNewUCData.Rotation = CDbl(cavityData.AngleAlpha)
                        Else
                            orificeNewUCData.Rotation = cavityData.GetCorrectFPEnvelopeAngle(CDbl(cavityData.AngleAlpha), True)
                        End If

                        orificeUCColl.Add(orificeNewUCData)
                    End If
                Next

                For Each oRingOpFeature As classes.CavityData In orificeORingOpColl

                    Dim newOrificeORingData As New CORing
                    oRingOpFeature.PopulateCavityObject(newOrificeORingData)
                    If Not (MOrificePlug.selectedCavityData.IsAdvanceHoleCavity) Then

                        newOrificeORingData.IsBuiltInOR = oRingOpFeature.IsBulitInOR

                        orificeORingCollColl.Add(newOrificeORingData)
                    End If
                Next
            End If 'MOrificePlug.selectedCavityData.IsFootPrint
            '-----------------------------------------------

            Dim stampingCount As Short = 0
            Dim allAttachedStampings As Collection = New Collection
            ' Stampings are searched only when the part has embossings, with a separate lookup for
            ' virtual cavities. Errors are ignored, so a stamping problem does not stop the
            ' insertion.
            stampingCount = GetNumberOfEmbossings(partDoc)
            Try
                If stampingCount > 0 Then
                    If (MOrificePlug.selectedCavityData.IsVirtual) Then
                        layoutVariables.IsStampingAttachedToVirtualCavity(swApp, partDoc, MOrificePlug.selectedCavityData, allAttachedStampings, LengthUnit, Nothing)
                    Else
                        layoutVariables.IsStampingAttachedToCavityOrFP(MOrificePlug.selectedCavityData, allAttachedStampings)
                    End If
                    If allAttachedStampings.Count > 0 Then
                        For Each stamping As String In allAttachedStampings
                            ReadEmbossTextOrificePlug(AttachedStampings, partDoc, stamping, MOrificePlug.selectedCavityData.swFeature, orificePlugCavity)
                        Next
                    End If
                End If
            Catch ex As Exception

            Finally
                stampingCount = 0
                allAttachedStampings = Nothing
            End Try
            ' Inside this branch optMergeCavities is already checked, so the test turns on
            ' IsAdvanceHoleCavity alone. Other cavities are deleted whole. For advance holes, only
            ' non-built-in undercuts and O-rings are removed.
            If Not ((oOrificePlugFormObj.optMergeCavities.Checked = True) And MOrificePlug.selectedCavityData.IsAdvanceHoleCavity) Then
                'as orifice plug is inserted do delete the existing cavities
                'ORD: deleting profile feature
                layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, MOrificePlug.selectedFeature, True, True, False)

            Else
                ' Undercut deletion is skipped for Port-type parents.
                If MOrificePlug.selectedCavityData.CavityType.ToUpper <> ("Port").ToUpper Then


                    orificeUCOpCollColl = MOrificePlug.selectedCavityData.GetAllUnderCutsAttachedToCavity
                    Dim cavityData As classes.CavityData
                    For Each UCFeature As Feature In orificeUCOpCollColl
                        cavityData = New classes.CavityData(swApp, UCFeature, partDoc, LengthUnit)
                        If Not (cavityData.IsBulitInUC) Then
                            layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, UCFeature, True, True, False)
                        End If
                        cavityData = Nothing
                    Next

                End If

                Try
                    ' For footprints, O-rings are deleted only from member cavities that are not
                    ' advance holes, and only when not built in.
                    If MOrificePlug.selectedCavityData.IsFootPrint = True Then
                        Dim iCavityData As classes.CavityData
                        MOrificePlug.selectedCavityData.GetAllCavitiesOfFootprint(orificeOpFeatureColl)
                        'in case of orifice plug
                        'if there is no cavity attached to fp, then no need to place orifice plug also
                        If orificeOpFeatureColl.Count > 0 Then
                            For Each opFeature As Feature In orificeOpFeatureColl

                                'ORD "Port names and automatic naming in multicavity FP"
                                iCavityData = New classes.CavityData(swApp, opFeature, partDoc, LengthUnit)
                                If iCavityData.PrepareCavityForRead = True Then
                                    orificeORingOpColl = iCavityData.GetAllORingGroovesAttachedToCavity
                                    For Each oRingOpFeature As classes.CavityData In orificeORingOpColl
                                        If iCavityData.IsAdvanceHoleCavity Then

                                        Else
                                            If Not (oRingOpFeature.IsBulitInOR) Then

                                                layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, oRingOpFeature.swFeature, True, True, False)
                                            End If

                                        End If
                                        oRingOpFeature = Nothing
                                    Next
                                End If

                            Next
                        End If
                    Else
                        orificeORingOpColl = MOrificePlug.selectedCavityData.GetAllORingGroovesAttachedToCavity

                        For Each oRingOpFeature As classes.CavityData In orificeORingOpColl
                            If Not (MOrificePlug.selectedCavityData.IsAdvanceHoleCavity) Then
                                If Not (oRingOpFeature.IsBulitInOR) Then
                                    layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, oRingOpFeature.swFeature, True, True, False)
                                End If

                            End If
                            oRingOpFeature = Nothing
                        Next

                    End If
                Catch ex As Exception

                End Try
            End If

            partDoc.FeatureManager.EnableFeatureTree = True
            partDoc.FeatureManager.EnableFeatureTreeWindow = True
            partDoc.ActiveView.EnableGraphicsUpdate = True

            ' oFace is rebuilt from the safe entity, since the original face object may not
            ' survive the deletions.
            oFace = alignEntity
            alignEntity = Nothing
            'END NEW INSERTION OF CAVITY
            CreateOrificePlugOnCavity(oOrificePlugFormObj, orificePlugCavity, oFace, insertionPoint, dAngleBeta, dAngleAlpha, allAddedCavityStruct, partCavityStructure, cavityXDim, cavityYDim)
            'Store the data base version number and the part version number

            VESTReadCavityData985.DrawingAnnotations.StoreChangeIdentifier(swApp, partDoc, VESTReadCavityData985.DrawingAnnotations.eChangeInPart.efeature, False, False, False, False, False, False, False, False)

            'to make sketch visible , if created.

            If orificePlugCavity.IsFootPrint = True Then
                ' Finds the newly created sketch by name: the component footprint ID joined with
                ' the port application name for a footprint, or with the cavity type otherwise.
                ' Falls back to the bare ID.
                newSketch = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & (orificePlugCavity.PortApplicationName))
            Else
                newSketch = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & (orificePlugCavity.CavityType))
            End If
            If newSketch Is Nothing Then
                newSketch = CObj(partDoc).FeatureByName(strComponentFootprintID)
            End If

            'Add the undercut
            Try
                '  Inserts the undercut in respect of cavity not in respect with footprint
                '  Temp undercut has to be attached for FP

                '---------------------------------------
                ' copy the slot groove and O ring on Footprint
                CopyUCAndOrings(orificeSlotGrooveColl, newSketch, orificeUCColl, orificeORingCollColl, False, True)
                '---------------------------------------
            Catch ex As Exception
                ' Errors while copying undercuts and O-rings are shown but do not stop the method;
                ' the rebuild below still runs.
                MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
            End Try

            ' Stampings read before the deletion are constrained to the new cavity before the part
            ' is rebuilt and redrawn.
            If AttachedStampings.Count > 0 Then
                ConstrainStampingWithCavity(swApp, partDoc, AttachedStampings)
            End If
            partDoc.EditRebuild3()
            UpdatedSolidworksGraphicRedraw(partDoc)

            orificeORingOpColl = Nothing
            orificeORingCollColl = Nothing
            orificeUCOpCollColl = Nothing
            orificeUCColl = Nothing
            allAddedCavityStruct = Nothing
            orificeOpFeatureColl = Nothing
            newSketch = Nothing
            partCavityStructure = Nothing
            MachiningSeqForm = Nothing
        Else
            'ORD scratch on orifice cavity
            'depth of the cavity is in the y direction of the sketch that time cavity value will be taken in circle0Depth
            If Trim(orificePlugCavity.Circle0Depth) <> "" Then
                ' Non-merge path: the plug is placed as a separate cavity and deepened by the
                ' height GetCavityHeightForOrifice returns for its Circle0Dia. A blank depth
                ' counts as zero.
                orificePlugCavity.Circle0Depth = evaluateCircleDia(orificePlugCavity.Circle0Depth) + GetCavityHeightForOrifice(swApp, partDoc, LengthUnit, evaluateCircleDia(orificePlugCavity.Circle0Dia), MOrificePlug.selectedCavityData)
            Else
                orificePlugCavity.Circle0Depth = GetCavityHeightForOrifice(swApp, partDoc, LengthUnit, evaluateCircleDia(orificePlugCavity.Circle0Dia), MOrificePlug.selectedCavityData)
            End If
            ' For a non-virtual footprint, the insertion point is replaced by the footprint's
            ' centre in model coordinates.
            If MOrificePlug.selectedCavityData.IsFootPrint And Not (MOrificePlug.selectedCavityData.IsVirtual) Then
                'it may happen that the original cavity st CAVITY FOOTPRINT was virtual
                'but the cavity which were attached to it was cut cavity
                'then port will be placed 
                'if the st CAVITY FOOTPRINT is virtual
                'orifice plug would not be placed
                'sun cavity is also orifice plug only it has a plug
                MOrificePlug.selectedCavityData.CavityCenterModelCord(insertionPoint)
            End If
            ''-------------------------
            '29 dec 2006
            MOrificePlug.UpdateLastStepDepth(orificePlugCavity, CDbl(orificePlugCavity.Circle0Depth) - iDepth)
            ' The step update above used the depth added since iDepth was first read, including
            ' any angle adjustment. For a virtual sun parent with a positive offset, the offset is
            ' subtracted from each positive depth, so Circle0Depth 3 with offset 0.5 becomes 2.5.
            If MOrificePlug.selectedCavityData.IsSunCavity And MOrificePlug.selectedCavityData.IsVirtual Then
                Dim offsetValue As Double = evaluateCircleDia(MOrificePlug.selectedCavityData.OffsetDistance)
                If offsetValue > 0 Then

                    If (evaluateCircleDia(orificePlugCavity.Circle12Depth) > 0) Then
                        orificePlugCavity.Circle12Depth = Math.Round(evaluateCircleDia(orificePlugCavity.Circle12Depth) - offsetValue, nDecimalDepth)
                    End If
                    If (evaluateCircleDia(orificePlugCavity.Circle0Depth) > 0) Then
                        ' Circle0Depth is rounded to 4 decimals when Circle12Depth is positive,
                        ' and to nDecimalDepth otherwise. The branch below follows the same rule.
                        If (evaluateCircleDia(orificePlugCavity.Circle12Depth) > 0) Then
                            orificePlugCavity.Circle0Depth = Math.Round(evaluateCircleDia(orificePlugCavity.Circle0Depth) - offsetValue, 4)
                        Else
                            orificePlugCavity.Circle0Depth = Math.Round(evaluateCircleDia(orificePlugCavity.Circle0Depth) - offsetValue, nDecimalDepth)
                        End If
                    End If
                End If
            Else

                ' Without a sun offset the depths are only rounded, under the same Circle12Depth
                ' rule.
                If evaluateCircleDia(orificePlugCavity.Circle12Depth) > 0 Then
                    orificePlugCavity.Circle12Depth = Math.Round(evaluateCircleDia(orificePlugCavity.Circle12Depth), nDecimalDepth)
                    If (evaluateCircleDia(orificePlugCavity.Circle0Depth) > 0) Then
                        orificePlugCavity.Circle0Depth = Math.Round(evaluateCircleDia(orificePlugCavity.Circle0Depth), 4)
                    End If
                Else
                    If (evaluateCircleDia(orificePlugCavity.Circle0Depth) > 0) Then
                        orificePlugCavity.Circle0Depth = Math.Round(evaluateCircleDia(orificePlugCavity.Circle0Depth), nDecimalDepth)
                    End If

                End If
            End If

            '--------------------------------
            CreateOrificePlugOnCavity(oOrificePlugFormObj, orificePlugCavity, oFace, insertionPoint, dAngleBeta, dAngleAlpha, Nothing, Nothing, 0, 0)

            ' Records a feature change in the part, as the merge path does after its own
            ' insertion.
            VESTReadCavityData985.DrawingAnnotations.StoreChangeIdentifier(swApp, partDoc, VESTReadCavityData985.DrawingAnnotations.eChangeInPart.efeature, False, False, False, False, False, False, False, False)
        End If
        '-----------------------------------------------------------
        allAddedCavityStruct = Nothing
        oFace = Nothing
        insertionPoint = Nothing
        alignEntity = Nothing
        parentCavityData = Nothing
        partCavityStructure = Nothing
        sketchFeature = Nothing
        ' Both paths reach here once the plug has been created.
        Return True
    End Function
End Class
