' Lets the user add a slot to a selected cavity and build it in the part. The load handler sets
' unit-based defaults, fills lists and selection filters, and disables the inputs.
' SetDefaultDimofSlot sets slot sizes from the cavity data. CmdOK_Click checks the inputs and
' rejects a slot that would sit wholly inside the cavity's drill. It then settles the net name and
' may move the cavity before building either a virtual slot or a real slot feature. Shared form
' state such as oCavity, oSelectedCavity, LengthUnit and IsVirtual ties these steps together.
Option Strict Off
Option Explicit On

Imports IxmeMex
Imports VESTCavityGraphics985
Imports VESTCavityStructure985
Imports VESTNetColor985
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes
Imports VestLocalization.ResManager
Imports VESTVirtualFeature985
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks

Partial Friend Class frmCreateSlot
    Inherits System.Windows.Forms.Form



    '******************************************** Start Of User Function ******************************************************* 

    Private Sub SetDefaultDimofSlot(ByVal oCavity As CavityData)

        Dim dTotalDepth As Double

        ' For a sun cavity the offset distance is taken off the total depth, so 2.0 with an offset
        ' of 0.25 gives 1.75, rounded to nDecimalDepth places.
        dTotalDepth = GetCavTotalDepth(oCavity)
        If oCavity.IsSunCavity Then
            dTotalDepth = System.Math.Round(dTotalDepth - EvaluateToDouble(oCavity.OffsetDistance), nDecimalDepth)
        End If
        Dim dTmpDefVal As Double
        If LengthUnit = swLengthUnit_e.swINCHES Then
            ' Both unit branches set diameter and width to half the largest drill diameter,
            ' rounded to nDecimalDia and passed through ChangeNegativeValueToZero. The Tag keeps
            ' that default for later comparison.
            dTmpDefVal = System.Math.Round(GetMaxDrillDia(oCavity) / 2, nDecimalDia)
            Me.TxtSlDia.Text = CStr(ChangeNegativeValueToZero(dTmpDefVal))
            Me.TxtSlwidth.Text = CStr(ChangeNegativeValueToZero(dTmpDefVal))
            Me.TxtSlDia.Tag = ChangeNegativeValueToZero(dTmpDefVal)
            Me.TxtSlwidth.Tag = ChangeNegativeValueToZero(dTmpDefVal)
            ' The default depth in inches is the total depth plus 0.5, so 1.75 becomes 2.25.
            ' Option Strict Off lets the Double go straight into Text.
            Me.TxtSlDepth.Text = dTotalDepth + 0.5
            Me.TxtSlDepth.Tag = Me.TxtSlDepth.Text
        Else
            dTmpDefVal = System.Math.Round(GetMaxDrillDia(oCavity) / 2, nDecimalDia)
            Me.TxtSlDia.Text = CStr(ChangeNegativeValueToZero(dTmpDefVal))
            Me.TxtSlwidth.Text = CStr(ChangeNegativeValueToZero(dTmpDefVal))
            Me.TxtSlDia.Tag = ChangeNegativeValueToZero(dTmpDefVal) '9318
            Me.TxtSlwidth.Tag = ChangeNegativeValueToZero(dTmpDefVal) '9318

            ' The millimetre branch adds 12 to the total depth in place of the 0.5 used for
            ' inches.
            Me.TxtSlDepth.Text = dTotalDepth + 12
            Me.TxtSlDepth.Tag = Me.TxtSlDepth.Text
        End If

        ' The name is replaced only while Text still equals Tag, meaning the user has not typed a
        ' name, so a typed name survives picking another cavity. ComponentID "C12" gives "C12_SL".
        If Me.TextSFName.Text = Me.TextSFName.Tag Then
            Me.TextSFName.Text = oCavity.ComponentID & "_SL"
            Me.TextSFName.Tag = Me.TextSFName.Text
        End If

    End Sub

    ''' <summary>
    ''' Scans the circle diameters from index 11 down to 0 and uses the first non-blank one. If all
    ''' are blank, the function returns its default of 0.
    ''' </summary>
    Private Function GetDefaultSlotDia(ByVal oCavity As CavityData) As Double
        Dim i As Short

        For i = 11 To 0 Step -1
            If oCavity.GetCircleDia(i).Trim <> String.Empty Then

                If LengthUnit = swLengthUnit_e.swMM Then
                    ' The 0.508 mm clearance equals the 0.02 inch used in the other branch. With a
                    ' diameter of 10 and a slot diameter of 3.175, the result is 10 - 0.508 -
                    ' 3.175 = 6.317.
                    GetDefaultSlotDia = System.Math.Round(EvaluateToDouble(oCavity.GetCircleDia(i).Trim) - 0.508 - EvaluateToDouble(Me.TxtSlDia.Text), 2)
                Else
                    GetDefaultSlotDia = System.Math.Round(EvaluateToDouble(oCavity.GetCircleDia(i).Trim) - 0.02 - EvaluateToDouble(Me.TxtSlDia.Text), 3)
                End If
                Exit For
            End If
        Next i

    End Function

    '******************************************** End Of User Function *************************************************************

    '******************************************** Start Of Control Event ************************************************************

    Private Sub CmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click

        ' IsCancel is set before closing so code that reads the form afterwards can tell a cancel
        ' from an OK.
        IsCancel = True
        Me.Close()

    End Sub

    Private Sub CmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOK.Click

        Dim dSlotX As Double
        Dim dSlotY As Double
        Dim dSlotZ As Double

        Dim oFeature As Feature

        Dim CompID As String

        Dim NetName As String

        Dim oCavDataForModifiedCavityid As CavityData


        ' Checks run in a fixed order: cavity selected, then numeric text, then values above zero,
        ' then a name. The first failure shows a message, focuses the field and leaves before any
        ' model change.
        If oSelectedCavity Is Nothing Then
            MsgBox(resManager.GetString("NoCavitySelectedSelectACavity"), MsgBoxStyle.Information, "MDTools")
            Exit Sub
        End If

        If Not IsNumeric(Me.TxtSlDia.Text) Then
            MsgBox(resManager.GetString("EnterANumericValue"), MsgBoxStyle.Information, "MDTools")
            Me.TxtSlDia.Focus()
            Exit Sub
        End If

        If Not IsNumeric(Me.TxtSlDepth.Text) Then
            MsgBox(resManager.GetString("EnterANumericValue"), MsgBoxStyle.Information, "MDTools")
            Me.TxtSlDepth.Focus()
            Exit Sub
        End If

        If Not IsNumeric(Me.TxtSlwidth.Text) Then
            MsgBox(resManager.GetString("EnterANumericValue"), MsgBoxStyle.Information, "MDTools")
            Me.TxtSlwidth.Focus()
            Exit Sub
        End If

        ' IsNumeric lets "0" and negative numbers through, so each size is checked again here for
        ' being strictly positive.
        If Not EvaluateToDouble(Me.TxtSlDia.Text) > 0 Then
            MsgBox(resManager.GetString("DiameterShouldBeNumericValueGreaterThanZero"), MsgBoxStyle.Information, "MDTools")
            Me.TxtSlDia.Focus()
            Exit Sub
        End If

        If Not EvaluateToDouble(Me.TxtSlwidth.Text) > 0 Then
            MsgBox(resManager.GetString("WidthShouldBeGreaterThanZero"), MsgBoxStyle.Information, "MDTools")
            Me.TxtSlwidth.Focus()
            Exit Sub
        End If

        If Not EvaluateToDouble(Me.TxtSlDepth.Text) > 0 Then
            MsgBox(resManager.GetString("DepthShouldBeGreaterThanZero"), MsgBoxStyle.Information, "MDTools")
            Me.TxtSlDepth.Focus()
            Exit Sub
        End If

        If Me.TextSFName.Text.Trim = String.Empty Then
            MsgBox(resManager.GetString("PleaseSpecifyCavityId"), MsgBoxStyle.Information, "MDTools")
            Me.TextSFName.Focus()
            Exit Sub
        End If

        ' A fresh CavityData is read from the selected cavity entity to find the drill bottom for
        ' the inside-cavity check.
        oCavDataForModifiedCavityid = New CavityData(oApp, oSelectedCavity, Model, LengthUnit)
        Dim strDrillNum As Integer
        Dim dMaxPostDrillAngleRadius As Double
        Dim dCreateCircularSketchSegment As Double
        Dim dDefaultY As Double

        If oCavDataForModifiedCavityid.PrepareCavityForRead() Then
            ' Despite its prefix, strDrillNum is an integer step index. It stays 0 when
            ' PrepareCavityForRead fails, so later reads use index 0.
            strDrillNum = oCavDataForModifiedCavityid.GetDrillIndex()
            If strDrillNum = 0 Then
                dDefaultY = 0
            Else
                For i As Short = CShort(strDrillNum - 1) To 0 Step -1
                    If EvaluateToDouble(oCavDataForModifiedCavityid.GetCircleDia(i)) > 0 Then
                        dDefaultY = EvaluateToDouble(oCavDataForModifiedCavityid.GetCircleDepth(i))
                        If Not i = 0 And Not i = 12 Then
                            dDefaultY = dDefaultY + EvaluateToDouble(oCavDataForModifiedCavityid.GetCircleDepth(0))
                        End If
                        If (oCavDataForModifiedCavityid.IsSunCavity) Then dDefaultY = dDefaultY - EvaluateToDouble(oCavDataForModifiedCavityid.OffsetDistance)
                        dMaxPostDrillAngleRadius = (EvaluateToDouble(oCavDataForModifiedCavityid.GetCircleDia(i)) - EvaluateToDouble(oCavDataForModifiedCavityid.GetCircleDia(i + 1))) / 2
                        dCreateCircularSketchSegment = IIf(System.Math.Round(EvaluateToDouble(oCavDataForModifiedCavityid.GetCircleAngle(i)), 1) = 90, 0, dMaxPostDrillAngleRadius / System.Math.Tan(EvaluateToDouble(oCavDataForModifiedCavityid.GetCircleAngle(i)) * System.Math.PI / 180))
                        dDefaultY = dDefaultY + dCreateCircularSketchSegment
                        Exit For
                    End If
                Next i
            End If
        End If
        dDefaultY = System.Math.Round(dDefaultY, 3)
        ' The drill tip length is the drill radius divided by the tangent of the tip angle. An
        ' angle that rounds to 90 counts as a flat bottom with no tip. With drill diameter 10 and
        ' 45°, the tip is 5, so a drill depth of 20 gives 25.
        dMaxPostDrillAngleRadius = EvaluateToDouble(oCavDataForModifiedCavityid.GetCircleDia(strDrillNum)) / 2
        dCreateCircularSketchSegment = IIf(System.Math.Round(EvaluateToDouble(oCavDataForModifiedCavityid.GetCircleAngle(strDrillNum)), 1) = 90, 0, dMaxPostDrillAngleRadius / System.Math.Tan(EvaluateToDouble(oCavDataForModifiedCavityid.GetCircleAngle(strDrillNum)) * System.Math.PI / 180))
        dDefaultY = EvaluateToDouble(oCavDataForModifiedCavityid.GetDrillDepth()) + dCreateCircularSketchSegment
        ' For a sun cavity the offset distance is subtracted, matching the depth basis used by
        ' SetDefaultDimofSlot.
        If (oCavDataForModifiedCavityid.IsSunCavity) Then dDefaultY = dDefaultY - EvaluateToDouble(oCavDataForModifiedCavityid.OffsetDistance)

        ' The slot is accepted only if it goes deeper than the drill bottom or if width plus
        ' diameter exceeds the drill diameter. Width 3 plus diameter 6 = 9, with drill 10 and
        ' depth 20 against 25, is rejected; depth 26 passes.
        If Not (EvaluateToDouble(Me.TxtSlDepth.Text) > dDefaultY Or (EvaluateToDouble(Me.TxtSlwidth.Text) + EvaluateToDouble(Me.TxtSlDia.Text)) > EvaluateToDouble(oCavDataForModifiedCavityid.GetDrillDia())) Then

            MsgBox(resManager.GetString("SlotLiesInsideTheCavityIncreaseSlotWidthOrHeight"), MsgBoxStyle.Information, "MDTools")
            Exit Sub
        End If


        '******************* Now Create Slot *******************************************************
        If ValidateMachiningInfo(Me.DataGridView1) = False Then Exit Sub

        If ValidateSlotDia(Me.TxtSlDia.Text) = False Then
            Me.TxtSlDia.Focus()
            Exit Sub
        End If

        If ValidateSlotDepth(Me.TxtSlDepth.Text) = False Then
            Me.TxtSlDepth.Focus()
            Exit Sub
        End If

        If ValidateSlotWidth(Me.TxtSlwidth.Text, False) = False Then
            Me.TxtSlwidth.Focus()
            Exit Sub
        End If


        ' The sizes are converted to internal units. DrawSlotFeature receives them in the order
        ' width, depth, diameter (Z, Y, X).
        dSlotX = oUtility.ChangeValueInInternalUnit(EvaluateToDouble(Me.TxtSlDia.Text), LengthUnit)
        dSlotY = oUtility.ChangeValueInInternalUnit(EvaluateToDouble(Me.TxtSlDepth.Text), LengthUnit)
        dSlotZ = oUtility.ChangeValueInInternalUnit(EvaluateToDouble(Me.TxtSlwidth.Text), LengthUnit)
        CompID = "?"


        ' Duplicate IDs are checked after all size checks but still before the cavity is moved or
        ' any feature is built.
        If CheckDuplicateCompID(oApp, Me.TextSFName.Text) = True Then
            MsgBox(resManager.GetString("CavityIdAlreadyExists") & " " & resManager.GetString("EnterADifferentCavityId"), MsgBoxStyle.Information, "MDTools")
            Me.TextSFName.Focus()
            Exit Sub
        End If

        ' A zero Port1Diameter selects port 1's net. Otherwise the net of the port numbered by the
        ' rounded NumberOfPorts is used.
        If EvaluateToDouble(oCavity.Port1Diameter) = 0 Then
            NetName = oCavity.Port1NetName
        Else
            NetName = oCavity.GetPortNetName(CShort(System.Math.Round(oCavity.NumberOfPorts)))
        End If


        ' When a net mismatch is flagged and a slot net was chosen, the cavity net is updated
        ' first. The net is then read again so the slot gets the updated value.
        If NetMismatchExist And SlotNetName.Trim <> "" Then

            UpdateCavityNet(SlotNetName)

            If EvaluateToDouble(oCavity.Port1Diameter) = 0 Then
                NetName = oCavity.Port1NetName
            Else
                NetName = oCavity.GetPortNetName(CShort(System.Math.Round(oCavity.NumberOfPorts)))
            End If

        End If 'If NetMismatchExist And SlotNetName.Trim <> "" Then

        '****************************************************************************************
        If ChkConnecSlotTo.CheckState = System.Windows.Forms.CheckState.Checked Then

            ChkConnecSlotTo.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        ' With a connecting cavity, the cavity is moved to oNewCPointForCavity before the slot is
        ' built. A footprint member whose FootPrintID differs from its own CavityID moves the
        ' footprint parent by the same offset instead.
        If Not oConnectingCavity Is Nothing Then
            If oCavity.IsFootPrint Then
                If oCavity.FootPrintID <> oCavity.CavityID Then
                    UpdateXYValForFootprint(oApp, Model, oCavity.FootPrintID, oNewCPointForCavity, oCavityCPoint)
                Else
                    oCavity.MoveCavity(oNewCPointForCavity, True)
                End If
            Else
                oCavity.MoveCavity(oNewCPointForCavity, False)
            End If
        End If

        ' The virtual path passes sizes in display units, not the converted ones. Undo recording
        ' makes the slot a single step named CreateSlot, and the undo list is then cleared.
        If IsVirtual = True Then

            Model.Extension.StartRecordingUndoObject()

            oFeature = (New VirtualSlot(oApp, oPartDoc, LengthUnit, oCavDataForModifiedCavityid, EvaluateToDouble(Me.TxtSlDia.Text), EvaluateToDouble(Me.TxtSlwidth.Text), EvaluateToDouble(Me.TxtSlDepth.Text), Me.SlotRotation, Me.TextSFName.Text, CompID, NetName)).CreateSlot(True)
            Model.Extension.FinishRecordingUndoObject2(resManager.GetString("CreateSlot"), True)
            Model.ClearUndoList()
        Else
            ' The change identifier is stored only when DrawSlotFeature reports success.
            If oSlotsObject.DrawSlotFeature(oSelectedCavity, Me.TextSFName.Text, dSlotZ, dSlotY, dSlotX, Me.SlotRotation, NetName, "", CompID, oFeature, Nothing, Nothing) = True Then
                DrawingAnnotations.StoreChangeIdentifier(oApp, oPartDoc, DrawingAnnotations.eChangeInPart.EditedOrNewCreatedMachiningMethod, False, False, False, False, False, True, False, False)
            End If 'If oSlotsObject.DrawSlotFeature(...) = True Then
        End If 'If IsVirtual = True Then
        'set Property of this cavity
        If oFeature Is Nothing Then
        Else

            ' The grid's machining info is written to the new feature's cavity data. Update(True)
            ' runs even when PrepareCavityForRead returns False.
            Dim oCavData As New CavityData(oApp, oFeature, Model, LengthUnit)
            If oCavData.PrepareCavityForRead Then
                SetMachinInfoInPart(oCavData, Me.DataGridView1)
            End If
            oCavData.Update(True)

        End If

        ' A ">>" caption means the dialog is collapsed, and this flag is read again by the load
        ' handler on the next open.
        If Me.CmdExpend.Text.Trim = ">>" Then
            My.Settings.CreateSlotExpandedDialog = False
        Else
            My.Settings.CreateSlotExpandedDialog = True
        End If
        ' A virtual cavity triggers a part rebuild. A real one tries to activate the add-in
        ' browser instead, and any error from that call is ignored.
        If oCavity.IsVirtual Then
            oPartDoc.EditRebuild()
        End If

        If Not oCavity.IsVirtual Then
            'Activate Browser explicitly
            Try
                oApp.GetAddInObject("VESTMDTools985.SwAddin").ActivateBrowser()
            Catch eX As Exception

            End Try

        End If
        'Writing the Machining sequence format in settings file
        SaveMachiningSequenceFormatInSetting()

        ' The form is closed before oCavity is cleared.
        Me.Close()
        oCavity = Nothing

    End Sub

    ''' <summary>
    ''' Moves the cavity found by GUID by the offset from oCenterPoint to oNewCenterpoint. With old
    ''' (0,0,0), new (0.01,0.02,0) and the found cavity at (0.05,0,0), it moves to (0.06,0.02,0).
    ''' </summary>
    Private Sub UpdateXYValForFootprint(ByVal oApp As SldWorks, ByVal oModel As ModelDoc2, ByVal strGUID As String, ByVal oNewCenterpoint As MathPoint, oCenterPoint As MathPoint)

        Dim oLayoutVar As New LayoutVariables(Nothing, Nothing)
        Dim bCenterPoint As MathPoint
        Dim vTranslationVector As MathVector

        Dim oCavData As CavityData
        vTranslationVector = CreateVector(swMathUtil, oNewCenterpoint.ArrayData(0) - oCenterPoint.ArrayData(0), oNewCenterpoint.ArrayData(1) - oCenterPoint.ArrayData(1),
                                             oNewCenterpoint.ArrayData(2) - oCenterPoint.ArrayData(2))
        oCavData = oLayoutVar.GetCavityDataWithGUID(oApp, oModel, strGUID)
        oCavData.CavityCenterModelCord(bCenterPoint)
        oCavData.MoveCavity(bCenterPoint.AddVector(vTranslationVector), True)

    End Sub

    ''' <summary>
    ''' Uses the same offset as UpdateXYValForFootprint but only returns the shifted centre of the
    ''' GUID's cavity, leaving the model unchanged.
    ''' </summary>
    Private Function GetFPParentCenterFootprint(ByVal oApp As SldWorks, ByVal oModel As ModelDoc2, ByVal strGUID As String, ByVal oNewCenterpoint As MathPoint, oCenterPoint As MathPoint) As MathPoint

        Dim oLayoutVar As New LayoutVariables(Nothing, Nothing)
        Dim bCenterPoint As MathPoint
        Dim vTranslationVector As MathVector

        Dim oCavData As CavityData
        vTranslationVector = CreateVector(swMathUtil, oNewCenterpoint.ArrayData(0) - oCenterPoint.ArrayData(0), oNewCenterpoint.ArrayData(1) - oCenterPoint.ArrayData(1),
                                             oNewCenterpoint.ArrayData(2) - oCenterPoint.ArrayData(2))
        oCavData = oLayoutVar.GetCavityDataWithGUID(oApp, oModel, strGUID)
        oCavData.CavityCenterModelCord(bCenterPoint)
        GetFPParentCenterFootprint = bCenterPoint.AddVector(vTranslationVector)

    End Function

    Private Sub frmCreateSlot_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load


        ' IsCancel is reset on each load so an earlier cancel does not carry over.
        Me.IsCancel = False

        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False


        ' Both grids get seven rows, and the second grid numbers them 0 to 6 in its "Sno" column.
        ' Any exception while setting up the second grid is swallowed.
        Me.DataGridView1.Rows.Clear()
        Me.DataGridView1.Rows.Add(7)

        Try


            Me.DataGridView2.Columns.Add("Sno", "SNoHT")
            Me.DataGridView2.Rows.Add(7)

            For Rowindex As Short = 0 To 6
                Me.DataGridView2(0, Rowindex).Value = Rowindex
            Next

            Me.DataGridView2.ClearSelection()

        Catch ex As Exception

        End Try

        Me.DataGridView1.ClearSelection()

        ' The frame width, meaning form width minus client width, is kept for later size
        ' calculations.
        Me.CurrentDiffBtwnClientSizeAndFormWidth = Me.Width - Me.ClientSize.Width

        ' Virtual mode is decided once at load, and CmdOK_Click uses it to choose the creation
        ' path.
        IsVirtual = LayoutVariables.IsVirtualMode(oApp, oPartDoc, False)
        If isInitialised Then
            Me.Option0.Checked = True
            ' The handler is called directly so its effects apply at load as well as when the user
            ' clicks.
            Me.Option0_CheckedChanged(Me.Option0, New System.EventArgs())

            If LengthUnit = swLengthUnit_e.swINCHES Then

                ' The inch defaults of 0.25, 0.5 and 1.0 match the millimetre defaults of 6.35,
                ' 12.7 and 25.4.
                Me.TxtSlDia.Text = 0 + 0.25
                Me.TxtSlwidth.Text = 0 + 0.5

                Me.TxtSlDia.Tag = 0 + 0.25
                Me.TxtSlwidth.Tag = 0 + 0.5

                'default values
                Me.TxtSlDepth.Text = System.Math.Round(1.0, nDecimalDepth)
                Me.TxtSlDepth.Tag = 1.0

                MDToolsUnitString = "INCH"
                ' UnitConverter holds metres per display unit: 0.0254 for inches and 0.001 for
                ' millimetres.
                UnitConverter = 0.0254 'INCH

            Else
                Me.TxtSlDia.Text = 0 + 6.35
                Me.TxtSlwidth.Text = 0 + 12.7

                Me.TxtSlDia.Tag = 0 + 6.35
                Me.TxtSlwidth.Tag = 0 + 12.7

                Me.TxtSlDepth.Text = System.Math.Round(25.4, nDecimalDepth)
                Me.TxtSlDepth.Tag = 25.4

                MDToolsUnitString = "MM"

                UnitConverter = 0.001 'MM

            End If

            DatabasePath = (New LayoutVariables(Nothing, Nothing)).LibraryPath


            FillSlotListForCavity()
            FillMachiningSequenceFromSettings()

            ' OK and all inputs start disabled, and nothing in this method enables them again.
            Me.CmdOK.Enabled = False
            Me.TxtSlDia.Enabled = False
            Me.TxtSlwidth.Enabled = False
            Me.TxtSlDepth.Enabled = False
            Me.TextSFName.Enabled = False
            Me.TxtMachiningID.Enabled = False
            Me.FrRotation.Enabled = False
            Me.GroupBoxMachInfo.Enabled = False

            Me.grpConnectSlotTo.Enabled = False
            Me.LstBoxSlots.Enabled = False

            SetCavitySelectionFilters(oApp)
            SetDialogPosition(Me, oApp, True, False)
            Me.chkCavity.CheckState = System.Windows.Forms.CheckState.Checked
            oApp.ActiveDoc.SetPickMode()
            ' The saved expanded layout is restored by running the expand button's click handler,
            ' which pairs with the setting written in CmdOK_Click.
            If My.Settings.CreateSlotExpandedDialog Then
                Me.CmdExpend_Click(CmdExpend, New System.EventArgs())
            End If
        End If

    End Sub

End Class
