' Lets the slot form attach a slot to a second cavity (the connecting cavity) in the SolidWorks
' part and derives the slot's size from that cavity. ChkConnecSlotTo_CheckStateChanged takes the
' last selected face or body feature and checks that it is a cartridge valve with zero AngleBeta.
' It then fills the port combo, and choosing a port runs UpdateSlotForConnectingCavity. That
' method computes the port centre, slot depth, diameter, width and rotation, moves
' oNewCPointForCavity and redraws the previews. Choosing a stored slot in LstBoxSlots loads its
' dimensions from dtSlots and its machining steps from the database into DataGridView1. A small
' net popup is kept positioned beside the form.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Imports System.Drawing.Drawing2D

Imports CavityData = VESTReadCavityData985.Extensions.classes.CavityData
Imports LayoutVariables = VESTReadCavityData985.Extensions.classes.LayoutVariables
Imports CavityAddOns = IxmeMex.CavityAddOns
Imports CavityXSection = VESTCavityStructure985.classes.CavityXSection
Imports MachLimit = VESTReadCavityData985.Extensions.classes.MachLimit

Imports Forms = System.Windows.Forms
Imports System.Math
Partial Friend Class frmCreateSlot
    Inherits System.Windows.Forms.Form

#Region "Decleration"

    'Slot and cavity connection

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Checking chkCavity cancels any connection in progress and disables the slot inputs and OK.
    ''' Each graphics object is cleaned up in its own Try, so a failing CleanUP does not stop the
    ''' others. The coordinate system is recreated at once, while the slot and cavity graphics stay
    ''' Nothing.
    ''' </summary>
    Private Sub chkCavity_CheckedChanged(sender As Object, e As EventArgs) Handles chkCavity.CheckedChanged
        CommonFunctions.ChangeAppearanceOfCheckBoxForWin11(chkCavity)
        If chkCavity.Checked = True Then
            ChkConnecSlotTo.Checked = False
            oSelectedCavity = Nothing
            ComboConnectingCavity1Port.Items.Clear()

            CmdOK.Enabled = False
            TxtSlDia.Enabled = False
            TxtSlwidth.Enabled = False
            TxtSlDepth.Enabled = False
            TextSFName.Enabled = False
            TxtMachiningID.Enabled = False
            FrRotation.Enabled = False
            GroupBoxMachInfo.Enabled = False

            grpConnectSlotTo.Enabled = False
            LstBoxSlots.Enabled = False

            Try
                If Not oCoordinateSystem Is Nothing Then
                    oCoordinateSystem.CleanUP()
                End If
            Catch ex As Exception

            Finally
                oCoordinateSystem = Nothing
                oCoordinateSystem = New VESTCavityGraphics985.CoordinateSystem(oApp, oPartDoc)
            End Try

            Try
                If Not oSlotGraphics Is Nothing Then
                    oSlotGraphics.CleanUP()
                End If
            Catch ex As Exception

            Finally
                oSlotGraphics = Nothing
            End Try

            Try
                If Not oCavityGraphics Is Nothing Then
                    oCavityGraphics.CleanUP()
                End If
            Catch ex As Exception

            Finally
                oCavityGraphics = Nothing
            End Try

            CommonFunctions.UpdatedSolidworksGraphicRedraw(Model)
        End If
    End Sub

    ''' <summary>
    ''' Toggles between the wide layout (685, with machining info shown) and the narrow one (350).
    ''' The caption text decides which way it goes. The second term corrects for the difference
    ''' between the current and designed non-client width.
    ''' </summary>
    Private Sub CmdExpend_Click(sender As Object, e As EventArgs) Handles CmdExpend.Click
        If CmdExpend.Text.Trim = resManager.GetString("AS2") Then
            Me.Width = ChangeValAccToDPI(685) + (CurrentDiffBtwnClientSizeAndFormWidth - ChangeValAccToDPI(DesignedDiffBtwnClientSizeAndFormWidth))
            CmdExpend.Text = resManager.GetString("AS5")
            GroupBoxMachInfo.Visible = True
        Else
            Me.Width = ChangeValAccToDPI(350) + (CurrentDiffBtwnClientSizeAndFormWidth - ChangeValAccToDPI(DesignedDiffBtwnClientSizeAndFormWidth))

            CmdExpend.Text = resManager.GetString("AS2")
            GroupBoxMachInfo.Visible = False
        End If
    End Sub

    Private Sub LstBoxSlots_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstBoxSlots.SelectedIndexChanged

        ' Any exception while loading a slot is caught and ignored, so fields already filled keep
        ' their new values.
        If LstBoxSlots.SelectedIndex <> -1 Then
            Try
                ' The key of the selected CKeyValuePair is the SlotIndex used to find the row in
                ' dtSlots and to query its machining info.
                Dim SlotIndexList As Short = CType(CType(LstBoxSlots.SelectedItem, CKeyValuePair).Key, Short)
                For index = 0 To dtSlots.Rows.Count - 1
                    Dim oDataReader As DataRow = dtSlots.Rows(index)
                    If SlotIndexList = oDataReader("SlotIndex") Then

                        Dim slotD As Double
                        Dim slotW As Double
                        Dim slotH As Double
                        slotH = EvaluateToDouble(CStr(oDataReader("SlotDepth")))
                        slotW = EvaluateToDouble(CStr(oDataReader("SlotWidth")))
                        slotD = EvaluateToDouble(CStr(oDataReader("SlotDiameter")))

                        ' With a connecting cavity and a chosen port, the diameter is the smaller
                        ' of the port and stored slot diameters. For example, port 8 and slot 10
                        ' give 8.
                        If oConnectingCavity IsNot Nothing And ComboConnectingCavity1Port.Text.Trim <> "" Then
                            Dim oConnectingCavData As New CavityData(oApp, oConnectingCavity, Model, LengthUnit)
                            If oConnectingCavData.PrepareCavityForRead = True Then
                                ' The combo text holds a port number and is converted implicitly
                                ' to Short.
                                Dim lngCounter As Short = ComboConnectingCavity1Port.Text
                                Dim ConnectingCavityPort1Dia As Double = EvaluateToDouble(oConnectingCavData.GetPortDiameter(lngCounter))
                                TxtSlDia.Text = ChangeNegativeValueToZero(Min(ConnectingCavityPort1Dia, slotD))
                                TxtSlDia.Tag = TxtSlDia.Text
                            End If
                            oConnectingCavData = Nothing
                        Else
                            TxtSlDia.Text = ChangeNegativeValueToZero(CType(oDataReader("SlotDiameter"), Double))
                        End If

                        ' With a main cavity, the width is capped by the largest drill diameter at
                        ' its centre. The depth is at least the cavity depth (sun cavities minus
                        ' their offset) plus 0.5 inch or 12 metric. For example, cavity depth 40
                        ' and stored 45 give Max(52, 45) = 52.
                        If Not oCavity Is Nothing Then

                            Dim CavTotalDepth As Double = GetCavTotalDepth(oCavity)
                            Dim maxDrillDiaAtCenter As Double = Round(GetMaxDrillDia(oCavity), nDecimalDia)

                            If oCavity.IsSunCavity Then
                                CavTotalDepth = Round(CavTotalDepth - EvaluateToDouble(oCavity.OffsetDistance), nDecimalDepth)
                            End If

                            If MDToolsUnitString = "INCH" Then
                                CavTotalDepth += 0.5
                            Else
                                CavTotalDepth += 12
                            End If

                            TxtSlwidth.Text = ChangeNegativeValueToZero((Min(maxDrillDiaAtCenter, slotW)))

                            TxtSlwidth.Tag = TxtSlwidth.Text

                            TxtSlDepth.Text = Max(CavTotalDepth, slotH)

                            TxtSlDepth.Tag = TxtSlDepth.Text

                        Else
                            TxtSlDepth.Text = ChangeNegativeValueToZero((CType(oDataReader("SlotDepth"), Double)))
                            TxtSlDepth.Tag = TxtSlDepth.Text

                            TxtSlwidth.Text = ChangeNegativeValueToZero(CType(oDataReader("SlotWidth"), Double))
                            TxtSlwidth.Tag = TxtSlwidth.Text

                        End If
                        SlotRotation = CType(oDataReader("SlotRotationAngle"), Double)
                        ' The table is reused; Clear drops its rows but keeps the columns that
                        ' GetSlotsMachiningInfoDataTable filled before.
                        If dtSlotMachiningInfo Is Nothing Then
                            dtSlotMachiningInfo = New DataTable
                        Else
                            dtSlotMachiningInfo.Clear()
                        End If
                        Dim oCavAddOns As New CavityAddOns(DatabasePath, MDToolsUnitString)
                        ' CloseConn sits in Finally so the database connection is closed even when
                        ' reading or filling the grid throws.
                        Try
                            oCavAddOns.GetSlotsMachiningInfoDataTable(dtSlotMachiningInfo, SlotIndexList)
                            FillSlotMachiningInformation()
                        Finally
                            oCavAddOns.CloseConn()
                        End Try

                        'Show slot preview graphics in case of Update Slot and connect to cavity
                        DrawSlotPreviewGraphics(oNewCPointForCavity)

                        ' Only the first row with a matching SlotIndex is used.
                        Exit For
                    End If
                Next
            Catch ex As Exception
            End Try

        Else
            ' With no slot selected, the grid returns to seven empty rows.
            DataGridView1.Rows.Clear()
            DataGridView1.Rows.Add(7)
            DataGridView1.ClearSelection()
        End If
    End Sub

    Private Sub ComboConnectingCavity1Port_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboConnectingCavity1Port.SelectedIndexChanged
        ' SelectedIndex is -1 after the list is cleared or reset, as UpdateSlotForConnectingCavity
        ' does on a failed net check. This guard keeps those changes from starting another update.
        If ComboConnectingCavity1Port.SelectedIndex >= 0 Then
            UpdateSlotForConnectingCavity()
        End If
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Fills the grid from dtSlotMachiningInfo. A table with no rows, or a first row whose four
    ''' columns are all blank, gives seven empty rows. In the blank case the sequence from settings
    ''' is loaded instead.
    ''' </summary>
    Private Sub FillSlotMachiningInformation()
        If Not dtSlotMachiningInfo Is Nothing Then
            If dtSlotMachiningInfo.Rows.Count = 0 Then
                DataGridView1.Rows.Clear()
                DataGridView1.Rows.Add(7)
                DataGridView1.ClearSelection()
                Exit Sub
            End If

            ' Each data row is written to the grid row with the same index. The grid is reset to
            ' at least seven empty rows first, with enough rows for every data row.
            DataGridView1.Rows.Clear()
            DataGridView1.Rows.Add(Max(7, dtSlotMachiningInfo.Rows.Count))
            For i As Integer = 0 To dtSlotMachiningInfo.Rows.Count - 1
                DataGridView1(0, i).Value = dtSlotMachiningInfo.Rows(i)("MachiningOperation")
                DataGridView1(1, i).Value = dtSlotMachiningInfo.Rows(i)("MachiningDiameter")
                DataGridView1(2, i).Value = dtSlotMachiningInfo.Rows(i)("MachiningDepth")
                DataGridView1(3, i).Value = dtSlotMachiningInfo.Rows(i)("MachiningToolName")
            Next

            If DataGridView1(0, 0).Value.Trim = "" And DataGridView1(1, 0).Value.Trim = "" And DataGridView1(2, 0).Value.Trim = "" And DataGridView1(3, 0).Value.Trim = "" Then
                DataGridView1.Rows.Clear()
                DataGridView1.Rows.Add(7)
                Call FillMachiningSequenceFromSettings()
                DataGridView1.ClearSelection()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Shared, so it must be called before any handler here uses resManager.GetString.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Runs the cavity pick only when the box is Checked. The last selected object is used, since
    ''' SolidWorks selection indices start at 1. A face is mapped to its owning feature. After a
    ''' good pick the box is unchecked, ending pick mode, and the port list opens.
    ''' </summary>
    Private Sub ChkConnecSlotTo_CheckStateChanged()
        If ChkConnecSlotTo.CheckState = CheckState.Checked Then
            If chkCavity.Checked = True Then
                chkCavity.Checked = False
            End If
            oConnectingCavity = Nothing

            If oApp Is Nothing Then
                oConnectingCavity = Nothing
                Exit Sub
            End If

            If swSelMgr.GetSelectedObjectCount() > 0 Then
                If IsCancel Then
                    Exit Sub
                End If

                If swSelMgr.GetSelectedObjectType2(swSelMgr.GetSelectedObjectCount()) = swSelectType_e.swSelFACES Then
                    Dim oFace As Face2 = swSelMgr.GetSelectedObject5(swSelMgr.GetSelectedObjectCount())
                    oConnectingCavity = oFace.GetFeature()
                    oFace = Nothing
                ElseIf swSelMgr.GetSelectedObjectType2(swSelMgr.GetSelectedObjectCount()) = swSelectType_e.swSelBODYFEATURES Then
                    oConnectingCavity = swSelMgr.GetSelectedObject5(swSelMgr.GetSelectedObjectCount())
                Else
                    Exit Sub
                End If

                If oConnectingCavity Is Nothing Then
                    If Not oApp Is Nothing Then
                        oApp.SetApplySelectionFilter(False)
                    End If
                    Exit Sub
                End If

                ' Only RevCut, BaseBody, Cut and AdvHoleWzd features are read as cavities; only
                ' the AdvHoleWzd match ignores case.
                If oConnectingCavity.GetTypeName() = "RevCut" Or oConnectingCavity.GetTypeName() = "BaseBody" Or oConnectingCavity.GetTypeName() = "Cut" Or oConnectingCavity.GetTypeName().ToUpperInvariant() = "AdvHoleWzd".ToUpperInvariant() Then
                    ConnectingCavData = New CavityData(oApp, oConnectingCavity, Model, LengthUnit)
                    If Not ConnectingCavData.PrepareCavityForRead Then
                        MsgBox(resManager.GetString("SelectedCavityIsNotACavity"), MsgBoxStyle.Information, "MDTools")
                        Err.Clear()
                        chkCavity.CheckState = CheckState.Unchecked
                        If Not oApp Is Nothing Then
                            oApp.SetApplySelectionFilter(False)
                        End If
                        Exit Sub
                    End If

                    ' For a built-in UC, Free1 holds the GUID of the real cavity, resolved through
                    ' LayoutVariables. An empty Free1 aborts and clears the selection.
                    If ConnectingCavData.IsBulitInUC Then
                        If ConnectingCavData.Free1 = String.Empty Then
                            oConnectingCavity = Nothing
                            Model.ClearSelection2(True)
                            Exit Sub
                        End If
                        Dim oLayoutVariables As New LayoutVariables(oApp, Model)
                        ConnectingCavData = oLayoutVariables.GetCavityDataWithGUID(oApp, oApp.ActiveDoc, ConnectingCavData.Free1)
                        oConnectingCavity = ConnectingCavData.swFeature
                        oLayoutVariables = Nothing
                    End If

                    ' Only cartridge valve (CV) cavities are accepted; the box stays checked so
                    ' another feature can be picked.
                    If ConnectingCavData.CavityType <> "CV" Then
                        oConnectingCavity = Nothing
                        MsgBox(resManager.GetString("SelectACartridgeValve"), MsgBoxStyle.OkOnly, "MDTools")
                        ChkConnecSlotTo.Checked = True
                        Exit Sub
                    End If

                    ' Inclined cavities, whose AngleBeta does not evaluate to zero, are refused.
                    If EvaluateToDouble(ConnectingCavData.AngleBeta) <> "0" Then
                        oConnectingCavity = Nothing
                        MsgBox(resManager.GetString("CanNotConnectToInclinedCavity"), MsgBoxStyle.OkOnly, "MDTools")
                        ChkConnecSlotTo.Checked = True
                        Exit Sub
                    End If

                    ' Rebuilt from oConnectingCavity, which may have been replaced by the
                    ' GUID-resolved feature above.
                    ConnectingCavData = New CavityData(oApp, oConnectingCavity, Model, LengthUnit)

                    GetPortDataExcludingBottom(ConnectingCavData)
                    CmdOK.Enabled = True
                    Option0.Checked = True
                    FrRotation.Enabled = False
                    ChkConnecSlotTo.CheckState = CheckState.Unchecked
                    If ComboConnectingCavity1Port.Items.Count > 0 Then
                        ComboConnectingCavity1Port.DroppedDown = True
                    End If
                End If
            End If

            ' Clearing the selection and pumping messages lets the part and form redraw before the
            ' user continues.
            Model.ClearSelection2(True)
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Lists ports 1 to NumberOfPorts whose diameter is neither blank nor "0". The items are Short
    ''' port numbers read back through the combo text.
    ''' </summary>
    Private Sub GetPortDataExcludingBottom(ByVal oCavity As CavityData)
        ComboConnectingCavity1Port.Items.Clear()
        For lngCounter As Short = 1 To oCavity.NumberOfPorts
            If oCavity.GetPortDiameter(lngCounter) <> "" And oCavity.GetPortDiameter(lngCounter) <> "0" And oCavity.GetPortDiameter(lngCounter) <> String.Empty Then
                ComboConnectingCavity1Port.Items.Add(lngCounter)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Places the slot for the chosen port. The port centre lies PortDepth along the connecting
    ''' cavity axis from its centre. The slot depth is measured from the main cavity centre to that
    ''' point along the main axis, and the new centre is the port centre stepped back by that depth.
    ''' Nothing happens when no connecting cavity is set.
    ''' </summary>
    Public Sub UpdateSlotForConnectingCavity()
        Dim oConnectingCavData As CavityData
        Dim oConnectingCavCPoint As MathPoint
        Dim oPortCPoint As MathPoint
        Dim oConnectingCavAxis As MathVector
        Dim oCavityAxis As MathVector
        Dim PortDia As String
        Dim PortNo As Short
        Dim DiaAtPortDepth As Double
        Dim PortDepth As Double
        Dim PortDiameter As Double
        Dim SlotDepth As Double
        Dim oSlotVector As MathVector
        Dim StepIndex As Short
        Dim IsStepFound As Boolean

        If oConnectingCavity IsNot Nothing Then
            If oConnectingCavity IsNot Nothing And Trim(ComboConnectingCavity1Port.Text) <> "" Then
                oConnectingCavData = New CavityData(oApp, oConnectingCavity, Model, LengthUnit)
                If oConnectingCavData.PrepareCavityForRead Then
                    If oConnectingCavData.IsSunCavity Then
                        ' Sun cavities take their centre on the face; other cavities take the
                        ' centre in model coordinates.
                        oConnectingCavCPoint = oConnectingCavData.getCavityCenterPointOnFace(swMathUtil)
                    Else
                        oConnectingCavData.CavityCenterModelCord(oConnectingCavCPoint)
                    End If

                    PortNo = ComboConnectingCavity1Port.Text
                    ' PortDepth, used below for the port centre point, is not set anywhere else in
                    ' this method.
                    GetPortDiaAndDepth(PortNo, PortDiameter, PortDepth, DiaAtPortDepth, oConnectingCavData, LengthUnit)

                    Dim DepthAtPortCenter As Double
                    ' For example, port depth 20, circle 0 depth 5 and port diameter 8 give 20 + 5
                    ' - 4 = 21. A sun cavity with offset 3 gives 18.
                    DepthAtPortCenter = EvaluateToDouble(oConnectingCavData.GetPortDepth(PortNo)) + EvaluateToDouble(oConnectingCavData.GetCircleDepth(0)) - EvaluateToDouble(oConnectingCavData.GetPortDiameter(PortNo)) / 2
                    If oConnectingCavData.IsSunCavity Then
                        DepthAtPortCenter = DepthAtPortCenter - EvaluateToDouble(oConnectingCavData.OffsetDistance)
                    End If

                    ' Replaces DiaAtPortDepth with the cavity diameter at the port centre depth,
                    ' in model units.
                    DiaAtPortDepth = GetDiameterAtDepth(oConnectingCavData, DepthAtPortCenter, StepIndex, IsStepFound, False, False) * UnitConverter
                    PortDia = oConnectingCavData.GetPortDiameter(PortNo)

                    oConnectingCavData.CavityAxis(oConnectingCavAxis)
                    ' For example, centre (0,0,0), axis (0,0,-1) and PortDepth 0.02 give a port
                    ' centre of (0,0,-0.02).
                    oPortCPoint = CreatePoint(swMathUtil, oConnectingCavCPoint.ArrayData(0) + PortDepth * oConnectingCavAxis.ArrayData(0), oConnectingCavCPoint.ArrayData(1) + PortDepth * oConnectingCavAxis.ArrayData(1), oConnectingCavCPoint.ArrayData(2) + PortDepth * oConnectingCavAxis.ArrayData(2))

                    oCavity.CavityAxis(oCavityAxis)
                    ' A parallel pair is refused. The port list is cleared, and the checkbox is
                    ' turned off and on again to restart the pick.
                    If AreCavitiesParallel(oCavityAxis, oConnectingCavAxis) Then
                        oConnectingCavity = Nothing
                        MsgBox(resManager.GetString("CannotConnectParallelCavities") & " " & resManager.GetString("SelectAnotherCavity"), MsgBoxStyle.Information, "MDTools")
                        ComboConnectingCavity1Port.Items.Clear()
                        oPartDoc_NewSelectionNotify()
                        ChkConnecSlotTo.Checked = False
                        ChkConnecSlotTo.Checked = True
                        Exit Sub
                    End If

                    ' An invalid net only reopens the port list for another choice; the slot
                    ' values below are still computed from the current port.
                    If Not ValidateNetSelection(oConnectingCavData) Then
                        ComboConnectingCavity1Port.SelectedIndex = -1
                        ComboConnectingCavity1Port.DroppedDown = True
                        ComboConnectingCavity1Port.Focus()
                    End If
                Else
                    oConnectingCavData = Nothing
                    Exit Sub
                End If
                oConnectingCavData = Nothing
            End If

            If oCavity.IsSunCavity Then
                oCavityCPoint = oCavity.getCavityCenterPointOnFace(swMathUtil)
            Else
                oCavity.CavityCenterModelCord(oCavityCPoint)
            End If

            ' SlotDepth is in display units (model length divided by UnitConverter); MinSlotDepth
            ' keeps it, with negatives turned to zero.
            SlotDepth = GetSlotDepth(swMathUtil, oCavityCPoint, oPortCPoint, oCavityAxis) / UnitConverter
            MinSlotDepth = ChangeNegativeValueToZero(SlotDepth)

            TxtSlDia.Text = EvaluateToDouble(PortDia)
            TxtSlDia.Tag = TxtSlDia.Text

            TxtSlDepth.Text = ChangeNegativeValueToZero(SlotDepth)
            TxtSlDepth.Tag = TxtSlDepth.Text

            ' Width is the smaller of the largest drill diameter and the cavity diameter at the
            ' port, less the port diameter, and never below zero. For example, Min(20, 18) - 8 =
            ' 10.
            TxtSlwidth.Text = ChangeNegativeValueToZero(Min(GetMaxDrillDia(oCavity), DiaAtPortDepth / UnitConverter) - evaluateCircleDia(PortDia))
            TxtSlwidth.Tag = TxtSlwidth.Text

            ' The new centre lies SlotDepth back from the port centre against the main axis. Port
            ' z -0.02, axis (0,0,1) and depth 0.015 give z -0.035.
            oSlotVector = CreateVector(swMathUtil, oCavityAxis.ArrayData(0), oCavityAxis.ArrayData(1), oCavityAxis.ArrayData(2))
            oSlotVector = oSlotVector.Normalise()
            oNewCPointForCavity = oPortCPoint.AddVector(oSlotVector.Scale(-SlotDepth * UnitConverter))

            ' The cavity preview and coordinate system are drawn at the new centre before the slot
            ' preview that starts there.
            DrawCavityPreviewGraphics(oPointToInsert, oNewCPointForCavity)
            ShowCoordinateSystemAtPoint(oApp, oPartDoc, oFaceToInsert, oNewCPointForCavity, oCoordinateSystem)
            DrawSlotPreviewGraphics(oNewCPointForCavity)

            ' Only an exact 90 from GetRotationAngle selects 90; every other angle gives 0. The
            ' frame stays disabled because the angle is derived.
            If GetRotationAngle(oCavityAxis, oConnectingCavAxis) = 90 Then
                SlotRotation = "90"
                Option90.Checked = True
            Else
                SlotRotation = "0"
                Option0.Checked = True
            End If
            FrRotation.Enabled = False
        End If
    End Sub

#End Region

#Region "Net Text Popup"
    ''' <summary>
    ''' Declared WithEvents so NetSelected can handle the popup's event.
    ''' </summary>
    Private WithEvents objPopup As frmPopup

    ''' <summary>
    ''' Any open popup is closed before a new one is made, so at most one exists. It sits 7 to the
    ''' right of the clicked control, at the same offsets Form_LocationChanged reuses. Focus returns
    ''' to this form.
    ''' </summary>
    Private Sub TxtNetName_MouseClick(sender As Object, e As MouseEventArgs)
        If objPopup IsNot Nothing Then
            objPopup.Close()
            objPopup = Nothing
        End If

        frmPopup.SetResourceManager(resManager)
        objPopup = New frmPopup(oApp, oPartDoc)

        LocOffsetX = sender.Left + 7
        objPopup.Left = Me.Left + LocOffsetX
        objPopup.Top = Me.Top + LocOffsetY
        objPopup.Show(Me)
        Me.Focus()
    End Sub

    ''' <summary>
    ''' A left click on an empty part of the form, with no child control under it, closes the popup.
    ''' </summary>
    Private Sub Form_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        If e.Button = MouseButtons.Left Then
            If Me.GetChildAtPoint(e.Location) Is Nothing Then
                If objPopup IsNot Nothing Then
                    objPopup.Close()
                    objPopup = Nothing
                End If
            End If
        End If
    End Sub

    Private Sub NetSelected(NewNet As String) Handles objPopup.NetSelected
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Keeps the popup at the same offset while the form moves; errors while moving it are ignored.
    ''' </summary>
    Private Sub Form_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        Try
            If objPopup IsNot Nothing Then
                Try
                    objPopup.Left = Me.Left + LocOffsetX
                    objPopup.Top = Me.Top + LocOffsetY
                Catch ex As Exception

                End Try
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Any key pressed in the net box closes the popup.
    ''' </summary>
    Private Sub txtNet1_KeyDown(sender As Object, e As KeyEventArgs)
        If objPopup IsNot Nothing Then
            objPopup.Close()
            objPopup = Nothing
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Scales a designed size to the current DPI through the shared CavityData helper.
    ''' </summary>
    Private Function ChangeValAccToDPI(ByVal InpVal As Double) As Double
        Return VESTReadCavityData985.Extensions.classes.CavityData.ChangeDimValueAccordingToDPI(InpVal, Me)
    End Function

End Class
