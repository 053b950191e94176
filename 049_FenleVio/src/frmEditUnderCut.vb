' Provides the dialog that edits an existing undercut feature in a SolidWorks part. The user picks
' an undercut face or feature, or the caller passes one in. UnderCutdata reads the undercut and
' CavityData reads its parent cavity. The current dimensions are held as strings in the TextUC*
' fields, which every handler shares. The dialog fills the port and linked-undercut lists and
' draws two previews: a 2D cross-section in a hosted control and temporary 3D graphics in the
' model. Edits arrive through the cross-section control's events, the rotation and port combos and
' the linked-undercut list, and each edit revalidates and redraws. OK validates everything, writes
' the values back inside one undo record, rebuilds and recolours the feature, then closes the
' form, and FormClosed releases every model reference and the single shared instance.
Option Strict Off
Option Explicit On

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTReadCavityData985.DrawingAnnotations
Imports VESTReadCavityData985.Extensions.classes
Imports VESTReadCavityData985.Variables
Imports FenleVio.PopupTemplateSelection
Imports FenleVio.Variables_functions
Imports VelviNex
Imports VestLocalization
Imports FenleVio.CommonFunctions
Imports VESTReadCavityData985
Imports IxmeMex
Imports VESTVirtualFeature985
Imports RalvoDor

Public Class frmEditUnderCut
    Private unhookRequired As Boolean = True
    Private isKeyPressed As Boolean = False
    Private isKeyDown As Boolean = True
    ''' <summary>
    ''' Set only when the constructor received a non-null application and a part document. ShowForm
    ''' and the Load setup do nothing while it is False.
    ''' </summary>
    Private isInitialised As Boolean = False
    ''' <summary>
    ''' Data of the parent cavity that the undercut belongs to. Port, depth and diameter checks and
    ''' both previews read their geometry from it, so it must be filled before any of them run.
    ''' </summary>
    Private oCavData As VESTReadCavityData985.Extensions.classes.CavityData
    ''' <summary>
    ''' Created in the constructor, displayed at the parent cavity centre while the dialog is open,
    ''' and cleaned up in FormClosed.
    ''' </summary>
    Private oCoordinateSystem As VESTCavityGraphics985.CoordinateSystem
    ''' <summary>
    ''' Temporary 3D preview of the undercut. DrawUndercutPreview cleans it up and rebuilds it on
    ''' every redraw, and both OK and FormClosed clean it up.
    ''' </summary>
    Private oUCGraphics As VESTCavityGraphics985.CreateGraphics


    ''' <summary>
    ''' Rotation angle kept as text. The rotation combo handler sets it, concentric validation and a
    ''' linked-undercut pick reset it to 0, and the preview and OK convert it with CDbl.
    ''' </summary>
    Private oSlotRotation As String
    ''' <summary>
    ''' While True, CmbPort_SelectedIndexChanged ignores programmatic selections and selection
    ''' processing only switches the selection filter off. Cancel, close and OK raise it.
    ''' </summary>
    Private IsCancel As Boolean
    ''' <summary>
    ''' The undercut feature being edited. chkCavity_CheckedChanged clears it whenever the pick
    ''' checkbox becomes checked.
    ''' </summary>
    Private oSelectedCavity As Feature
    ''' <summary>
    ''' Reads and writes the edited undercut's parameters (depth, radius, height, offset, alpha,
    ''' IDs, machining info) and applies them with Update.
    ''' </summary>
    Private oUnderCutData As UnderCutdata
    Private oApp As SldWorks
    Private Model As ModelDoc2
    Private swSelMgr As SelectionMgr
    Private oModelDocExtension As ModelDocExtension
    Private LengthUnit As swLengthUnit_e
    ''' <summary>
    ''' Holds the only open dialog. GetInstance refuses to build a second one until FormClosed sets
    ''' this back to Nothing.
    ''' </summary>
    Private Shared myInstance As frmEditUnderCut
    Private FAccessCode As String
    ''' <summary>
    ''' Number of the last port whose diameter is empty or "0", or 0 when there is none. The port
    ''' combo skips that port, so indexes after it are shifted by one.
    ''' </summary>
    Private BottomPortNumber As Short
    ''' <summary>
    ''' Declared WithEvents so that NewSelectionNotify from the active part drives the pick step
    ''' while the checkbox is checked.
    ''' </summary>
    Private WithEvents oPartDoc As PartDoc
    ''' <summary>
    ''' Shared localisation source used already by the constructor. FormClosed clears it, so
    ''' SetResourceManager must be called again before the next GetInstance.
    ''' </summary>
    Private Shared resManager As ResManager
    ''' <summary>
    ''' True when the document is in virtual mode. The parent cavity is then found through a stored
    ''' feature-ID attribute, and the undo list is cleared after OK.
    ''' </summary>
    Private IsVirtual As Boolean = False
    ''' <summary>
    ''' Hosted cross-section control. Its dimension boxes are the editing surface that
    ''' UpdateUndercutValue and the focus handler read back into the TextUC* fields.
    ''' </summary>
    Private WithEvents cavityXSectionControl As CavityXSectionControl985.CavityXSectionControl
    ''' <summary>
    ''' Rebuilt in ValidateUnderCutDepth from the parent cavity to look up step depths and the
    ''' cavity height.
    ''' </summary>
    Private WithEvents cavityGeometry As CavityXSectionControl985.CavityGeometry

    ''' <summary>
    ''' Current undercut values as text in document units. The *Tag copies keep the values as first
    ''' read, so that OK can tell which values changed. For a sun cavity, TextUCDepth is measured
    ''' from the LS circle.
    ''' </summary>
    Private TextUCDia, TextUCDepth, TextUCDepthTag, TextUCHeight, TextUCOffset, TextUCOffsetTag As String
    ''' <summary>
    ''' Concentric state as last reported by the cross-section control. A missing or blank value
    ''' means not concentric.
    ''' </summary>
    Private ChkIsConcentric As Boolean
    ''' <summary>
    ''' Cleared while a linked-undercut pick writes the port combo, so that the port handler does
    ''' not overwrite the depth and height just copied from the library row.
    ''' </summary>
    Private IsUpdatePortNumber As Boolean = True
    ''' <summary>
    ''' Undercuts attached to the parent cavity, gathered once per read. It is reused by the
    ''' cross-section drawing and the same-port overlap check.
    ''' </summary>
    Private UCAttachedWithThisCavity As Collection
    ''' <summary>
    ''' OriginalUCPortOverlapping becomes -1 when the undercut already overlapped the dead area at
    ''' load, which relaxes that check. OriginalUCPortIndex is the port touched at load, where -1
    ''' means the dead area.
    ''' </summary>
    Private OriginalUCPortOverlapping As Short = 0, OriginalUCPortIndex As Short = -1
    Private OFeatu As Feature

    ''' <summary>
    ''' Parent cavity centre in model space, the anchor that every DrawUndercutPreview call
    ''' receives.
    ''' </summary>
    Private ParentCavCP As MathPoint
    ''' <summary>
    ''' Axis and face are fetched lazily by DrawUndercutPreview. The face is reset after each draw,
    ''' so it is fetched fresh every time.
    ''' </summary>
    Private oCavityAxis As MathVector
    Private oCavityFace As Face
    ''' <summary>
    ''' Net of the port that the edited undercut touches, computed in OK and used for Port1NetName
    ''' and the colour.
    ''' </summary>
    Private NetName As String

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e, Optional ByRef oFeature As Feature = Nothing)
        ' resManager must already be set through SetResourceManager, because the localisation
        ' calls below use it immediately after InitializeComponent.
        MyBase.New()

        InitializeComponent()
        resManager.UpdateFromResourceFile(Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Controls, ToolTip1)

        ' Both arguments must be set and the document must be a part. Otherwise nothing is stored
        ' and isInitialised stays False, so the form never attaches to the model.
        If Not Value Is Nothing And Not oDocument Is Nothing Then
            If oDocument.GetType = swDocumentTypes_e.swDocPART Then
                oApp = Value
                Model = oDocument
                swSelMgr = Model.SelectionManager
                ' The event source is taken from the active document rather than from oDocument,
                ' so selection notifications come from whatever part is active.
                oPartDoc = oApp.ActiveDoc
                OFeatu = oFeature

                oModelDocExtension = Model.Extension
                LengthUnit = nLengthUnit
                Me.isInitialised = True

                oCoordinateSystem = New VESTCavityGraphics985.CoordinateSystem(oApp, oPartDoc)

                Dim oLayout As LayoutVariables = New LayoutVariables(oApp, oPartDoc)
                ' Reads the document's location and depth precision into the shared precision
                ' variables.
                nDecimalLocation = oLayout.GetCurrentPrecision(oApp, oPartDoc, PrecisionType.eLOCATION_BEAD)
                nDecimalDepth = oLayout.GetCurrentPrecision(oApp, oPartDoc, PrecisionType.eDEPTH)


                'Find if current document is virtual.
                'We use this variable in code instead of IsVirtual function.
                IsVirtual = VESTReadCavityData985.Extensions.classes.LayoutVariables.IsVirtualMode(oApp, Model, False)
            End If
        End If
    End Sub

#Region "Public interface"
    ''' <summary>
    ''' Creates the dialog only when none is open. Otherwise it returns Nothing, and the caller must
    ''' check for that instead of showing the existing form.
    ''' </summary>
    Public Shared Function GetInstance(ByVal Value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e, Optional ByRef oFeat As Feature = Nothing) As frmEditUnderCut
        If myInstance Is Nothing Then
            myInstance = New frmEditUnderCut(Value, oDocument, nLengthUnit, oFeat)
            Return myInstance
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Shows the dialog modeless, owned by the main SolidWorks frame window. A cavity passed in is
    ''' processed at once, which skips the interactive pick. Show raises Load first, so Load's reset
    ''' runs before this assignment.
    ''' </summary>
    Public Sub ShowForm(Optional ByVal oCavity As Feature = Nothing)
        Dim Window As System.Windows.Forms.IWin32Window = Nothing
        If Me.isInitialised Then
            ' Construct the window object of the parent (SW).
            Window = New SolidWorksWindow(CLng(oApp.Frame.GetHwnd()))

            ' Show form owned by the SW main window
            Show(Window)

            If Not oCavity Is Nothing Then
                oSelectedCavity = oCavity
                ProcessSelectedCavity()
            End If

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Loads the undercut in oSelectedCavity into the dialog. The steps are: validate it as an
    ''' undercut; find its parent cavity in oCavData; copy depth, diameter, height, offset,
    ''' rotation, IDs and machining info into the fields; work out the port it touches; then draw
    ''' both previews. The order matters because the port list, overlap check and previews all read
    ''' oCavData and the TextUC* values set before them.
    ''' </summary>
    Private Sub ProcessSelectedCavity()
        Dim oSketch As Sketch = Nothing
        Dim swFeature, oFeature, oParentCavityFeat As Feature
        Dim oUtil1 As VESTReadCavityData985.Extensions.classes.Utility = New VESTReadCavityData985.Extensions.classes.Utility

        If Not oSelectedCavity Is Nothing Then
            ' And binds tighter than Or, so each type-name test is paired with its own null test.
            ' Only RevCut and BaseBody features are considered.
            If oSelectedCavity.GetTypeName = "RevCut" And Not oSelectedCavity Is Nothing Or oSelectedCavity.GetTypeName = "BaseBody" And Not oSelectedCavity Is Nothing Then
                oUnderCutData = New UnderCutdata(oApp, oSelectedCavity, Model, LengthUnit)
                ' A read failure means the feature is not an undercut and a message is shown. A
                ' built-in cavity reads successfully but is left silently, because it is handled
                ' as another cavity type.
                If oUnderCutData.PrepareCavityForRead Then
                    If oUnderCutData.IsBulitInCavity Then
                        Err.Clear()
                        Exit Sub 'Do not display any message.It is treated as another type of cavity.
                    End If
                Else
                    MsgBox(resManager.GetString("SelectedCavityIsNotAnUndercutSelectAnUndercut"), MsgBoxStyle.Information, "MDTools")
                    Err.Clear()
                    Exit Sub
                End If
                ' UCaseN makes the type check case-insensitive, so "Undercut" and "UNDERCUT" both
                ' pass.
                If UCaseN(oUnderCutData.CavityType) <> "UNDERCUT" Then
                    MsgBox(resManager.GetString("SelectedCavityIsNotAnUndercutSelectAnUndercut"), MsgBoxStyle.Information, "MDTools")
                    Err.Clear()
                    Exit Sub
                End If

                ' The shared parent offset is reset to 0 on every path here, so depths are shown
                ' and written back unshifted.
                dParentCavityOffset = 0
                If IsVirtual Then
                    ' In virtual mode the parent's feature ID is stored as an attribute string on
                    ' the undercut. GetFeature returns Nothing for an empty ID, and oCavData is
                    ' then not filled on this path.
                    Dim lngPDMID As String = CommonFunctions.GetStoredVirtualCavAttribute(oApp, oApp.ActiveDoc, oSelectedCavity, "VirtualParentFeatureID")
                    Dim ofeat As Feature = GetFeature(lngPDMID, oPartDoc)
                    If Not ofeat Is Nothing Then
                        oCavData = New VESTReadCavityData985.Extensions.classes.CavityData(oApp, ofeat, Model, LengthUnit)
                        If oCavData.PrepareCavityForRead Then
                            dParentCavityOffset = 0
                            ShowCoordinateSystematCavityCenter(oApp, oCavData, oCoordinateSystem)
                        End If
                    End If
                Else
                    ' The parent cavity is found by walking the parents of the undercut's
                    ' selection sketch. It is a profile feature whose first sub-feature is an
                    ' attribute named starting with "Cavity-ID", and that sketch is resolved back
                    ' to the cavity feature.
                    If oUnderCutData.GetSelectionSketch(oSketch) Then
                        swFeature = CType(oSketch, Feature)
                        Dim oArray As Object = swFeature.GetParents()
                        If Not (IsNothing(oArray)) Then
                            ' GetParents returns a variant array, so LBound and UBound are used
                            ' instead of assuming a zero base.
                            For intCount As Short = LBound(oArray) To UBound(oArray)
                                swFeature = CType(oArray(intCount), Feature)
                                If swFeature.GetTypeName() = "ProfileFeature" Then
                                    oFeature = CType(swFeature.GetFirstSubFeature(), Feature)
                                    If Not (oFeature Is Nothing) Then
                                        If oFeature.GetTypeName() = "Attribute" Then
                                            If Strings.Left(oFeature.Name, 9) = "Cavity-ID" Then
                                                oParentCavityFeat = oUnderCutData.GetCavityFromSelectionSketch(CType(swFeature.GetSpecificFeature2, Sketch))
                                                If Not oParentCavityFeat Is Nothing Then
                                                    oCavData = New VESTReadCavityData985.Extensions.classes.CavityData(oApp, oParentCavityFeat, Model, LengthUnit)
                                                    If oCavData.PrepareCavityForRead Then
                                                        dParentCavityOffset = 0
                                                        ShowCoordinateSystematCavityCenter(oApp, oCavData, oCoordinateSystem)
                                                    End If
                                                End If
                                            End If
                                        End If
                                        oFeature = Nothing
                                    End If
                                End If
                            Next
                        End If
                    End If
                    ' Fallback when the sketch walk finds no parent: the cavity is looked up by
                    ' the parent cavity GUID stored on the undercut.
                    If oParentCavityFeat Is Nothing Then
                        Dim lv As LayoutVariables = New LayoutVariables
                        oCavData = lv.GetCavityDataWithGUID(oApp, Model, oUnderCutData.ParentCavityID)
                        If oCavData.PrepareCavityForRead Then
                            dParentCavityOffset = 0
                            ShowCoordinateSystematCavityCenter(oApp, oCavData, oCoordinateSystem)

                        End If
                    End If
                End If

                oSketch = Nothing
                swFeature = Nothing
                oParentCavityFeat = Nothing

                ' With Option Strict Off the sum is stored as text. With the offset at 0 this is
                ' simply the stored circle depth.
                TextUCDepth = (oUnderCutData.Circle0Depth) + dParentCavityOffset


                TextUCDepthTag = TextUCDepth
                ' Circle0Dia holds a radius, so the field shows double the value. For example, a
                ' stored 2.5 becomes 5, and OK halves the field back.
                TextUCDia = GetRoundedOffDia(CDbl(oUnderCutData.Circle0Dia) * 2)
                ' The undercut height is kept in the Circle0Angle parameter and is shown rounded.
                TextUCHeight = GetRoundedOffDia(Variables_functions.EvaluateToDouble(oUnderCutData.Circle0Angle))
                ' An offset expression that cannot be evaluated is treated as "0", which makes the
                ' undercut appear concentric below.
                Try
                    TextUCOffset = Variables_functions.EvaluateToDouble(oUnderCutData.OffsetDistance)

                Catch ex As Exception
                    TextUCOffset = "0"
                End Try
                TextUCOffset = GetRoundedOffDia(TextUCOffset)
                TextUCOffsetTag = TextUCOffset
                ' Machining rows come from the undercut feature itself, not from the parent
                ' cavity.
                Dim oCavDataTemp As CavityData = New CavityData(oApp, oSelectedCavity, Model, LengthUnit)
                Variables_functions.GetMachinInfoFromPart(oCavDataTemp, DataGridView1)
                oCavDataTemp = Nothing

                ' Alpha is shown to 3 decimals. On apparent faces E and F a face correction is
                ' subtracted here and added back in OK. For example, if the correction were 90, a
                ' stored 100 would show as 10 and be saved again as 100.
                Dim dAlpha As Double = Math.Round(CDbl(oUnderCutData.AngleAlpha), 3)
                If oCavData.ApparentFaceLocation = "E" Or oCavData.ApparentFaceLocation = "F" Then
                    dAlpha = dAlpha - CommonFunctions.GetAlphaAngleCorrectonValue(oCavData)
                End If
                cmbRotationAngle.Text = dAlpha
                ' An offset that rounds to 0 at 4 decimals counts as concentric. This includes the
                ' 0.00001 that OK stores for concentric undercuts, so orientation editing is
                ' switched off for them.
                If Math.Round(EvaluateToDouble(TextUCOffset), 4) = 0 Then
                    ChkIsConcentric = True
                    EnableDIsableOrientationControl(False)
                End If

                ' For a sun cavity the depth is shown relative to the LS circle. For example, a
                ' stored 12 with an LS circle depth of 5 shows 7, and later code adds the LS depth
                ' back before geometry lookups.
                If oCavData.IsSunCavity Then
                    TextUCDepth = TextUCDepth - oCavData.GetCircleDepth(oCavData.LSCircleNumber)
                    TextUCDepthTag = TextUCDepth
                End If

                ' Tag keeps the name as read, so OK only checks for duplicates and renames when
                ' the text differs from it.
                SFName.Tag = oUnderCutData.ComponentID
                SFName.Text = SFName.Tag

                TxtMachiningID.Tag = oUnderCutData.CavityIDMachining
                TxtMachiningID.Text = TxtMachiningID.Tag

                ' The port list needs oCavData and the TextUC* depth and height already set,
                ' because it locates the port the undercut touches.
                Me.GetPortDataExcludingBottom()
                SetUnitMultiplier(oApp, Model)

                Dim dCavDepth As Double
                dCavDepth = EvaluateToDouble(TextUCDepth)
                If oCavData.IsSunCavity Then dCavDepth = dCavDepth + oCavData.GetCircleDepth(oCavData.LSCircleNumber)
                ' An undercut that already overlaps the dead area at load is marked with -1, so
                ' ValidateUCOverlappingAndMoving does not reject it for that reason alone.
                If ValidateUCOverlapingWithDeadArea(OriginalUCPortIndex, oCavData, dCavDepth, EvaluateToDouble(TextUCHeight), 4) Then
                    OriginalUCPortOverlapping = -1
                End If

                FillUnderCutListForCavity()
                'Find Undercuts attached with this cavity
                'Use this colection to increase  undercut overlapping validation performance.
                oUnderCutData.ToIgnoreSelectionNotify = True
                ' The ignore flag set just before this call makes oPartDoc_NewSelectionNotify skip
                ' re-processing while the attached undercuts are gathered, and it is cleared right
                ' after.
                UCAttachedWithThisCavity = oCavData.GetUndercutsAttachedWithThisCavity()
                oUnderCutData.ToIgnoreSelectionNotify = False
                ' Draws the cross-section only after UCAttachedWithThisCavity is filled, because
                ' the drawing iterates that collection.
                Me.DrawUndercutXsectionPreview(oApp, oCavData, MDToolsUnitString, oUnderCutData.CavityID)

                ' A sun cavity anchors the 3D preview on the cavity face, and the depth field is
                ' made positive. Other cavities use their centre in model coordinates.
                If oCavData.IsSunCavity Then
                    ParentCavCP = oCavData.getCavityCenterPointOnFace(oApp.GetMathUtility)
                    TextUCDepth = Math.Abs(EvaluateToDouble(TextUCDepth))
                Else
                    oCavData.CavityCenterModelCord(ParentCavCP)
                End If
                ' Height is re-read from the undercut so the preview below uses the stored value.
                TextUCHeight = GetRoundedOffDia(EvaluateToDouble(oUnderCutData.Circle0Angle))
                Me.DrawUndercutPreview(ParentCavCP)  'Target is complete,the undercut will move to the port position.
                ' These controls stay disabled from Load onward until a cavity has been read
                ' successfully.
                Me.CmdOK.Enabled = True
                Me.cmbPort.Enabled = True
                Me.GroupBoxMachInfo.Enabled = True

                oSketch = Nothing
                swFeature = Nothing
                oFeature = Nothing
                oParentCavityFeat = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Called from NewSelectionNotify while the pick checkbox is checked, not wired to a control
    ''' event. It reads the last selected object, accepts an undercut face or body feature, and
    ''' hands it to ProcessSelectedCavity. It then unchecks the box so that further selections are
    ''' ignored.
    ''' </summary>
    Private Sub chkCavity_CheckStateChanged()
        ' With On Error Resume Next any runtime error continues at the next statement, so a failed
        ' read leaves the dialog as it was instead of throwing into the selection event.
        On Error Resume Next
        If (chkCavity.CheckState = CheckState.Checked) Then
            Dim oUtil As VESTReadCavityData985.Extensions.classes.Utility = New VESTReadCavityData985.Extensions.classes.Utility
            Dim arrOfPorts(1) As Integer  ' Index 0 is toggling between ports,index 1 is toggling between dualands.
            Dim swFeature, oFeature, oParentCavityFeat As Feature
            Dim oInputSketch As Sketch
            ' After cancel or close has started, a selection only switches the selection filter
            ' off.
            If IsCancel Then
                If Not oApp Is Nothing Then oApp.SetApplySelectionFilter(False)
            Else
                Dim oFace As Face2
                ' The index equal to the selection count is the most recent pick. A face is mapped
                ' to its owning feature, a body feature is used directly, and anything else is
                ' ignored.
                Dim [Type] As Short = swSelMgr.GetSelectedObjectType2(swSelMgr.GetSelectedObjectCount)
                If [Type] = swSelectType_e.swSelFACES Then
                    oFace = swSelMgr.GetSelectedObject5(swSelMgr.GetSelectedObjectCount)
                    oSelectedCavity = oFace.GetFeature
                ElseIf [Type] = swSelectType_e.swSelBODYFEATURES Then
                    oSelectedCavity = swSelMgr.GetSelectedObject5(swSelMgr.GetSelectedObjectCount)
                Else
                    Exit Sub
                End If

                If oSelectedCavity Is Nothing Then Exit Sub

                ' Same RevCut/BaseBody test as in ProcessSelectedCavity. The pairing of each null
                ' test with its type test depends on And binding tighter than Or.
                If oSelectedCavity.GetTypeName = "RevCut" And Not oSelectedCavity Is Nothing Or oSelectedCavity.GetTypeName = "BaseBody" And Not oSelectedCavity Is Nothing Then
                    oUnderCutData = New UnderCutdata(oApp, oSelectedCavity, Model, LengthUnit)
                    oUnderCutData.GetCavityFace(Nothing)
                    ' A read failure unchecks the box after the message, which ends this pick
                    ' session. The user must check it again to pick another feature.
                    If oUnderCutData.PrepareCavityForRead Then
                        If oUnderCutData.IsBulitInCavity Then
                            Err.Clear()
                            Exit Sub 'Do not display any message.It is treated as another type of cavity.
                        End If
                    Else
                        MsgBox(resManager.GetString("SelectedCavityIsNotAnUndercutSelectAnUndercut"), MsgBoxStyle.Information, "MDTools")
                        Err.Clear()
                        chkCavity.CheckState = CheckState.Unchecked
                        Exit Sub
                    End If
                    ' Repeats ProcessSelectedCavity's parent lookup so that oCavData is set before
                    ' the port list and undercut list are rebuilt below.
                    dParentCavityOffset = 0
                    If IsVirtual Then
                        Dim lngPDMID As String = CommonFunctions.GetStoredVirtualCavAttribute(oApp, oApp.ActiveDoc, oSelectedCavity, "VirtualParentFeatureID")
                        Dim ofeat As Feature = GetFeature(lngPDMID, oPartDoc)
                        If Not ofeat Is Nothing Then
                            oCavData = New VESTReadCavityData985.Extensions.classes.CavityData(oApp, ofeat, Model, LengthUnit)
                            If oCavData.PrepareCavityForRead Then
                                dParentCavityOffset = 0
                                ShowCoordinateSystematCavityCenter(oApp, oCavData, oCoordinateSystem)
                            End If
                        End If
                    Else
                        ' Same sketch-parent walk as in ProcessSelectedCavity: the profile feature
                        ' whose first attribute sub-feature starts with "Cavity-ID" resolves to
                        ' the parent cavity.
                        If oUnderCutData.GetSelectionSketch(oInputSketch) Then
                            swFeature = CType(oInputSketch, Feature)
                            Dim oArray As Object = swFeature.GetParents()
                            If Not (IsNothing(oArray)) Then
                                Dim intCount As Short
                                For intCount = LBound(oArray) To UBound(oArray)
                                    swFeature = CType(oArray(intCount), Feature)
                                    If swFeature.GetTypeName() = "ProfileFeature" Then
                                        oFeature = CType(swFeature.GetFirstSubFeature(), Feature)
                                        If Not (oFeature Is Nothing) Then
                                            If oFeature.GetTypeName() = "Attribute" Then
                                                If Strings.Left(oFeature.Name, 9) = "Cavity-ID" Then
                                                    oParentCavityFeat = oUnderCutData.GetCavityFromSelectionSketch(CType(swFeature.GetSpecificFeature2, Sketch))
                                                    If Not oParentCavityFeat Is Nothing Then
                                                        oCavData = New VESTReadCavityData985.Extensions.classes.CavityData(oApp, oParentCavityFeat, Model, LengthUnit)
                                                        If oCavData.PrepareCavityForRead Then
                                                            dParentCavityOffset = 0
                                                            ShowCoordinateSystematCavityCenter(oApp, oCavData, oCoordinateSystem)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                        oFeature = Nothing
                                    End If
                                Next
                            End If
                        End If
                    End If
                    oInputSketch = Nothing
                    swFeature = Nothing
                    oParentCavityFeat = Nothing

                    ' Machining rows are read from the picked undercut feature into the grid
                    ' before the full reload.
                    Dim oCavDataTemp As CavityData = New CavityData(oApp, oSelectedCavity, Model, LengthUnit)
                    Variables_functions.GetMachinInfoFromPart(oCavDataTemp, DataGridView1)
                    oCavDataTemp = Nothing
                    Dim dAlpha As Double = Variables_functions.EvaluateToDouble(oUnderCutData.AngleAlpha)
                    TxtMachiningID.Tag = oUnderCutData.CavityIDMachining
                    TxtMachiningID.Text = TxtMachiningID.Tag

                    ' These refill from the values currently held, and ProcessSelectedCavity then
                    ' rebuilds everything from the newly picked undercut.
                    Me.GetPortDataExcludingBottom()
                    Me.FillUnderCutListForCavity()
                    Me.CmdOK.Enabled = True
                    Me.cmbPort.Enabled = True
                    Me.GroupBoxMachInfo.Enabled = True
                    ' Performs the full load, which includes the depth and diameter fields, the
                    ' rotation, the port selection and both previews.
                    Me.ProcessSelectedCavity()
                    ' Unchecking stops NewSelectionNotify from handling further picks.
                    ' chkCavity_CheckedChanged only clears oSelectedCavity on checking, so the
                    ' loaded undercut is kept.
                    chkCavity.CheckState = CheckState.Unchecked
                End If
                oFace = Nothing
                oInputSketch = Nothing
                swFeature = Nothing
                oParentCavityFeat = Nothing
                oFeature = Nothing
            End If

        End If
        Exit Sub
    End Sub
    ''' <summary>
    ''' Fills the linked-undercut combo with the library undercuts defined for the parent cavity and
    ''' its port application. With no database path the combo is just emptied. Library errors are
    ''' swallowed, and the indexes then stay 0 for the second query.
    ''' </summary>
    Private Sub FillUnderCutListForCavity()
        Me.CmbLinkedUnderCuts.Items.Clear()
        If Not DatabasePath = "" Then
            Dim StrCavityIndex As String = ""
            Dim CavityIndex As Integer
            Dim PortApplicationIndex As Integer
            Dim FootPrintIndex As Integer
            Dim bIsDeleted As Boolean = False
            Try
                ' get the cavity index, port application index and footprint index from the library
                Dim oLib As CavityLibrary = New IxmeMex.CavityLibrary(DatabasePath, Variables_functions.MDToolsUnitString)
                Try
                    ' The library returns the indexes as one semicolon-separated string. For
                    ' example, "12;3;4" gives cavity 12, port application 3 and footprint 4.
                    StrCavityIndex = oLib.GetLibraryCodeCavityIndexAndFootPrintIndex(Trim(oCavData.CavityName), Trim(oCavData.PortApplicationName))
                    If StrCavityIndex <> "" Then
                        Dim arr As Array = Split(StrCavityIndex, ";")
                        If Not arr Is Nothing Then
                            CavityIndex = CInt(arr(0))
                            PortApplicationIndex = CInt(arr(1))
                            FootPrintIndex = CInt(arr(2))
                        End If
                    End If
                Finally
                    ' The connection is closed in Finally, so it is released even when the lookup
                    ' or parsing throws.
                    oLib.CloseConn()
                End Try
            Catch ex As Exception
            End Try
            Try
                'to retrieve all the undercuts for the cvty/prtapp/ftprint being processed
                Dim oCADO As CavityAddOns = New IxmeMex.CavityAddOns(DatabasePath, Variables_functions.MDToolsUnitString)

                Try
                    ' The result goes into the shared table dtCavityUnderCuts.
                    ' CmbLinkedUnderCuts_SelectedIndexChanged later reads the chosen row's
                    ' dimensions from it.
                    dtCavityUnderCuts = oCADO.GetCavityUnderCuts(CavityIndex, PortApplicationIndex, bIsDeleted)
                Finally
                    oCADO.CloseConn()
                End Try

                If dtCavityUnderCuts.Rows.Count > 0 Then
                    Dim intCount As Integer
                    For intCount = 0 To dtCavityUnderCuts.Rows.Count - 1
                        ' Each row becomes a key/value item: the key is UnderCutIndex, which is
                        ' used to find the row again, and the value UnderCutID is what the combo
                        ' shows.
                        Call Me.InsertItemInLstBoxUndercuts(dtCavityUnderCuts.Rows(intCount)("UnderCutIndex"), CStr(dtCavityUnderCuts.Rows(intCount)("UnderCutID")))
                    Next
                End If

            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Wraps one library undercut as a CKeyValuePair, because the selection handler casts the
    ''' selected item back to that type to read the key.
    ''' </summary>
    Private Sub InsertItemInLstBoxUndercuts(ByVal UnderCutIndex As Integer, ByVal UnderCutID As String)
        Dim objKeyValue As CKeyValuePair = New CKeyValuePair
        objKeyValue.Key = UnderCutIndex
        objKeyValue.Value = UnderCutID
        CmbLinkedUnderCuts.Items.Add(objKeyValue)
        objKeyValue = Nothing
    End Sub
    ''' <summary>
    ''' Rebuilds the port combo from every port of the parent cavity that has a diameter, and
    ''' records the diameterless one as BottomPortNumber. It then finds the port the undercut
    ''' touches, stores it as OriginalUCPortIndex and selects it without triggering the port
    ''' handler. DH and PORT cavities get a single fixed, disabled entry 1.
    ''' </summary>
    Private Sub GetPortDataExcludingBottom()
        Dim nIter As Integer = 1
        cmbPort.Items.Clear()
        BottomPortNumber = 0

        Dim dYDepth, dYRadius As Double
        Dim nPortIndex As Short = 0
        ' DH and PORT types have one port position only. For PORT the touched index is still
        ' computed, so a dead-area position (-1) is remembered, while DH is always treated as port
        ' 1.
        If (oCavData.CavityType.ToUpperInvariant = "DH".ToUpperInvariant) Or (oCavData.CavityType.ToUpperInvariant = "PORT".ToUpperInvariant) Then
            cmbPort.Text = 1
            cmbPort.Enabled = False
            cmbPort.Items.Add(1)
            If (oCavData.CavityType.ToUpperInvariant = "PORT".ToUpperInvariant) Then
                nPortIndex = FenleVio.Variables_functions.GetParentCavityPortIndexofUC(oCavData, EvaluateToDouble(TextUCDepth), EvaluateToDouble(TextUCHeight), 4)
                OriginalUCPortIndex = nPortIndex
            Else
                OriginalUCPortIndex = 1 'for Donut case.
            End If
            Exit Sub
        End If

        Dim dCavDepth As Double
        dCavDepth = EvaluateToDouble(TextUCDepth)
        ' Port lookup works with depths from the cavity top, so a sun cavity's LS-relative depth
        ' gets the LS circle depth added back.
        If oCavData.IsSunCavity Then dCavDepth = dCavDepth + oCavData.GetCircleDepth(oCavData.LSCircleNumber)

        ' Finds the port touched at 4 decimals of precision. The result is 0 or -1 when none is
        ' touched, and -1 marks the dead area in later checks.
        nPortIndex = FenleVio.Variables_functions.GetParentCavityPortIndexofUC(oCavData, dCavDepth, EvaluateToDouble(TextUCHeight), 4)
        OriginalUCPortIndex = nPortIndex

        ' Ports run from 1 to NumberOfPorts. A port with diameter "" or "0" is skipped as the
        ' bottom port, so the combo can lack a number. For example, ports 1 to 4 with port 2 at
        ' the bottom give the items 1, 3, 4.
        For iPort As Short = 1 To oCavData.NumberOfPorts
            If oCavData.GetPortDiameter(iPort) <> "" And oCavData.GetPortDiameter(iPort) <> "0" And oCavData.GetPortDiameter(iPort) <> String.Empty Then
                'not bottom port (for dia equal to 0 can be DCT based cavity or GCT based cavity )
                If oCavData.GetPortDiameter(iPort) <> "" Then
                    cmbPort.Items.Add(iPort)

                    dYDepth = EvaluateToDouble(oCavData.GetPortDepth(iPort))

                    dYRadius = EvaluateToDouble(oCavData.GetPortDiameter(iPort)) / 2

                    nIter = nIter + 1
                End If
            Else
                ' If several ports have no diameter, the last one is kept.
                BottomPortNumber = iPort
            End If
        Next
        ' IsCancel is raised while SelectedIndex is set, so CmbPort_SelectedIndexChanged returns
        ' at once and does not move the undercut to the port's edge. Finally always lowers it
        ' again.
        IsCancel = True
        Try
            ' With no touched port the combo shows nothing. For a dead-area index (-1) no item
            ' matches, so the combo stays unselected after the Clear above.
            If nPortIndex = 0 Then
                cmbPort.SelectedIndex = -1
            Else
                'to select the port which was originally touching the undercut.
                For intCount As Integer = 0 To cmbPort.Items.Count - 1
                    ' Items hold port numbers, so the comparison is against the number, not the
                    ' position. With items 1, 3, 4 and port 3 touched, position 1 is selected.
                    If CDbl(cmbPort.Items(intCount).ToString) = nPortIndex Then cmbPort.SelectedIndex = intCount
                Next
            End If
        Catch ex As Exception
        Finally
            IsCancel = False
        End Try
    End Sub
    ''' <summary>
    ''' IsCancel is raised before the pending messages are pumped, so selection notifications
    ''' already queued see it and only switch the filter off before the form closes.
    ''' </summary>
    Private Sub CmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        IsCancel = True
        Application.DoEvents()
        Application.DoEvents()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Applies the edit. The sequence is: confirm the target is still an undercut, check a renamed
    ''' ID is unique, pull the latest values from the cross-section control, run every validation,
    ''' then write the changes as a single undo step. When concentricity toggles on a non-virtual
    ''' undercut, the feature is replaced; otherwise its parameters are updated in place. It then
    ''' rebuilds, recolours by net, records the change and closes.
    ''' </summary>
    Private Sub CmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOK.Click
        Dim i As Integer
        Dim tmpText As String = "EnterANumericValueGreaterThanzero"
        Dim swFeat As Feature
        Dim IsCancelled As Boolean
        ' Unchecking the box stops NewSelectionNotify from reloading a cavity while OK changes the
        ' model.
        chkCavity.CheckState = CheckState.Unchecked

        ' Without a loaded undercut nothing is validated or written.
        If oSelectedCavity Is Nothing Then
            MsgBox(resManager.GetString("NoUndercutSelectedSelectAnUndercut"), MsgBoxStyle.Information, "MDTools")
            Exit Sub
        End If

        Dim IsCavity As Boolean = False

        ' The selected feature is re-read in metres, only to confirm that it is still an undercut
        ' and to know whether it is a real (non-virtual) feature.
        Dim oCoord3 As CavityData = New CavityData(oApp, oSelectedCavity, Nothing, swLengthUnit_e.swMETER)
        Try
            ' When the stored feature can no longer be read, it is looked up again by the
            ' component ID read at load. If that also fails, OK stops without a message.
            ' Exceptions in this check are swallowed and processing continues.
            If oCoord3.PrepareCavityForRead Then
                If Not oCoord3.CavityType.Trim.ToLowerInvariant = "Undercut".ToLowerInvariant Then 'Check if the selected feature is really an undercut first.
                    MsgBox(resManager.GetString("SelectedFeatureIsNotAnUndercutSelectAnUndercut"), MsgBoxStyle.Information, "MDTools")
                    Exit Sub
                Else
                    If oCoord3.IsVirtual = False Then
                        IsCavity = True
                    End If
                    'Note: if we run creatework, the description does not update,hence cannot rely on oCoord.isUndercut property
                End If
            Else
                oSelectedCavity = Nothing
                oSelectedCavity = oPartDoc.FeatureByName(oUnderCutData.ComponentID)
                oCoord3 = New CavityData(oApp, oSelectedCavity, Nothing, swLengthUnit_e.swMETER)
                If oCoord3.PrepareCavityForRead Then
                    If Not oCoord3.CavityType.Trim.ToLowerInvariant = "Undercut".ToLowerInvariant Then
                        'Check if the selected feature is really an undercut first.
                        MsgBox(resManager.GetString("SelectedFeatureIsNotAnUndercutSelectAnUndercut"), MsgBoxStyle.Information, "MDTools")
                        Exit Sub
                    Else
                        If oCoord3.IsVirtual = False Then
                            IsCavity = True
                        End If
                        'Note: if we run creatework, the description does not update,hence cannot rely on oCoord.isUndercut property
                    End If
                Else
                    Exit Sub
                End If
            End If
        Catch ex As Exception

        End Try

        If Not IsCancelled Then
            Dim ExtStr As String


            ' The duplicate check only runs when the name differs from the value read at load, so
            ' keeping the same name never reports itself as a duplicate.
            If Not SFName.Text = SFName.Tag Then
                If CheckDuplicateCompID(oApp, SFName.Text) Then
                    MsgBox(resManager.GetString("CavityIdAlreadyExists") & resManager.GetString("EnterADifferentCavityId"), MsgBoxStyle.Information, "MDTools")
                    SFName.Focus()
                    Exit Sub
                End If
            End If


            ' Validation reads the TextUC* fields, so the latest values typed in the cross-section
            ' control must be copied in first.
            UpdateUndercutValue()
            ' ValidateUCControls returns True on an error, while ValidateUCDiminsions returns True
            ' on success, which is why the tests are inverted differently.
            If ValidateUCControls() Then Exit Sub
            ' After the dimension checks, the machining rows and the depth against the parent
            ' cavity's steps are validated. Any failure exits before the undo recording starts, so
            ' the model is untouched.
            If Not ValidateUCDiminsions(True, True, True) Then Exit Sub

            'Validate machining information..
            If Not Variables_functions.ValidateMachiningInfo(DataGridView1) Then Exit Sub


            'Check if the depth entered for UC is greater than cavity depth.
            If Not ValidateUnderCutDepth(oCoord3, TextUCDepth) Then Exit Sub

            Dim oLayoutVariables As VESTReadCavityData985.Extensions.classes.LayoutVariables
            Try
                oLayoutVariables = New VESTReadCavityData985.Extensions.classes.LayoutVariables(oApp, oApp.ActiveDoc)
            Catch ex As Exception

            End Try

            ' Everything up to FinishRecordingUndoObject is one undo step, named with the
            ' localised "EditUndercut" string.
            oModelDocExtension.StartRecordingUndoObject()
            ' In virtual mode the stored component ID is updated too. The feature rename is tried
            ' in both modes, and a rejected name is ignored.
            If Not SFName.Text = SFName.Tag Then
                If IsVirtual Then oUnderCutData.ComponentID = Trim(SFName.Text)
                Try
                    oSelectedCavity.Name = Trim(SFName.Text)
                Catch ex As Exception

                End Try
            End If
            ' The machining ID is only written when it differs from the value read at load.
            If Not TxtMachiningID.Text = TxtMachiningID.Tag Then
                oUnderCutData.CavityIDMachining = Trim(TxtMachiningID.Text)
            End If
            If Not TextUCDepth = TextUCDepthTag Then
                ' The depth is only rewritten when changed. A near-zero value (below 2.8E-05 after
                ' rounding to 7 decimals) is replaced by a minimum depth: 0.000254 in millimetre
                ' documents, 0.00001 otherwise. For example, a depth of 0 in a millimetre part
                ' becomes 0.000254.
                Dim dUCDepth As Double = Math.Abs(EvaluateToDouble(TextUCDepth))
                'Check if the old UnderCutDepth is too small (scientific number)
                If Math.Round(dUCDepth, 7) < 2.8E-05 Then
                    If LengthUnit = swLengthUnit_e.swMM Then
                        dUCDepth = 0.000254
                    Else
                        dUCDepth = 0.00001
                    End If
                    oUnderCutData.Circle0Depth = dUCDepth
                Else
                    ' A sun cavity's depth is shown from the LS circle, so the LS circle depth is
                    ' added back before storing. For example, 7 with an LS depth of 5 stores 12.
                    If oCavData.IsSunCavity Then
                        dUCDepth = EvaluateToDouble(TextUCDepth) + EvaluateToDouble(oCavData.GetCircleDepth(oCavData.LSCircleNumber))
                    End If
                    oUnderCutData.Circle0Depth = (EvaluateToDouble(dUCDepth) - dParentCavityOffset)
                End If


                oCoord3 = Nothing
            End If
            ' The field holds a diameter but Circle0Dia holds a radius, so the value is halved,
            ' matching the doubling at load.
            oUnderCutData.Circle0Dia = EvaluateToDouble(TextUCDia) / 2
            oUnderCutData.Circle0Angle = EvaluateToDouble(TextUCHeight)

            Dim dMultiUCAlpha As Double = oSlotRotation
            ' On two-sided faces E and F the face correction subtracted at load is added back, so
            ' the stored alpha keeps its original reference.
            If oCavData.ApparentFaceLocation = "E" Or oCavData.ApparentFaceLocation = "F" Then
                'if cavity is two sided then find the fixed value to be added for this face
                dMultiUCAlpha = oSlotRotation + CommonFunctions.GetAlphaAngleCorrectonValue(oCavData)
            End If

            oUnderCutData.AngleAlpha = EvaluateToDouble(dMultiUCAlpha)

            'Find the points of ucCir1 on the face and close to the port
            Dim iPortIndex As Short
            ' dCavDepth is measured from the cavity top (the LS depth is added for a sun cavity)
            ' and is only used for the port lookup.
            Dim dCavDepth As Double = EvaluateToDouble(TextUCDepth)
            If oCavData.IsSunCavity Then dCavDepth = dCavDepth + oCavData.GetCircleDepth(oCavData.LSCircleNumber)
            ' An empty net name leaves the stored Port1NetName unchanged, and it also selects the
            ' colouring branch below.
            NetName = GetPortNetName(oCavData, EvaluateToDouble(TextUCDepth), EvaluateToDouble(TextUCHeight))
            ' Port index at 4 decimals, where -1 means the undercut sits in the dead area. It
            ' decides between net colour and dead-area colour after the rebuild.
            iPortIndex = FenleVio.Variables_functions.GetParentCavityPortIndexofUC(oCavData, dCavDepth, EvaluateToDouble(TextUCHeight), 4)
            If Not NetName = "" Then
                oUnderCutData.Port1NetName = NetName
            End If
            ' bIsOffSet becomes True only when the feature was deleted and redrawn. In that case
            ' the in-place parameter update below is skipped.
            Dim bIsOffSet As Boolean = False
            If Not TextUCOffsetTag = TextUCOffset Then
                ' IsCancel stays raised for the rest of OK, so programmatic combo and selection
                ' changes do nothing while the feature may be replaced. The form closes at the
                ' end.
                IsCancel = True
                ' For a non-virtual undercut whose offset moves between zero and non-zero, the
                ' existing feature is deleted and a new one is drawn. For example, a Tag of "0"
                ' and a new offset of "0.5" toggles concentricity and triggers the rebuild, while
                ' a change from 0.5 to 0.8 does not.
                Dim oLayout As LayoutVariables
                'When The undercut was concentric and we change the offset value, then the undercut data vanished.
                'That happened because we are not going to change the library for that undercut.
                'We just going to change the cavity data attribute,for that undercut.
                'Now we are always changing the library if the entity row is found in the library,for both tubular and sun cavity.
                If IsCavity And (TextUCOffsetTag = 0 And CDbl(TextUCOffset) <> 0 Or TextUCOffsetTag <> 0 And CDbl(TextUCOffset) = 0) Then
                    oLayout = New LayoutVariables(oApp, oPartDoc)
                    ' Nothing is redrawn if deleting the existing undercut fails, and the in-place
                    ' update below also stays skipped only when the delete succeeded.
                    If oLayout.DeleteCavityOrFootPrint(oApp, oPartDoc, oSelectedCavity, False, True, False) Then

                        bIsOffSet = True
                        Dim oSlotcmd As New Slots(oApp, oPartDoc, "1000")
                        Dim dSlotDatas(3) As Double
                        Dim uUtil As VESTReadCavityData985.Extensions.classes.Utility = New VESTReadCavityData985.Extensions.classes.Utility

                        ' Slot data order is offset, height, depth, radius, each converted from
                        ' document units to internal units.
                        dSlotDatas(0) = uUtil.ChangeValueInInternalUnit(EvaluateToDouble(TextUCOffset), LengthUnit)
                        dSlotDatas(1) = uUtil.ChangeValueInInternalUnit(EvaluateToDouble(TextUCHeight), LengthUnit)

                        'Check if the cavity is sun cavity and if so then set the 
                        'depth measurement reference to Least slot
                        If oCavData.IsSunCavity Then
                            ' The new feature measures depth from the cavity top, so a sun
                            ' cavity's LS circle depth is added back into the field first.
                            TextUCDepth = EvaluateToDouble(TextUCDepth) + EvaluateToDouble(oCavData.GetCircleDepth(oCavData.LSCircleNumber))
                        End If

                        dSlotDatas(2) = uUtil.ChangeValueInInternalUnit(EvaluateToDouble(TextUCDepth), LengthUnit)
                        ' The diameter field becomes a radius here, just as Circle0Dia stores a
                        ' radius.
                        dSlotDatas(3) = uUtil.ChangeValueInInternalUnit(EvaluateToDouble(TextUCDia), LengthUnit) / 2


                        ' The new feature is built on the parent cavity with the new name, the net
                        ' and the existing cavity and machining IDs. swFeat receives the created
                        ' feature.
                        Call oSlotcmd.DrawUndercutFeature(oCavData.swFeature, SFName.Text, dSlotDatas(0), _
                        dSlotDatas(1), dSlotDatas(2), dSlotDatas(3), EvaluateToDouble(oSlotRotation), _
                        NetName, oUnderCutData.CavityID, oUnderCutData.CavityIDMachining, False, swFeat, False, False)

                        ' Machining info is copied onto the new feature only when one was created
                        ' and reads back successfully. Update is called for any created feature.
                        If Not swFeat Is Nothing Then
                            Dim oNewCavData As VESTReadCavityData985.Extensions.classes.CavityData = New VESTReadCavityData985.Extensions.classes.CavityData(oApp, swFeat, Model, LengthUnit)
                            If oNewCavData.PrepareCavityForRead Then
                                Call SetMachinInfoInPart(oNewCavData, DataGridView1)
                            End If
                            oNewCavData.Update(True)
                        End If
                    End If
                End If
            End If
            ' if the undercut orientation is changed then dont call function updateMachiningInfo from here
            ' It will be called from function AddCavitySlotAnnotations
            If Not bIsOffSet Then
                ' A concentric undercut is stored with an offset of 0.00001 instead of 0. At load
                ' this still rounds to 0 at 4 decimals, so it reads back as concentric.
                If EvaluateToDouble(TextUCOffset) = 0 Then
                    oUnderCutData.OffsetDistance = 0.00001
                Else
                    oUnderCutData.OffsetDistance = EvaluateToDouble(TextUCOffset)
                End If
                ' Machining rows are written before Update, so a single update applies them
                ' together with the new dimensions.
                oUnderCutData.SetMachiningInfoInPart(DataGridView1)
                oUnderCutData.Update()
            End If
            ' The model is rebuilt before the undo record is closed, so undo also covers the
            ' rebuild's effects.
            Model.EditRebuild3()
            oModelDocExtension.FinishRecordingUndoObject(resManager.GetString("EditUndercut"))
            ' For virtual part ,clear undo stack at the end of operation
            If IsVirtual Then Model.ClearUndoList()

            'Color the undercut locally
            Dim oNetColor As VESTNetColor985.CNetColor = New VESTNetColor985.CNetColor
            ' Colour choice: a known net uses that net's colour. An undercut touching a port
            ' (index not -1) without a net also asks for a net colour, with an empty name. In the
            ' dead area the dead-area colour is used.
            Dim lDefaultColor As Integer
            Dim oColoring As VESTColorCavity985.Coloring = New VESTColorCavity985.Coloring(oApp, Model, LengthUnit)
            If NetName <> "" Then
                oNetColor.GetNetColor(NetName, lDefaultColor, oApp, Model)
                oNetColor = Nothing
                oColoring.ColorAFeature(Model, oSelectedCavity, lDefaultColor)
                oColoring = Nothing
            ElseIf iPortIndex <> -1 Then 'Changing the depth does not recolor the undercut when it is changed back to a net.
                oNetColor.GetNetColor(NetName, lDefaultColor, oApp, Model)
                oColoring.ColorAFeature(Model, oSelectedCavity, lDefaultColor)
                oColoring = Nothing
            Else 'Find Dead area color and set the feature to dead area color
                oNetColor.GetDeadAreaColor(lDefaultColor, oApp, Model)
                oColoring.ColorAFeature(Model, oSelectedCavity, lDefaultColor)
                oColoring = Nothing
            End If
            oNetColor = Nothing

            ' The 3D preview is removed before closing, so no temporary graphics stay in the
            ' model.
            Try
                If Not IsNothing(oUCGraphics) Then
                    oUCGraphics.CleanUP()
                End If
            Catch ex As Exception

            Finally
                oUCGraphics = Nothing
            End Try

            ' Records a change of type CUTTERCOMP for the part, with one flag set among the
            ' options.
            Call StoreChangeIdentifier(oApp, oPartDoc, eChangeInPart.CUTTERCOMP, False, False, False, False, False, True, False, False)
            ' Settings are saved before Close, and Close runs FormClosed, which releases every
            ' model reference.
            My.Settings.Save()
            Close()
        End If
    End Sub
    ''' <summary>
    ''' Resets the dialog to its pick state each time it loads: OK, port and machining controls stay
    ''' disabled until a cavity is read, and the pick checkbox and selection filters are armed.
    ''' </summary>
    Private Sub frmEditUnderCut_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        IsCancel = False
        ' The UC parameter method is called many times from different threads,
        ' so the cross thread check is turned off to avoid exceptions.
        CheckForIllegalCrossThreadCalls = False

        Try
            ' The sequence grid gets one column and seven rows numbered 0 to 6, matching the seven
            ' machining rows. Errors here are ignored.
            Me.DataGridView2.Columns.Add("Sno", "SNoHT")
            Me.DataGridView2.Rows.Add(7)
            For rowIndex As Short = 0 To 6
                Me.DataGridView2(0, rowIndex).Value = rowIndex
            Next
            Me.DataGridView2.ClearSelection()
        Catch ex As Exception

        End Try
        ' Virtual mode is read again here, because Load can run after the constructor's document
        ' state has changed.
        IsVirtual = VESTReadCavityData985.Extensions.classes.LayoutVariables.IsVirtualMode(oApp, Model, False)


        If Me.isInitialised Then
            CmdOK.Enabled = False
            cmbPort.Enabled = False
            GroupBoxMachInfo.Enabled = False
            ' The filters limit picks to features, so NewSelectionNotify receives undercut faces
            ' or features.
            Call SetFeatureSelectionFilters(oApp)
            ' Checking the box clears oSelectedCavity through chkCavity_CheckedChanged and lets
            ' NewSelectionNotify process the next pick.
            Me.chkCavity.CheckState = CheckState.Checked
            ' turn on sketch selection filter
            oApp.ActiveDoc.SetPickMode()
            SetDialogPosition(Me, oApp, True, False)
            ' The machining grid always starts as seven empty rows. The validation and the library
            ' fill address rows by index inside that range.
            DataGridView1.Rows.Clear()
            DataGridView1.Rows.Add(7)
            DataGridView1.ClearSelection()
            ' The border is dropped when DPI scaling changes the grid height. The Shown handler
            ' does the same and also closes the resulting gap.
            If Not IsTendsToZero(ChangeValAccToDPI(DataGridView1.Height) - DataGridView1.Height) Then
                DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
            End If
        End If

    End Sub

    Private Sub SFName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SFName.Enter
        ' Selects the whole name when the field gets focus.
        SFName.SelectionLength = Len(SFName.Text)
    End Sub

    Private Sub SFName_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SFName.Leave
        ' An emptied name reverts to the ID read at load, so OK never sees a blank name as a
        ' rename.
        If SFName.Text = "" Then SFName.Text = SFName.Tag
    End Sub

    ''' <summary>
    ''' Entry point for picks: it only acts while the pick checkbox is checked and not while the
    ''' reader is gathering attached undercuts. The return value stays the default 0.
    ''' </summary>
    Private Function oPartDoc_NewSelectionNotify() As Integer Handles oPartDoc.NewSelectionNotify
        If (chkCavity.CheckState = CheckState.Checked) Then

            If oUnderCutData Is Nothing OrElse Not oUnderCutData.ToIgnoreSelectionNotify Then
                chkCavity_CheckStateChanged()
            End If

        End If
    End Function

#Region "UndoImplementation"

    ''' <summary>
    ''' Selects the whole machining ID when the field gets focus.
    ''' </summary>
    Private Sub TxtMachiningID_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtMachiningID.Enter
        TxtMachiningID.SelectionLength = Len(TxtMachiningID.Text)
    End Sub

    Private Sub TxtMachiningID_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtMachiningID.Leave
        ' An emptied machining ID reverts to the value read at load, so OK leaves it unchanged.
        If TxtMachiningID.Text = "" Then TxtMachiningID.Text = CStr(TxtMachiningID.Tag)
    End Sub
#End Region

    ''' <summary>
    ''' Releases everything the dialog held. It cleans up both kinds of preview graphics, restores
    ''' the selection filters, returns focus to the main window, clears the selection, drops every
    ''' model reference and disposes the shared instance so that GetInstance can create a new one.
    ''' Each stage has its own Try, so a failure in one still lets the later stages run.
    ''' </summary>
    Private Sub frmEditUnderCut_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try

            ' Clearing the shared resource manager means SetResourceManager must run before the
            ' next dialog is constructed.
            resManager = Nothing
            oCoordinateSystem.CleanUP()
            oCoordinateSystem = Nothing
        Catch ex As Exception

        End Try
        Try
            If Not IsNothing(oUCGraphics) Then
                oUCGraphics.CleanUP()
            End If
        Catch ex As Exception

        Finally
            oUCGraphics = Nothing
        End Try
        Try
            ' IsCancel is raised before pumping pending messages, so queued selection
            ' notifications only turn the filter off instead of reading a feature.
            IsCancel = True
            Application.DoEvents()
            Application.DoEvents()
            If Not oApp Is Nothing Then
                If Not oApp.ActiveDoc Is Nothing Then
                    ' Filters are only reset while a document is still active.
                    CommonFunctions.ResetSelectionFilters(oApp)
                End If
                SetForegroundWindow(CInt(oApp.Frame.GetHwnd))
            End If
            If Not Model Is Nothing Then Model.ClearSelection2(True)
            Model = Nothing
            oApp = Nothing
            oSelectedCavity = Nothing
            oUnderCutData = Nothing
            swSelMgr = Nothing
            oModelDocExtension = Nothing
            oPartDoc = Nothing
            oCavData = Nothing
            ' The shared instance is disposed and cleared. If any earlier step throws, the Catch
            ' still clears it, so a new dialog can always be created.
            myInstance.Dispose()
            myInstance = Nothing
            MyBase.Dispose()
            ' Forces a collection after dropping the model references.
            GC.Collect()
        Catch ex As Exception
            myInstance = Nothing
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Uses the key recorded by From_KeyDown: Enter runs OK, Escape runs Cancel, Tab moves focus
    ''' backwards when Shift was held. Each of them is marked handled so the control does not act on
    ''' it as well.
    ''' </summary>
    Private Sub From_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        If CommonFunctions.KeyPressKeyCode = Keys.Enter Then
            e.Handled = True
            Call CmdOK.PerformClick()
        ElseIf CommonFunctions.KeyPressKeyCode = Keys.Tab Then
            ProcessTabKey(CommonFunctions.notShift)
            e.Handled = True
        ElseIf CommonFunctions.KeyPressKeyCode = Keys.Escape Then
            e.Handled = True
            Call CmdCancel.PerformClick()
        End If
    End Sub

    Private Sub From_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Stores the key code and Shift state in the CommonFunctions fields that the KeyPress
        ' handlers read, because KeyPress itself only carries the character.
        KeyPressKeyCode = e.KeyCode
        notShift = Not e.Shift
    End Sub

    Private Sub frmEditUnderCut_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        ' Moving the pointer over the form gives it focus, so keyboard shortcuts reach it without
        ' a click.
        Me.Focus()
    End Sub

    Private Sub chkCavity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCavity.CheckedChanged
        ' Checking the box discards the current undercut, so the next pick loads a fresh one.
        ' Unchecking keeps it.
        If chkCavity.Checked Then oSelectedCavity = Nothing
    End Sub

    ''' <summary>
    ''' Moves the undercut to the chosen port's upper edge. The depth becomes port depth minus port
    ''' radius and the height becomes the port diameter. For example, a port at depth 20 with
    ''' diameter 6 gives depth 17 and height 6. A sun cavity further subtracts the LS circle depth.
    ''' Both previews are then redrawn.
    ''' </summary>
    Private Sub CmbPort_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPort.SelectedIndexChanged
        ' The handler ignores an empty selection and selections made by code, which are recognised
        ' by IsUpdatePortNumber being off or IsCancel being set.
        If cmbPort.SelectedIndex = -1 Or Not IsUpdatePortNumber Then Exit Sub
        If Not IsUpdatePortNumber Then Exit Sub 'checking if the value was changed by user or due to code.
        If IsCancel Then Exit Sub
        Try

            ' The combo position plus one is taken as the port number. This only holds before
            ' BottomPortNumber, because the bottom port is missing from the list.
            Dim nPort As Short = cmbPort.SelectedIndex + 1

            ' At or after the skipped bottom port, one more is added. With ports 1 to 4 and port 2
            ' at the bottom, position 1 gives nPort 2, and port 3 is the one read.
            If BottomPortNumber > 0 AndAlso nPort >= BottomPortNumber Then


                ' Tag holds the computed depth as an intermediate. Values are rounded to 4
                ' decimals before they are copied into the depth field.
                cmbPort.Tag = CDbl(oCavData.GetPortDepth(nPort + 1)) - (CDbl(oCavData.GetPortDiameter(nPort + 1)) / 2)
                If oCavData.IsSunCavity Then
                    ' A sun cavity's depth is kept relative to the LS circle. For example, an edge
                    ' at 17 with an LS depth of 5 gives 12.
                    cmbPort.Tag = Math.Round(EvaluateToDouble(cmbPort.Tag - oCavData.GetCircleDepth(oCavData.LSCircleNumber)), 4)
                Else
                    cmbPort.Tag = Math.Round(cmbPort.Tag, 4)
                End If
                TextUCDepth = cmbPort.Tag
                TextUCHeight = Math.Round(EvaluateToDouble(oCavData.GetPortDiameter(nPort + 1)), 4)
                ' The cross-section is redrawn before the depth is made positive, so it shows the
                ' signed depth just computed.
                ReDrawUndercutXSectionPreview()
                TextUCDepth = Math.Abs(CDbl(TextUCDepth))

                DrawUndercutPreview(ParentCavCP)  'cmbPort_Change Target is complete,the undercut will move to the port position.
            Else

                ' Same edge calculation for ports before the bottom port, where the combo position
                ' maps directly to the port number.
                cmbPort.Tag = CDbl(oCavData.GetPortDepth(nPort)) - (CDbl(oCavData.GetPortDiameter(nPort)) / 2)
                If oCavData.IsSunCavity Then
                    cmbPort.Tag = Math.Round(EvaluateToDouble(cmbPort.Tag - oCavData.GetCircleDepth(oCavData.LSCircleNumber)), 4)
                Else
                    cmbPort.Tag = Math.Round(cmbPort.Tag, 4)
                End If
                TextUCDepth = cmbPort.Tag
                TextUCHeight = Math.Round(EvaluateToDouble(oCavData.GetPortDiameter(nPort)), 4)
                ReDrawUndercutXSectionPreview()
                TextUCDepth = Math.Abs(CDbl(TextUCDepth))
                DrawUndercutPreview(ParentCavCP)  'cmbPort_Change Target is complete,the undercut will move to the port position.
            End If
            ' A library undercut no longer describes the values, so the linked selection is
            ' cleared.
            CmbLinkedUnderCuts.SelectedIndex = -1

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Copies a library undercut's depth, height, diameter and offset into the fields, resets
    ''' rotation to 0 and loads its machining rows. It then selects the port those values touch
    ''' without letting the port handler overwrite them, and redraws. Deselecting resets the
    ''' machining grid to seven empty rows.
    ''' </summary>
    Private Sub CmbLinkedUnderCuts_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbLinkedUnderCuts.SelectedIndexChanged
        If CmbLinkedUnderCuts.SelectedIndex <> -1 Then
            Dim nUndercutIndex As Short
            Try
                ' The key set in InsertItemInLstBoxUndercuts identifies the row in
                ' dtCavityUnderCuts. Only the first matching row is used.
                nUndercutIndex = CType(CmbLinkedUnderCuts.SelectedItem, CKeyValuePair).Key
                For i As Integer = 0 To dtCavityUnderCuts.Rows.Count - 1
                    Dim dRow As DataRow = dtCavityUnderCuts.Rows(i)
                    If nUndercutIndex = dRow.Item("UndercutIndex") Then
                        TextUCDepth = dRow("UndercutDepth")
                        TextUCHeight = dRow("UndercutHeight")
                        TextUCDia = dRow("UndercutDiameter")
                        TextUCOffset = dRow("UndercutCenterOffset")
                        ' Library undercuts start unrotated. The rotation combo is set to this
                        ' value after the redraw.
                        oSlotRotation = 0

                        ' The shared machining table is reused: it is created once and cleared on
                        ' later picks, so rows from an earlier pick never mix in.
                        If dtUnderCutMachiningInfo Is Nothing Then
                            dtUnderCutMachiningInfo = New DataTable
                        Else
                            dtUnderCutMachiningInfo.Clear()
                        End If
                        ' The library connection is closed in Finally, even when reading or
                        ' filling the machining rows throws.
                        Dim oCavDbObj As CavityAddOns = New IxmeMex.CavityAddOns(DatabasePath, Variables_functions.MDToolsUnitString)
                        Try
                            oCavDbObj.GetUnderCutsMachiningInfo(dtUnderCutMachiningInfo, CStr(nUndercutIndex))
                            Call FillUnderCutMachiningInformation()
                        Finally
                            oCavDbObj.CloseConn()
                        End Try
                        'Don't Update The Port Number on Selecting Linked UnderCUt from DropDown
                        IsUpdatePortNumber = False

                        'if the undercut depth is dead area, and the entity is not a tubular entity, then choose that particular port
                        If oCavData.CavityType.ToUpperInvariant = "Port".ToUpperInvariant Or oCavData.CavityType.ToUpperInvariant = "DH".ToUpperInvariant Then
                            ' Single-port types always show port 1.
                            Me.cmbPort.Text = 1
                        Else
                            Dim dCavDepth As Double = EvaluateToDouble(TextUCDepth)
                            If oCavData.IsSunCavity Then dCavDepth = dCavDepth + oCavData.GetCircleDepth(oCavData.LSCircleNumber)
                            ' The combo text is set to the touched port found with depths from the
                            ' cavity top. It can be -1 when the library undercut sits in the dead
                            ' area.
                            Me.cmbPort.Text = FenleVio.Variables_functions.GetParentCavityPortIndexofUC(oCavData, dCavDepth, EvaluateToDouble(TextUCHeight), 4)
                        End If

                        IsUpdatePortNumber = True
                        Exit For

                    End If
                Next
            Catch objError As System.IO.FileNotFoundException
                ' A missing library file is reported. Other errors are ignored, and the previews
                ' are still redrawn with whatever was copied.
                MsgBox(objError.Message)
            Catch ex As Exception

            End Try
            ' Both previews are redrawn after every pick, including one whose row was not found.
            ReDrawUndercutXSectionPreview()
            DrawUndercutPreview(ParentCavCP)
            ' Setting the text also runs cmbRotationAngle_SelectedIndexChanged, which stores the
            ' rotation and draws the 3D preview once more.
            cmbRotationAngle.Text = oSlotRotation
        Else
            ' Clearing the selection restores seven blank machining rows, the size every other
            ' grid routine expects.
            DataGridView1.Rows.Clear()
            DataGridView1.Rows.Add(7)
            DataGridView1.ClearSelection()
        End If
    End Sub
    ''' <summary>
    ''' Copies the library machining rows into the grid from the top, one table row per grid row:
    ''' operation, diameter, depth, tool name. With nothing selected the grid is reset to seven
    ''' blank rows instead.
    ''' </summary>
    Private Sub FillUnderCutMachiningInformation()
        If Me.CmbLinkedUnderCuts.SelectedIndex <> -1 Then
            If Not dtUnderCutMachiningInfo Is Nothing AndAlso Not dtUnderCutMachiningInfo.Rows.Count = 0 Then
                Dim rowCount As Integer = 0
                Dim intCount As Integer
                For intCount = 0 To dtUnderCutMachiningInfo.Rows.Count - 1
                    DataGridView1.Item(0, rowCount).Value = dtUnderCutMachiningInfo.Rows(intCount)("MachiningOperation")
                    DataGridView1.Item(1, rowCount).Value = dtUnderCutMachiningInfo.Rows(intCount)("MachiningDiameter")
                    DataGridView1.Item(2, rowCount).Value = dtUnderCutMachiningInfo.Rows(intCount)("MachiningDepth")
                    DataGridView1.Item(3, rowCount).Value = dtUnderCutMachiningInfo.Rows(intCount)("MachiningToolName")
                    rowCount += 1
                Next intCount
            End If
        Else
            DataGridView1.Rows.Clear()
            DataGridView1.Rows.Add(7)
            DataGridView1.ClearSelection()
        End If

    End Sub
    ''' <summary>
    ''' Must be called before GetInstance, because the constructor and every message read this
    ''' shared manager, and FormClosed clears it.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub
    ''' <summary>
    ''' Resolves a stored feature ID string to a feature of the part. An empty or whitespace ID, or
    ''' an ID with no feature, gives Nothing.
    ''' </summary>
    Private Function GetFeature(ByVal FeatureID As String, ByVal oPartDoc As ModelDoc2) As Feature
        If FeatureID.Trim <> "" Then
            Dim oFeature As Feature = CType(oPartDoc, PartDoc).FeatureById(CInt(FeatureID))
            If Not oFeature Is Nothing Then
                Return oFeature
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Checks the undercut dimensions against the parent cavity and returns True only when every
    ''' selected check passes. Each failure shows a message, focuses the offending box in the
    ''' cross-section control and returns False. The three flags choose whether overlap, diameter
    ''' and offset limits are checked, so focus-change edits can skip the costlier overlap checks.
    ''' </summary>
    Private Overloads Function ValidateUCDiminsions(Optional ByVal ValidateOverlapping As Boolean = True, Optional ByVal ValidateDia As Boolean = True, Optional ByVal Validateoffset As Boolean = True) As Boolean
        Dim dCavDepth, dDepthAtUCDepth As Double
        Dim nPortIndex As Short
        ' dCavDepth is measured from the cavity top and is only used for port lookup and the
        ' same-port overlap check.
        dCavDepth = EvaluateToDouble(TextUCDepth)
        Dim dLSDepth As Double = 0

        ' dLSDepth is only non-zero when the LS circle is past the first one. It shifts diameter
        ' lookups from LS-relative depths to depths from the top.
        If oCavData.IsSunCavity AndAlso oCavData.LSCircleNumber > 1 Then
            dLSDepth = oCavData.GetCircleDepth(oCavData.LSCircleNumber)
        End If
        If oCavData.IsSunCavity Then
            dCavDepth = dCavDepth + oCavData.GetCircleDepth(oCavData.LSCircleNumber)
        End If
        ' The concentric state comes from the cross-section control. A missing or blank value
        ' means not concentric, and an unconvertible value keeps the previous state.
        If Not Me.cavityXSectionControl Is Nothing Then
            If Me.cavityXSectionControl.GetUndercutUpdatedValue("ChkConcentric") Is Nothing Then
                ChkIsConcentric = False
            ElseIf Trim(cavityXSectionControl.GetUndercutUpdatedValue("ChkConcentric")) = "" Then
                ChkIsConcentric = False
            Else
                Try
                    ChkIsConcentric = CBool(cavityXSectionControl.GetUndercutUpdatedValue("ChkConcentric"))
                Catch ex As Exception

                End Try
            End If
        End If

        'Here we need to correct 
        'the diameter at depth as we measure all dia ats depth from LS whereas in computation we use depths measured from the pickdepth
        dDepthAtUCDepth = Math.Round(GetDiameterAtDepth(oCavData, EvaluateToDouble(TextUCDepth) + EvaluateToDouble(TextUCHeight)), 4)
        ' dDepthAtUCDepth holds the cavity diameter at the undercut's lower edge (depth plus
        ' height), rounded to 4 decimals. A result of 0 is replaced by the diameter at the
        ' cavity's minimum drill depth.
        If dDepthAtUCDepth = 0 Then
            'we get 0 for double cavities hence we take the depth a little different.
            'And approximate to the upper value.
            dDepthAtUCDepth = Math.Round(GetDiameterAtDepth(oCavData, GetCavityMinDrillDepth(oCavData, 4)), 4)
        End If
        ' Port touched by the undercut, at 4 decimals, where -1 means the dead area. It is also
        ' passed to both overlap checks.
        nPortIndex = FenleVio.Variables_functions.GetParentCavityPortIndexofUC(oCavData, dCavDepth, EvaluateToDouble(TextUCHeight), 4)  '4 decimals

        Dim cavOffset As Double
        cavOffset = EvaluateToDouble(TextUCOffset)

        ' A non-zero offset counts as offset even when the checkbox says concentric.
        If cavOffset > 0 Or Not ChkIsConcentric Then
            ' An offset undercut needs an offset above 0 at 5 decimals. For example, 0.000004
            ' rounds to 0 and is refused.
            If Math.Round(EvaluateToDouble(TextUCOffset), 5) <= 0 Then
                MsgBox(resManager.GetString("EnterANumericValueGreaterThanzero"), MsgBoxStyle.OkOnly, "MDTools")
                Exit Function
            End If
            ' Offset undercuts are refused in the dead area, where only concentric undercuts are
            ' allowed.
            If nPortIndex = -1 Then
                MsgBox(resManager.GetString("OnlyConcentricUndercutIsAllowedInDeadAreaOfCavity"), MsgBoxStyle.Information, "MDTools")
                If Not cavityXSectionControl Is Nothing Then cavityXSectionControl.SetFocusToTextBox("UndercutOffset")
                Exit Function
            End If

            'Find the maximum offset at the depth of the UC
            Dim dMaxOffset As Double = Math.Round(GetDiameterAtDepth(oCavData, EvaluateToDouble(TextUCDepth) + dLSDepth) / 2, 4)


            ' The offset may not exceed half the cavity diameter at the undercut depth. For
            ' example, with a diameter of 10 the maximum is 5. A 0 limit skips the check.
            If Validateoffset AndAlso EvaluateToDouble(TextUCOffset) > dMaxOffset And Not dMaxOffset = 0 Then
                MsgBox(resManager.GetString("UndercutOffsetDistanceShouldBeLessThan") & " " & CStr(dMaxOffset) & resManager.GetString("AS4"), MsgBoxStyle.Information, "MDTools")
                If Not cavityXSectionControl Is Nothing Then cavityXSectionControl.SetFocusToTextBox("UndercutOffset")
                Exit Function
            End If

            ' An offset undercut's diameter may not exceed the cavity diameter at its lower edge,
            ' unless that diameter is 0.
            If ValidateDia AndAlso EvaluateToDouble(TextUCDia) > dDepthAtUCDepth And Not dDepthAtUCDepth = 0 Then
                MsgBox(resManager.GetString("UndercutDiameterShouldBeLessThan") & " " & CStr(dDepthAtUCDepth) & resManager.GetString("AS4"), MsgBoxStyle.Information, "MDTools")
                If Not Me.cavityXSectionControl Is Nothing Then cavityXSectionControl.SetFocusToTextBox("UndercutDiameter")
                Exit Function
            End If

        Else
            'Cavity is concentric
            cavOffset = "0"

            ' A concentric undercut has no orientation, so the offset is forced to 0 and the
            ' rotation to "0" before the checks below use them.
            oSlotRotation = "0"
            ' A concentric undercut must be at least as wide as the cavity at its lower edge, so
            ' that it cuts all around the bore.
            If ValidateDia AndAlso EvaluateToDouble(TextUCDia) < dDepthAtUCDepth And Not dDepthAtUCDepth = 0 Then
                MsgBox(resManager.GetString("UndercutDiameterShouldBeGreaterThan") & " " & CStr(dDepthAtUCDepth) & ".", MsgBoxStyle.Information, "MDTools")
                If Not cavityXSectionControl Is Nothing Then cavityXSectionControl.SetFocusToTextBox("UndercutDiameter")
                Exit Function
            End If
        End If


        ' Recomputes the same LS shift as above before the minimum diameter lookup.
        If oCavData.IsSunCavity AndAlso oCavData.LSCircleNumber > 1 Then
            dLSDepth = oCavData.GetCircleDepth(oCavData.LSCircleNumber)
        End If
        ' Minimum diameter is the cavity diameter at the undercut depth minus twice the offset,
        ' capped at the lower-edge diameter and rounded to 3 decimals. For example, a diameter of
        ' 10 with an offset of 1.5 gives 7, so 7 is refused and 7.001 passes, unless the cap is
        ' lower.
        Dim dMinDia As Double = GetDiameterAtDepth(oCavData, EvaluateToDouble(TextUCDepth) + dLSDepth) - (cavOffset * 2)

        If dMinDia > dDepthAtUCDepth And Not dDepthAtUCDepth = 0 Then
            dMinDia = dDepthAtUCDepth
        End If
        dMinDia = Math.Round(dMinDia, 3)
        If ValidateDia AndAlso Not EvaluateToDouble(TextUCDia) > dMinDia Then
            MsgBox(resManager.GetString("UndercutDiameterShouldBeGreaterThan") & " " & dMinDia & resManager.GetString("AS4"), MsgBoxStyle.Information, "MDTools")
            If Not Me.cavityXSectionControl Is Nothing Then cavityXSectionControl.SetFocusToTextBox("UndercutDiameter")
            Exit Function
        End If


        ' The overlap checks run only when requested. OK requests them, while focus-change
        ' validation does not.
        If ValidateOverlapping Then
            If Not ValidateUCOverlappingAndMoving(nPortIndex, oCavData) Then Return False

            ' The rotation is converted with CShort for this check, and a zero offset tells it the
            ' undercut is concentric. On failure the offset box gets focus.
            If Not ValidateUCOverlappingWithOtherUndercutInSamePort(oApp, UCAttachedWithThisCavity, nPortIndex, oUnderCutData.CavityID, dCavDepth, EvaluateToDouble(TextUCHeight), EvaluateToDouble(TextUCOffset), CShort(oSlotRotation), cavOffset = 0) Then
                If Not Me.cavityXSectionControl Is Nothing Then Me.cavityXSectionControl.SetFocusToTextBox("UndercutOffset")
                Return False
            End If
        End If
        ' Reached only when every selected check passed. Every Exit Function above returns the
        ' default False.
        Return True
    End Function

    ''' <summary>
    ''' Rejects edits that newly create an overlap with both dead and working area, or that move the
    ''' undercut between the dead area and a port. Moves between two working ports pass.
    ''' </summary>
    Private Function ValidateUCOverlappingAndMoving(ByVal NewPortIndex As Short, ByVal CavityData As CavityData) As Boolean
        ' Depth from the cavity top, the same reference the port lookup uses.
        Dim Depth As Double = EvaluateToDouble(TextUCDepth)
        If oCavData.IsSunCavity Then Depth = Depth + oCavData.GetCircleDepth(oCavData.LSCircleNumber)

        Dim IsOverlapedWithDeadAreaOrWorkingArea As Boolean = False
        If ValidateUCOverlapingWithDeadArea(NewPortIndex, CavityData, Depth, EvaluateToDouble(TextUCHeight), 4) Then
            IsOverlapedWithDeadAreaOrWorkingArea = True
        End If

        ' A new overlap is refused. An undercut that overlapped already at load
        ' (OriginalUCPortOverlapping is -1) may keep overlapping.
        If IsOverlapedWithDeadAreaOrWorkingArea And OriginalUCPortOverlapping = 0 Then

            MsgBox(resManager.GetString("UndercutIsOverlappingWithDeadAreaAndWorkingArea"), vbExclamation, "MDTools")
            Return False
        End If

        If OriginalUCPortIndex <> NewPortIndex Then
            ' For example, an original index of -1 and a new index of 2 is a move from the dead
            ' area to a working port and is refused. The reverse move is refused as well.
            If OriginalUCPortIndex = -1 And NewPortIndex <> -1 Then
                MsgBox(resManager.GetString("UndercutMovedFromDeadAreaToWorkingArea"), vbExclamation, "MDTools")
                Return False
            ElseIf OriginalUCPortIndex <> -1 And NewPortIndex = -1 Then
                MsgBox(resManager.GetString("UndercutMovedFromWorkingAreaToDeadArea"), vbExclamation, "MDTools")
                Return False
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' Returns True at the first invalid value, after a message, and False when everything passes.
    ''' It checks the offset (unless concentric), depth, diameter, height and a rotation of 0 to
    ''' 360, then requires the machining rows to be filled without gaps from row 0.
    ''' </summary>
    Private Function Validationofcontrol() As Boolean
        Dim tmpText As String
        tmpText = "EnterANumericValueGreaterThanzero"
        'check concentricity first, this gives all up the jump on other validations
        If Not ChkIsConcentric Then
            ' The offset is rounded to 5 decimals in place before the check, so the field keeps
            ' the rounded value.
            TextUCOffset = Math.Round(EvaluateToDouble(TextUCOffset), 5)
            If CDbl(TextUCOffset) <= 0 Then
                MsgBox(resManager.GetString(tmpText), MsgBoxStyle.OkOnly, "MDTools")
                If Not cavityXSectionControl Is Nothing Then cavityXSectionControl.SetFocusToTextBox("UndercutOffset")
                Return True
            End If
        End If
        If EvaluateToDouble(TextUCDepth) < 0 Then
            MsgBox(resManager.GetString(tmpText), MsgBoxStyle.OkOnly, "MDTools")
            If Not cavityXSectionControl Is Nothing Then cavityXSectionControl.SetFocusToTextBox("UndercutDepth")
            Return True

        ElseIf EvaluateToDouble(TextUCDia) <= 0 Then
            MsgBox(resManager.GetString(tmpText), MsgBoxStyle.OkOnly, "MDTools")
            If Not cavityXSectionControl Is Nothing Then cavityXSectionControl.SetFocusToTextBox("UndercutDiameter")
            Return True
        ElseIf EvaluateToDouble(TextUCHeight) <= 0 Then
            MsgBox(resManager.GetString(tmpText), MsgBoxStyle.OkOnly, "MDTools")
            Return True
        ElseIf EvaluateToDouble(cmbRotationAngle.Text) < 0 Or EvaluateToDouble(cmbRotationAngle.Text) > 360 Then
            MsgBox(resManager.GetString("EnterAPositiveNumericValueInTheRangeOf0To360"), MsgBoxStyle.OkOnly, "MDTools")
            cmbRotationAngle.Focus()
            Return True

        Else
            ' Each row's four cells are joined into one string, and an empty string means the row
            ' is empty.
            Dim sRow0 As String, sRow1 As String, sRow2 As String, sRow3 As String, sRow4 As String, sRow5 As String
            sRow0 = CStr(DataGridView1.Rows(0).Cells(0).Value) & CStr(DataGridView1.Rows(0).Cells(1).Value) & CStr(DataGridView1.Rows(0).Cells(2).Value) & CStr(DataGridView1.Rows(0).Cells(3).Value)
            sRow1 = CStr(DataGridView1.Rows(1).Cells(0).Value) & CStr(DataGridView1.Rows(1).Cells(1).Value) & CStr(DataGridView1.Rows(1).Cells(2).Value) & CStr(DataGridView1.Rows(1).Cells(3).Value)
            sRow2 = CStr(DataGridView1.Rows(2).Cells(0).Value) & CStr(DataGridView1.Rows(2).Cells(1).Value) & CStr(DataGridView1.Rows(2).Cells(2).Value) & CStr(DataGridView1.Rows(2).Cells(3).Value)
            sRow3 = CStr(DataGridView1.Rows(3).Cells(0).Value) & CStr(DataGridView1.Rows(3).Cells(1).Value) & CStr(DataGridView1.Rows(3).Cells(2).Value) & CStr(DataGridView1.Rows(3).Cells(3).Value)
            sRow4 = CStr(DataGridView1.Rows(4).Cells(0).Value) & CStr(DataGridView1.Rows(4).Cells(1).Value) & CStr(DataGridView1.Rows(4).Cells(2).Value) & CStr(DataGridView1.Rows(4).Cells(3).Value)
            sRow5 = CStr(DataGridView1.Rows(5).Cells(0).Value) & CStr(DataGridView1.Rows(5).Cells(1).Value) & CStr(DataGridView1.Rows(5).Cells(2).Value) & CStr(DataGridView1.Rows(5).Cells(3).Value)
            ' The highest filled row decides how many rows above it must be filled, and the first
            ' empty one is reported. For example, with row 3 filled and row 1 empty, "Row1 can not
            ' be blank" is shown.
            If (CStr(DataGridView1.Rows(6).Cells(0).Value) & CStr(DataGridView1.Rows(6).Cells(1).Value) & CStr(DataGridView1.Rows(6).Cells(2).Value) & CStr(DataGridView1.Rows(6).Cells(3).Value)).Trim <> "" Then
                If sRow5 = "" Then
                    MsgBox(resManager.GetString("MachiningRow5CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                    DataGridView1.Rows(5).Selected = True
                    Return True
                Else

                    If sRow4 = "" Then
                        MsgBox(resManager.GetString("MachiningRow4CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                        Return True
                    Else

                        If sRow3 = "" Then
                            MsgBox(resManager.GetString("MachiningRow3CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                            Return True
                        Else

                            If sRow2 = "" Then
                                MsgBox(resManager.GetString("MachiningRow2CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                                Return True
                            Else

                                If sRow1 = "" Then
                                    MsgBox(resManager.GetString("MachiningRow1CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                                    Return True
                                Else

                                    If sRow0 = "" Then
                                        MsgBox(resManager.GetString("MachiningRow0CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' Same gap rule when row 6 is empty, starting from row 5.
                If sRow5 <> "" Then
                    If sRow4 = "" Then
                        MsgBox(resManager.GetString("MachiningRow4CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                        Return True
                    Else
                        If sRow3 = "" Then
                            MsgBox(resManager.GetString("MachiningRow3CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                            Return True
                        Else
                            If sRow2 = "" Then
                                MsgBox(resManager.GetString("MachiningRow2CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                                Return True
                            Else
                                If sRow1 = "" Then
                                    MsgBox(resManager.GetString("MachiningRow1CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                                    Return True
                                Else
                                    If sRow0 = "" Then
                                        MsgBox(resManager.GetString("MachiningRow0CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' Same gap rule starting from row 4. The branches below repeat it for rows 3,
                    ' 2 and 1.
                    If sRow4 <> "" Then
                        If sRow3 = "" Then
                            MsgBox(resManager.GetString("MachiningRow3CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                            Return True
                        Else
                            If sRow2 = "" Then
                                MsgBox(resManager.GetString("MachiningRow2CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                                Return True
                            Else
                                If sRow1 = "" Then
                                    MsgBox(resManager.GetString("MachiningRow1CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                                    Return True
                                Else
                                    If sRow0 = "" Then
                                        MsgBox(resManager.GetString("MachiningRow0CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    Else
                        If sRow3 <> "" Then
                            If sRow2 = "" Then
                                MsgBox(resManager.GetString("MachiningRow2CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                                Return True
                            Else
                                If sRow1 = "" Then
                                    MsgBox(resManager.GetString("MachiningRow1CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                                    Return True
                                Else
                                    If sRow0 = "" Then
                                        MsgBox(resManager.GetString("MachiningRow0CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                                        Return True
                                    End If
                                End If
                            End If
                        Else
                            If sRow2 <> "" Then
                                If sRow1 = "" Then
                                    MsgBox(resManager.GetString("MachiningRow1CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                                    Return True
                                Else
                                    If sRow0 = "" Then
                                        MsgBox(resManager.GetString("MachiningRow0CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                                        Return True
                                    End If
                                End If
                            Else
                                If sRow1 <> "" Then
                                    If sRow0 = "" Then
                                        MsgBox(resManager.GetString("MachiningRow0CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function
    Private Sub EnableDIsableOrientationControl(ByVal IsEnable As Boolean)
        LblOrientation.Enabled = IsEnable
        cmbRotationAngle.Enabled = IsEnable
        LblOrientationDegree.Enabled = IsEnable
    End Sub
    ''' <summary>
    ''' Builds the 2D cross-section of the parent cavity and shows it in the element host. It draws
    ''' the built-in undercuts plus the edited one and highlights the edited one.
    ''' UpdateUndercutValue and the focus handler later read the edited values back from this
    ''' control.
    ''' </summary>
    Private Sub DrawUndercutXsectionPreview(ByVal oApp As SldWorks, ByVal CavityData As CavityData, ByVal LenUnit As String, ByVal UCGUID As String)
        Dim lCircleIndex As Short
        Dim oCavity As New Cavity
        Dim oLayoutVariables As VESTReadCavityData985.Extensions.classes.LayoutVariables

        ' The cavity object is filled from CavityData. The 13 circle diameters (0 to 12) that have
        ' text are then replaced by their evaluated numbers.
        PopulateCavityObject(CavityData, oCavity)
        For lCircleIndex = 0 To 12
            If Not oCavity.GetCircleDia(lCircleIndex) = "" Then
                oCavity.SetCircleDia(lCircleIndex, EvaluateToDouble(oCavity.GetCircleDia(lCircleIndex)))
            End If
        Next


        Dim oException As Exception
        Try
            ' The control is sized in 96-DPI units, so the host's scaled pixel size is converted
            ' back first. A construction failure is shown as a message.
            cavityXSectionControl = New CavityXSectionControl985.CavityXSectionControl(ChangeValueToBaseDPI(ElementHost1.Width), ChangeValueToBaseDPI(ElementHost1.Height), oCavity, LenUnit)
        Catch ex As Exception
            oException = ex
            MsgBox(oException.Message, MsgBoxStyle.OkOnly, "MDTools")
        End Try
        ' Erases before configuring, so a redraw starts from an empty drawing.
        cavityXSectionControl.EraseDrawing()
        oLayoutVariables = New LayoutVariables()
        oLayoutVariables.PartDocument = oPartDoc

        ' The dead-area colour comes from the part's layout settings.
        cavityXSectionControl.DeadAreaColor = oLayoutVariables.DAColor
        cavityXSectionControl.WorkingAreaColor = &H10000
        cavityXSectionControl.ShowManifoldSurface = True
        cavityXSectionControl.ShowDimensionFromLS = oCavity.IsSunCavity
        'The newly added undercut does not show the net label in here.
        'now passing features data to this method
        cavityXSectionControl.ShowManifoldSurface = True
        cavityXSectionControl.ShowDimensionFromLS = oCavity.IsSunCavity
        ' Nets are read from the model so the drawing can label which net each port belongs to.
        cavityXSectionControl.Nets = getNets(oApp, Model, CavityData)
        cavityXSectionControl.ShowLSLabel = True

        Dim ScaleFactor As Double = cavityXSectionControl.GetScaleFactor
        ' The WPF control is placed in the WinForms element host before drawing.
        ElementHost1.Child = cavityXSectionControl

        Dim oUndercuts As mUndercutData
        Dim intCurrentUCIndex As Short = 1
        Dim UndercutCollectionToDraw As Collection = New Collection

        ' Only built-in undercuts and the edited one are drawn. intCurrentUCIndex is the edited
        ' one's 1-based position in that collection. For example, built-in, edited, built-in gives
        ' 2.
        If Not CavityData Is Nothing Then
            For Each oUndercuts In UCAttachedWithThisCavity
                Dim oUC As CUnderCut = New CUnderCut

                'Added Undercuts Attached to the Virtual Cavity
                If oUndercuts.IsBuiltInCavity Or oUndercuts.UndercutID = UCGUID Then
                    ' CUnderCut is the drawing model, filled from the attached-undercut record.
                    PopulateUCData(oUC, oUndercuts)
                    UndercutCollectionToDraw.Add(oUC)

                    If oUndercuts.UndercutID = UCGUID Then
                        intCurrentUCIndex = UndercutCollectionToDraw.Count
                    End If
                End If

            Next
        End If
        ' The current index tells the control which undercut's values are editable.
        cavityXSectionControl.DrawWithUndercuts(True, True, UndercutCollectionToDraw, True, False, intCurrentUCIndex, True, False)
    End Sub

    ''' <summary>
    ''' Reacts to the control's concentric checkbox by toggling the orientation controls, reading
    ''' all values back and redrawing the 3D preview.
    ''' </summary>
    Private Sub cavityXSectionControl_ConcentricCheckboxChecked(ByVal IsChecked As Boolean) Handles cavityXSectionControl.ConcentricCheckboxChecked

        EnableDIsableOrientationControl(IsChecked)
        UpdateUndercutValue()
        Me.DrawUndercutPreview(ParentCavCP)

    End Sub

    ''' <summary>
    ''' Runs when a dimension box loses focus. Non-positive values are ignored. Otherwise the value
    ''' is copied into its field, the matching checks run without overlap tests, and the 3D preview
    ''' is redrawn. The validation result only produces messages, and the value is kept either way.
    ''' </summary>
    Private Sub cavityXSectionControl_DimensionGainedKeyboardFocus(ByVal IdentifierName As String, ByVal NewValue As String) Handles cavityXSectionControl.DimensionLostKeyboardFocus
        If EvaluateToDouble(NewValue) <= 0 Then Exit Sub

        ' The offset box checks only offset limits and the diameter box only diameter limits.
        ' Depth and height run neither flag and only hit the unconditional checks.
        Select Case IdentifierName
            Case "UndercutOffset"
                TextUCOffset = NewValue

                ValidateUCDiminsions(False, False, True)

            Case "UndercutDiameter"
                TextUCDia = NewValue
                ValidateUCDiminsions(False, True, False)
            Case "UndercutDepth"
                TextUCDepth = NewValue
                ValidateUCDiminsions(False, False, False)
            ' Depth from LS and plain depth share TextUCDepth, which for a sun cavity is already
            ' LS-relative.
            Case "UndercutDepthFromLS"
                TextUCDepth = NewValue
                ValidateUCDiminsions(False, False, False)
            Case "UndercutHeight"
                TextUCHeight = NewValue
                ValidateUCDiminsions(False, False, False)
        End Select
        ' The preview is redrawn even when validation showed a message.
        DrawUndercutPreview(ParentCavCP)

    End Sub
    ''' <summary>
    ''' Handles both picking a value and typing. A blank text is ignored, a number from 0 to 360
    ''' becomes oSlotRotation and redraws the 3D preview, and anything else shows the range message
    ''' and keeps the previous rotation.
    ''' </summary>
    Private Sub cmbRotationAngle_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRotationAngle.SelectedIndexChanged, cmbRotationAngle.TextChanged
        'If rotation angle is blank, don't need to validate it
        If Me.cmbRotationAngle.Text.Trim = "" Then Exit Sub

        If Microsoft.VisualBasic.IsNumeric(Me.cmbRotationAngle.Text) Then

            If EvaluateToDouble(Me.cmbRotationAngle.Text) < 0 Or EvaluateToDouble(Me.cmbRotationAngle.Text) > 360 Then
                MsgBox(resManager.GetString("EnterAPositiveNumericValueInTheRangeOf0To360"), MsgBoxStyle.OkOnly, "MDTools")
                cmbRotationAngle.Focus()
                Exit Sub
            End If
            oSlotRotation = CDbl(Me.cmbRotationAngle.Text)
            Me.DrawUndercutPreview(ParentCavCP)
        Else
            MsgBox(resManager.GetString("EnterAPositiveNumericValueInTheRangeOf0To360"), MsgBoxStyle.OkOnly, "MDTools")
            cmbRotationAngle.Focus()
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Redraws the cross-section after a port or library change. It re-reads the attached undercuts
    ''' from oCavData and, for the edited one, overrides the stored data with the current port,
    ''' height, depth, offset and diameter fields.
    ''' </summary>
    Private Sub ReDrawUndercutXSectionPreview()
        cavityXSectionControl.EraseDrawing()
        Dim UndercutCollectionToDraw As Collection = New Collection
        Dim intCurrentUCIndex As Short = 1

        If Not oCavData Is Nothing Then
            ' The list is fetched fresh here rather than from UCAttachedWithThisCavity.
            For Each oUndercuts As mUndercutData In oCavData.GetUndercutsAttachedWithThisCavity
                Dim oUC As CUnderCut = New CUnderCut

                'Added Undercuts Attached to the Virtual Cavity
                If oUndercuts.IsBuiltInCavity Or oUndercuts.UndercutID = oUnderCutData.CavityID Then
                    PopulateUCData(oUC, oUndercuts)

                    If oUndercuts.UndercutID = oUnderCutData.CavityID Then

                        ' Free10 carries the selected port number as text to the drawing.
                        oUC.Free10 = cmbPort.Text
                        oUC.Height = TextUCHeight

                        ' The drawing takes depth from the cavity top, so a sun cavity's
                        ' LS-relative field gets the LS circle depth added back.
                        Dim dCavDepth As Double = EvaluateToDouble(TextUCDepth)
                        If oCavData.IsSunCavity Then dCavDepth = oCavData.GetCircleDepth(oCavData.LSCircleNumber) + dCavDepth

                        oUC.Depth = EvaluateToDouble(dCavDepth)
                        oUC.OffsetDistance = TextUCOffset
                        oUC.Diameter = TextUCDia

                        ' Set before Add, so it equals the 1-based position the edited undercut is
                        ' about to take.
                        intCurrentUCIndex = UndercutCollectionToDraw.Count + 1
                    End If
                    UndercutCollectionToDraw.Add(oUC)

                End If
            Next
        End If
        cavityXSectionControl.DrawWithUndercuts(True, True, UndercutCollectionToDraw, True, False, intCurrentUCIndex, True, False)
    End Sub

    ''' <summary>
    ''' Lets only digits, numpad digits, the numpad decimal point, Delete, Backspace and the left
    ''' and right arrows through. It decides from the key recorded in From_KeyDown, not from the
    ''' typed character.
    ''' </summary>
    Private Sub cmbRotationAngle_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbRotationAngle.KeyPress
        If Not (KeyPressKeyCode = Keys.Decimal _
                Or KeyPressKeyCode = Keys.D0 Or KeyPressKeyCode = Keys.D1 Or KeyPressKeyCode = Keys.D2 _
                Or KeyPressKeyCode = Keys.D3 Or KeyPressKeyCode = Keys.D4 Or KeyPressKeyCode = Keys.D5 _
                Or KeyPressKeyCode = Keys.D6 Or KeyPressKeyCode = Keys.D7 Or KeyPressKeyCode = Keys.D8 _
                Or KeyPressKeyCode = Keys.D9 Or KeyPressKeyCode = Keys.Delete Or KeyPressKeyCode = Keys.Back _
                Or KeyPressKeyCode = Keys.Left Or KeyPressKeyCode = Keys.Right Or KeyPressKeyCode = Keys.NumPad0 _
                Or KeyPressKeyCode = Keys.NumPad1 Or KeyPressKeyCode = Keys.NumPad2 Or KeyPressKeyCode = Keys.NumPad3 _
                Or KeyPressKeyCode = Keys.NumPad4 Or KeyPressKeyCode = Keys.NumPad5 Or KeyPressKeyCode = Keys.NumPad6 _
                Or KeyPressKeyCode = Keys.NumPad7 Or KeyPressKeyCode = Keys.NumPad8 Or KeyPressKeyCode = Keys.NumPad9 _
                ) Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Copies the four dimension values and the concentric flag from the cross-section control into
    ''' the fields. The control must already exist, which DrawUndercutXsectionPreview ensures. An
    ''' unconvertible concentric value keeps the previous flag.
    ''' </summary>
    Private Sub UpdateUndercutValue()

        TextUCOffset = cavityXSectionControl.GetUndercutUpdatedValue("UndercutOffset")
        TextUCDia = cavityXSectionControl.GetUndercutUpdatedValue("UndercutDiameter")
        TextUCDepth = cavityXSectionControl.GetUndercutUpdatedValue("UndercutDepth")
        TextUCHeight = cavityXSectionControl.GetUndercutUpdatedValue("UndercutHeight")
        If cavityXSectionControl.GetUndercutUpdatedValue("ChkConcentric") Is Nothing Then
            ChkIsConcentric = False
        ElseIf Trim(cavityXSectionControl.GetUndercutUpdatedValue("ChkConcentric")) = "" Then
            ChkIsConcentric = False
        Else
            Try
                ChkIsConcentric = CBool(cavityXSectionControl.GetUndercutUpdatedValue("ChkConcentric"))
            Catch ex As Exception

            End Try

        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the temporary 3D undercut in the model at the current field values. It needs parent
    ''' data, an anchor point and a positive diameter and height, and otherwise returns Nothing
    ''' without drawing. The depth passed on is converted to the reference the graphics expect, and
    ''' the previous graphics are removed first.
    ''' </summary>
    Private Function DrawUndercutPreview(ByVal NewCp As MathPoint)
        Dim cCoord As CavityData = oCavData

        If Not cCoord Is Nothing And Not NewCp Is Nothing And EvaluateToDouble(TextUCDia) > 0 And EvaluateToDouble(TextUCHeight) > 0 Then

            ' Axis and face are fetched only once they are missing. The face is cleared after each
            ' draw, so it is re-read every time.
            If oCavityAxis Is Nothing Then Call cCoord.CavityAxis(Me.oCavityAxis)
            If oCavityFace Is Nothing Then Call cCoord.GetCavityFace(oCavityFace)
            Dim dLSDepth As Double

            dLSDepth = EvaluateToDouble(TextUCDepth)

            ' For a sun cavity with a port at or after BottomPortNumber, the depth is taken from
            ' the LS depth: minus the field when that port's upper edge lies above the LS circle,
            ' plus it otherwise. For example, an LS depth of 5 and a field of 2 give 3 or 7. With
            ' a port before BottomPortNumber selected, the field value is used as is.
            If oCavData.IsSunCavity Then

                Dim indexPort As Short
                If cmbPort.Text.Trim <> "" Then
                    indexPort = CShort(cmbPort.Text)
                    If indexPort >= BottomPortNumber Then
                        If (CDbl(oCavData.GetPortDepth(indexPort)) - CDbl(oCavData.GetPortDiameter(indexPort)) / 2) < CDbl(oCavData.GetCircleDepth(oCavData.LSCircleNumber)) Then
                            dLSDepth = EvaluateToDouble(oCavData.LSDepth) - dLSDepth
                        Else
                            dLSDepth = EvaluateToDouble(oCavData.LSDepth) + dLSDepth
                        End If
                    End If
                Else
                    ' With no port chosen, the field is added to the LS depth. For example, 5 plus
                    ' 7 gives 12.
                    dLSDepth = EvaluateToDouble(oCavData.LSDepth) + dLSDepth
                End If

            ElseIf oCavData.CavityType.ToUpperInvariant <> "DH".ToUpperInvariant Then
                ' Other non-DH cavities add the parent's first circle depth. For example, 7 plus 2
                ' gives 9. DH uses the field unchanged.
                dLSDepth = dLSDepth + EvaluateToDouble(oCavData.Circle0Depth)
            End If

            ' Cleanup errors are ignored, and the reference is always cleared so a fresh graphics
            ' object is built.
            Try
                If Not IsNothing(oUCGraphics) Then
                    oUCGraphics.CleanUP()
                End If
            Catch
            Finally
                oUCGraphics = Nothing
            End Try
            oUCGraphics = New VESTCavityGraphics985.CreateGraphics(oApp, oPartDoc, LengthUnit)

            'Create graphics data as per the current port number and depth of the port selected.
            Call oUCGraphics.CreateUndercutGraphics(EvaluateToDouble(TextUCDia), _
                                                    dLSDepth, _
                                                    EvaluateToDouble(TextUCHeight), _
                                                    CDbl(oSlotRotation), _
                                                    EvaluateToDouble(TextUCOffset), _
                                                    CDbl(oCavData.AngleAlpha), _
                                                    CDbl(oCavData.AngleBeta), _
                                                    NewCp, _
                                                    oCavityFace, _
                                                    False)
            ' Cleared so the next draw fetches the face again.
            oCavityFace = Nothing

        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns True when a value is invalid, after a message. Diameter and height must be above 0
    ''' and the rotation between 0 and 360. Falling through returns the default False, which means
    ''' valid.
    ''' </summary>
    Private Function ValidateUCControls() As Boolean
        Dim tmpText As String
        tmpText = "EnterANumericValueGreaterThanzero"

        If (EvaluateToDouble(TextUCDia) <= 0) Then
            MsgBox(resManager.GetString(tmpText), MsgBoxStyle.OkOnly, "MDTools")
            If Not cavityXSectionControl Is Nothing Then
                cavityXSectionControl.SetFocusToTextBox("UndercutDiameter")
            End If
            ValidateUCControls = True
            Exit Function
        ElseIf (EvaluateToDouble(TextUCHeight) <= 0) Then
            MsgBox(resManager.GetString(tmpText), MsgBoxStyle.OkOnly, "MDTools")
            ValidateUCControls = True
            Exit Function
        ElseIf (EvaluateToDouble(cmbRotationAngle.Text) < 0) Or (EvaluateToDouble(cmbRotationAngle.Text) > 360) Then
            ' Rotation gets focus on the combo itself, because it is not part of the cross-section
            ' control.
            MsgBox(resManager.GetString("EnterAPositiveNumericValueInTheRangeOf0To360"), MsgBoxStyle.OkOnly, "MDTools")
            cmbRotationAngle.Focus()
            ValidateUCControls = True
            Exit Function
        End If
    End Function
    ''' <summary>
    ''' Converts a pixel size at the screen's horizontal DPI back to 96-DPI units. For example, 192
    ''' pixels at 144 DPI gives 128.
    ''' </summary>
    Private Overloads Function ChangeValueToBaseDPI(ByVal Value As Double) As Double

        Dim H_Resolution As Double
        Dim oGraphics As Graphics = Me.CreateGraphics()
        H_Resolution = oGraphics.DpiX
        ChangeValueToBaseDPI = Value * 96 / H_Resolution
        oGraphics.Dispose()
    End Function

#Region "ResolutionChange"

    Private WithEvents objPopup As frmPopup
    Private LocOffsetX As Integer
    Private LocOffsetY As Integer

    ''' <summary>
    ''' A left click on an empty area of the form closes any open popup.
    ''' </summary>
    Private Sub Form_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        If (e.Button = MouseButtons.Left AndAlso GetChildAtPoint(e.Location) Is Nothing) Then
            If Not (objPopup Is Nothing) Then
                objPopup.Close()
                objPopup = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' An open popup follows the form when it is moved, keeping its stored offset from the form's
    ''' corner. Errors while moving it are ignored.
    ''' </summary>
    Private Sub Form_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        Try
            If Not (objPopup Is Nothing) Then
                Try
                    objPopup.Left = Me.Left + LocOffsetX
                    objPopup.Top = Me.Top + LocOffsetY
                Catch ex As Exception

                End Try
            End If
        Catch Excep As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns the given size adjusted for the form's DPI, and the grid-border checks compare it
    ''' with the unscaled height.
    ''' </summary>
    Private Overloads Function ChangeValAccToDPI(ByVal InpVal As Double) As Double
        Return CavityData.ChangeDimValueAccordingToDPI(InpVal, Me)
    End Function

    ''' <summary>
    ''' Runs once the form is first visible, so the one-pixel move of the sequence grid is applied
    ''' only once.
    ''' </summary>
    Private Sub frmEditUnderCut_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        If Not IsTendsToZero(ChangeValAccToDPI(DataGridView1.Height) - DataGridView1.Height) Then
            DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
            'Under the machining table, in 120% view,
            'there is a little gap between table (datagridview1) and sequencing table,
            'so after applying the code, it looks missing. this is gap is of 1 pixel and is due to
            'border style. So moving the sequencing table(datagridview2) 1 pixel up.
            DataGridView2.Location = New System.Drawing.Point(DataGridView2.Location.X, DataGridView2.Location.Y - 1)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' CommonFunctions decides which characters the name field accepts. A True result suppresses
    ''' the key.
    ''' </summary>
    Private Sub SFName_KeyPress(sender As Object, e As KeyPressEventArgs) Handles SFName.KeyPress
        If CommonFunctions.IntFeild_onkeyPress((e.KeyChar), SFName) Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Checks that the undercut depth falls on a step of the parent cavity. The parent is found
    ''' through the GUID in the undercut data's Free1, the depth is converted to a depth from the
    ''' top, and a lookup that finds no step (-1) shows the maximum depth, focuses the depth box and
    ''' returns False.
    ''' </summary>
    Private Function ValidateUnderCutDepth(ByVal tmpCData As CavityData, ByVal Depth As Double) As Boolean
        Dim MaxDepth As Double = 0
        ' The parent is looked up by GUID, independent of oCavData.
        Dim tmpCData1 As CavityData = GetParentCavityData(oApp, Model, tmpCData.Free1)
        Dim tmpP As New Cavity()
        PopulateCavityObject(tmpCData1, tmpP)
        ' The geometry object supplies the step depths and cavity height used below.
        cavityGeometry = New CavityXSectionControl985.CavityGeometry(tmpP)
        ' Outside DH cavities the undercut depth is shifted by the first step's depth from the
        ' top, and the limit shown to the user excludes the first circle's depth.
        If Not tmpP.CavityType.ToUpperInvariant.Trim = "DH" Then
            Depth = Depth + cavityGeometry.GetStepDepthFromTop(0)
            MaxDepth = (cavityGeometry.GetCavityHeight1) - (EvaluateToDoubleT(tmpP.GetCircleDepth(0)))
        Else
            MaxDepth = (cavityGeometry.GetCavityHeight1)
        End If
        ' For a sun cavity the LS circle depth is also added, the result is made positive, and the
        ' shown limit excludes the LS depth as well.
        If tmpP.IsSunCavity Then
            Dim tCircleNumber = CShort(tmpCData1.LSCircleNumber)
            Depth = Depth + evaluateCircleDia(tmpP.GetCircleDepth(tCircleNumber))
            Depth = Math.Abs(Depth)
            MaxDepth = (cavityGeometry.GetCavityHeight1) - evaluateCircleDia(tmpP.GetCircleDepth(tCircleNumber)) - (EvaluateToDoubleT(tmpP.GetCircleDepth(0)))
        End If
        ' GetStepNumberAtDepth returning -1 means the depth lies beyond every step, for example
        ' below the cavity bottom.
        If cavityGeometry.GetStepNumberAtDepth(Depth) = -1 Then
            MsgBox(resManager.GetString("UndercutDepthShouldBeLessThan") & " " & Math.Round(MaxDepth, 4) & resManager.GetString("AS4"), MsgBoxStyle.Information, "MDTools")
            If Not Me.cavityXSectionControl Is Nothing Then cavityXSectionControl.SetFocusToTextBox("UndercutDepth")
            tmpCData = Nothing
            tmpP = Nothing
            tmpCData1 = Nothing
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the cavity data for a parent GUID, or Nothing when the lookup finds none, because
    ''' the function then ends without a return value.
    ''' </summary>
    Private Function GetParentCavityData(ByVal swApp As SldWorks, ByVal PartDoc As ModelDoc2, ByVal ParentID As String) As CavityData
        Dim oLayout As LayoutVariables
        oLayout = New LayoutVariables(swApp, PartDoc)
        Dim tCData As CavityData = oLayout.GetCavityDataWithGUID(swApp, PartDoc, ParentID)
        If Not tCData Is Nothing Then
            Return tCData
        End If
        tCData = Nothing
    End Function

    ''' <summary>
    ''' At high display scaling the sequence grid is moved to a fixed spot, (10, 34) multiplied by
    ''' the DPI factors. For example, if StandardDpi were 96 and the screen ran at 144 DPI, the
    ''' factor would be 1.5 and the grid would go to (15, 51), provided 1.5 reaches HighScaleFactor.
    ''' Errors leave the layout unchanged.
    ''' </summary>
    Private Sub frmEditUnderCut_Layout(sender As Object, e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout
        Try
            'HDPI RESOLUTION CHANGES
            'This is to set the location if control as true in 125%
            Dim screenHeight As Integer
            Dim screenWidth As Integer
            Dim currentDpiX As Single
            Dim currentDpiY As Single
            Dim widthExpansionCoefficient As Single
            Dim heightExpansionCoefficient As Single

            Dim x_axis_location As Integer = 10
            Dim y_axis_location As Integer = 34

            Dim MyGraphics As Graphics = Me.CreateGraphics()
            ' Get the current DPI
            currentDpiX = MyGraphics.DpiX
            currentDpiY = MyGraphics.DpiY

            ' Calculates the expansion coefficient
            widthExpansionCoefficient = currentDpiX / _4kUtils.StandardDpi
            heightExpansionCoefficient = currentDpiY / _4kUtils.StandardDpi

            MyGraphics.Dispose()
            MyGraphics = Nothing

            ' Below HighScaleFactor the designer position is kept.
            If widthExpansionCoefficient >= _4kUtils.HighScaleFactor Then
                x_axis_location = CInt(x_axis_location * widthExpansionCoefficient)
                y_axis_location = CInt(y_axis_location * heightExpansionCoefficient)
                Me.DataGridView2.Location = New Point(x_axis_location, y_axis_location)
            End If

        Catch ex As Exception

        End Try
    End Sub
End Class
