' Dialog for editing an existing slot feature in a SolidWorks part. The constructor captures the
' application, document and selection manager. A cavity is then supplied through ShowForm or
' picked while chkCavity is checked, and the part's NewSelectionNotify event routes each pick into
' the same read-and-fill path. Reading a slot fills the text boxes, stores each original value in
' the control's Tag as a baseline, finds the parent cavity through the GUID in Free1, and draws
' preview graphics at the cavity centre. CmdOK validates the inputs against the parent cavity,
' writes only the changed values inside one undo record, rebuilds and recolours the feature. One
' instance exists at a time: GetInstance creates it, and FormClosed releases it.
Partial Public Class frmEditSlot

    Dim unhookRequired As Boolean = True

    Dim isKeyPressed As Boolean = False
    Dim isKeyDown As Boolean = True
    ''' <summary>
    ''' Set only when the constructor received a non-null application and a part document; ShowForm
    ''' and the Load setup do nothing while it is False.
    ''' </summary>
    Dim isInitialised As Boolean = False
    Dim oSlotRotation As String
    ''' <summary>
    ''' Editable slot reader and writer; CmdOK writes the edits back through it and then releases
    ''' it.
    ''' </summary>
    Dim oSlotData As SlotData
    ''' <summary>
    ''' Set by Cancel and by FormClosed so that a pick arriving during shutdown is ignored rather
    ''' than processed.
    ''' </summary>
    Dim IsCancel As Boolean
    ''' <summary>
    ''' Feature being edited; it comes from ShowForm, from a picked face's owning feature, or from a
    ''' picked body feature, and it is cleared whenever chkCavity is checked.
    ''' </summary>
    Dim oSelectedCavity As Object
    Dim oApp As SolidWorks.Interop.sldworks.SldWorks
    Dim Model As SolidWorks.Interop.sldworks.ModelDoc2
    Dim swSelMgr As SolidWorks.Interop.sldworks.SelectionMgr
    Dim oModelDocExtension As SolidWorks.Interop.sldworks.ModelDocExtension
    Dim LengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e
    ''' <summary>
    ''' Singleton slot for GetInstance; FormClosed resets it so another dialog can be created.
    ''' </summary>
    Private Shared myInstance As frmEditSlot
    Dim FAccessCode As String
    ''' <summary>
    ''' Declared WithEvents so that NewSelectionNotify reaches oPartDoc_NewSelectionNotify while the
    ''' dialog is open.
    ''' </summary>
    Private WithEvents oPartDoc As SolidWorks.Interop.sldworks.PartDoc
    ''' <summary>
    ''' Form-width minus client-width measured at design time; CmdExpend subtracts its DPI-scaled
    ''' value from the measured difference to correct for border thickness on the running system.
    ''' </summary>
    Dim DesignedDiffBtwnClientSizeAndFormWidth As Integer = 6
    Dim DesignedDiffBtwnClientSizeAndFormHeight As Integer = 28
    Dim CurrentDiffBtwnClientSizeAndFormWidth As Integer
    Dim CurrentDiffBtwnClientSizeAndFormHeight As Integer
    Private Shared resManager As VestLocalization.ResManager
    Dim oFaceToInsert As SolidWorks.Interop.sldworks.Face2
    ''' <summary>
    ''' Cavity centre shared by every preview redraw (option changes, list selection, validation);
    ''' while it is Nothing, DrawSlotPreviewGraphics exits without drawing.
    ''' </summary>
    Dim oPointToInsert As SolidWorks.Interop.sldworks.MathPoint
    ''' <summary>
    ''' Geometry reader over the slot feature itself; it is set to Nothing when PrepareCavityForRead
    ''' fails, and the parent cavity's data is used instead.
    ''' </summary>
    Dim oSlotAsCavityData As VESTReadCavityData985.Extensions.classes.CavityData
    ''' <summary>
    ''' Parent cavity located through the slot's Free1 GUID; it drives the preview orientation and
    ''' the diameter, width and depth limits, and those checks are skipped while it is Nothing.
    ''' </summary>
    Dim pCavityData As VESTReadCavityData985.Extensions.classes.CavityData
    Dim oCoordinateSystem As VESTCavityGraphics985.CoordinateSystem
    Dim oSlotGraphics As VESTCavityGraphics985.CreateGraphics
    ''' <summary>
    ''' Declared WithEvents so that the popup's NetSelected event reaches NetSelected.
    ''' </summary>
    Private WithEvents objPopup As frmPopup

    ''' <summary>
    ''' SetResourceManager must be called before construction, because the localisation calls below
    ''' use the shared resManager. Everything after them runs only for a non-null application and a
    ''' part document. The event source oPartDoc is taken from the application's active document,
    ''' not from oDocument.
    ''' </summary>
    Public Sub New(ByVal Value As SolidWorks.Interop.sldworks.SldWorks, ByVal oDocument As SolidWorks.Interop.sldworks.ModelDoc2, ByVal nLengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e)
        InitializeComponent()
        Dim resMgr As VESTReadCavityData985.Extensions.classes.LayoutVariables
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, ToolTip1)
        If Value IsNot Nothing And oDocument IsNot Nothing Then
            If oDocument.GetType = SolidWorks.Interop.swconst.swDocumentTypes_e.swDocPART Then
                Me.oApp = Value
                Me.Model = oDocument
                swSelMgr = Me.Model.SelectionManager
                oModelDocExtension = Me.Model.Extension
                oPartDoc = Me.oApp.ActiveDoc
                LengthUnit = nLengthUnit
                isInitialised = True
                oCoordinateSystem = New VESTCavityGraphics985.CoordinateSystem(oApp, oPartDoc)
                resMgr = New VESTReadCavityData985.Extensions.classes.LayoutVariables(oApp, oPartDoc)

                ' Location and depth precision are read once here; depth precision later sets the
                ' rounding in list selection, key filtering and minimum-depth checks.
                nDecimalLocation = resMgr.GetCurrentPrecision(oApp, oPartDoc, VESTReadCavityData985.PrecisionType.LOCATION)
                nDecimalDepth = resMgr.GetCurrentPrecision(oApp, oPartDoc, VESTReadCavityData985.PrecisionType.DEPTH)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns a new form only when none exists. While a dialog is open it returns Nothing, so
    ''' callers must test the result before calling ShowForm.
    ''' </summary>
    Public Shared Function GetInstance(ByVal Value As SolidWorks.Interop.sldworks.SldWorks, ByVal oDocument As SolidWorks.Interop.sldworks.ModelDoc2, ByVal nLengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e) As frmEditSlot
        If myInstance Is Nothing Then
            myInstance = New frmEditSlot(Value, oDocument, nLengthUnit)
            Return myInstance
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Shows the dialog owned by the SolidWorks frame window so that it stays above the
    ''' application. A feature passed in is processed only after the form is shown, which means Load
    ''' has already disabled the inputs and built the grids.
    ''' </summary>
    Public Sub ShowForm(Optional ByVal oCavity As SolidWorks.Interop.sldworks.Feature = Nothing)
        If isInitialised = True Then
            Me.Show(New SolidWorksWindow(oApp.Frame.GetHwnd))
            If oCavity IsNot Nothing Then
                Me.oSelectedCavity = oCavity
                ProcessSelectedCavity()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Non-pick counterpart of chkCavity_CheckStateChanged: it validates oSelectedCavity as a slot,
    ''' fills the controls with Tag baselines, resolves the parent cavity and draws the preview.
    ''' Features other than Cut or BaseBody are ignored without a message.
    ''' </summary>
    Private Sub ProcessSelectedCavity()
        Dim nCircleAngle, nCircleDia, nCircleDepth As Double
        Dim oCavityData As VESTReadCavityData985.Extensions.classes.CavityData
        Dim CavityID As String
        If oSelectedCavity IsNot Nothing Then
            If oSelectedCavity.GetTypeName = "Cut" Or oSelectedCavity.GetTypeName = "BaseBody" Then
                Me.oSlotData = New SlotData(Me.oApp, oSelectedCavity, Me.Model, LengthUnit)
                ' Both a failed read and a non-slot type show the same message and leave the
                ' inputs disabled.
                If oSlotData.PrepareCavityForRead() = False Then
                    MsgBox(resManager.GetString("SelectedCavityIsNotASlotSelectASlot"), MsgBoxStyle.Information, "MDTools")
                    Err.Clear()
                    Exit Sub
                End If
                If UCaseN(oSlotData.CavityType) <> "SLOT" Then
                    MsgBox(resManager.GetString("SelectedCavityIsNotASlotSelectASlot"), MsgBoxStyle.Information, "MDTools")
                    Exit Sub
                End If

                ' A second reader over the same feature supplies geometry for the centre point and
                ' preview; the slot stays editable even when this read fails.
                Me.oSlotAsCavityData = New VESTReadCavityData985.Extensions.classes.CavityData(Me.oApp, Me.oSelectedCavity, (Me.Model), LengthUnit)
                If oSlotAsCavityData.PrepareCavityForRead = False Then
                    oSlotAsCavityData = Nothing
                End If
                Me.TxtSlwidth.Text = Math.Round(EvaluateToDouble(oSlotData.Circle0Angle), 4)
                ' Each Tag keeps the value as loaded. CmdOK compares Text with Tag to write only
                ' changed values, and each Leave handler restores Tag when the box is emptied.
                TxtSlwidth.Tag = TxtSlwidth.Text
                Me.TxtSlDia.Text = GetRoundedOffDia(oSlotData.Circle0Dia)
                TxtSlDia.Tag = TxtSlDia.Text
                Me.TxtSlDepth.Text = GetRoundedOffDia(oSlotData.Circle0Depth)
                TxtSlDepth.Tag = TxtSlDepth.Text
                ' The rotation button is chosen differently by mode. In virtual mode AngleAlpha is
                ' compared directly, so 90 selects Option90. Otherwise AngleAlpha minus 90 is
                ' compared, so AngleAlpha 90 gives 0 and selects Option0, and 180 gives 90 and
                ' selects Option90. Any other value leaves both buttons as they were.
                nCircleAngle = oSlotData.AngleAlpha - 90
                If VESTReadCavityData985.Extensions.classes.LayoutVariables.IsVirtualMode(oApp, oPartDoc, False) Then
                    If Math.Round(CDbl(oSlotData.AngleAlpha), 4) = 0 Then
                        Option0.Checked = True
                    ElseIf Math.Round(CDbl(oSlotData.AngleAlpha), 4) = 90 Then
                        Option90.Checked = True
                    End If
                Else
                    If Math.Round(nCircleAngle, 4) = 0 Then
                        Option0.Checked = True
                    ElseIf Math.Round(nCircleAngle, 4) = 90 Then
                        Option90.Checked = True
                    End If
                End If

                Me.TextSFName.Tag = oSlotData.ComponentID
                Me.TextSFName.Text = TextSFName.Tag
                Me.TextNetName.Text = oSlotData.Port1NetName
                Me.TxtMachiningID.Tag = oSlotData.CavityIDMachining
                Me.TxtMachiningID.Text = TxtMachiningID.Tag
                ' A third reader is used for the machining grid and for Free1, which holds the
                ' GUID of the parent cavity; an empty Free1 leaves pCavityData as it was.
                oCavityData = New VESTReadCavityData985.Extensions.classes.CavityData(oApp, oSelectedCavity, (Me.Model), LengthUnit)

                GetMachinInfoFromPart(oCavityData, Me.DataGridView1)
                CavityID = oCavityData.Free1
                If CavityID <> String.Empty Then
                    Dim oLayout As New VESTReadCavityData985.Extensions.classes.LayoutVariables(oApp, Model)
                    pCavityData = oLayout.GetCavityDataWithGUID(oApp, CType(oApp.ActiveDoc, SolidWorks.Interop.sldworks.ModelDoc2), CavityID)
                    oLayout = Nothing

                End If

                ' When the slot's own geometry is readable, the centre and the preview come from
                ' it. Otherwise the centre comes from the parent cavity and no preview is drawn
                ' here, although later edits draw one.
                If oSlotAsCavityData IsNot Nothing Then
                    ShowCoordinateSystematCavityCenter(oApp, oSlotAsCavityData, Me.oCoordinateSystem)
                    oPointToInsert = GetCavityCenterPoint(oApp, oSlotAsCavityData)
                    DrawSlotPreviewGraphics(oPointToInsert)
                Else
                    oPointToInsert = GetCavityCenterPoint(oApp, pCavityData)
                    ShowCoordinateSystematCavityCenter(oApp, pCavityData, Me.oCoordinateSystem)
                End If

                ' Inputs are enabled only once a slot has been read successfully; Load keeps them
                ' disabled until then.
                CmdOK.Enabled = True
                Me.TxtSlDia.Enabled = True
                Me.TxtSlwidth.Enabled = True
                Me.TxtSlDepth.Enabled = True
                Me.TextSFName.Enabled = True
                Me.TxtMachiningID.Enabled = True
                Me.TextNetName.Enabled = True
                Me.FrRotation.Enabled = True
                Me.GroupBoxMachInfo.Enabled = True

            Else
                Exit Sub
            End If
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Pick-mode version of ProcessSelectedCavity, called from NewSelectionNotify while chkCavity
    ''' is checked. On Error Resume Next makes any runtime error continue with the next statement
    ''' instead of leaving the handler.
    ''' </summary>
    Private Sub chkCavity_CheckStateChanged()
        On Error Resume Next
        'The most cavities are selected with the pickmode then this code is to be executed.
        If chkCavity.CheckState = CheckState.Checked Then

            Dim oCavity As SolidWorks.Interop.sldworks.Feature
            Dim oFace As SolidWorks.Interop.sldworks.Face2
            Dim nCavityPosition(1) As Integer
            Dim nCircleAngle, nCircleDia, nCircleDepth As Double
            Dim CavityID As String

            If swSelMgr.GetSelectedObjectCount > 0 Then
                ' After Cancel, selection filtering is switched off and the pick is ignored.
                If IsCancel Then
                    If oApp IsNot Nothing Then
                        oApp.SetApplySelectionFilter(False)
                    End If
                    Exit Sub
                End If
                ' SolidWorks selection indices start at 1, so using the count as the index reads
                ' the most recently selected object. A face resolves to its owning feature, a body
                ' feature is used directly, and any other type is ignored.
                If swSelMgr.GetSelectedObjectType2(swSelMgr.GetSelectedObjectCount) = SolidWorks.Interop.swconst.swSelectType_e.swSelFACES Then
                    oFace = swSelMgr.GetSelectedObject5(swSelMgr.GetSelectedObjectCount)
                    oSelectedCavity = oFace.GetFeature
                ElseIf swSelMgr.GetSelectedObjectType2(swSelMgr.GetSelectedObjectCount) = SolidWorks.Interop.swconst.swSelectType_e.swSelBODYFEATURES Then
                    oSelectedCavity = swSelMgr.GetSelectedObject5(swSelMgr.GetSelectedObjectCount)
                Else
                    Exit Sub
                End If
                If oSelectedCavity IsNot Nothing Then
                    If oSelectedCavity.GetTypeName = "Cut" Or oSelectedCavity.GetTypeName = "BaseBody" Then
                        oSlotData = New SlotData(Me.oApp, Me.oSelectedCavity, Model, LengthUnit)
                        ' A failed read also unchecks chkCavity, which ends pick mode; a non-slot
                        ' type keeps pick mode on so that another feature can be picked.
                        If oSlotData.PrepareCavityForRead = False Then
                            MsgBox(resManager.GetString("SelectedCavityIsNotASlotSelectASlot"), MsgBoxStyle.Information, "MDTools")
                            Err.Clear()
                            chkCavity.CheckState = CheckState.Unchecked
                            Exit Sub
                        ElseIf UCaseN(oSlotData.CavityType) <> "SLOT" Then
                            MsgBox(resManager.GetString("SelectedCavityIsNotASlotSelectASlot"), MsgBoxStyle.Information, "MDTools")
                            Exit Sub
                        End If
                        oSlotAsCavityData = New VESTReadCavityData985.Extensions.classes.CavityData(Me.oApp, Me.oSelectedCavity, (Me.Model), LengthUnit)
                        If oSlotAsCavityData.PrepareCavityForRead = False Then
                            oSlotAsCavityData = Nothing
                        End If
                        Me.TxtSlwidth.Text = Math.Round(EvaluateToDouble(oSlotData.Circle0Angle), 4)
                        TxtSlwidth.Tag = TxtSlwidth.Text
                        Me.TxtSlDia.Text = GetRoundedOffDia(oSlotData.Circle0Dia)
                        TxtSlDia.Tag = TxtSlDia.Text
                        Me.TxtSlDepth.Text = GetRoundedOffDia(oSlotData.Circle0Depth)
                        TxtSlDepth.Tag = TxtSlDepth.Text
                        nCircleAngle = oSlotData.AngleAlpha - 90
                        ' Unlike ProcessSelectedCavity, either test selects a button. AngleAlpha 0
                        ' gives -90 after the subtraction, yet it still selects Option0 through
                        ' the second condition, and AngleAlpha 90 selects Option0 through the
                        ' first.
                        If Math.Round(nCircleAngle, 4) = 0 Or (oSlotData.AngleAlpha = 0) Then
                            Option0.Checked = True
                        ElseIf Math.Round(nCircleAngle, 4) = 90 Or (oSlotData.AngleAlpha = 90) Then
                            Option90.Checked = True
                        End If
                        Me.TextSFName.Tag = oSlotData.ComponentID
                        Me.TextSFName.Text = TextSFName.Tag
                        Me.TextNetName.Text = oSlotData.Port1NetName
                        Me.TxtMachiningID.Tag = oSlotData.CavityIDMachining
                        Me.TxtMachiningID.Text = TxtMachiningID.Tag
                        Dim objCavity As New VESTReadCavityData985.Extensions.classes.CavityData(oApp, oSelectedCavity, (Me.Model), LengthUnit)
                        GetMachinInfoFromPart(objCavity, Me.DataGridView1)
                        CavityID = objCavity.Free1
                        If CavityID <> String.Empty Then
                            Dim oLayout As New VESTReadCavityData985.Extensions.classes.LayoutVariables(oApp, Model)
                            pCavityData = oLayout.GetCavityDataWithGUID(oApp, CType(oApp.ActiveDoc, SolidWorks.Interop.sldworks.ModelDoc2), CavityID)
                            oLayout = Nothing

                        End If
                        If oSlotAsCavityData IsNot Nothing Then
                            ShowCoordinateSystematCavityCenter(oApp, oSlotAsCavityData, Me.oCoordinateSystem)
                            oPointToInsert = GetCavityCenterPoint(oApp, oSlotAsCavityData)
                            DrawSlotPreviewGraphics(oPointToInsert)
                        Else
                            oPointToInsert = GetCavityCenterPoint(oApp, pCavityData)
                            ShowCoordinateSystematCavityCenter(oApp, pCavityData, Me.oCoordinateSystem)
                        End If

                        objCavity = Nothing
                        CmdOK.Enabled = True
                        Me.TxtSlDia.Enabled = True
                        Me.TxtSlwidth.Enabled = True
                        Me.TxtSlDepth.Enabled = True
                        Me.TextSFName.Enabled = True
                        Me.TxtMachiningID.Enabled = True
                        Me.TextNetName.Enabled = True
                        Me.FrRotation.Enabled = True
                        Me.GroupBoxMachInfo.Enabled = True
                        ' Unchecking ends pick mode, so later selections in the model no longer
                        ' reload the dialog.
                        Me.chkCavity.CheckState = CheckState.Unchecked
                        Me.chkCavity.CheckState = CheckState.Unchecked
                    Else
                        Exit Sub
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the cavity centre as a MathPoint. A cavity flagged IsSunCavity takes its centre
    ''' point on the face through the application's MathUtility. Otherwise CavityCenterModelCord
    ''' fills oPoint by reference in model coordinates, and it is also the fallback when the face
    ''' method throws. The result can be Nothing, which suppresses the preview.
    ''' </summary>
    Private Function GetCavityCenterPoint(ByVal oApp As SolidWorks.Interop.sldworks.SldWorks, ByVal objCavity As VESTReadCavityData985.Extensions.classes.CavityData) As SolidWorks.Interop.sldworks.MathPoint
        Dim oPoint As SolidWorks.Interop.sldworks.MathPoint = Nothing
        Try
            If objCavity.IsSunCavity Then
                oPoint = objCavity.getCavityCenterPointOnFace(oApp.GetMathUtility)
            Else
                objCavity.CavityCenterModelCord(oPoint)
            End If
        Catch ex As Exception
            objCavity.CavityCenterModelCord(oPoint)
        End Try
        Return oPoint
    End Function

    ''' <summary>
    ''' IsCancel is set before the events are pumped, so a pending selection notification that runs
    ''' during DoEvents is ignored before the form closes.
    ''' </summary>
    Private Sub CmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        IsCancel = True
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Applies the edits. The steps run in a fixed order: confirm the feature is a slot, check that
    ''' the three values are numeric and positive, check a changed ID for duplicates, reject a slot
    ''' lying wholly inside its parent cavity, then run the machining, diameter, depth and width
    ''' validations. Only after all of these pass does it write the values, rebuild and recolour.
    ''' Any failure shows a message, focuses the offending box and leaves the model untouched.
    ''' </summary>
    Private Sub CmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOK.Click
        Dim SlotFace As SolidWorks.Interop.sldworks.Face2
        Dim oCavityData As VESTReadCavityData985.Extensions.classes.CavityData
        Dim oCavity As VESTReadCavityData985.Extensions.classes.CavityData
        Dim CavityID As String
        Dim oPort1Vector As SolidWorks.Interop.sldworks.MathVector
        Dim oPort1Tensor As SolidWorks.Interop.sldworks.MathTransform

        If oSelectedCavity Is Nothing Then
            MsgBox(resManager.GetString("NoSlotSelectedSelectASlot"), MsgBoxStyle.Information, "MDTools")
            Exit Sub
        End If
        ' Read with no model document and in metres, only to confirm the type and obtain the
        ' parent GUID from Free1; when the read fails, CavityID stays empty.
        oCavityData = New VESTReadCavityData985.Extensions.classes.CavityData(oApp, Me.oSelectedCavity, (CType(Nothing, SolidWorks.Interop.sldworks.ModelDoc2)), SolidWorks.Interop.swconst.swLengthUnit_e.swMETER)
        If oCavityData.PrepareCavityForRead = True Then
            If oCavityData.CavityType.Trim.ToLowerInvariant() <> "Slot".ToLowerInvariant() Then
                MsgBox(resManager.GetString("SelectedFeatureIsNotASlotSelectASlot"), MsgBoxStyle.Information, "MDTools")
                Exit Sub
            End If
            CavityID = oCavityData.Free1

        End If

        If IsNumeric(TxtSlDia.Text) = False Then
            MsgBox(resManager.GetString("EnterANumericValue"), MsgBoxStyle.Information, "MDTools")
            TxtSlDia.Focus()
            Exit Sub
        End If
        If IsNumeric(TxtSlDepth.Text) = False Then
            MsgBox(resManager.GetString("EnterANumericValue"), MsgBoxStyle.Information, "MDTools")
            TxtSlDepth.Focus()
            Exit Sub
        End If
        If IsNumeric(TxtSlwidth.Text) = False Then
            MsgBox(resManager.GetString("EnterANumericValue"), MsgBoxStyle.Information, "MDTools")
            TxtSlwidth.Focus()
            Exit Sub
        End If

        If (EvaluateToDouble(TxtSlDia.Text) <= 0) Then
            MsgBox(resManager.GetString("DiameterShouldBeNumericValueGreaterThanZero"), MsgBoxStyle.Information, "MDTools")
            Me.TxtSlDia.Focus()
            Exit Sub
        End If

        If (EvaluateToDouble(TxtSlDepth.Text) <= 0) Then
            MsgBox(resManager.GetString("DepthShouldBeGreaterThanZero") & resManager.GetString("AS4"), MsgBoxStyle.Information, "MDTools")
            Me.TxtSlDepth.Focus()
            Exit Sub
        End If

        If (EvaluateToDouble(TxtSlwidth.Text) <= 0) Then
            MsgBox(resManager.GetString("WidthShouldBeGreaterThanZero"), MsgBoxStyle.Information, "MDTools")
            Me.TxtSlwidth.Focus()
            Exit Sub
        End If

        ' The duplicate check runs only when the ID differs from its loaded value, so the slot's
        ' own ID is never reported as a duplicate.
        If TextSFName.Text <> TextSFName.Tag Then
            If CheckDuplicateCompID(oApp, (TextSFName.Text)) = True Then
                MsgBox(resManager.GetString("CavityIdAlreadyExists") + " " + resManager.GetString("EnterADifferentCavityId"), MsgBoxStyle.Information, "MDTools")
                TextSFName.Focus()
                Exit Sub
            End If
        End If
        Dim IsVirtualModel As Boolean = False
        ' Looks up the parent cavity by GUID to find its drill depth and diameter; when it is not
        ' found, the containment check is skipped.
        oCavity = New VESTReadCavityData985.Extensions.classes.LayoutVariables(oApp, oApp.ActiveDoc).GetCavityDataWithGUID(oApp, oApp.ActiveDoc, CavityID)
        If oCavity IsNot Nothing Then
            IsVirtualModel = oCavity.IsVirtual
            Dim nPosIndex As Integer = oCavity.GetDrillIndex()
            Dim nTotLength As Double
            If nPosIndex = 0 Then
                nTotLength = 0
            Else
                For nindex As Integer = nPosIndex - 1 To 0 Step -1
                    If EvaluateToDouble(oCavity.GetCircleDia(nindex)) > 0 Then
                        nTotLength = EvaluateToDouble(oCavity.GetCircleDepth(nindex))
                        If (nindex <> 0) And (nindex <> 12) Then
                            nTotLength = nTotLength + EvaluateToDouble(oCavity.GetCircleDepth(0))
                        End If
                        If oCavity.IsSunCavity Then
                            nTotLength = nTotLength - EvaluateToDouble(oCavity.OffsetDistance)
                        End If
                        Dim nCirleCount = 0
                        Dim nXCordLen As Double = (EvaluateToDouble(oCavity.GetCircleDia(nindex)) - EvaluateToDouble(oCavity.GetCircleDia(nindex + 1))) / 2
                        Dim nAdditionalLen As Double = IIf(Math.Round(EvaluateToDouble(oCavity.GetCircleAngle(nindex)), 1) = 90, 0, nXCordLen / Math.Tan(EvaluateToDouble(oCavity.GetCircleAngle(nindex)) * Math.PI / 180))
                        nTotLength = nTotLength + nAdditionalLen
                        Exit For
                    End If

                Next
            End If
            nTotLength = Math.Round(nTotLength, 3)
            ' The drill tip adds half the drill diameter divided by the tangent of the circle
            ' angle, which is 0 when that angle rounds to 90 degrees. For diameter 8 and angle 60
            ' this is 4 / 1.732 = 2.309, so a drill depth of 10 gives 12.309, minus OffsetDistance
            ' for an IsSunCavity cavity.
            Dim nXCordLen1 As Double = EvaluateToDouble(oCavity.GetCircleDia(nPosIndex)) / 2
            Dim nAdditionalLen1 As Double = IIf(Math.Round(EvaluateToDouble(oCavity.GetCircleAngle(nPosIndex)), 1) = 90, 0, nXCordLen1 / Math.Tan(EvaluateToDouble(oCavity.GetCircleAngle(nPosIndex)) * Math.PI / 180))
            nTotLength = EvaluateToDouble(oCavity.GetDrillDepth()) + nAdditionalLen1
            If oCavity.IsSunCavity Then
                nTotLength = nTotLength - EvaluateToDouble(oCavity.OffsetDistance)
            End If
            ' The slot is rejected when it reaches neither deeper than the parent nor wider than
            ' its drill. For drill diameter 10 and length 12.309, a slot of diameter 4, width 5
            ' and depth 3 gives 9 ≤ 10 and 3 ≤ 12.309, so the message is shown and nothing is
            ' written.
            If Not (EvaluateToDouble(TxtSlDepth.Text) > nTotLength Or (EvaluateToDouble(TxtSlwidth.Text) + EvaluateToDouble(TxtSlDia.Text)) > EvaluateToDouble(oCavity.GetDrillDia)) Then

                MsgBox(resManager.GetString("SlotLiesInsideTheCavityIncreaseSlotWidthOrHeight"), MsgBoxStyle.Information, "MDTools")
                Exit Sub
            End If
        End If
        oCavity = Nothing

        ' Diameter is checked before width; both compare diameter plus width against the parent's
        ' largest drill diameter, and the width check here passes False so it does not reset the
        ' width box.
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
        ' Every write below, together with the rebuild, is grouped under one undo entry named by
        ' the localised "EditSlot" string.
        oModelDocExtension.StartRecordingUndoObject()
        ' Only values whose text differs from the loaded Tag are written, so unchanged fields are
        ' not rewritten.
        If TextSFName.Text <> TextSFName.Tag Then
            oSlotData.ComponentID = TextSFName.Text
        End If

        If TxtSlwidth.Text <> TxtSlwidth.Tag Then
            oSlotData.Circle0Angle = TxtSlwidth.Text
        End If
        If TxtSlDepth.Text <> TxtSlDepth.Tag Then
            oSlotData.Circle0Depth = TxtSlDepth.Text
        End If
        If TxtSlDia.Text <> TxtSlDia.Tag Then
            oSlotData.Circle0Dia = TxtSlDia.Text
        End If
        If oSlotRotation <> Option0.Tag Then
            oSlotData.AngleAlpha = oSlotRotation
        End If
        oSlotData.Port1NetName = TextNetName.Text
        If TxtMachiningID.Text <> "" Then
            oSlotData.CavityIDMachining = TxtMachiningID.Text
        End If
        ' Machining rows are written from the grid before Update commits the slot data, and
        ' EditRebuild3 then regenerates the geometry.
        oSlotData.SetMachiningInfoInPart(Me.DataGridView1)
        oSlotData.Update()
        Model.EditRebuild3()
        oModelDocExtension.FinishRecordingUndoObject(resManager.GetString("EditSlot"))
        VESTReadCavityData985.DrawingAnnotations.StoreChangeIdentifier(oApp, oPartDoc, VESTReadCavityData985.DrawingAnnotations.eChangeInPart.EDIT_SLOT_MODIFICATION_WITHOUT_VIEW, False, False, False, False, False, False, False, False)
        ' In a virtual model the undo list is cleared right after recording.
        If IsVirtualModel = True Then
            Model.ClearUndoList()
        End If
        ' The feature is recoloured by the colour index that belongs to its net name, so a changed
        ' net takes effect at once.
        Dim ColorIndex As Integer
        Dim objNetColor As New VESTNetColor985.CNetColor
        objNetColor.GetNetColor(oSlotData.Port1NetName, ColorIndex, oApp, Model)
        Dim objColoring As New VESTColorCavity985.Coloring(oApp, Model, LengthUnit)
        objColoring.ColorAFeature(Model, oSelectedCavity, ColorIndex)
        oSlotData = Nothing
        ' The expanded state is saved so that the next Load restores it; the caption shows ">>"
        ' when the dialog is collapsed.
        If CmdExpend.Text.Trim = ">>" Then
            My.Settings.EditSlotExpandedDialog = False
        Else
            My.Settings.EditSlotExpandedDialog = True
        End If
        My.Settings.Save()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets up the dialog before any slot is read. It numbers the seven rows of the side grid,
    ''' measures the border width, disables the inputs, selects the library path and unit string,
    ''' turns on feature selection filters and pick mode, loads the slot library list and restores
    ''' the expanded layout. All of this except the side-grid numbering and the border measurement
    ''' runs only when the constructor succeeded.
    ''' </summary>
    Private Sub frmEditSlot_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim nColumn As Short
        IsCancel = False
        ' Cross-thread checks are switched off, so calls into controls from a non-UI thread are
        ' not reported as errors.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        Try
            Me.DataGridView2.Columns.Add("Sno", "SNoHT")
            Me.DataGridView2.Rows.Add(7)
            For nColumn = 0 To 6
                Me.DataGridView2.Item(0, nColumn).Value = nColumn
            Next
            Me.DataGridView2.ClearSelection()
        Catch ex As Exception

        End Try

        ' The measured form-width minus client-width is the counterpart of
        ' DesignedDiffBtwnClientSizeAndFormWidth in CmdExpend_Click.
        CurrentDiffBtwnClientSizeAndFormWidth = ChangeValAccToDPI(Me.Width) - ChangeValAccToDPI(ClientSize.Width)

        If isInitialised = True Then

            Me.CmdOK.Enabled = False
            Me.TxtSlDia.Enabled = False
            Me.TxtSlwidth.Enabled = False
            Me.TxtSlDepth.Enabled = False
            Me.TextSFName.Enabled = False
            Me.TxtMachiningID.Enabled = False
            Me.TextNetName.Enabled = False
            Me.FrRotation.Enabled = False
            Me.GroupBoxMachInfo.Enabled = False

            DatabasePath = New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing).LibraryPath

            ' The unit string is passed to CavityAddOns so that library queries return values in
            ' the document's units.
            If LengthUnit = SolidWorks.Interop.swconst.swLengthUnit_e.swINCHES Then
                MDToolsUnitString = "INCH"
            Else
                MDToolsUnitString = "MM"
            End If

            SetFeatureSelectionFilters(oApp)
            oApp.ActiveDoc.SetPickMode()

            SetDialogPosition(Me, oApp, True, False)

            ' The machining grid always starts with seven empty rows, matching the seven numbered
            ' rows of DataGridView2.
            DataGridView1.Rows.Clear()
            DataGridView1.Rows.Add(7)
            DataGridView1.ClearSelection()
            FillSlotListForCavity()

            ' Calling the expand handler with the default ">>" caption widens the form and shows
            ' the machining group.
            If My.Settings.EditSlotExpandedDialog = True Then
                CmdExpend_Click(CmdExpend, New EventArgs)
            End If
            If IsTendsToZero(ChangeValAccToDPI(Me.DataGridView1.Height) - Me.DataGridView1.Height) = False Then
                Me.DataGridView1.BorderStyle = BorderStyle.None
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies a library slot into the dialog: depth (rounded to the depth precision), width,
    ''' diameter and rotation come from the dtSlots row whose SlotIndex matches the item key. That
    ''' slot's machining table is then loaded and the preview redrawn. Any exception leaves the
    ''' controls partly filled, and clearing the selection resets the grid to seven empty rows.
    ''' </summary>
    Private Sub LstBoxSlots_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LstBoxSlots.SelectedIndexChanged
        If LstBoxSlots.SelectedIndex <> -1 Then

            Try
                Dim selectedSlotIndex As Short
                selectedSlotIndex = (CType(LstBoxSlots.SelectedItem, CKeyValuePair)).Key
                Dim drNewRow As DataRow
                Dim nRow As Integer
                For nRow = 0 To dtSlots.Rows.Count - 1
                    drNewRow = dtSlots.Rows(nRow)
                    If selectedSlotIndex = drNewRow("SlotIndex") Then

                        TxtSlDepth.Text = Math.Round(drNewRow("SlotDepth"), nDecimalDepth)

                        TxtSlDepth.Tag = TxtSlDepth.Text
                        TxtSlwidth.Text = drNewRow("SlotWidth")
                        TxtSlDia.Text = drNewRow("SlotDiameter")
                        ' Only oSlotRotation changes here; the Option0 and Option90 buttons are
                        ' not updated.
                        oSlotRotation = drNewRow("SlotRotationAngle")

                        If dtSlotMachiningInfo Is Nothing Then
                            dtSlotMachiningInfo = New DataTable
                        Else
                            dtSlotMachiningInfo.Clear()
                        End If
                        ' The library connection is closed in Finally, so it is released even when
                        ' the query or the grid fill throws.
                        Dim objCavityAddons As New IxmeMex.CavityAddOns(DatabasePath, MDToolsUnitString)
                        Try
                            objCavityAddons.GetSlotsMachiningInfoDataTable(dtSlotMachiningInfo, CType(selectedSlotIndex, Integer))
                            FillSlotMachiningInformation()
                        Finally
                            objCavityAddons.CloseConn()
                        End Try
                        DrawSlotPreviewGraphics(oPointToInsert)
                        Exit For
                    End If
                Next
            Catch ex As Exception
            End Try
        Else
            Me.DataGridView1.Rows.Clear()
            Me.DataGridView1.Rows.Add(7)
            Me.DataGridView1.ClearSelection()
        End If
    End Sub
    ''' <summary>
    ''' Loads dtSlotMachiningInfo into columns 0–3 of the grid as operation, diameter, depth and
    ''' tool name. The grid keeps at least seven rows: 3 records give 7 rows with 4 empty, and 10
    ''' records give 10 rows. Each filled cell's Tag records the loaded value as its baseline.
    ''' </summary>
    Private Sub FillSlotMachiningInformation()
        If dtSlotMachiningInfo IsNot Nothing Then
            If dtSlotMachiningInfo.Rows.Count = 0 Then
                DataGridView1.Rows.Clear()
                DataGridView1.Rows.Add(7)
                DataGridView1.ClearSelection()
                Exit Sub
            End If

            Dim nRow As Integer
            DataGridView1.Rows.Clear()
            DataGridView1.Rows.Add(Math.Max(7, dtSlotMachiningInfo.Rows.Count))
            For nRow = 0 To dtSlotMachiningInfo.Rows.Count - 1
                DataGridView1.Item(0, nRow).Value = dtSlotMachiningInfo.Rows(nRow).Item("MachiningOperation")
                DataGridView1.Item(1, nRow).Value = dtSlotMachiningInfo.Rows(nRow).Item("MachiningDiameter")
                DataGridView1.Item(2, nRow).Value = dtSlotMachiningInfo.Rows(nRow).Item("MachiningDepth")
                DataGridView1.Item(3, nRow).Value = dtSlotMachiningInfo.Rows(nRow).Item("MachiningToolName")

                DataGridView1.Item(0, nRow).Tag = DataGridView1.Item(0, nRow).Value
                DataGridView1.Item(1, nRow).Tag = DataGridView1.Item(1, nRow).Value
                DataGridView1.Item(2, nRow).Tag = DataGridView1.Item(2, nRow).Value
                DataGridView1.Item(3, nRow).Tag = DataGridView1.Item(3, nRow).Value
            Next
        End If

    End Sub
    ''' <summary>
    ''' Reuses dtSlots or creates it, fills it with every distinct library slot, and lists each one
    ''' as a SlotIndex/SlotID pair. An empty result disables the list, and any exception is
    ''' swallowed, leaving the list as it was.
    ''' </summary>
    Private Sub FillSlotListForCavity()
        Dim objCavityAddons As IxmeMex.CavityAddOns
        Try

            If dtSlots IsNot Nothing Then
                dtSlots.Clear()
            Else
                dtSlots = New DataTable
            End If

            objCavityAddons = New IxmeMex.CavityAddOns(DatabasePath, MDToolsUnitString)
            Try
                objCavityAddons.GetAllDistinctSlots(dtSlots)
            Finally
                objCavityAddons.CloseConn()
            End Try
            If dtSlots.Rows.Count > 0 Then
                LstBoxSlots.Items.Clear()
                LstBoxSlots.Enabled = True
                Dim nRow As Integer
                For nRow = 0 To dtSlots.Rows.Count - 1
                    InsertItemInLstBoxSlots(CType(dtSlots.Rows(nRow).Item("SlotIndex"), Integer), dtSlots.Rows(nRow).Item("SlotID"))
                Next
            Else
                LstBoxSlots.Enabled = False
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns the Key of a CKeyValuePair list item as a string.
    ''' </summary>
    Private Function GetKeyFromListItem(ByVal listitem As Object) As String
        Dim oCKeyValPair As New CKeyValuePair

        oCKeyValPair = CType(listitem, CKeyValuePair)
        GetKeyFromListItem = oCKeyValPair.Key
    End Function
    ''' <summary>
    ''' Adds a list item whose Key is the slot index that LstBoxSlots_SelectedIndexChanged matches
    ''' against dtSlots and whose Value is the SlotID.
    ''' </summary>
    Private Sub InsertItemInLstBoxSlots(ByVal oSlotIndex As Integer, ByVal SlotID As String)
        Dim oCKeyValPair As New CKeyValuePair
        oCKeyValPair.Key = oSlotIndex
        oCKeyValPair.Value = SlotID
        LstBoxSlots.Items.Add(oCKeyValPair)
        oCKeyValPair = Nothing
    End Sub

    ''' <summary>
    ''' Records "0" as the rotation, shows the matching picture and redraws the preview; the
    ''' unchecked event of the other button does nothing.
    ''' </summary>
    Private Sub Option0_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option0.CheckedChanged
        If eventSender.Checked Then
            oSlotRotation = "0"
            Me.PictureR0.Visible = True
            Me.PictureR90.Visible = False
            DrawSlotPreviewGraphics(oPointToInsert)
        End If
    End Sub

    Private Sub Option90_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option90.CheckedChanged
        If eventSender.Checked Then
            oSlotRotation = "90"
            Me.PictureR0.Visible = False
            Me.PictureR90.Visible = True
            DrawSlotPreviewGraphics(oPointToInsert)
        End If
    End Sub
    ''' <summary>
    ''' Focusing an identifier box selects its text so that typing replaces it.
    ''' </summary>
    Private Sub TextSFName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TextSFName.Enter
        TextSFName.SelectionLength = Len(TextSFName.Text)
    End Sub
    ''' <summary>
    ''' An empty ID is restored to the loaded value when focus leaves.
    ''' </summary>
    Private Sub TextSFName_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TextSFName.Leave
        If TextSFName.Text = "" Then
            TextSFName.Text = TextSFName.Tag
        End If
    End Sub

    ''' <summary>
    ''' Filters keystrokes using the depth precision; the same limit rounds the minimum depth in
    ''' ValidateSlotDepth.
    ''' </summary>
    Private Sub TxtSlDepth_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtSlDepth.KeyPress
        ProcessTextBoxForNumericValueNew(CType(sender, System.Windows.Forms.TextBox), e, nDecimalDepth, False)
    End Sub

    Private Sub TxtSlDepth_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxtSlDepth.Leave
        If TxtSlDepth.Text = "" Then
            TxtSlDepth.Text = TxtSlDepth.Tag
        End If
    End Sub
    Private Sub TxtSlDepth_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxtSlDepth.TextChanged
        ValidateNumericData(TxtSlDepth)
    End Sub
    Private Sub TxtSlDepth_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxtSlDepth.Enter
        TxtSlDepth.SelectionLength = Len(TxtSlDepth.Text)
    End Sub


    ''' <summary>
    ''' Validation is skipped when focus is moving to Cancel, so the user can always close. A
    ''' failing depth sets Cancel, which keeps focus in the box; ValidateSlotDepth has already
    ''' restored the Tag value.
    ''' </summary>
    Private Sub TxtSlDepth_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles TxtSlDepth.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        eventArgs.Cancel = Cancel
        If Not Me.ActiveControl Is CmdCancel Then
            If ValidateSlotDepth(Me.TxtSlDepth.Text) = False Then
                eventArgs.Cancel = True
                Exit Sub
            Else
                DrawSlotPreviewGraphics(oPointToInsert)
            End If
        End If
    End Sub

    Private Sub TxtSlDia_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxtSlDia.TextChanged
        ValidateNumericData(TxtSlDia)
    End Sub

    Private Sub TxtSlDia_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxtSlDia.Enter
        TxtSlDia.SelectionLength = Len(TxtSlDia.Text)
    End Sub

    Private Sub TxtSlDia_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxtSlDia.Leave
        If TxtSlDia.Text = "" Then
            TxtSlDia.Text = TxtSlDia.Tag
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as depth: on success the preview is redrawn with the new diameter, and on
    ''' failure focus stays in the box.
    ''' </summary>
    Private Sub TxtSlDia_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles TxtSlDia.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        eventArgs.Cancel = Cancel
        If Not Me.ActiveControl Is CmdCancel Then
            If Not ValidateSlotDia(Me.TxtSlDia.Text) Then
                eventArgs.Cancel = True
                Exit Sub
            Else
                DrawSlotPreviewGraphics(oPointToInsert)
            End If
        End If

    End Sub

    Private Sub TxtSlwidth_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxtSlwidth.Enter
        TxtSlwidth.SelectionLength = Len(TxtSlwidth.Text)
    End Sub

    Private Sub TxtSlwidth_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxtSlwidth.Leave
        If TxtSlwidth.Text = "" Then
            TxtSlwidth.Text = TxtSlwidth.Tag
        End If
    End Sub

    Private Sub TxtSlwidth_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxtSlwidth.TextChanged
        ValidateNumericData(TxtSlwidth)
    End Sub

    ''' <summary>
    ''' Passes True so that a failing sum restores the width box from its Tag.
    ''' </summary>
    Private Sub TxtSlwidth_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles TxtSlwidth.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        eventArgs.Cancel = Cancel
        If Not Me.ActiveControl Is CmdCancel Then
            If ValidateSlotWidth(Me.TxtSlwidth.Text, True) = False Then
                eventArgs.Cancel = True
                Exit Sub
            Else
                DrawSlotPreviewGraphics(oPointToInsert)
            End If
        End If
    End Sub

    ''' <summary>
    ''' SolidWorks raises this for every new selection in the part. It is forwarded only while
    ''' chkCavity is checked, so selections made at other times do not reload the dialog. The
    ''' returned Nothing becomes 0 as an Integer.
    ''' </summary>
    Private Function oPartDoc_NewSelectionNotify() As Integer Handles oPartDoc.NewSelectionNotify
        If chkCavity.CheckState = CheckState.Checked Then
            chkCavity_CheckStateChanged()
        End If
        Return Nothing
    End Function

    Private Sub TxtMachiningID_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtMachiningID.Enter
        TxtMachiningID.SelectionLength = Len(TxtMachiningID.Text)
    End Sub

    Private Sub TxtMachiningID_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtMachiningID.Leave
        If TxtMachiningID.Text = "" Then
            TxtMachiningID.Text = TxtMachiningID.Tag
        End If
    End Sub
    ''' <summary>
    ''' Tears down in order. It removes the coordinate-system graphics, pumps pending events with
    ''' IsCancel set, returns focus to SolidWorks, restores the selection filters and clears the
    ''' selection. It then drops the COM references and empties the singleton so GetInstance can
    ''' build a new dialog. Because resManager is also cleared, SetResourceManager must be called
    ''' again before the next construction. If anything throws, the singleton is still reset.
    ''' </summary>
    Private Sub frmEditSlot_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            oCoordinateSystem.CleanUP()
            oCoordinateSystem = Nothing
        Catch ex As Exception

        End Try

        Try
            IsCancel = True
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
            If oApp IsNot Nothing Then
                SetForegroundWindow(oApp.Frame.GetHwnd)
                If (oApp.ActiveDoc IsNot Nothing) Then
                    ResetSelectionFilters(oApp)
                End If
            End If
            If Model IsNot Nothing Then
                Model.ClearSelection2(True)
            End If
            swSelMgr = Nothing
            oSelectedCavity = Nothing
            Model = Nothing
            oApp = Nothing
            oModelDocExtension = Nothing
            oPartDoc = Nothing
            resManager = Nothing
            myInstance.Dispose()
            myInstance = Nothing

            Me.Dispose()
            GC.Collect()
        Catch Ex As Exception
            myInstance = Nothing
            GC.Collect()
        End Try

    End Sub
    ''' <summary>
    ''' Acts on the key code that From_KeyDown stored: Return clicks OK, Tab moves focus (backwards
    ''' when Shift was held), and Escape clicks Cancel.
    ''' </summary>
    Private Sub From_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If KeyPressKeyCode = System.Windows.Forms.Keys.Return Then
            e.Handled = True
            Me.CmdOK.PerformClick()
        ElseIf KeyPressKeyCode = Keys.Tab Then
            ProcessTabKey(notShift)
            e.Handled = True

        ElseIf KeyPressKeyCode = System.Windows.Forms.Keys.Escape Then
            e.Handled = True
            Me.CmdCancel.PerformClick()
        End If
    End Sub
    Private Sub From_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        KeyPressKeyCode = e.KeyCode
        notShift = Not e.Shift
    End Sub
    Private Sub frmEditSlot_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Checking chkCavity discards the current feature, so OK reports that no slot is selected
    ''' until a new one is picked.
    ''' </summary>
    Private Sub chkCavity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCavity.CheckedChanged
        If chkCavity.Checked = True Then
            oSelectedCavity = Nothing

        End If
    End Sub

    Private Sub TxtMachiningID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtMachiningID.TextChanged

    End Sub

    Private Sub lblMachiningID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblMachiningID.Click

    End Sub

    ''' <summary>
    ''' Toggles between the collapsed width 350 and the expanded width 685, both DPI-scaled and
    ''' corrected for border size. If the measured border difference exceeds the scaled designed
    ''' value of 6 by 10, expanding gives 685 scaled plus 10. The machining group is visible only
    ''' when expanded.
    ''' </summary>
    Private Sub CmdExpend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdExpend.Click
        If CmdExpend.Text.Trim = ">>" Then
            Me.Width = ChangeValAccToDPI(685) + (CurrentDiffBtwnClientSizeAndFormWidth - ChangeValAccToDPI(DesignedDiffBtwnClientSizeAndFormWidth))
            CmdExpend.Text = "<<"
            Me.GroupBoxMachInfo.Visible = True
        Else
            Me.Width = ChangeValAccToDPI(350) + (CurrentDiffBtwnClientSizeAndFormWidth - ChangeValAccToDPI(DesignedDiffBtwnClientSizeAndFormWidth))
            CmdExpend.Text = ">>"
            Me.GroupBoxMachInfo.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Must be called before GetInstance, because the constructor and the messages use this shared
    ''' manager and FormClosed clears it.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Redraws the temporary slot graphics at the given centre. It exits without drawing while
    ''' diameter or width is not positive, or while the centre or parent cavity is missing. Any
    ''' previous graphics are removed first, so only one preview exists at a time. Drawing errors
    ''' are swallowed.
    ''' </summary>
    Public Sub DrawSlotPreviewGraphics(ByVal oPointToInsert As SolidWorks.Interop.sldworks.MathPoint)
        Dim nSlotDepth As Double
        If EvaluateToDouble(TxtSlDia.Text) <= 0 Then
            Exit Sub
        End If
        If EvaluateToDouble(TxtSlwidth.Text) <= 0 Then
            Exit Sub
        End If
        If oPointToInsert Is Nothing Then
            Exit Sub
        End If
        If pCavityData Is Nothing Then
            Exit Sub
        End If
        ' The parent cavity face is fetched once and kept for later redraws.
        If oFaceToInsert Is Nothing Then
            pCavityData.GetCavityFace(oFaceToInsert)
        End If
        nSlotDepth = EvaluateToDouble(TxtSlDepth.Text)
        ' A zero depth is drawn as a small default: 0.01 in inches or 0.254 in millimetres, the
        ' same physical length.
        If nSlotDepth = 0 Then
            If LengthUnit = SolidWorks.Interop.swconst.swLengthUnit_e.swINCHES Then
                nSlotDepth = 0.01
            Else
                nSlotDepth = 0.254
            End If
        End If

        Try
            If oSlotGraphics IsNot Nothing Then
                oSlotGraphics.CleanUP()
            End If
        Catch ex As Exception
        Finally
            oSlotGraphics = Nothing
            UpdatedSolidworksGraphicRedraw(Model)
        End Try
        Try
            oSlotGraphics = New VESTCavityGraphics985.CreateGraphics(oApp, oPartDoc, LengthUnit)
            ' Rotation is passed as 0 or 90 from the option buttons, and the parent cavity's
            ' AngleAlpha and AngleBeta orient the preview.
            oSlotGraphics.CreateSlotGraphics(EvaluateToDouble(TxtSlDia.Text), nSlotDepth, EvaluateToDouble(TxtSlwidth.Text), IIf(Option0.Checked, 0, 90), pCavityData.AngleAlpha, pCavityData.AngleBeta, oPointToInsert, oFaceToInsert, False)

        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtNet_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextNetName.Leave
        If Not (objPopup Is Nothing) Then
            objPopup.Close()
            objPopup = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Opens a fresh net-picker popup just below the net box, replacing any open one. The offsets
    ''' are kept in LocOffsetX and LocOffsetY so that Form_LocationChanged can keep the popup
    ''' attached when the dialog moves.
    ''' </summary>
    Private Sub TxtNetName_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextNetName.MouseClick
        If Not (objPopup Is Nothing) Then
            objPopup.Close()
            objPopup = Nothing
        End If
        frmPopup.SetResourceManager(resManager)
        objPopup = New frmPopup(oApp, oPartDoc)
        LocOffsetX = (sender.Left + 7)
        LocOffsetY = (sender.Top + SystemInformation.CaptionHeight + Me.TextNetName.Height + 8)
        objPopup.Left = Me.Left + LocOffsetX
        objPopup.Top = Me.Top + LocOffsetY
        objPopup.Show(Me)
        Me.Focus()
    End Sub

    ''' <summary>
    ''' A left click on an empty part of the form closes the popup; clicks on child controls do not.
    ''' </summary>
    Private Sub Form_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick

        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            If Me.GetChildAtPoint(e.Location) Is Nothing Then
                If Not objPopup Is Nothing Then
                    objPopup.Close()
                    objPopup = Nothing
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' A chosen net is applied only when it is not empty and the net box has focus.
    ''' </summary>
    Private Sub NetSelected(ByVal NewNet As String) Handles objPopup.NetSelected
        Me.Focus()
        If NewNet <> String.Empty Then
            If Me.TextNetName.Focused Then
                Me.TextNetName.Text = NewNet
            End If
        End If
    End Sub

    Dim LocOffsetX As Integer
    Dim LocOffsetY As Integer


    Private Sub Form_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        'move the popup also
        Try
            If objPopup IsNot Nothing Then
                Try
                    objPopup.Left = Me.Left + LocOffsetX
                    objPopup.Top = Me.Top + LocOffsetY
                Catch
                End Try
            End If
        Catch
        End Try
    End Sub

    Private Sub txtNet1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextNetName.KeyDown
        If Not (objPopup Is Nothing) Then
            objPopup.Close()
            objPopup = Nothing
        End If
    End Sub


    Private Function ChangeValAccToDPI(ByVal InpVal As Double) As Double
        Return VESTReadCavityData985.Extensions.classes.CavityData.ChangeDimValueAccordingToDPI(InpVal, Me)
    End Function

    ''' <summary>
    ''' Empty input returns the default False. Otherwise the result comes from the
    ''' diameter-plus-width check using the current width text; on failure the diameter box is
    ''' restored from its Tag and the width box is left unchanged.
    ''' </summary>
    Private Function ValidateSlotDia(ByVal SlotDia As String) As Boolean
        If SlotDia.Trim = "" Then Exit Function
        If ValidateSlotWidth(EvaluateToDouble(TxtSlwidth.Text), False) = False Then
            Me.TxtSlDia.Text = TxtSlDia.Tag
            Exit Function
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' The check applies only when a parent cavity is known and its type is not "DH". Diameter plus
    ''' width must not exceed GetMaxDrillDia: with a maximum of 12, diameter 5 and width 8 give 13,
    ''' which is rejected. The width box is reset only when IsWidthTextBox is True. Empty input
    ''' returns the default False.
    ''' </summary>
    Private Function ValidateSlotWidth(ByVal strSlotWidth As String, Optional ByVal IsWidthTextBox As Boolean = True) As Boolean
        Dim nSlotWid As Double
        If strSlotWidth.Trim = "" Then Exit Function
        If pCavityData IsNot Nothing AndAlso pCavityData.CavityType.ToUpperInvariant <> "DH".ToUpperInvariant Then
            nSlotWid = EvaluateToDouble(strSlotWidth)
            If pCavityData IsNot Nothing Then

                If EvaluateToDouble(Me.TxtSlDia.Text) + nSlotWid > GetMaxDrillDia(pCavityData) Then
                    MsgBox("Sum of Slot diameter and Slot width can't be greater than " & EvaluateToDouble(GetMaxDrillDia(pCavityData)) & ".", MsgBoxStyle.OkOnly, "MDTools")
                    If IsWidthTextBox Then
                        TxtSlwidth.Text = TxtSlwidth.Tag
                    End If


                    Return False
                End If
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Rejects a depth below the parent cavity's minimum drill depth, rounded to the depth
    ''' precision. A minimum of 4.253 at two decimals becomes 4.25, so a depth of 4 is rejected and
    ''' the box is restored from its Tag. Without a parent cavity, any non-empty depth passes, and
    ''' empty input returns False.
    ''' </summary>
    Private Function ValidateSlotDepth(ByVal strSlotDepth As String) As Boolean
        Dim nSlotDepth, minCavDepth As Double
        If strSlotDepth.Trim = "" Then Exit Function
        If True Then
            nSlotDepth = EvaluateToDouble(strSlotDepth)
            If pCavityData IsNot Nothing Then
                minCavDepth = Math.Round(GetCavityMinDrillDepth(pCavityData, nDecimalDepth), nDecimalDepth)
                If nSlotDepth < minCavDepth Then
                    MsgBox("Slot depth can't be less than " & minCavDepth & ".", MsgBoxStyle.OkOnly, "MDTools")
                    TxtSlDepth.Text = TxtSlDepth.Tag
                    Return False
                End If
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' When DPI scaling changes the grid height, the machining grid loses its border and the side
    ''' grid moves up one pixel to stay aligned with it.
    ''' </summary>
    Private Sub frmEditSlot_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If IsTendsToZero(ChangeValAccToDPI(Me.DataGridView1.Height) - Me.DataGridView1.Height) = False Then
            Me.DataGridView1.BorderStyle = BorderStyle.None
            Me.DataGridView2.Location = New Drawing.Point(Me.DataGridView2.Location.X, Me.DataGridView2.Location.Y - 1)
        End If
    End Sub

    ''' <summary>
    ''' Keystrokes for which IntFeild_onkeyPress returns True are discarded.
    ''' </summary>
    Private Sub TextSFName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextSFName.KeyPress
        If IntFeild_onkeyPress((e.KeyChar), Me.TextSFName) = True Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' At or above the high scale factor, the side grid is repositioned from its design location
    ''' (10, 34) scaled by each axis's DPI ratio; at a scale of 1.5 that gives (15, 51). Any failure
    ''' leaves the layout unchanged.
    ''' </summary>
    Private Sub frmEditSlot_Layout(sender As Object, e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        Try
            Dim g As Graphics = Me.CreateGraphics()


            Dim scaleX As Single = g.DpiX / VESTReadCavityData985._4kUtils.StandardDpi
            Dim zoomFactorX = g.DpiX
            Dim zoomFactorY = g.DpiY

            Dim scaleXNew As Single = ((zoomFactorX / VESTReadCavityData985._4kUtils.StandardDpi))
            Dim scaleYNew As Single = ((zoomFactorY / VESTReadCavityData985._4kUtils.StandardDpi))

            Dim xDefaultLoc As Integer = 10
            Dim yDefaultLoc As Integer = 34

            g.Dispose()

            If scaleX >= VESTReadCavityData985._4kUtils.HighScaleFactor Then
                Dim locX As Integer
                Dim locY As Integer
                locX = (xDefaultLoc * scaleXNew)
                locY = (yDefaultLoc * scaleYNew)
                Me.DataGridView2.Location = New Drawing.Point(locX, locY)
            End If

        Catch ex As Exception

        End Try
    End Sub

End Class
