' Lets the user pick a cavity feature in the open SolidWorks model and sets up the slot-creation
' form from it. GetInstance keeps a single shared form, and ShowForm shows that form over the
' SolidWorks main window. When chkCavity is checked, its handler reads the last selected face or
' body feature and wraps it as cavity data. It checks the feature's type name, the cavity version
' and the cavity type, then takes the insertion point from GetCavityCenterPoint. It then fills the
' default slot name and dimensions, draws a preview and enables the input controls. Results go
' into form-level fields such as oCavity, oSelectedCavity and oPointToInsert.
Option Explicit On

Imports System.Windows.Forms.DataGridViewComboBoxColumn
Imports VestLocalization
Imports VESTReadCavityData985
Imports FenleVio.Variables_functions
Imports FenleVio.DoubleBufferForListView
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst


Partial Class frmCreateSlot
    Inherits System.Windows.Forms.Form

    Public WithEvents frameShowPorts As System.Windows.Forms.GroupBox
    Public WithEvents chkCavity As System.Windows.Forms.CheckBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents TxtSlwidth As System.Windows.Forms.TextBox
    Public WithEvents TxtSlDepth As System.Windows.Forms.TextBox
    Public WithEvents TxtSlDia As System.Windows.Forms.TextBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents grpConnectSlotTo As System.Windows.Forms.GroupBox
    Public WithEvents ChkConnecSlotTo As System.Windows.Forms.CheckBox
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents FrRotation As System.Windows.Forms.GroupBox
    Public WithEvents Option0 As System.Windows.Forms.RadioButton
    Public WithEvents Option90 As System.Windows.Forms.RadioButton
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents TextSFName As System.Windows.Forms.TextBox
    Public WithEvents TxtMachiningID As System.Windows.Forms.TextBox
    Public WithEvents Label11 As System.Windows.Forms.Label

#Region "Variables and properties"

#End Region

#Region "Form instance"

    ''' <summary>
    ''' Creates the form lazily and reuses it on later calls. Only the first call's arguments reach
    ''' the constructor; after that, the application, document, unit and slots passed in are
    ''' ignored.
    ''' </summary>
    Public Shared Function GetInstance(ByRef value As SldWorks, ByRef oDocument As ModelDoc2,
                                       ByVal nLengthUnit As swLengthUnit_e, ByRef oSlots As Slots) As frmCreateSlot

        If myInstance Is Nothing Then
            myInstance = New frmCreateSlot(value, oDocument, nLengthUnit, oSlots)
            Return myInstance
        End If
        Return myInstance

    End Function

    ''' <summary>
    ''' Does nothing until isInitialised is set. Otherwise it shows the form modelessly, owned by a
    ''' window wrapper around the SolidWorks frame handle.
    ''' </summary>
    Public Sub ShowForm()

        If isInitialised Then

            Me.Show(New SolidWorksWindow(oApp.Frame.GetHwnd()))

        End If
    End Sub

#End Region


#Region "CheckBox functions"

    ''' <summary>
    ''' All work is done only in the Checked state. Any other state falls straight through to Exit
    ''' Sub.
    ''' </summary>
    Private Sub chkCavity_CheckStateChanged()
        ' A COM error here ends the handler before any option is enabled.
        On Error GoTo CavityPickError
        If chkCavity.CheckState = CheckState.Checked Then
            ' Clears the previous target face and connection so the new pick starts from a clean
            ' state.
            oFaceToInsert = Nothing
            If ChkConnecSlotTo.Checked Then ChkConnecSlotTo.Checked = False
            oConnectingCavity = Nothing

            Dim oAnchorPorts() As Integer = New Integer(1) {}

            ' With nothing selected, only the connect-slot step near the end of the handler runs.
            If swSelMgr.GetSelectedObjectCount > 0 Then
                If IsCancel Then
                    If oApp Is Nothing Then Exit Sub
                    Exit Sub
                End If


                ' SolidWorks selection indices start at 1, so using the count as the index reads
                ' the most recently selected item.
                If swSelMgr.GetSelectedObjectType2(swSelMgr.GetSelectedObjectCount) = swSelectType_e.swSelFACES Then

                    Dim swObjFace As Face2
                    swObjFace = swSelMgr.GetSelectedObject5(swSelMgr.GetSelectedObjectCount)
                    ' A picked face is mapped to its owning feature, so face picks and
                    ' body-feature picks both end up as a Feature in oSelectedCavity.
                    oSelectedCavity = swObjFace.GetFeature
                    swObjFace = Nothing

                ElseIf swSelMgr.GetSelectedObjectType2(swSelMgr.GetSelectedObjectCount) = swSelectType_e.swSelBODYFEATURES Then
                    oSelectedCavity = swSelMgr.GetSelectedObject5(swSelMgr.GetSelectedObjectCount)
                Else
                    Exit Sub

                End If

                If (oSelectedCavity Is Nothing) Then
                    If Not oApp Is Nothing Then oApp.SetApplySelectionFilter(False)
                    Exit Sub
                End If

                ' Only these four feature type names are accepted. The hole wizard name is
                ' compared case-insensitively, and any other type leaves through the Exit Sub in
                ' the outer Else.
                If oSelectedCavity.GetTypeName = "RevCut" Or _
                    oSelectedCavity.GetTypeName = "BaseBody" Or _
                    oSelectedCavity.GetTypeName = "Cut" Or _
                    oSelectedCavity.GetTypeName.ToUpperInvariant = "AdvHoleWzd".ToUpperInvariant Then

                    oCavity = New VESTReadCavityData985.Extensions.classes.CavityData(oApp, oSelectedCavity, Model, LengthUnit)

                    ' If the feature cannot be prepared for reading, a message is shown and the
                    ' check box is unchecked, so the user can pick again.
                    If Not oCavity.PrepareCavityForRead Then
                        MsgBox(resManager.GetString("SelectedCavityIsNotACavity"), MsgBoxStyle.Information, "MDTools")
                        Err.Clear()
                        chkCavity.CheckState = 0
                        If Not oApp Is Nothing Then oApp.SetApplySelectionFilter(False)
                        Exit Sub
                    End If


                    ' For a cavity with IsBulitInUC set, Free1 serves as a GUID. The real cavity
                    ' data is looked up through LayoutVariables, and both oCavity and
                    ' oSelectedCavity are replaced with the result. An empty Free1 ends the
                    ' handler.
                    If (oCavity.IsBulitInUC) Then
                        If oCavity.Free1 = String.Empty Then

                            Exit Sub
                        Else
                            Dim ocavityTable As New VESTReadCavityData985.Extensions.classes.LayoutVariables(oApp, Model)
                            oCavity = ocavityTable.GetCavityDataWithGUID(oApp, oApp.ActiveDoc, oCavity.Free1)
                            oSelectedCavity = oCavity.swFeature
                            ocavityTable = Nothing
                        End If
                    End If

                    ' Cavities with a CavityVersion below 2 are rejected and the selection filter
                    ' is turned off.
                    If oCavity.CavityVersion < 2 Then
                        MsgBox(resManager.GetString("OldVersionCavity") + vbCrLf + resManager.GetString("UpdateTheCavitiesBeforeRunningThisCommand"), MsgBoxStyle.Information, "MDTools")
                        If Not oApp Is Nothing Then oApp.SetApplySelectionFilter(False)
                        Exit Sub
                    End If

                    ' The combined And rejects the cavity unless CavityType is exactly "CV",
                    ' "Port" or "DH".
                    If (oCavity.CavityType <> "CV") And (oCavity.CavityType <> "Port") And (oCavity.CavityType <> "DH") Then
                        MsgBox(resManager.GetString("SelectAPortCartridgeValveDrillHole"), MsgBoxStyle.Information, "MDTools")
                        Exit Sub
                    Else
                        chkCavity.CheckState = 0

                        oPointToInsert = GetCavityCenterPoint(oApp, oCavity)

                        ShowCoordinateSystematCavityCenter(oApp, oCavity, oCoordinateSystem)

                        '******************Inserting Slot*******************

                        If TextSFName.Text = TextSFName.Tag _
                                Or TextSFName.Text.Trim = String.Empty Then
                            ' The name is overwritten only when the box is empty or still holds
                            ' the last generated name kept in Tag. For example, ComponentID "P1"
                            ' gives "P1_SLOT" in both Text and Tag. If the user has since typed
                            ' "MySlot", Text no longer matches Tag and the typed name is kept.
                            TextSFName.Text = oCavity.ComponentID & "_SLOT"
                            TextSFName.Tag = TextSFName.Text
                        End If


                        If EvaluateToDouble(oCavity.Port1Diameter) = 0 Then
                            Dim sPortNetName As String = oCavity.Port1NetName
                        Else

                            Dim sPortNetName As String = oCavity.GetPortNetName(oCavity.NumberOfPorts)
                        End If


                        ' Defaults come from the cavity first. The Option0 handler is then called
                        ' directly, before the preview is drawn at the cavity center.
                        SetDefaultDimofSlot(oCavity)

                        Option0_CheckedChanged(Option0, New System.EventArgs)

                        DrawSlotPreviewGraphics(oPointToInsert)
                        ' The preview point is also stored as oNewCPointForCavity.
                        oNewCPointForCavity = oPointToInsert

                        ' The input controls are enabled only once a cavity has passed every check
                        ' above.
                        CmdOK.Enabled = True
                        TxtSlDia.Enabled = True
                        TxtSlwidth.Enabled = True
                        TxtSlDepth.Enabled = True
                        TextSFName.Enabled = True
                        TxtMachiningID.Enabled = True

                        FrRotation.Enabled = True
                        LstBoxSlots.Enabled = True
                        GroupBoxMachInfo.Enabled = True

                        ' A positive beta angle disables the connect-slot group. Zero or a
                        ' negative angle enables it.
                        Dim BetaAngle As Double = GetBetaAngle(oApp, Model, oCavity)
                        If BetaAngle > 0 Then
                            grpConnectSlotTo.Enabled = False
                        Else
                            grpConnectSlotTo.Enabled = True
                        End If

                        chkCavity.CheckState = 0


                    End If
                Else
                    Exit Sub
                End If

            End If

            ' This also runs when nothing was selected. If the connect group is enabled and no
            ' connecting cavity is set yet, ChkConnecSlotTo is checked and the port combo
            ' selection is cleared.
            If Not oApp Is Nothing Then

                If grpConnectSlotTo.Enabled Then
                    If oConnectingCavity Is Nothing Then
                        ChkConnecSlotTo.CheckState = CheckState.Checked
                        ComboConnectingCavity1Port.SelectedIndex = -1
                    End If
                End If

            End If


        End If

        Exit Sub
' The error is cleared and the selection filter turned off, and the handler returns without a
' message.
CavityPickError:
        Err.Clear()
        If Not oApp Is Nothing Then oApp.SetApplySelectionFilter(False)
    End Sub

    ''' <summary>
    ''' IsSunCavity cavities take their center from a face through the math utility. Other cavities
    ''' pass the variable to CavityCenterModelCord. An exception on either path falls back to
    ''' CavityCenterModelCord, and an exception there reaches the caller, where chkCavity's handler
    ''' sends it to CavityPickError.
    ''' </summary>
    Private Function GetCavityCenterPoint(ByVal oApp As SolidWorks.Interop.sldworks.SldWorks, _
                                         ByVal objCavity As VESTReadCavityData985.Extensions.classes.CavityData) As SolidWorks.Interop.sldworks.MathPoint

        Dim CavityWorldCordinate As SolidWorks.Interop.sldworks.MathPoint

        Try
            If objCavity.IsSunCavity Then
                CavityWorldCordinate = objCavity.getCavityCenterPointOnFace(oApp.GetMathUtility)
            Else
                objCavity.CavityCenterModelCord(CavityWorldCordinate)
            End If
        Catch ex As Exception
            objCavity.CavityCenterModelCord(CavityWorldCordinate)
        End Try

        Return CavityWorldCordinate

    End Function

#End Region

End Class
