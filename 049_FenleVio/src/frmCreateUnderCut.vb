' Runs a modeless dialog that adds an undercut to a cavity feature in the active SolidWorks part,
' showing a 2D cross-section and a 3D preview while the user edits. GetInstance creates the single
' form and ShowForm shows it over the SolidWorks window. Load then reads the cavity, either from
' the feature given at construction through chkCavity_CheckStateChanged or from an oCavity set
' beforehand, and PopulateForm fills in default dimensions, ports, library undercuts and machining
' rows. The four dimensions are kept as strings in the TextUC fields, which port picks, library
' picks and the cross-section control's events update, and every validator and preview reads them
' from there. CmdOK_Click validates, builds either a virtual undercut or a real feature through
' oSlots, writes machining info, saves defaults to settings and closes, after which FormClosed
' releases the SolidWorks references and clears the shared instance.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Data.OleDb
Imports VESTVirtualFeature985.VDataContainer
Imports VESTVirtualFeature985

Partial Public Class frmCreateUnderCut
	Inherits System.Windows.Forms.Form

    Private unhookRequired As Boolean = True
    Private isKeyPressed As Boolean = False
    ' ''Any keypress
    'Plain ASCII keys
    Private isKeyDown As Boolean = True
    ''' <summary>
    ''' Set only by the constructor, and only when it receives a live application and a part
    ''' document. While it is False, Load stops after building the index grid and ShowForm does
    ''' nothing, so a form built for any other document never touches SolidWorks.
    ''' </summary>
    Private isInitialised As Boolean = False
    ''' <summary>
    ''' The parent cavity the undercut is added to. It is Friend so the creating code can assign it
    ''' directly. PopulateForm, the validators and both previews dereference it, so when
    ''' IsUndercutBuild is off it must be set before Load runs.
    ''' </summary>
    Friend oCavity As VESTReadCavityData985.Extensions.classes.CavityData
    Private oCoordinateSystem As VESTCavityGraphics985.CoordinateSystem
    Private oUCGraphics As VESTCavityGraphics985.CreateGraphics
    Private oApp As SolidWorks.Interop.sldworks.SldWorks
    Private Model As SolidWorks.Interop.sldworks.ModelDoc2
    Private swSelMgr As SolidWorks.Interop.sldworks.SelectionMgr
    ''' <summary>
    ''' The SolidWorks feature whose cavity is read. CmdOK_Click refuses to run while it is Nothing.
    ''' When a built-in undercut is picked, it is replaced by the parent cavity's feature.
    ''' </summary>
    Public oSelectedCavity As Object
    Private oSlots As Slots
    ''' <summary>
    ''' Feature passed to the constructor, kept only when IsUndercutBuild is set.
    ''' chkCavity_CheckStateChanged reads the cavity from this feature rather than from the current
    ''' selection.
    ''' </summary>
    Private ObjFeat As SolidWorks.Interop.sldworks.Feature


    ''' <summary>
    ''' Rotation in degrees, taken from cmbRotationAngle. It is reset to 0 when a library undercut
    ''' is picked and whenever ValidateUCDimensions treats the undercut as concentric.
    ''' </summary>
    Private SlotRotation As Double
    ''' <summary>
    ''' Net name worked out in CmdOK_Click from the parent cavity's ports, then passed to the new
    ''' feature.
    ''' </summary>
    Private NetName As String
    ''' <summary>
    ''' Set True by OK, Cancel and FormClosed, and set False only by Load. While it is True,
    ''' oPartDoc_NewSelectionNotify ignores selection changes, so creating the feature or closing
    ''' the form cannot re-enter chkCavity_CheckStateChanged.
    ''' </summary>
    Private IsCancel As Boolean
    Private LengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e 'Length Unit of database
    ''' <summary>
    ''' The single open instance. GetInstance refuses to build a second form until FormClosed sets
    ''' this back to Nothing.
    ''' </summary>
    Private Shared myInstance As frmCreateUnderCut
    Private FAccessCode As String 'to save accesscode
    ''' <summary>
    ''' Number of the port with a blank or zero diameter, which GetPortDataExcludingBottom leaves
    ''' out of CmbPort. CmbPort_SelectedIndexChanged and DrawUndercutPreview use it to map list
    ''' positions back to real port numbers.
    ''' </summary>
    Private BottomPortNumber As Int16
    ''' <summary>
    ''' Declared WithEvents so that NewSelectionNotify on the active part reaches
    ''' oPartDoc_NewSelectionNotify. FormClosed clears it, which stops those events.
    ''' </summary>
    Private WithEvents oPartDoc As SolidWorks.Interop.sldworks.PartDoc

    ''' <summary>
    ''' Shared by every instance. The constructor creates a manager only when this is Nothing, and
    ''' FormClosed clears it, so each new form gets a fresh one unless SetResourceManager supplies
    ''' one first.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    ''' <summary>
    ''' The four undercut dimensions are held as text in document units. They are filled from
    ''' defaults, a chosen port, a library undercut or the cross-section control. Every validator
    ''' and preview converts them with EvaluateToDouble when it uses them. For a sun cavity the
    ''' depth is measured from the LS circle, not from the top.
    ''' </summary>
    Dim TextUCDia As String
    Dim TextUCDepth As String
    Dim TextUCHeight As String
    Dim TextUCOffset As String
    Dim ChkConcentric As Boolean
    ''' <summary>
    ''' WithEvents so the control's concentric checkbox and dimension focus events reach this form.
    ''' DrawUndercutXSectionPreview builds a new control each time a cavity is populated.
    ''' </summary>
    Private WithEvents cavityXSectionControl As CavityXSectionControl985.CavityXSectionControl
    ''' <summary>
    ''' Rebuilt by ValidateUnderCutDepth on every check, to measure step depths and the cavity
    ''' height.
    ''' </summary>
    Private WithEvents cavityGeometry As CavityXSectionControl985.CavityGeometry
    Private DatabaseUnit As String = "MM"
    ''' <summary>
    ''' Undercuts already attached to the parent cavity. PopulateForm captures them, and
    ''' ValidateUCDimensions uses them to reject an undercut that overlaps one of them in the same
    ''' port.
    ''' </summary>
    Private UCAttachedWithThisCavity As Collection
    ''' <summary>
    ''' Cleared while CmbLinkedUnderCuts_SelectedIndexChanged sets CmbPort.Text. This stops
    ''' CmbPort_SelectedIndexChanged from overwriting the library undercut's depth and height with
    ''' values taken from the port.
    ''' </summary>
    Private IsUpdatePortNumber As Boolean = True
    ''' <summary>
    ''' Set in Load to 0.0254 for inches and 0.001 otherwise, which is the length of one document
    ''' unit in metres.
    ''' </summary>
    Private UnitMultiplier As Double


    ' Shaking properties
    Private oCenterOffset As Double
    ''' <summary>
    ''' CmdOK_Click fills these after passing the entered values through ChangeValueInInternalUnit
    ''' with LengthUnit. The radius is half the entered diameter, so a diameter of 15 gives 7.5
    ''' before conversion.
    ''' </summary>
    Private oSlotRadius As Double
    Private oSlotDepth As Double
    Private oSlotHeight As Double
    Private oSlotFName As String
    Private oSlotOemName As String

    ''' <summary>
    ''' Cavity centre point in model coordinates that anchors the 3D preview. PopulateForm takes it
    ''' from the cavity face for a sun cavity and from the cavity centre otherwise.
    ''' </summary>
    Private ParentCavCP As SolidWorks.Interop.sldworks.MathPoint
    ''' <summary>
    ''' The axis is fetched once and then kept. The face is fetched on every draw and released again
    ''' by DrawUndercutPreview.
    ''' </summary>
    Private oCavityAxis As SolidWorks.Interop.sldworks.MathVector
    Private oCavityFace As SolidWorks.Interop.sldworks.Face

    ''' <summary>
    ''' Builds and localises the form. It keeps the SolidWorks references only when both the
    ''' application and the document are given and the document is a part; otherwise isInitialised
    ''' stays False and the form does nothing. oPartDoc is taken from oApp.ActiveDoc rather than
    ''' from oDocument, so events and graphics follow the document that is active at construction.
    ''' The part's current location and depth precision are read once here.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByRef Value As SolidWorks.Interop.sldworks.SldWorks, ByRef oDocument As SolidWorks.Interop.sldworks.ModelDoc2, _
                  ByVal nLengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e, _
                   Optional ByRef oSlotsObj As Slots = Nothing, _
                   Optional ByRef oFeatObj As SolidWorks.Interop.sldworks.Feature = Nothing)
        MyBase.New()
        'One time set up work
        ' A thread already in the apartment is left as it is (Mono refuses the call on any running thread).
        If System.Threading.Thread.CurrentThread.GetApartmentState() <> Threading.ApartmentState.STA Then System.Threading.Thread.CurrentThread.SetApartmentState(Threading.ApartmentState.STA)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Localize Forms.
        If resManager Is Nothing Then
            resManager = New VestLocalization.ResManager
        End If
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, ToolTip1)

        If Not Value Is Nothing And Not oDocument Is Nothing Then
            ' GetType here is the document-type member of IModelDoc2, not Object.GetType, which is
            ' why its result is compared with swDocPART.
            If CType(oDocument, SolidWorks.Interop.sldworks.IModelDoc2).GetType = SolidWorks.Interop.swconst.swDocumentTypes_e.swDocPART Then
                oApp = Value
                Model = oDocument
                oPartDoc = oApp.ActiveDoc
                swSelMgr = Model.SelectionManager
                LengthUnit = nLengthUnit
                oSlots = oSlotsObj
                If IsUndercutBuild Then
                    ObjFeat = oFeatObj
                End If
                isInitialised = True

                'Setup the coordinate system
                oCoordinateSystem = New VESTCavityGraphics985.CoordinateSystem(oApp, oPartDoc)

                Dim LyVariables As New VESTReadCavityData985.Extensions.classes.LayoutVariables(oApp, oPartDoc)
                nDecimalLocation = LyVariables.GetCurrentPrecision(oApp, oPartDoc, VESTReadCavityData985.PrecisionType.eLocation)
                nDecimalDepth = LyVariables.GetCurrentPrecision(oApp, oPartDoc, VESTReadCavityData985.PrecisionType.eDepth)

            End If
        End If
    End Sub

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Returns a new form when none is open, and Nothing when one already exists, so callers must
    ''' test the result before calling ShowForm. The feature argument is passed on only when
    ''' IsUndercutBuild is set.
    ''' </summary>
    Public Shared Function GetInstance(ByRef value As SolidWorks.Interop.sldworks.SldWorks, ByRef oDocument As SolidWorks.Interop.sldworks.ModelDoc2,
           ByVal nLengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e,
           ByRef oSlots As Slots, Optional ByRef Ofeat As SolidWorks.Interop.sldworks.Feature = Nothing) As frmCreateUnderCut


        If myInstance Is Nothing Then
            If IsUndercutBuild Then
                myInstance = New frmCreateUnderCut(value, oDocument, nLengthUnit, oSlots, Ofeat)
                Return myInstance
            Else
                myInstance = New frmCreateUnderCut(value, oDocument, nLengthUnit, oSlots)
                Return myInstance
            End If
        Else
            Return Nothing
        End If
    End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    ''' <summary>
    ''' Shows the form modelessly with the SolidWorks main window as its owner. A form that failed
    ''' to initialise is never shown.
    ''' </summary>
    Public Sub ShowForm()
        If isInitialised Then
            Me.Show(New SolidWorksWindow(oApp.Frame.GetHwnd))
        End If
    End Sub

    ''' <summary>
    ''' This is not an event handler; it is called from Load and from the selection notification. Any
    ''' failure ends the method and leaves OK disabled.
    ''' </summary>
    Private Sub chkCavity_CheckStateChanged()
        ' Resolves ObjFeat into oCavity through a fixed chain of checks. The feature type must be
        ' RevCut, BaseBody or AdvHoleWzd. The cavity must read. A built-in undercut is swapped for
        ' its parent. The version must be 2 or more, and the type must be CV, PORT or DH. Only
        ' when all of these pass does PopulateForm run and the controls unlock. A Nothing feature,
        ' or a feature of any other type, leaves the form as it was.
        On Error GoTo PopulateFailed
        oSelectedCavity = ObjFeat

        If oSelectedCavity Is Nothing Then
            If oApp Is Nothing Then
                Exit Sub

            End If
        ElseIf oSelectedCavity.GetTypeName = "RevCut" Or oSelectedCavity.GetTypeName = "BaseBody" Or oSelectedCavity.GetTypeName = "AdvHoleWzd" Then
            oCavity = New VESTReadCavityData985.Extensions.classes.CavityData(oApp, oSelectedCavity, Model, LengthUnit)

            ' A feature of an accepted type that does not read as a cavity is refused. The
            ' checkbox is cleared, so oPartDoc_NewSelectionNotify stops re-reading on later
            ' selections.
            If Not oCavity.PrepareCavityForRead Then
                MsgBox(resManager.GetString("SelectedCavityIsNotAnMdtoolsCavity"), MsgBoxStyle.Information, "MDTools")
                Err.Clear()
                chkCavity.CheckState = System.Windows.Forms.CheckState.Unchecked
                oCavity = Nothing

                If oApp Is Nothing Then
                    Exit Sub

                End If
                Exit Sub

            End If

            ' A built-in undercut stores its parent cavity's GUID in Free1. The parent's data and
            ' feature replace the picked ones, so the new undercut is attached to the parent. When
            ' Free1 is empty, nothing is populated.
            If oCavity.IsBulitInUC Then
                If oCavity.Free1 = String.Empty Then
                    Exit Sub
                End If

                Dim LyVar As New VESTReadCavityData985.Extensions.classes.LayoutVariables(oApp, Model)
                oCavity = LyVar.GetCavityDataWithGUID(oApp, oApp.ActiveDoc, oCavity.Free1)
                oSelectedCavity = oCavity.swFeature
                LyVar = Nothing
            End If


            ' Cavity data older than version 2 is refused with a message, and oCavity is cleared
            ' so no later handler works on it.
            If oCavity.CavityVersion < 2 Then
                MsgBox(resManager.GetString("OldVersionCavity") & vbNewLine & resManager.GetString("UpdateTheCavitiesBeforeRunningThisCommand"), MsgBoxStyle.Information, "MDTools")
                oCavity = Nothing
                If oApp Is Nothing Then
                    Exit Sub

                End If


                Exit Sub
            End If
            ' The comparison ignores case, so "port" and "Port" both pass. Any other type only
            ' shows a message and the controls stay locked.
            If (oCavity.CavityType.ToUpperInvariant <> "CV".ToUpperInvariant And oCavity.CavityType.ToUpperInvariant <> "PORT".ToUpperInvariant _
             And oCavity.CavityType.ToUpperInvariant <> "DH") Then
                MsgBox(resManager.GetString("SelectedCavityIsNotACartridgeValveCavitySelectACartridgeValveCavity"), MsgBoxStyle.Information, resManager.GetString("CreateUndercut"))

            Else
                PopulateForm()
                CmdOK.Enabled = True
                CmbPort.Enabled = True
                GroupBoxMachInfo.Enabled = True

            End If
        End If
        Exit Sub

' Errors from the feature calls, the data lookups or PopulateForm all land here. The port and
' machining controls keep whatever state they had.
PopulateFailed:
        CmdOK.Enabled = False


    End Sub

    ''' <summary>
    ''' Refills CmbPort with every port number whose trimmed diameter is neither blank nor "0". A
    ''' port that fails this test is taken as the bottom hole and its number is kept in
    ''' BottomPortNumber; if several fail, the highest number wins. Example: diameters 10, blank and
    ''' 8 give the items 1 and 3 and set BottomPortNumber to 2.
    ''' </summary>
    Private Sub GetPortDataExcludingBottom(ByVal oCavity As VESTReadCavityData985.Extensions.classes.CavityData)

        Dim i As Int16
        'Get ports data excluding bottom hole
        CmbPort.Items.Clear()
        BottomPortNumber = 0
        For i = 1 To oCavity.NumberOfPorts
            If oCavity.GetPortDiameter(i).Trim <> "" And oCavity.GetPortDiameter(i).Trim <> "0" _
                And oCavity.GetPortDiameter(i).Trim <> String.Empty Then
                CmbPort.Items.Add(i)
            Else
                'bottom Hole
                BottomPortNumber = i

            End If
        Next

    End Sub

    ''' <summary>
    ''' Commit path. The cross-section control's values are copied in first, because every check
    ''' below reads the TextUC strings. Validationofcontrol returns True on failure, unlike the
    ''' later validators, which return True on success. After the duplicate-ID and machining checks,
    ''' the selected feature is read again to check dimensions and depth and to find the net, and
    ''' only then is the feature built. Any failed check leaves the form open with nothing created.
    ''' </summary>
    Private Sub CmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOK.Click

        If oSelectedCavity Is Nothing Then
            MsgBox(resManager.GetString("NoCavitySelectedSelectACavity"), MsgBoxStyle.Information, "MDTools")
            Exit Sub
        End If

        UpdateUndercutValue()
        If Validationofcontrol() Then
            Exit Sub
        End If


        Dim U As New VESTReadCavityData985.Extensions.classes.Utility

        oCenterOffset = U.ChangeValueInInternalUnit(EvaluateToDouble(TextUCOffset), LengthUnit)
        oSlotRadius = U.ChangeValueInInternalUnit(EvaluateToDouble(TextUCDia), LengthUnit) / 2
        oSlotHeight = U.ChangeValueInInternalUnit(EvaluateToDouble(TextUCHeight), LengthUnit)
        oSlotFName = SFName.Text

        ' The duplicate component-ID check runs before anything is built. Focus goes back to the
        ' name box so the user can change it.
        If CheckDuplicateCompID(oApp, SFName.Text) Then
            MsgBox(resManager.GetString("CavityIdAlreadyExists") & resManager.GetString("EnterADifferentCavityId"), MsgBoxStyle.Information, "MDTools")
            SFName.Focus()
            Exit Sub
        End If

        If Not ValidateMachiningInfo(DataGridView1) Then
            Exit Sub
        End If

        Dim UCData As VESTReadCavityData985.Extensions.classes.CavityData
        Dim UndercutDepth As Double
        Dim IsSaveProject As Boolean

        Dim oCircleDepthAtPort As Double
        Dim OemName As String = "?"
        Dim tmpCData As VESTReadCavityData985.Extensions.classes.CavityData

        ' UCData is a fresh read of the selected feature, separate from oCavity. It is used only
        ' for the dimension and depth checks and the net lookup. If it cannot be read, those
        ' checks are skipped and UndercutDepth stays at the entered value.
        UCData = New VESTReadCavityData985.Extensions.classes.CavityData(oApp, oSelectedCavity, Model, LengthUnit)
        UndercutDepth = EvaluateToDouble(TextUCDepth)

        If UCData.PrepareCavityForRead Then

            ' Two gates: ValidateUCDimensions with the entered offset, then ValidateUnderCutDepth.
            ' If either fails, the commit ends before anything is created.
            If Not ValidateUCDimensions(UCData, EvaluateToDouble(TextUCOffset)) OrElse Not (ValidateUnderCutDepth(UCData, TextUCDepth)) Then
                Exit Sub
            End If

            ' For a sun cavity the entered depth is relative to the LS circle, so the circle's
            ' depth is added to get the depth from the top. For example, 3 entered with the LS
            ' circle at 12 gives 15. GetPortNetName still receives the entered depth.
            If UCData.IsSunCavity Then
                UndercutDepth = EvaluateToDouble(TextUCDepth) + UCData.GetCircleDepth(UCData.LSCircleNumber)
            End If

            NetName = GetPortNetName(UCData, EvaluateToDouble(TextUCDepth), EvaluateToDouble(TextUCHeight))

            UCData = Nothing

        End If
        OemName = "?"

        If NetName <> "" Then
            NetName = NetName
        End If

        ' Set before the feature is created, so selection changes made while it is built do not
        ' re-run chkCavity_CheckStateChanged.
        IsCancel = True
        ' This local hides the ObjFeat field. It holds the feature returned by CreateUC, or
        ' whatever DrawUndercutFeature leaves in it, and machining info is written only when it is
        ' not Nothing.
        Dim ObjFeat As SolidWorks.Interop.sldworks.Feature

        ' A virtual cavity gets a VirtualUC built inside one named undo step, with depth,
        ' diameter, height and offset passed in document units. Otherwise oSlots draws a real
        ' feature, using the converted offset, height and radius from above and a depth converted
        ' the same way.
        If oCavity.IsVirtual Then
            Model.Extension.StartRecordingUndoObject()

            ObjFeat = New VESTVirtualFeature985.VirtualUC(oApp, oPartDoc, LengthUnit, oCavity, EvaluateToDouble(TextUCDia), EvaluateToDouble(TextUCHeight), _
                                                   EvaluateToDouble(TextUCOffset), UndercutDepth, _
                                                    SlotRotation, SFName.Text, OemName, NetName, False).CreateUC(True)


            Model.Extension.FinishRecordingUndoObject2(resManager.GetString("CreateUndercut"), True)
            Model.ClearUndoList()
        Else
            oSlots.DrawUndercutFeature((oSelectedCavity), SFName.Text, oCenterOffset, oSlotHeight, U.ChangeValueInInternalUnit(UndercutDepth, LengthUnit), oSlotRadius, _
                                SlotRotation, NetName, "", OemName, False, ObjFeat, False, False)

        End If

        ' Machining rows are written only when the new feature reads back as a cavity.
        ' Update(True) runs in either case.
        If ObjFeat IsNot Nothing Then
            Dim oCData As New VESTReadCavityData985.Extensions.classes.CavityData(oApp, ObjFeat, Model, LengthUnit)
            If oCData.PrepareCavityForRead Then
                SetMachinInfoInPart(oCData, DataGridView1)
            End If
            oCData.Update(True)
        End If



        ' Only the virtual path rebuilds the part here. The real-feature path instead asks the
        ' add-in to activate its browser, and any failure there is ignored.
        If oCavity.IsVirtual Then
            oPartDoc.EditRebuild()

        End If

        If Not oCavity.IsVirtual Then

            Try
                oApp.GetAddInObject("VESTMDTools985.SwAddin").ActivateBrowser()
            Catch ex As Exception

            End Try


        End If
        Try

            ' For Port and DH cavities, the height used is stored in the setting for the current
            ' unit. PopulateForm reads it back as the default next time.
            If oCavity.CavityType.ToUpperInvariant() = "Port".ToUpperInvariant Or oCavity.CavityType.ToUpperInvariant() = "DH".ToUpperInvariant Then
                If MDToolsUnitString = "INCH" Then
                    My.Settings.UCHeightINCH = TextUCHeight
                Else
                    My.Settings.UCHeightMM = TextUCHeight
                End If

            End If
        Catch ex As Exception

        End Try


        U = Nothing

        ' The temporary 3D preview is removed before closing. A cleanup failure is ignored so the
        ' close still happens.
        Try
            If Not oUCGraphics Is Nothing Then
                oUCGraphics.CleanUP()
            End If
        Catch ex As Exception

        Finally
            oUCGraphics = Nothing
        End Try


        ' Edited machining cells are stored as new defaults first, then My.Settings.Save writes
        ' everything, including the height saved above.
        SaveMachiningSequenceFormatInSetting()
        'Save Settings
        My.Settings.Save()
        Me.Close()

    End Sub

    ''' <summary>
    ''' Marks the form as cancelled so selection events are ignored, lets pending messages run, then
    ''' closes. FormClosed does the cleanup.
    ''' </summary>
    Private Sub CmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click

        IsCancel = True
        Application.DoEvents()
        Application.DoEvents()
        Me.Close()

    End Sub

    ''' <summary>
    ''' Builds the row-number grid first. Then, only for an initialised form, it locks OK and the
    ''' port and machining controls, applies cavity selection filters, sets the unit and library
    ''' path, and populates the form. PopulateForm, or chkCavity_CheckStateChanged once the cavity
    ''' passes its checks, lifts the lock.
    ''' </summary>
    Private Sub frmCreateUnderCut_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        IsCancel = False
        Dim i As Int16

        Try
            ' DataGridView2 is a seven-row index column showing 0 to 6 beside DataGridView1's
            ' seven machining rows. A failure here is ignored and does not stop loading.
            DataGridView2.Columns.Add("Sno", "SNoHT")
            DataGridView2.Rows.Add(7)

            For i = 0 To 6
                DataGridView2(0, i).Value = i
            Next
            DataGridView2.ClearSelection()
        Catch ex As Exception

        End Try


        If Not isInitialised Then
            Exit Sub
        End If


        CmdOK.Enabled = False
        CmbPort.Enabled = False
        GroupBoxMachInfo.Enabled = False


        Call SetCavitySelectionFilters(oApp)

        ' A checked box is what lets oPartDoc_NewSelectionNotify react to later selections.
        chkCavity.CheckState = System.Windows.Forms.CheckState.Checked
        oApp.ActiveDoc.SetPickMode()

        SetDialogPosition(Me, oApp, True, False)


        DataGridView1.Rows.Clear()
        DataGridView1.Rows.Add(7)
        DataGridView1.ClearSelection()


        ' DatabasePath and MDToolsUnitString are read later by FillUnderCutListForCavity and the
        ' cross-section drawing, so they are set before the form is populated. Any unit other than
        ' inches is treated as millimetres.
        DatabasePath = New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing).LibraryPath
        If LengthUnit = SolidWorks.Interop.swconst.swLengthUnit_e.swINCHES Then
            MDToolsUnitString = "INCH"
            UnitMultiplier = 0.0254
        Else
            MDToolsUnitString = "MM"
            UnitMultiplier = 0.001
        End If

        ' With IsUndercutBuild set, the cavity comes from the feature passed to the constructor.
        ' Otherwise oCavity must already hold the cavity, and the form is filled directly.
        If IsUndercutBuild Then
            chkCavity_CheckStateChanged()
        Else
            PopulateForm()

        End If

        ' If DPI scaling would change the grid's height, its border is removed. The Shown handler
        ' repeats this check.
        If Not IsTendsToZero(ChangeValAccToDPI(DataGridView1.Height) - DataGridView1.Height) Then
            DataGridView1.BorderStyle = BorderStyle.None
        End If


    End Sub
    ''' <summary>
    ''' Re-runs chkCavity_CheckStateChanged when the part's selection changes, but only while the
    ''' checkbox is checked, IsCancel is False and IsUndercutBuild is set. It always returns 0 to
    ''' SolidWorks.
    ''' </summary>
    Private Function oPartDoc_NewSelectionNotify() As Integer Handles oPartDoc.NewSelectionNotify

        If chkCavity.CheckState = System.Windows.Forms.CheckState.Checked Then
            If Not IsCancel Then
                If IsUndercutBuild Then
                    chkCavity_CheckStateChanged()
                End If

            End If

        End If
        Return 0
    End Function

    ''' <summary>
    ''' Selecting the whole text on entry lets typing replace it.
    ''' </summary>
    Private Sub TxtMachiningID_Enter(sender As System.Object, e As System.EventArgs) Handles TxtMachiningID.Enter
        TxtMachiningID.SelectionLength = Len(TxtMachiningID.Text)
    End Sub

    ''' <summary>
    ''' Tag holds the default text, which is restored when the box is left empty.
    ''' </summary>
    Private Sub TxtMachiningID_Leave(sender As System.Object, e As System.EventArgs) Handles TxtMachiningID.Leave
        If TxtMachiningID.Text = "" Then
            TxtMachiningID.Text = TxtMachiningID.Tag
        End If
    End Sub

    Private Sub SFName_Enter(sender As System.Object, e As System.EventArgs) Handles SFName.Enter
        SFName.SelectionLength = Len(SFName.Text)
    End Sub

    ''' <summary>
    ''' An emptied ID box falls back to its Tag, which PopulateForm sets to the generated name.
    ''' </summary>
    Private Sub SFName_Leave(sender As System.Object, e As System.EventArgs) Handles SFName.Leave
        If SFName.Text = "" Then
            SFName.Text = SFName.Tag
        End If

    End Sub

    ''' <summary>
    ''' Releases everything in this order: the coordinate system and preview graphics, then the
    ''' selection filters and selection in SolidWorks, then all references, the shared resource
    ''' manager and the singleton. If anything in the main block fails, myInstance is still cleared
    ''' so that GetInstance can build a new form.
    ''' </summary>
    Private Sub frmCreateUnderCut_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed


        IsCancel = True
        Try
            oCoordinateSystem.CleanUP()
            oCoordinateSystem = Nothing
        Catch ex As Exception

        End Try

        Try
            If Not oUCGraphics Is Nothing Then
                oUCGraphics.CleanUP()
            End If
        Catch ex As Exception

        Finally
            oUCGraphics = Nothing
        End Try
        Try

            Application.DoEvents()
            Application.DoEvents()

            ' Filters are reset only while a document is still active. The SolidWorks window is
            ' brought to the front whenever the application reference is still held.
            If Not oApp Is Nothing Then
                If Not (oApp.ActiveDoc Is Nothing) Then
                    ResetSelectionFilters(oApp)
                End If
                SetForegroundWindow(oApp.Frame.GetHwnd)
            End If

            If Not Model Is Nothing Then
                Model.ClearSelection2(True)
            End If

            swSelMgr = Nothing
            oSelectedCavity = Nothing
            Model = Nothing
            oApp = Nothing
            oSlots = Nothing

            oPartDoc = Nothing
            oCavity = Nothing

            resManager = Nothing
            myInstance.Dispose()
            myInstance = Nothing
            MyBase.Dispose()
            GC.Collect()
        Catch ex As Exception
            myInstance = Nothing
            GC.Collect()
        End Try


    End Sub

    ''' <summary>
    ''' KeyPress carries no key code, so this acts on the code recorded by From_KeyDown. Enter
    ''' clicks OK, Tab moves focus forward or backward according to the recorded Shift state, and
    ''' Escape clicks Cancel; each is marked handled.
    ''' </summary>
    Private Sub From_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress


        If KeyPressKeyCode = System.Windows.Forms.Keys.Enter Then
            e.Handled = True
            CmdOK.PerformClick()
        ElseIf KeyPressKeyCode = System.Windows.Forms.Keys.Tab Then

            ProcessTabKey(notShift)
            e.Handled = True
        ElseIf KeyPressKeyCode = System.Windows.Forms.Keys.Escape Then
            e.Handled = True
            CmdCancel.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Stores the key and Shift state in KeyPressKeyCode and notShift, which the KeyPress handlers
    ''' read after it.
    ''' </summary>
    Private Sub From_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        KeyPressKeyCode = e.KeyCode
        If e.Shift Then
            notShift = False
        Else
            notShift = True
        End If
    End Sub

    ''' <summary>
    ''' Clears the initial cell selection so no machining cell shows as current. At scaled DPI the
    ''' border is removed and DataGridView2 moves up one pixel.
    ''' </summary>
    Private Sub frmCreateUnderCut_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        DataGridView1.CurrentCell = Nothing
        DataGridView1.ClearSelection()
        If Not IsTendsToZero(ChangeValAccToDPI(DataGridView1.Height) - DataGridView1.Height) Then
            DataGridView1.BorderStyle = BorderStyle.None
            DataGridView2.Location = New Point(DataGridView2.Location.X, DataGridView2.Location.Y - 1)
        End If
    End Sub

    ''' <summary>
    ''' Takes focus when the mouse enters, so key presses go to this form.
    ''' </summary>
    Private Sub frmCreateUnderCut_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
        Me.Focus()
    End Sub

    Private Sub chkCavity_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCavity.CheckedChanged
        Dim ischecked As Boolean = chkCavity.Checked

    End Sub

    ''' <summary>
    ''' Fills depth and height from the chosen port: the depth is the port depth less half its
    ''' diameter, and the height is the diameter. Because the bottom port is missing from the list,
    ''' positions at or after it map to the next port number. Example: ports 1 to 4 with port 2 as
    ''' the bottom give the items 1, 3 and 4; index 1 gives PortNumber 2, which equals
    ''' BottomPortNumber, so port 3 is read. With depth 20 and diameter 8, the depth is 16, or 11 in
    ''' a sun cavity whose LS circle is at 5.
    ''' </summary>
    Private Sub CmbPort_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbPort.SelectedIndexChanged

        If Not (CmbPort.SelectedIndex = -1) And IsUpdatePortNumber Then

            Try
                Dim PortNumber As Int16 = CmbPort.SelectedIndex + 1


                ' BottomPortNumber is only assigned when a port with a blank or zero diameter is
                ' found. Otherwise it is 0 and no port is shifted.
                If BottomPortNumber > 0 AndAlso PortNumber >= BottomPortNumber Then
                    CmbPort.Tag = CDbl(oCavity.GetPortDepth(PortNumber + 1)) - CDbl(oCavity.GetPortDiameter(PortNumber + 1)) / 2

                    If oCavity.IsSunCavity Then
                        CmbPort.Tag = Math.Round(EvaluateToDouble(CmbPort.Tag - oCavity.GetCircleDepth(oCavity.LSCircleNumber)), 4)
                    Else
                        CmbPort.Tag = Math.Round(CmbPort.Tag, 4)
                    End If

                    TextUCDepth = CmbPort.Tag
                    TextUCHeight = Math.Round(EvaluateToDouble(CStr(oCavity.GetPortDiameter(CShort(PortNumber + 1)))), 4)

                    ReDrawUndercutXSectionPreview()
                    TextUCDepth = Math.Abs(EvaluateToDouble(TextUCDepth))
                    DrawUndercutPreview(ParentCavCP)
                Else
                    CmbPort.Tag = CDbl(oCavity.GetPortDepth(PortNumber)) - CDbl(oCavity.GetPortDiameter(PortNumber)) / 2

                    If oCavity.IsSunCavity Then
                        CmbPort.Tag = Math.Round(EvaluateToDouble(CmbPort.Tag - oCavity.GetCircleDepth(oCavity.LSCircleNumber)), 4)
                    Else
                        CmbPort.Tag = Math.Round(CmbPort.Tag, 4)
                    End If
                    TextUCDepth = CmbPort.Tag
                    TextUCHeight = Math.Round(EvaluateToDouble(oCavity.GetPortDiameter(PortNumber)), 4)

                    ReDrawUndercutXSectionPreview()


                    DrawUndercutPreview(ParentCavCP)
                    TextUCDepth = Math.Abs(EvaluateToDouble(TextUCDepth))
                End If

                ' Picking a port clears any library undercut choice, and
                ' CmbLinkedUnderCuts_SelectedIndexChanged then blanks the machining grid.
                CmbLinkedUnderCuts.SelectedIndex = -1

            Catch ex As Exception

            End Try

        End If


    End Sub
    ''' <summary>
    ''' Lists the library undercuts linked to this cavity. The library lookup returns a code such as
    ''' "12;3;7", which is split into catalog, bore and footprint IDs; if the lookup fails or
    ''' returns nothing, the IDs stay 0. The catalog and bore IDs then fill dtCavityUnderCuts, and
    ''' each row becomes a combo item keyed by UndercutIndex. Both connections are closed in Finally
    ''' blocks, and an error leaves the list empty or partly filled. Nothing is queried when
    ''' DatabasePath is empty.
    ''' </summary>
    Private Sub FillUnderCutListForCavity()

        CmbLinkedUnderCuts.Items.Clear()

        Dim CatalogID As Integer
        Dim BoreID As Integer
        Dim FootPrintID As Integer


        If DatabasePath <> "" Then
            Dim ObjCavityLibrary As IxmeMex.CavityLibrary
            Dim LibraryCode As String
            Dim IsDefaultBore As Boolean = False

            Try
                ObjCavityLibrary = New IxmeMex.CavityLibrary(DatabasePath, MDToolsUnitString)
                Try
                    ' Cavity and port application names are trimmed before the lookup.
                    LibraryCode = ObjCavityLibrary.GetLibraryCodeCavityIndexAndFootPrintIndex(Trim(oCavity.CavityName), Trim(oCavity.PortApplicationName))
                    If LibraryCode <> "" Then
                        Dim arrayfromtoolid() As String = Split(LibraryCode, ";")
                        If Not arrayfromtoolid Is Nothing Then
                            CatalogID = arrayfromtoolid(0)
                            BoreID = arrayfromtoolid(1)
                            FootPrintID = arrayfromtoolid(2)
                        End If
                    End If
                Finally
                    ObjCavityLibrary.CloseConn()
                End Try


            Catch ex As Exception
            End Try

            Try
                Dim ObjCavitycom As IxmeMex.CavityAddOns
                ObjCavitycom = New IxmeMex.CavityAddOns(DatabasePath, MDToolsUnitString)
                Try
                    dtCavityUnderCuts = ObjCavitycom.GetCavityUnderCuts(CatalogID, BoreID, IsDefaultBore)
                Finally
                    ObjCavitycom.CloseConn()
                End Try

                If dtCavityUnderCuts.Rows.Count > 0 Then
                    For count As Integer = 0 To dtCavityUnderCuts.Rows.Count - 1
                        InsertItemInLstBoxUndercuts(CInt(dtCavityUnderCuts.Rows(count)("UndercutIndex")), CStr(dtCavityUnderCuts.Rows(count)("UndercutID")))
                    Next


                End If
            Catch ex As Exception
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Applies a library undercut. It finds the row whose UndercutIndex matches the chosen key,
    ''' copies its four dimensions, resets the rotation, reloads its machining rows into the grid
    ''' and redraws both previews. It then points CmbPort at the port the undercut falls in; for CV
    ''' cavities that port is found from the depth measured from the top, so a sun cavity adds its
    ''' LS circle depth first. Clearing the choice resets the machining grid to seven blank rows.
    ''' </summary>
    Private Sub CmbLinkedUnderCuts_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbLinkedUnderCuts.SelectedIndexChanged

        If (CmbLinkedUnderCuts.SelectedIndex <> -1) Then
            Dim oUndercutid As Int16
            Try
                oUndercutid = CType(CmbLinkedUnderCuts.SelectedItem, CKeyValuePair).Key

                For i As Integer = 0 To dtCavityUnderCuts.Rows.Count - 1

                    With dtCavityUnderCuts.Rows(i)
                        If oUndercutid = .Item("UndercutIndex") Then
                            TextUCDepth = CStr(.Item("UndercutDepth"))
                            TextUCHeight = CStr(.Item("UndercutHeight"))
                            TextUCDia = CStr(.Item("UndercutDiameter"))
                            TextUCOffset = CStr(.Item("UndercutCenterOffset"))
                            SlotRotation = 0


                            ' The machining table is reused across picks. Clearing it drops the
                            ' previous undercut's rows before the new ones are read.
                            If dtUnderCutMachiningInfo Is Nothing Then
                                dtUnderCutMachiningInfo = New DataTable

                            Else
                                dtUnderCutMachiningInfo.Clear()
                            End If

                            Dim ObjCavitycom As IxmeMex.CavityAddOns = New IxmeMex.CavityAddOns(DatabasePath, MDToolsUnitString)
                            Try
                                ObjCavitycom.GetUnderCutsMachiningInfo(dtUnderCutMachiningInfo, CStr(oUndercutid))
                            Finally
                                ObjCavitycom.CloseConn()
                            End Try
                            FillUnderCutMachiningInformation()

                            ReDrawUndercutXSectionPreview()

                            DrawUndercutPreview(ParentCavCP)
                            ' Keeps CmbPort_SelectedIndexChanged from running while the port box
                            ' is set, so the library dimensions stay as loaded.
                            IsUpdatePortNumber = False
                            If oCavity.CavityType.ToUpperInvariant() = "Port".ToUpperInvariant Or oCavity.CavityType.ToUpperInvariant() = "DH".ToUpperInvariant Then
                                CmbPort.Text = 1
                            Else
                                Dim DepthFromTop As Double
                                DepthFromTop = EvaluateToDouble(TextUCDepth)
                                If oCavity.IsSunCavity Then
                                    DepthFromTop = DepthFromTop + oCavity.GetCircleDepth(oCavity.LSCircleNumber)
                                End If

                                CmbPort.Text = GetParentCavityPortIndexofUC(oCavity, DepthFromTop, EvaluateToDouble(TextUCHeight), 4)


                            End If
                            IsUpdatePortNumber = True
                            Exit For
                        End If
                    End With

                Next
            Catch exp As System.IO.FileNotFoundException
                ' A missing database file is reported. Other errors are ignored and keep whatever
                ' values were already copied.
                MsgBox(exp.Message)
            Catch exp As Exception

            End Try
        Else
            'Blank the Datagrid
            DataGridView1.Rows.Clear()
            DataGridView1.Rows.Add(7)
            DataGridView1.ClearSelection()

        End If

    End Sub

    ''' <summary>
    ''' Copies the machining table into the grid row by row, putting operation, diameter, depth and
    ''' tool name in columns 0 to 3. With no library undercut chosen, the grid is reset to seven
    ''' blank rows. An empty table leaves the grid unchanged.
    ''' </summary>
    Private Sub FillUnderCutMachiningInformation()
        'Bind DataGrid View
        If (CmbLinkedUnderCuts.SelectedIndex = -1) Then
            DataGridView1.Rows.Clear()
            DataGridView1.Rows.Add(7)
            DataGridView1.ClearSelection()

        ElseIf Not dtUnderCutMachiningInfo Is Nothing AndAlso (dtUnderCutMachiningInfo.Rows.Count <> 0) Then
            Dim iRecCnt As Integer
            For iRecCnt = 0 To dtUnderCutMachiningInfo.Rows.Count - 1
                DataGridView1(0, iRecCnt).Value = dtUnderCutMachiningInfo.Rows(iRecCnt).Item("MachiningOperation")
                DataGridView1(1, iRecCnt).Value = dtUnderCutMachiningInfo.Rows(iRecCnt).Item("MachiningDiameter")
                DataGridView1(2, iRecCnt).Value = dtUnderCutMachiningInfo.Rows(iRecCnt).Item("MachiningDepth")
                DataGridView1(3, iRecCnt).Value = dtUnderCutMachiningInfo.Rows(iRecCnt).Item("MachiningToolName")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the form for oCavity. CV cavities take depth and height from the deepest port with a
    ''' nonzero diameter. Port and DH cavities take the height from saved settings and the depth
    ''' from the insertion depth for Port, or 0 for DH. Diameter and offset get defaults for the
    ''' current unit. It then fills the port list, library undercuts, machining defaults and
    ''' existing undercuts, draws both previews and the coordinate system at the cavity centre, and
    ''' unlocks OK and the port and machining controls.
    ''' </summary>
    Private Sub PopulateForm()

        Dim MaxDictPortNo As Int16
        Dim MaxDIctDia As Double = 0.0
        Dim MaxDictDepth As Double = 0.0
        Dim tmpDictDepth As Double
        Dim i As Int16
        Dim oUtility As New VESTReadCavityData985.Extensions.classes.Utility

        ' Example: ports at depth 10 with diameter 12 and at depth 25 with diameter 8 pick the
        ' second port. The depth becomes 25 - 4 = 21, less the LS circle depth in a sun cavity,
        ' and the height becomes 8. When two ports have equal depth, the first is kept.
        If oCavity.CavityType.ToUpperInvariant() = "CV" Then
            For i = 1 To oCavity.NumberOfPorts
                If EvaluateToDouble(oCavity.GetPortDiameter(i)) <> 0 Then
                    If CDbl(oCavity.GetPortDepth(i)) > MaxDictDepth Then
                        MaxDIctDia = CDbl(oCavity.GetPortDiameter(i))
                        MaxDictDepth = CDbl(oCavity.GetPortDepth(i))
                        If Not oCavity.IsSunCavity Then
                            tmpDictDepth = CDbl(oCavity.GetPortDepth(i))
                        Else
                            tmpDictDepth = CDbl(oCavity.GetPortDepth(i)) - CDbl(oCavity.GetCircleDepth(oCavity.LSCircleNumber))
                        End If
                        TextUCDepth = Math.Round((EvaluateToDouble(tmpDictDepth - (MaxDIctDia / 2))), 4)
                        TextUCHeight = Math.Round((EvaluateToDouble(CStr(MaxDIctDia))), 4)
                        MaxDictPortNo = i
                    End If

                End If
            Next
        ElseIf oCavity.CavityType.ToUpperInvariant() = "Port".ToUpperInvariant Or oCavity.CavityType.ToUpperInvariant() = "DH".ToUpperInvariant Then

            If MDToolsUnitString = "INCH" Then
                TextUCHeight = oUtility.ConvertToCurrentDecimalSeperator(My.Settings.UCHeightINCH)
            Else
                TextUCHeight = oUtility.ConvertToCurrentDecimalSeperator(My.Settings.UCHeightMM)
            End If

            If oCavity.CavityType.ToUpperInvariant() = "Port".ToUpperInvariant Then
                If oCavity.InsertionDepth.Trim <> "" Then
                    TextUCDepth = Math.Round(EvaluateToDouble(oCavity.InsertionDepth), 4)
                Else
                    TextUCDepth = 0
                End If
            Else
                TextUCDepth = 0
            End If

        End If

        ' The default diameter and offset are fixed for each unit and written with the current
        ' decimal separator. The offset is left alone when ChkConcentric is set.
        If MDToolsUnitString = "INCH" Then
            TextUCDia = oUtility.ConvertToCurrentDecimalSeperator(CStr(0.591))
            If Not ChkConcentric Then
                TextUCOffset = oUtility.ConvertToCurrentDecimalSeperator(CStr(0.2))
            End If

        Else
            TextUCDia = oUtility.ConvertToCurrentDecimalSeperator(CStr(15.0))
            If Not ChkConcentric Then
                TextUCOffset = oUtility.ConvertToCurrentDecimalSeperator(CStr(5.0))
            End If
        End If

        oUtility = Nothing
        ' The ID is replaced only while it still equals its Tag, so a name the user typed survives
        ' repopulating. The new name, the component ID followed by "_UC", becomes the new Tag.
        If SFName.Text = SFName.Tag Then
            SFName.Text = oCavity.ComponentID & "_UC"

            SFName.Tag = SFName.Text
        End If

        GetPortDataExcludingBottom(oCavity)
        ' Port and DH cavities use port 1, which is added to the list.
        If oCavity.CavityType.ToUpperInvariant() = "Port".ToUpperInvariant Or oCavity.CavityType.ToUpperInvariant() = "DH".ToUpperInvariant Then
            CmbPort.Text = 1
            CmbPort.Items.Add(1)
            CmbPort.Enabled = False
        Else
            CmbPort.Text = MaxDictPortNo
            CmbPort.Enabled = True
        End If

        FillUnderCutListForCavity()

        FillMachiningSequenceFromSettings()

        ' The attached undercuts are captured here for the overlap check in ValidateUCDimensions.
        UCAttachedWithThisCavity = oCavity.GetUndercutsAttachedWithThisCavity

        DrawUndercutXSectionPreview(oApp, oCavity, MDToolsUnitString)
        If oCavity.IsSunCavity Then
            ParentCavCP = oCavity.getCavityCenterPointOnFace(oApp.GetMathUtility)
        Else
            oCavity.CavityCenterModelCord(ParentCavCP)
        End If

        DrawUndercutPreview(ParentCavCP)
        ShowCoordinateSystematCavityCenter(oApp, oCavity, oCoordinateSystem)
        CmdOK.Enabled = True
        CmbPort.Enabled = True
        GroupBoxMachInfo.Enabled = True

    End Sub

    ''' <summary>
    ''' Builds a new cross-section control for the cavity and draws it with its built-in undercuts
    ''' plus the undercut being defined. Circle diameters in slots 0 to 12 are converted to numbers
    ''' first. The control is sized from ElementHost1 scaled back to 96 DPI and placed in that host.
    ''' </summary>
    Private Sub DrawUndercutXSectionPreview(ByVal oApp As SolidWorks.Interop.sldworks.SldWorks, ByVal CavityData As VESTReadCavityData985.Extensions.classes.CavityData, ByVal LenUnit As String)

        Dim ParentCav As VelviNex.Cavity
        Dim LVariables As VESTReadCavityData985.Extensions.classes.LayoutVariables
        Dim UnderCutCollection As Collection
        ParentCav = New VelviNex.Cavity
        PopulateCavityObject(CavityData, ParentCav)
        Dim i As Int16
        For i = 0 To 12
            If ParentCav.GetCircleDia(i) <> "" Then
                ParentCav.SetCircleDia(i, EvaluateToDouble(ParentCav.GetCircleDia(i)))
            End If
        Next

        Try
            cavityXSectionControl = New CavityXSectionControl985.CavityXSectionControl(ChangeValueToBaseDPI(ElementHost1.Width), ChangeValueToBaseDPI(ElementHost1.Height), ParentCav, LenUnit)
        Catch ex As Exception
            MsgBox(ex.Message, , "MDTools")
        End Try
        cavityXSectionControl.EraseDrawing()


        LVariables = New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)
        LVariables.PartDocument = oPartDoc
        cavityXSectionControl.DeadAreaColor = CInt(LVariables.DAColor)
        cavityXSectionControl.WorkingAreaColor = 65536
        cavityXSectionControl.ShowManifoldSurface = True
        cavityXSectionControl.ShowDimensionFromLS = ParentCav.IsSunCavity
        cavityXSectionControl.ShowManifoldSurface = True
        cavityXSectionControl.ShowDimensionFromLS = ParentCav.IsSunCavity
        cavityXSectionControl.Nets = getNets(oApp, Model, CavityData)
        cavityXSectionControl.ShowLSLabel = True
        Dim scaleFactor As Double = cavityXSectionControl.GetScaleFactor
        ElementHost1.Child = cavityXSectionControl

        Dim ExistingUndercutCol As Collection

        ' From the attached undercuts, only those flagged as built into a cavity are drawn in the
        ' cross-section.
        UnderCutCollection = New Collection

        If Not CavityData Is Nothing Then

            ExistingUndercutCol = CavityData.GetUndercutsAttachedWithThisCavity()
            For Each mUC As VESTReadCavityData985.mUndercutData In ExistingUndercutCol
                If mUC.IsBuiltInCavity Then
                    Dim objUC As New VelviNex.CUnderCut
                    PopulateUCData(objUC, mUC)
                    UnderCutCollection.Add(objUC)
                End If
            Next

            ' The undercut being defined goes last, and its position, the collection count, is
            ' passed to DrawWithUndercuts.
            UnderCutCollection.Add(AddNewUndercut())
        End If

        Try
            cavityXSectionControl.DrawWithUndercuts(True, True, UnderCutCollection, True, False, UnderCutCollection.Count, True, False)
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Redraws the existing control with the current values instead of rebuilding it. It does
    ''' nothing before DrawUndercutXSectionPreview has run, and without oCavity it draws an empty
    ''' undercut list.
    ''' </summary>
    Private Sub ReDrawUndercutXSectionPreview()

        If Not cavityXSectionControl Is Nothing Then
            cavityXSectionControl.EraseDrawing()
            Dim UnderCutCollection As Collection
            UnderCutCollection = New Collection
            Dim ExistingUndercutCol As Collection
            If Not oCavity Is Nothing Then
                ExistingUndercutCol = oCavity.GetUndercutsAttachedWithThisCavity()
                For Each mUC As VESTReadCavityData985.mUndercutData In ExistingUndercutCol
                    If mUC.IsBuiltInCavity Then
                        Dim objUC As New VelviNex.CUnderCut
                        PopulateUCData(objUC, mUC)
                        UnderCutCollection.Add(objUC)
                    End If
                Next
                UnderCutCollection.Add(AddNewUndercut())
            End If
            cavityXSectionControl.DrawWithUndercuts(True, True, UnderCutCollection, True, False, UnderCutCollection.Count, True, False)
        End If

    End Sub

    ''' <summary>
    ''' Flattens DataGridView1 into 28 strings, seven per column, using empty strings for blank
    ''' cells. Column i (Column1 to Column4) at row r goes to index 7 * i + r; for example, Column3
    ''' at row 5 is index 19.
    ''' </summary>
    Private Function GetMachineInfo() As Object

        Dim msinfo(27) As String
        ''Operation - machine tool - Max dia - Max Depth - Description

        For i As Integer = 0 To 3


            'Set column name
            Dim ColumnName As String = "Column1"


            If i = 1 Then
                ColumnName = "Column2"
            ElseIf i = 2 Then
                ColumnName = "Column3"
            ElseIf i = 3 Then
                ColumnName = "Column4"
            End If


            If DataGridView1(ColumnName, 0).Value IsNot Nothing Then
                msinfo((7 * i)) = DataGridView1(ColumnName, 0).Value
            Else
                msinfo((7 * i)) = ""
            End If


            If DataGridView1(ColumnName, 1).Value IsNot Nothing Then
                msinfo((7 * i) + 1) = DataGridView1(ColumnName, 1).Value
            Else
                msinfo((7 * i) + 1) = ""
            End If

            If DataGridView1(ColumnName, 2).Value IsNot Nothing Then
                msinfo((7 * i) + 2) = DataGridView1(ColumnName, 2).Value
            Else
                msinfo((7 * i) + 2) = ""
            End If

            If DataGridView1(ColumnName, 3).Value IsNot Nothing Then
                msinfo((7 * i) + 3) = DataGridView1(ColumnName, 3).Value
            Else
                msinfo((7 * i) + 3) = ""
            End If

            If DataGridView1(ColumnName, 4).Value IsNot Nothing Then
                msinfo((7 * i) + 4) = DataGridView1(ColumnName, 4).Value
            Else
                msinfo((7 * i) + 4) = ""
            End If

            If DataGridView1(ColumnName, 5).Value IsNot Nothing Then
                msinfo((7 * i) + 5) = DataGridView1(ColumnName, 5).Value
            Else
                msinfo((7 * i) + 5) = ""
            End If

            If DataGridView1(ColumnName, 6).Value IsNot Nothing Then
                msinfo((7 * i) + 6) = DataGridView1(ColumnName, 6).Value
            Else
                msinfo((7 * i) + 6) = ""
            End If
        Next

        Return msinfo
    End Function
    ''' <summary>
    ''' Returns True when a check fails, after showing a message and focusing the field; if every
    ''' check passes, it returns False. The offset must not be negative, and must be above zero when
    ''' the control's concentric box is unchecked. The depth must be above zero, except in DH
    ''' cavities, where 0 is allowed, and in sun cavities, where no zero check is made. The rotation
    ''' must be within 0 to 360, and the diameter and height must be positive.
    ''' </summary>
    Private Function Validationofcontrol() As Boolean
        Dim ErrorMsg As String = "EnterANumericValueGreaterThanzero"

        If EvaluateToDouble(TextUCOffset) < 0 Then 'checkbox checked We should not check ucoffset with 0 
            MsgBox(resManager.GetString(ErrorMsg), MsgBoxStyle.OkOnly, "MDTools")
            If Not cavityXSectionControl Is Nothing Then
                cavityXSectionControl.SetFocusToTextBox("UndercutOffset")
            End If
            Return True
        ElseIf Not CBool(Trim(cavityXSectionControl.GetUndercutUpdatedValue("ChkConcentric"))) _
        And Math.Round(EvaluateToDouble(TextUCOffset), 5) <= 0 Then
            MsgBox(resManager.GetString(ErrorMsg), MsgBoxStyle.OkOnly, "MDTools")
            If Not cavityXSectionControl Is Nothing Then
                cavityXSectionControl.SetFocusToTextBox("UndercutOffset")
            End If
            Return True
        End If


        If oCavity.CavityType.ToUpperInvariant <> "DH".ToUpperInvariant Then
            If EvaluateToDouble(TextUCDepth) <= 0 And Not oCavity.IsSunCavity Then 'checkbox checked We should not check ucDepth with 0 
                MsgBox(resManager.GetString(ErrorMsg), MsgBoxStyle.OkOnly, "MDTools")
                If Not cavityXSectionControl Is Nothing Then
                    cavityXSectionControl.SetFocusToTextBox("UndercutDepth")
                End If
                Return True
            End If
        Else
            If EvaluateToDouble(TextUCDepth) < 0 Then 'checkbox checked We should not check ucDepth with 0 
                MsgBox(resManager.GetString(ErrorMsg), MsgBoxStyle.OkOnly, "MDTools")
                If Not cavityXSectionControl Is Nothing Then
                    cavityXSectionControl.SetFocusToTextBox("UndercutDepth")
                End If
                Return True
            End If
        End If
        If EvaluateToDouble(cmbRotationAngle.Text) < 0 Or EvaluateToDouble(cmbRotationAngle.Text) > 360 Then
            MsgBox(resManager.GetString("EnterAPositiveNumericValueInTheRangeOf0To360"), MsgBoxStyle.OkOnly, "MDTools")
            cmbRotationAngle.Focus()
            Return True
        End If
        If EvaluateToDouble(TextUCDia) <= 0 Then
            MsgBox(resManager.GetString(ErrorMsg), MsgBoxStyle.OkOnly, "MDTools")
            If Not cavityXSectionControl Is Nothing Then
                cavityXSectionControl.SetFocusToTextBox("UndercutDiameter")
            End If
            Return True
        End If
        If EvaluateToDouble(TextUCHeight) <= 0 Then
            MsgBox(resManager.GetString(ErrorMsg), MsgBoxStyle.OkOnly, "MDTools")
            Return True
        End If

        ' The names run opposite to the grid: Row5 is grid row 0, Row0 is grid row 5, and
        ' UndercutDefined is grid row 6. The messages name the grid row.
        Dim Row5 As String = DataGridView1.Rows(0).Cells(0).Value & DataGridView1.Rows(0).Cells(1).Value & DataGridView1.Rows(0).Cells(2).Value & DataGridView1.Rows(0).Cells(3).Value
        Dim Row4 As String = DataGridView1.Rows(1).Cells(0).Value & DataGridView1.Rows(1).Cells(1).Value & DataGridView1.Rows(1).Cells(2).Value & DataGridView1.Rows(1).Cells(3).Value
        Dim Row3 As String = DataGridView1.Rows(2).Cells(0).Value & DataGridView1.Rows(2).Cells(1).Value & DataGridView1.Rows(2).Cells(2).Value & DataGridView1.Rows(2).Cells(3).Value
        Dim Row2 As String = DataGridView1.Rows(3).Cells(0).Value & DataGridView1.Rows(3).Cells(1).Value & DataGridView1.Rows(3).Cells(2).Value & DataGridView1.Rows(3).Cells(3).Value
        Dim Row1 As String = DataGridView1.Rows(4).Cells(0).Value & DataGridView1.Rows(4).Cells(1).Value & DataGridView1.Rows(4).Cells(2).Value & DataGridView1.Rows(4).Cells(3).Value
        Dim Row0 As String = DataGridView1.Rows(5).Cells(0).Value & DataGridView1.Rows(5).Cells(1).Value & DataGridView1.Rows(5).Cells(2).Value & DataGridView1.Rows(5).Cells(3).Value
        Dim UndercutDefined As String = DataGridView1.Rows(6).Cells(0).Value & DataGridView1.Rows(6).Cells(1).Value & DataGridView1.Rows(6).Cells(2).Value & DataGridView1.Rows(6).Cells(3).Value

        ' Machining rows must be filled from the top without gaps: if the lowest filled row is k,
        ' every row above it must be filled too. Example: rows 0, 1 and 3 filled fails at grid row
        ' 2. A filled row 6 requires all of rows 0 to 5.
        If UndercutDefined.Trim <> "" Then
            If Row0 = "" Then 'Empty
                MsgBox(resManager.GetString("MachiningRow5CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                DataGridView1.Rows(5).Selected = True

                Return True
            ElseIf Row1 = "" Then
                MsgBox(resManager.GetString("MachiningRow4CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                Return True
            ElseIf Row2 = "" Then
                MsgBox(resManager.GetString("MachiningRow3CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                Return True
            ElseIf Row3 = "" Then
                MsgBox(resManager.GetString("MachiningRow2CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                Return True
            ElseIf Row4 = "" Then
                MsgBox(resManager.GetString("MachiningRow1CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                Return True
            ElseIf Row5 = "" Then
                MsgBox(resManager.GetString("MachiningRow0CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                Return True
            End If
        Else
            If Row0 <> "" Then 'Fill

                If Row1 = "" Then
                    MsgBox(resManager.GetString("MachiningRow4CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                    Return True
                ElseIf Row2 = "" Then
                    MsgBox(resManager.GetString("MachiningRow3CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                    Return True
                ElseIf Row3 = "" Then
                    MsgBox(resManager.GetString("MachiningRow2CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                    Return True
                ElseIf Row4 = "" Then
                    MsgBox(resManager.GetString("MachiningRow1CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                    Return True
                ElseIf Row5 = "" Then
                    MsgBox(resManager.GetString("MachiningRow0CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                    Return True
                End If
            ElseIf Row1 <> "" Then

                If Row2 = "" Then
                    MsgBox(resManager.GetString("MachiningRow3CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                    Return True
                ElseIf Row3 = "" Then
                    MsgBox(resManager.GetString("MachiningRow2CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                    Return True
                ElseIf Row4 = "" Then
                    MsgBox(resManager.GetString("MachiningRow1CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                    Return True
                ElseIf Row5 = "" Then
                    MsgBox(resManager.GetString("MachiningRow0CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                    Return True
                End If
            ElseIf Row2 <> "" Then
                If Row3 = "" Then
                    MsgBox(resManager.GetString("MachiningRow2CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                    Return True
                ElseIf Row4 = "" Then
                    MsgBox(resManager.GetString("MachiningRow1CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                    Return True
                ElseIf Row5 = "" Then
                    MsgBox(resManager.GetString("MachiningRow0CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                    Return True
                End If
            ElseIf Row3 <> "" Then '' Not Empty
                If Row4 = "" Then
                    MsgBox(resManager.GetString("MachiningRow1CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                    Return True
                ElseIf Row5 = "" Then
                    MsgBox(resManager.GetString("MachiningRow0CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                    Return True
                End If
            ElseIf Row4 <> "" Then
                If Row5 = "" Then
                    MsgBox(resManager.GetString("MachiningRow0CanNotBeBlank"), MsgBoxStyle.OkOnly, Me.Text)
                    Return True
                End If

            ElseIf Row5 <> "" Then
                'Nothing
            End If
        End If

    End Function

    ''' <summary>
    ''' Lets the host supply the shared resource manager. The constructor then keeps it instead of
    ''' creating one.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        'Set the Resource manager Object.
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Adds a library undercut to the combo as a key/value pair. The key is the index later used to
    ''' find its row, and the value is its ID.
    ''' </summary>
    Private Sub InsertItemInLstBoxUndercuts(ByVal UnderCutIndex As Integer, ByVal UnderCutID As String)
        Dim ObjKeyValuePair As CKeyValuePair
        ObjKeyValuePair = New CKeyValuePair
        ObjKeyValuePair.Key = UnderCutIndex
        ObjKeyValuePair.Value = UnderCutID

        CmbLinkedUnderCuts.Items.Add(ObjKeyValuePair)
        ObjKeyValuePair = Nothing
    End Sub

    ''' <summary>
    ''' Removes DPI scaling using 96 as the base. For example, 300 pixels at 144 DPI gives 200.
    ''' </summary>
    Private Function ChangeValueToBaseDPI(ByVal Value As Double) As Double

        Dim graph As Graphics = Me.CreateGraphics
        ChangeValueToBaseDPI = Value * 96 / graph.DpiX
        graph.Dispose()

    End Function

    ''' <summary>
    ''' Builds the undercut being defined from the current values, for the cross-section drawing.
    ''' For sun cavities the depth is made absolute from the top by adding the LS circle depth. The
    ''' port text goes in Free10, and the rotation is rounded to three places.
    ''' </summary>
    Private Function AddNewUndercut() As VelviNex.CUnderCut
        'Add the undercut being defined on the fly
        Dim NewUCToAttach As New VelviNex.CUnderCut
        NewUCToAttach.Diameter = EvaluateToDouble(TextUCDia)

        Dim CDepth As Double
        CDepth = EvaluateToDouble(TextUCDepth)


        If oCavity.IsSunCavity Then
            CDepth = oCavity.GetCircleDepth(oCavity.LSCircleNumber) + CDepth
        End If
        NewUCToAttach.Depth = EvaluateToDouble(CStr(CDepth))

        NewUCToAttach.Height = EvaluateToDouble(TextUCHeight)
        NewUCToAttach.OffsetDistance = EvaluateToDouble(TextUCOffset)
        NewUCToAttach.IsBuiltInCavity = False
        NewUCToAttach.Free10 = CmbPort.Text
        NewUCToAttach.Rotation = Math.Round(CDbl(cmbRotationAngle.Text), 3)

        Return NewUCToAttach
    End Function

    ''' <summary>
    ''' Checks diameter and offset against the cavity bore and returns True when they pass, the
    ''' opposite of Validationofcontrol. The optional flags switch off the overlap, diameter and
    ''' offset parts. MaxUCDiaAtThisDepth is the bore at the undercut's bottom (depth plus height),
    ''' or at the minimum drill depth when that reads 0. An eccentric undercut, one with a positive
    ''' offset, needs a port, an offset below half the bore at its depth and a diameter below the
    ''' maximum. Otherwise the undercut is concentric: rotation and offset are zeroed and the
    ''' diameter must reach the maximum.
    ''' </summary>
    Private Function ValidateUCDimensions(ByVal tmpCData As VESTReadCavityData985.Extensions.classes.CavityData, _
                                          ByRef SlotOffset As Double, _
                                          Optional ByVal ValidateOverlapping As Boolean = True, _
                                          Optional ByVal ValidateDia As Boolean = True, _
                                          Optional ByVal Validateoffset As Boolean = True) As Boolean
        Dim UCDepth As Double
        UCDepth = EvaluateToDouble(TextUCDepth)

        Dim circloAtDepth As Double = 0
        ' circloAtDepth is the LS circle depth only for a sun cavity whose LS circle number is
        ' above 1, and it shifts the bore lookups for offset and minimum diameter. UCDepth, used
        ' for the port and overlap checks, always adds the LS depth in a sun cavity. The maximum
        ' diameter uses the entered depth with neither shift.
        If tmpCData.IsSunCavity AndAlso CDbl(tmpCData.LSCircleNumber) > 1 Then
            circloAtDepth = CDbl(tmpCData.GetCircleDepth(tmpCData.LSCircleNumber))
        End If
        If tmpCData.IsSunCavity Then
            UCDepth = CDbl(oCavity.GetCircleDepth(oCavity.LSCircleNumber)) + UCDepth
        End If
        Dim MaxUCDiaAtThisDepth As Double = Math.Round(GetDiameterAtDepth(tmpCData, EvaluateToDouble(TextUCDepth) + EvaluateToDouble(TextUCHeight)), 4)
        'get at uc dia at min mach depth
        If MaxUCDiaAtThisDepth = 0 Then
            MaxUCDiaAtThisDepth = Math.Round(GetDiameterAtDepth(tmpCData, GetCavityMinDrillDepth(tmpCData, 4)), 4)
        End If
        Dim ParentCavityPortIndex As Int16 = GetParentCavityPortIndexofUC(tmpCData, UCDepth, EvaluateToDouble(TextUCHeight), 4)

        If SlotOffset > 0 And Not ChkConcentric Then

            If ParentCavityPortIndex = -1 Then
                MsgBox(resManager.GetString("OnlyConcentricUndercutIsAllowedInDeadAreaOfCavity"), MsgBoxStyle.Information, "MDTools")
                tmpCData = Nothing
                Return False
            End If

            Dim MaxUCOffset As Double = Math.Round(GetDiameterAtDepth(tmpCData, EvaluateToDouble(TextUCDepth) + circloAtDepth) / 2, 4)

            If Validateoffset AndAlso EvaluateToDouble(TextUCOffset) >= MaxUCOffset And Not (MaxUCOffset = 0) Then
                MsgBox(resManager.GetString("UndercutOffsetDistanceShouldBeLessThan") & " " & MaxUCOffset & resManager.GetString("AS4"), MsgBoxStyle.Information, "MDTools")
                If Not cavityXSectionControl Is Nothing Then
                    cavityXSectionControl.SetFocusToTextBox("UndercutOffset")
                End If
                Return False
            End If
            If ValidateDia Then
                If EvaluateToDouble(TextUCDia) >= MaxUCDiaAtThisDepth And Not (MaxUCDiaAtThisDepth = 0) Then
                    MsgBox(resManager.GetString("UndercutDiameterShouldBeLessThan") & " " & MaxUCDiaAtThisDepth & resManager.GetString("AS4"), MsgBoxStyle.Information, "MDTools")
                    If Not cavityXSectionControl Is Nothing Then
                        cavityXSectionControl.SetFocusToTextBox("UndercutDiameter")
                    End If
                    Return False
                End If
            End If


        Else

            SlotRotation = CDbl("0")
            SlotOffset = CDbl("0")

            If ValidateDia Then
                If EvaluateToDouble(TextUCDia) < MaxUCDiaAtThisDepth And Not (MaxUCDiaAtThisDepth = 0) Then
                    MsgBox(resManager.GetString("UndercutDiameterShouldBeGreaterThan") & " " & MaxUCDiaAtThisDepth & ".", MsgBoxStyle.Information, "MDTools")
                    If Not cavityXSectionControl Is Nothing Then
                        cavityXSectionControl.SetFocusToTextBox("UndercutDiameter")
                    End If
                    Return False
                End If
            End If

        End If
        ' Both cases then require the diameter to exceed the bore at the undercut depth less twice
        ' the offset, capped at the maximum. Example: a bore of 20 with offset 5 gives a minimum
        ' of 10 and a maximum offset of 10, so a diameter of 15 passes when the bore at the bottom
        ' is also 20.
        Dim MinUCDiaAtThisDepth As Double
        MinUCDiaAtThisDepth = GetDiameterAtDepth(tmpCData, EvaluateToDouble(TextUCDepth) + circloAtDepth) - SlotOffset * 2
        If MinUCDiaAtThisDepth > MaxUCDiaAtThisDepth And Not (MaxUCDiaAtThisDepth = 0) Then
            MinUCDiaAtThisDepth = MaxUCDiaAtThisDepth
        End If
        MinUCDiaAtThisDepth = Math.Round(MinUCDiaAtThisDepth, 4)
        If ValidateDia AndAlso EvaluateToDouble(TextUCDia) <= MinUCDiaAtThisDepth Then
            MsgBox(resManager.GetString("UndercutDiameterShouldBeGreaterThan") & " " & MinUCDiaAtThisDepth & resManager.GetString("AS4"), MsgBoxStyle.Information, "MDTools")
            If Not cavityXSectionControl Is Nothing Then
                cavityXSectionControl.SetFocusToTextBox("UndercutDiameter")
            End If
            Return False
        ElseIf ValidateOverlapping Then


            ' Overlap with the dead and working area only shows a warning, and the method carries
            ' on. Overlap with another undercut in the same port fails the check, with the
            ' concentric flag taken from whether the offset is 0.
            If ValidateUCOverlapingWithDeadArea(ParentCavityPortIndex, tmpCData, UCDepth, EvaluateToDouble(TextUCHeight), 4) Then
                MsgBox(resManager.GetString("UndercutIsOverlappingWithDeadAreaAndWorkingArea"), MsgBoxStyle.Exclamation, "MDTools")
            End If

            'Check UC is overlapping or not.
            If Not ValidateUCOverlappingWithOtherUndercutInSamePort(oApp, UCAttachedWithThisCavity, ParentCavityPortIndex, " ", UCDepth, _
                                                                 EvaluateToDouble(TextUCHeight), EvaluateToDouble(TextUCOffset), SlotRotation, IIf(SlotOffset = 0, True, False)) Then

                If Not cavityXSectionControl Is Nothing Then
                    cavityXSectionControl.SetFocusToTextBox("UndercutOffset")
                End If
                Return False
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Toggling concentric enables or disables the rotation controls to match the box, refreshes
    ''' the stored values from the control and redraws the 3D preview.
    ''' </summary>
    Private Sub cavityXSectionControl_ConcentricCheckboxChecked(IsChecked As Boolean) Handles cavityXSectionControl.ConcentricCheckboxChecked
        EnableDIsableOrientationControl(IsChecked)
        UpdateUndercutValue()
        DrawUndercutPreview(ParentCavCP)
    End Sub

    Private Sub EnableDIsableOrientationControl(IsEnable As Boolean)
        LblOrientation.Enabled = IsEnable
        cmbRotationAngle.Enabled = IsEnable
        LblOrientationDegree.Enabled = IsEnable
    End Sub

    ''' <summary>
    ''' Reads the four dimension strings from the cross-section control by identifier. It needs the
    ''' control to exist, so it can only run after DrawUndercutXSectionPreview.
    ''' </summary>
    Private Sub UpdateUndercutValue()
        TextUCOffset = cavityXSectionControl.GetUndercutUpdatedValue("UndercutOffset")
        TextUCDia = cavityXSectionControl.GetUndercutUpdatedValue("UndercutDiameter")
        TextUCDepth = cavityXSectionControl.GetUndercutUpdatedValue("UndercutDepth")
        TextUCHeight = cavityXSectionControl.GetUndercutUpdatedValue("UndercutHeight")
    End Sub

    ''' <summary>
    ''' Despite its name, this handles DimensionLostKeyboardFocus. Values of zero or less are
    ''' ignored. The edited value is stored, and a partial ValidateUCDimensions run shows any
    ''' messages; its result is not used. An offset edit checks the offset, a diameter edit checks
    ''' the diameters, and a depth or height edit runs only the port check of the eccentric branch.
    ''' In the concentric branch, each case also resets SlotRotation to 0. The 3D preview is redrawn
    ''' in every case.
    ''' </summary>
    Private Sub cavityXSectionControl_DimensionGainedKeyboardFocus(ByVal IdentifierName As String, ByVal NewValue As String) Handles cavityXSectionControl.DimensionLostKeyboardFocus
        If EvaluateToDouble(NewValue) <= 0 Then
            Exit Sub
        End If

        Select Case IdentifierName

            Case "UndercutOffset"

                TextUCOffset = NewValue
                ValidateUCDimensions(oCavity, TextUCOffset, False, False)

            Case "UndercutDiameter"


                TextUCDia = NewValue
                ValidateUCDimensions(oCavity, TextUCOffset, False, True, False)

            Case "UndercutDepth"


                TextUCDepth = NewValue
                ValidateUCDimensions(oCavity, TextUCOffset, False, False, False)

            Case "UndercutDepthFromLS"
                TextUCDepth = NewValue
                ValidateUCDimensions(oCavity, TextUCOffset, False, False, False)
            Case "UndercutHeight"

                TextUCHeight = NewValue
                ValidateUCDimensions(oCavity, TextUCOffset, False, False, False)


        End Select

        DrawUndercutPreview(ParentCavCP)


    End Sub

    ''' <summary>
    ''' Handles both selection and typing. A value outside 0 to 360 only shows a message and keeps
    ''' the old rotation. A valid value becomes SlotRotation and redraws the preview once a cavity
    ''' is selected. An empty box is ignored.
    ''' </summary>
    Private Sub cmbRotationAngle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbRotationAngle.SelectedIndexChanged, cmbRotationAngle.TextChanged
        If cmbRotationAngle.Text.Trim <> "" Then
            If EvaluateToDouble(cmbRotationAngle.Text) < 0 Then
                MsgBox(resManager.GetString("EnterANumericValueGreaterThanzero"), MsgBoxStyle.OkOnly, "MDTools")
                Exit Sub
            End If
            If EvaluateToDouble(cmbRotationAngle.Text) < 0 Or EvaluateToDouble(cmbRotationAngle.Text) > 360 Then
                MsgBox(resManager.GetString("EnterAPositiveNumericValueInTheRangeOf0To360"), MsgBoxStyle.OkOnly, "MDTools")
                Exit Sub
            End If
            If ((oSelectedCavity) Is Nothing) Then
                Exit Sub
            Else
                SlotRotation = CDbl(cmbRotationAngle.Text)
                DrawUndercutPreview(ParentCavCP)
                Exit Sub
            End If

        End If

    End Sub
    ''' <summary>
    ''' Rejects any key whose code, as recorded by From_KeyDown, is not a digit, keypad digit,
    ''' keypad decimal, Delete, Backspace, Left or Right.
    ''' </summary>
    Private Sub cmbRotationAngle_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cmbRotationAngle.KeyPress
        If KeyPressKeyCode <> System.Windows.Forms.Keys.Decimal And Not _
            (KeyPressKeyCode = System.Windows.Forms.Keys.D0 _
       Or (KeyPressKeyCode = System.Windows.Forms.Keys.D1) _
       Or (KeyPressKeyCode = System.Windows.Forms.Keys.D2) _
       Or (KeyPressKeyCode = System.Windows.Forms.Keys.D3) _
       Or (KeyPressKeyCode = System.Windows.Forms.Keys.D4) _
       Or (KeyPressKeyCode = System.Windows.Forms.Keys.D5) _
       Or (KeyPressKeyCode = System.Windows.Forms.Keys.D6) _
       Or (KeyPressKeyCode = System.Windows.Forms.Keys.D7) _
       Or (KeyPressKeyCode = System.Windows.Forms.Keys.D8) _
       Or (KeyPressKeyCode = System.Windows.Forms.Keys.D9) _
       Or (KeyPressKeyCode = System.Windows.Forms.Keys.Delete) _
       Or (KeyPressKeyCode = System.Windows.Forms.Keys.Back) _
        Or (KeyPressKeyCode = System.Windows.Forms.Keys.Left) _
       Or (KeyPressKeyCode = System.Windows.Forms.Keys.Right) Or KeyPressKeyCode = System.Windows.Forms.Keys.NumPad0 Or KeyPressKeyCode = System.Windows.Forms.Keys.NumPad1 Or _
          KeyPressKeyCode = System.Windows.Forms.Keys.NumPad2 Or KeyPressKeyCode = System.Windows.Forms.Keys.NumPad3 Or _
          KeyPressKeyCode = System.Windows.Forms.Keys.NumPad4 Or KeyPressKeyCode = System.Windows.Forms.Keys.NumPad5 Or _
            KeyPressKeyCode = System.Windows.Forms.Keys.NumPad6 Or KeyPressKeyCode = System.Windows.Forms.Keys.NumPad7 Or _
            KeyPressKeyCode = System.Windows.Forms.Keys.NumPad8 Or KeyPressKeyCode = System.Windows.Forms.Keys.NumPad9) Then
            e.Handled = True

        End If
    End Sub

    ''' <summary>
    ''' Replaces the 3D preview of the undercut. Nothing is drawn without a cavity, a centre point,
    ''' and a positive diameter and height. The depth is converted to a depth along the cavity: a
    ''' sun cavity adds the entered value to the LS depth, or subtracts it when the chosen port's
    ''' centre lies above the LS circle. Other cavities, except DH, add the first circle's depth.
    ''' </summary>
    Private Function DrawUndercutPreview(ByVal NewCp As SolidWorks.Interop.sldworks.MathPoint)
        Dim Depth As Double


        If Not oCavity Is Nothing And Not NewCp Is Nothing And EvaluateToDouble(TextUCDia) > 0 And EvaluateToDouble(TextUCHeight) > 0 Then
            If oCavityAxis Is Nothing Then
                oCavity.CavityAxis(oCavityAxis)
            End If
            If oCavityFace Is Nothing Then
                oCavity.GetCavityFace(oCavityFace)
            End If

            Depth = EvaluateToDouble(TextUCDepth)
            If oCavity.IsSunCavity Then
                ' When a port is chosen in a sun cavity, the depth changes only for ports at or
                ' after BottomPortNumber; an earlier port keeps the entered depth. Example: LS
                ' depth 12, entered depth 3, and a port centre at 8 above an LS circle at 10 give
                ' 9.
                If CmbPort.Text.Trim <> "" Then
                    Dim PortNum As Int16 = CShort(CmbPort.Text)
                    If PortNum >= BottomPortNumber Then
                        If CDbl(oCavity.GetPortDepth(PortNum)) - CDbl(oCavity.GetPortDiameter(PortNum)) / 2 < oCavity.GetCircleDepth(oCavity.LSCircleNumber) Then
                            Depth = EvaluateToDouble(oCavity.LSDepth) - Depth
                        Else
                            Depth = EvaluateToDouble(oCavity.LSDepth) + Depth
                        End If
                    End If
                Else
                    Depth = EvaluateToDouble(oCavity.LSDepth) + Depth
                End If

            ElseIf oCavity.CavityType.ToUpperInvariant <> "DH".ToUpperInvariant Then
                Depth = Depth + EvaluateToDouble(oCavity.Circle0Depth)

            End If

            ' The previous preview is cleaned up and dropped, with any cleanup error ignored,
            ' before the new one is made.
            Try
                If Not oUCGraphics Is Nothing Then
                    oUCGraphics.CleanUP()
                End If
            Catch ex As Exception

            Finally
                oUCGraphics = Nothing
            End Try
            oUCGraphics = New VESTCavityGraphics985.CreateGraphics(oApp, oPartDoc, LengthUnit)
            oUCGraphics.CreateUndercutGraphics(EvaluateToDouble(TextUCDia), Depth, EvaluateToDouble(TextUCHeight), SlotRotation, EvaluateToDouble(TextUCOffset), CDbl(oCavity.AngleAlpha), CDbl(oCavity.AngleBeta), NewCp, oCavityFace, False)
            ' The face is released after each draw, so the next call fetches it again. The axis
            ' stays cached.
            oCavityFace = Nothing

        Else
            Return Nothing
        End If


    End Function


    Private WithEvents objPopup As frmPopup

    ''' <summary>
    ''' A left click on empty form space closes an open popup. Clicks on a child control leave it
    ''' open.
    ''' </summary>
    Private Sub Form_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Left Then ' Close Popup.
            If Not Me.GetChildAtPoint(e.Location) Is Nothing Then
                Exit Sub
            End If
            If Not objPopup Is Nothing Then
                objPopup.Close()
                objPopup = Nothing
            End If
        End If

    End Sub
    Dim LocOffsetX As Int32
    Dim LocOffsetY As Int32
    ''' <summary>
    ''' Moves an open popup along with the form, keeping it at LocOffsetX and LocOffsetY from the
    ''' form's corner. Errors are ignored.
    ''' </summary>
    Private Sub Form_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged

        Try


            If Not objPopup Is Nothing Then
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
    ''' Scales a value for this form's DPI through the shared cavity data helper.
    ''' </summary>
    Private Function ChangeValAccToDPI(ByVal InpVal As Double) As Double
        Return VESTReadCavityData985.Extensions.classes.CavityData.ChangeDimValueAccordingToDPI(InpVal, Me)
    End Function


    ''' <summary>
    ''' IntFeild_onkeyPress decides which characters the ID box refuses.
    ''' </summary>
    Private Sub SFName_KeyPress(sender As Object, e As KeyPressEventArgs) Handles SFName.KeyPress


        Dim KeyChar As Char = e.KeyChar

        If IntFeild_onkeyPress(KeyChar, SFName) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Returns False, with a message naming the maximum depth, when the depth falls in no step of
    ''' the cavity. For cavities other than DH, the depth is measured from the top of the first
    ''' step, and the maximum is the cavity height less circle 0's depth. A sun cavity also adds the
    ''' LS circle depth, takes the absolute value and lowers the maximum by that depth.
    ''' </summary>
    Private Function ValidateUnderCutDepth(ByVal tmpCData As VESTReadCavityData985.Extensions.classes.CavityData, ByVal Depth As Double) As Boolean

        Dim Maxdepth As Double = 0
        Dim ParentCav As New VelviNex.Cavity
        PopulateCavityObject(tmpCData, ParentCav)
        cavityGeometry = New CavityXSectionControl985.CavityGeometry(ParentCav)

        If ParentCav.CavityType.ToUpperInvariant.Trim <> "DH" Then
            Depth = Depth + cavityGeometry.GetStepDepthFromTop(0)
            Maxdepth = cavityGeometry.GetCavityHeight1() - EvaluateToDoubleT(ParentCav.GetCircleDepth(0))

        Else
            Maxdepth = cavityGeometry.GetCavityHeight1()
        End If

        If ParentCav.IsSunCavity Then
            Dim LSNum As Int16 = CShort(tmpCData.LSCircleNumber)
            Depth = Depth + evaluateCircleDia(ParentCav.GetCircleDepth(LSNum))
            Depth = Math.Abs(Depth)
            Maxdepth = cavityGeometry.GetCavityHeight1() - evaluateCircleDia(ParentCav.GetCircleDepth(LSNum)) _
              - EvaluateToDoubleT(ParentCav.GetCircleDepth(0))
        End If

        If (cavityGeometry.GetStepNumberAtDepth(Depth) = -1) Then
            MsgBox(resManager.GetString("UndercutDepthShouldBeLessThan") & " " & Math.Round(Maxdepth, 4) & resManager.GetString("AS4"), MsgBoxStyle.Information, "MDTools")
            If Not cavityXSectionControl Is Nothing Then
                cavityXSectionControl.SetFocusToTextBox("UndercutDepth")
            End If
            tmpCData = Nothing
            ParentCav = Nothing
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads the seven saved machining rows into the grid, writing each value to both Value and
    ''' Tag. The Tag copy lets SaveMachiningSequenceFormatInSetting tell which cells were edited.
    ''' </summary>
    Private Sub FillMachiningSequenceFromSettings()
        DataGridView1(0, 0).Value = My.Settings.UCMSOperation0
        DataGridView1(1, 0).Value = My.Settings.UCMSDia0
        DataGridView1(2, 0).Value = My.Settings.UCMSDepth0
        DataGridView1(3, 0).Value = My.Settings.UCMSRemarks0

        DataGridView1(0, 0).Tag = My.Settings.UCMSOperation0
        DataGridView1(1, 0).Tag = My.Settings.UCMSDia0
        DataGridView1(2, 0).Tag = My.Settings.UCMSDepth0
        DataGridView1(3, 0).Tag = My.Settings.UCMSRemarks0

        DataGridView1(0, 1).Value = My.Settings.UCMSOperation1
        DataGridView1(1, 1).Value = My.Settings.UCMSDia1
        DataGridView1(2, 1).Value = My.Settings.UCMSDepth1
        DataGridView1(3, 1).Value = My.Settings.UCMSRemarks1

        DataGridView1(0, 1).Tag = My.Settings.UCMSOperation1
        DataGridView1(1, 1).Tag = My.Settings.UCMSDia1
        DataGridView1(2, 1).Tag = My.Settings.UCMSDepth1
        DataGridView1(3, 1).Tag = My.Settings.UCMSRemarks1

        DataGridView1(0, 2).Value = My.Settings.UCMSOperation2
        DataGridView1(1, 2).Value = My.Settings.UCMSDia2
        DataGridView1(2, 2).Value = My.Settings.UCMSDepth2
        DataGridView1(3, 2).Value = My.Settings.UCMSRemarks2

        DataGridView1(0, 2).Tag = My.Settings.UCMSOperation2
        DataGridView1(1, 2).Tag = My.Settings.UCMSDia2
        DataGridView1(2, 2).Tag = My.Settings.UCMSDepth2
        DataGridView1(3, 2).Tag = My.Settings.UCMSRemarks2

        DataGridView1(0, 3).Value = My.Settings.UCMSOperation3
        DataGridView1(1, 3).Value = My.Settings.UCMSDia3
        DataGridView1(2, 3).Value = My.Settings.UCMSDepth3
        DataGridView1(3, 3).Value = My.Settings.UCMSRemarks3

        DataGridView1(0, 3).Tag = My.Settings.UCMSOperation3
        DataGridView1(1, 3).Tag = My.Settings.UCMSDia3
        DataGridView1(2, 3).Tag = My.Settings.UCMSDepth3
        DataGridView1(3, 3).Tag = My.Settings.UCMSRemarks3

        DataGridView1(0, 4).Value = My.Settings.UCMSOperation4
        DataGridView1(1, 4).Value = My.Settings.UCMSDia4
        DataGridView1(2, 4).Value = My.Settings.UCMSDepth4
        DataGridView1(3, 4).Value = My.Settings.UCMSRemarks4

        DataGridView1(0, 4).Tag = My.Settings.UCMSOperation4
        DataGridView1(1, 4).Tag = My.Settings.UCMSDia4
        DataGridView1(2, 4).Tag = My.Settings.UCMSDepth4
        DataGridView1(3, 4).Tag = My.Settings.UCMSRemarks4

        DataGridView1(0, 5).Value = My.Settings.UCMSOperation5
        DataGridView1(1, 5).Value = My.Settings.UCMSDia5
        DataGridView1(2, 5).Value = My.Settings.UCMSDepth5
        DataGridView1(3, 5).Value = My.Settings.UCMSRemarks5

        DataGridView1(0, 5).Tag = My.Settings.UCMSOperation5
        DataGridView1(1, 5).Tag = My.Settings.UCMSDia5
        DataGridView1(2, 5).Tag = My.Settings.UCMSDepth5
        DataGridView1(3, 5).Tag = My.Settings.UCMSRemarks5

        DataGridView1(0, 6).Value = My.Settings.UCMSOperation6
        DataGridView1(1, 6).Value = My.Settings.UCMSDia6
        DataGridView1(2, 6).Value = My.Settings.UCMSDepth6
        DataGridView1(3, 6).Value = My.Settings.UCMSRemarks6

        DataGridView1(0, 6).Tag = My.Settings.UCMSOperation6
        DataGridView1(1, 6).Tag = My.Settings.UCMSDia6
        DataGridView1(2, 6).Tag = My.Settings.UCMSDepth6
        DataGridView1(3, 6).Tag = My.Settings.UCMSRemarks6

        DataGridView1.ClearSelection()
    End Sub

    ''' <summary>
    ''' Saves each of the 28 cells back to its setting by one rule. A cell with no value clears its
    ''' setting and counts as a change. A cell whose text differs from its Tag, ignoring case, is
    ''' stored only when it is not numeric; for example, "Drill" replacing "Ream" is saved, but
    ''' "12.5" is not. Settings are written only when something changed, and any error ends the
    ''' method, leaving the remaining cells unsaved.
    ''' </summary>
    Private Sub SaveMachiningSequenceFormatInSetting()
        Try


            Dim IsChnagedInMachSeq As Boolean = False

            If DataGridView1(0, 0).Value Is Nothing Then
                My.Settings.UCMSOperation0 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(0, 0).Value.ToString.ToUpperInvariant <> DataGridView1(0, 0).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(0, 0).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSOperation0 = DataGridView1(0, 0).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(1, 0).Value Is Nothing Then
                My.Settings.UCMSDia0 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(1, 0).Value.ToString.ToUpperInvariant <> DataGridView1(1, 0).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(1, 0).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSDia0 = DataGridView1(1, 0).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(2, 0).Value Is Nothing Then
                My.Settings.UCMSDepth0 = String.Empty
                IsChnagedInMachSeq = True
            ElseIf DataGridView1(2, 0).Value.ToString.ToUpperInvariant <> DataGridView1(2, 0).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(2, 0).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSDepth0 = DataGridView1(2, 0).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(3, 0).Value Is Nothing Then
                My.Settings.UCMSRemarks0 = String.Empty
                IsChnagedInMachSeq = True
            ElseIf DataGridView1(3, 0).Value.ToString.ToUpperInvariant <> DataGridView1(3, 0).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(3, 0).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSRemarks0 = DataGridView1(3, 0).Value
                IsChnagedInMachSeq = True
            End If
            '----------------------------------------

            If DataGridView1(0, 1).Value Is Nothing Then
                My.Settings.UCMSOperation1 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(0, 1).Value.ToString.ToUpperInvariant <> DataGridView1(0, 1).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(0, 1).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSOperation1 = DataGridView1(0, 1).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(1, 1).Value Is Nothing Then
                My.Settings.UCMSDia1 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(1, 1).Value.ToString.ToUpperInvariant <> DataGridView1(1, 1).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(1, 1).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSDia1 = DataGridView1(1, 1).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(2, 1).Value Is Nothing Then
                My.Settings.UCMSDepth1 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(2, 1).Value.ToString.ToUpperInvariant <> DataGridView1(2, 1).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(2, 1).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSDepth1 = DataGridView1(2, 1).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(3, 1).Value Is Nothing Then
                My.Settings.UCMSRemarks1 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(3, 1).Value.ToString.ToUpperInvariant <> DataGridView1(3, 1).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(3, 1).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSRemarks1 = DataGridView1(3, 1).Value
                IsChnagedInMachSeq = True
            End If
            '-------------------
            If DataGridView1(0, 2).Value Is Nothing Then
                My.Settings.UCMSOperation2 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(0, 2).Value.ToString.ToUpperInvariant <> DataGridView1(0, 2).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(0, 2).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSOperation2 = DataGridView1(0, 2).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(1, 2).Value Is Nothing Then
                My.Settings.UCMSDia2 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(1, 2).Value.ToString.ToUpperInvariant <> DataGridView1(1, 2).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(1, 2).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSDia2 = DataGridView1(1, 2).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(2, 2).Value Is Nothing Then
                My.Settings.UCMSDepth2 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(2, 2).Value.ToString.ToUpperInvariant <> DataGridView1(2, 2).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(2, 2).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSDepth2 = DataGridView1(2, 2).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(3, 2).Value Is Nothing Then
                My.Settings.UCMSRemarks2 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(3, 2).Value.ToString.ToUpperInvariant <> DataGridView1(3, 2).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(3, 2).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSRemarks2 = DataGridView1(3, 2).Value
                IsChnagedInMachSeq = True
            End If

            '--------------------------------------
            If DataGridView1(0, 3).Value Is Nothing Then
                My.Settings.UCMSOperation3 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(0, 3).Value.ToString.ToUpperInvariant <> DataGridView1(0, 3).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(0, 3).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSOperation3 = DataGridView1(0, 3).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(1, 3).Value Is Nothing Then
                My.Settings.UCMSDia3 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(1, 3).Value.ToString.ToUpperInvariant <> DataGridView1(1, 3).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(1, 3).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSDia3 = DataGridView1(1, 3).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(2, 3).Value Is Nothing Then
                My.Settings.UCMSDepth3 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(2, 3).Value.ToString.ToUpperInvariant <> DataGridView1(2, 3).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(2, 3).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSDepth3 = DataGridView1(2, 3).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(3, 3).Value Is Nothing Then
                My.Settings.UCMSRemarks3 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(3, 3).Value.ToString.ToUpperInvariant <> DataGridView1(3, 3).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(3, 3).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSRemarks3 = DataGridView1(3, 3).Value
                IsChnagedInMachSeq = True
            End If

            '-----------------------------------------
            If DataGridView1(0, 4).Value Is Nothing Then
                My.Settings.UCMSOperation4 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(0, 4).Value.ToString.ToUpperInvariant <> DataGridView1(0, 4).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(0, 4).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSOperation4 = DataGridView1(0, 4).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(1, 4).Value Is Nothing Then
                My.Settings.UCMSDia4 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(1, 4).Value.ToString.ToUpperInvariant <> DataGridView1(1, 4).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(1, 4).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSDia4 = DataGridView1(1, 4).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(2, 4).Value Is Nothing Then
                My.Settings.UCMSDepth4 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(2, 4).Value.ToString.ToUpperInvariant <> DataGridView1(2, 4).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(2, 4).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSDepth4 = DataGridView1(2, 4).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(3, 4).Value Is Nothing Then
                My.Settings.UCMSRemarks4 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(3, 4).Value.ToString.ToUpperInvariant <> DataGridView1(3, 4).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(3, 4).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSRemarks4 = DataGridView1(3, 4).Value
                IsChnagedInMachSeq = True
            End If

            '-------------------------------------
            If DataGridView1(0, 5).Value Is Nothing Then
                My.Settings.UCMSOperation5 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(0, 5).Value.ToString.ToUpperInvariant <> DataGridView1(0, 5).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(0, 5).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSOperation5 = DataGridView1(0, 5).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(1, 5).Value Is Nothing Then
                My.Settings.UCMSDia5 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(1, 5).Value.ToString.ToUpperInvariant <> DataGridView1(1, 5).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(1, 5).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSDia5 = DataGridView1(1, 5).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(2, 5).Value Is Nothing Then
                My.Settings.UCMSDepth5 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(2, 5).Value.ToString.ToUpperInvariant <> DataGridView1(2, 5).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(2, 5).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSDepth5 = DataGridView1(2, 5).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(3, 5).Value Is Nothing Then
                My.Settings.UCMSRemarks5 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(3, 5).Value.ToString.ToUpperInvariant <> DataGridView1(3, 5).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(3, 5).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSRemarks5 = DataGridView1(3, 5).Value
                IsChnagedInMachSeq = True
            End If

            'another row
            If DataGridView1(0, 6).Value Is Nothing Then
                My.Settings.UCMSOperation6 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(0, 6).Value.ToString.ToUpperInvariant <> DataGridView1(0, 6).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(0, 6).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSOperation6 = DataGridView1(0, 6).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(1, 6).Value Is Nothing Then
                My.Settings.UCMSDia6 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(1, 6).Value.ToString.ToUpperInvariant <> DataGridView1(1, 6).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(1, 6).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSDia6 = DataGridView1(1, 6).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(2, 6).Value Is Nothing Then
                My.Settings.UCMSDepth6 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(2, 6).Value.ToString.ToUpperInvariant <> DataGridView1(2, 6).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(2, 6).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSDepth6 = DataGridView1(2, 6).Value
                IsChnagedInMachSeq = True
            End If

            If DataGridView1(3, 6).Value Is Nothing Then
                My.Settings.UCMSRemarks6 = String.Empty
                IsChnagedInMachSeq = True

            ElseIf DataGridView1(3, 6).Value.ToString.ToUpperInvariant <> DataGridView1(3, 6).Tag.ToString.ToUpperInvariant And Not (IsNumeric(DataGridView1(3, 6).Value.ToString.ToUpperInvariant)) Then
                My.Settings.UCMSRemarks6 = DataGridView1(3, 6).Value
                IsChnagedInMachSeq = True
            End If

            If IsChnagedInMachSeq Then
                My.Settings.Save()
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' At high DPI, DataGridView2 is placed at a base position of 10, 34 scaled by the X and Y DPI
    ''' ratios; for example, ratios of 2 place it at 20, 68. Below the high scale factor, the
    ''' designer position stays. Errors are ignored.
    ''' </summary>
    Private Sub frmCreateUnderCut_Layout(sender As Object, e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        Try
            Dim graph As Graphics = Me.CreateGraphics
            Dim DpiXRatio As Single = graph.DpiX / VESTReadCavityData985._4kUtils.StandardDpi
            Dim DpiX As Single = graph.DpiX
            Dim DpiY As Single = graph.DpiY
            Dim DpiRatioX As Single = DpiX / VESTReadCavityData985._4kUtils.StandardDpi
            Dim DpiRatioY As Single = DpiY / VESTReadCavityData985._4kUtils.StandardDpi
            Dim NewDpiX As Int32
            Dim XNewValue As Int32 = 10
            Dim YNewValue As Int32 = 34

            graph.Dispose()

            If DpiXRatio >= VESTReadCavityData985._4kUtils.HighScaleFactor Then
                NewDpiX = XNewValue * DpiRatioX
                Dim NewDpiY As Int32 = YNewValue * DpiRatioY
                Me.DataGridView2.Location = New Point(NewDpiX, NewDpiY)
            End If

        Catch ex As Exception
        End Try

    End Sub
End Class
