' Runs cavity-editing commands against one SolidWorks part document on behalf of a caller that
' already holds the SolidWorks application and model. A constructor checks that the document is a
' part and runs an access check, and only on success sets IsInitialised and builds the
' LayoutVariables helper and the length unit that later commands use. Every public command first
' tests IsInitialised. Most also test that SolidWorks is not blocked before they open a form from
' its GetInstance factory or change the model. The delete, suppress and rotate commands share the
' oCollection field, and each wraps its model changes in one named undo record while the feature
' tree and graphics updates are switched off.
Imports VestLocalization
Imports VESTCavityStructure985.CCavityStructure
Imports VESTNetColor985
Imports VelviNex
Imports VESTEmbossText985
Imports FenleVio
Imports VESTCylindricalConicalHole985
Imports VESTCavityGraphics985
Imports VESTCircularPattern985
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes
Imports VESTCavityStructure985
Imports VESTSelect985
Imports VESTDRC985
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTMDToolsSettings985
Imports System.Runtime.InteropServices
Imports VESTORingGroove985
Imports SolidWorksTools
Imports SolidWorks.Interop.swpublished
Imports RalvoDor


<ProgId("EditCavity_NET.EditCavity")>
Public Partial Class EditCavity
    Const CavityLimitMsgTitle As String = "MDTools (Eval) Version"
    ''' <summary>
    ''' These two hold the user's input-dimension-on-create and show-sketch settings.
    ''' InsertNewCavity reads them before forcing both off, so it can restore them once its form
    ''' returns.
    ''' </summary>
    Dim ToggleInputDimnValueOnCreate As Boolean
    Dim ToggleShowSketch As Boolean

    ''' <summary>
    ''' Cavity features acted on by the delete, suppress and rotate commands. It keeps its value
    ''' between calls, so a call that passes no collection works on whatever an earlier call stored.
    ''' Before any call stores one, that is an empty Collection.
    ''' </summary>
    Dim oCollection As New Collection
    Dim swApp As SldWorks
    Dim model As ModelDoc2
    Dim FaccessCode As String

    ''' <summary>
    ''' Set from the layout variables only when initialisation succeeds, then passed to every form
    ''' and helper that takes a unit. It stays at the enum default if the constructor bails out.
    ''' </summary>
    Dim LengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e
    ''' <summary>
    ''' Gate for every public command. It is True only when the constructor received a part document
    ''' and either took the browser-delete path or passed IsOperationAllowed. While it is False,
    ''' commands return without any message.
    ''' </summary>
    Private IsInitialised As Boolean = False
    Dim mvarmirrorFPCallHydrawSchematic As Boolean = False
    Dim resManager As VestLocalization.ResManager
    ''' <summary>
    ''' Created only on the successful constructor paths. The delete and suppress commands call into
    ''' it, so it is Nothing whenever IsInitialised is False.
    ''' </summary>
    Dim oLayoutVariables As LayoutVariables
    Public oManifoldNode As System.Windows.Forms.TreeNode

    ''' <summary>
    ''' If either argument is Nothing, neither branch runs: every field keeps its default and
    ''' IsInitialised stays False. A document whose type is not swDocPART also leaves IsInitialised
    ''' False.
    ''' </summary>
    Public Sub New(ByVal Value As SldWorks, ByVal oDocument As ModelDoc2, ByVal strAccessCode As String, Optional ByVal isDeleteFromBrowser As Boolean = False)
        If Not Value Is Nothing And Not oDocument Is Nothing Then
            If oDocument.GetType = swDocumentTypes_e.swDocPART Then
                resManager = New VestLocalization.ResManager
                swApp = Value
                model = oDocument

                FaccessCode = strAccessCode

                ' Virtual mode is recorded before the access check, so it is set even when the
                ' check later refuses initialisation.
                IsVirtualCavity = LayoutVariables.IsVirtualMode(swApp, model, False)

                ' A delete started from the cavity browser skips IsOperationAllowed entirely and
                ' still marks the object initialised.
                If isDeleteFromBrowser Then
                    oLayoutVariables = New LayoutVariables(swApp, model)
                    LengthUnit = oLayoutVariables.getMDToolsUnitOfMeasurement(swApp, model, True)
                    IsInitialised = True

                    Exit Sub
                End If

                ' The access check decides whether the helper and unit are built. When it fails,
                ' the object stays uninitialised and every command becomes a no-op.
                If IsOperationAllowed(swApp, strAccessCode) Then
                    oLayoutVariables = New LayoutVariables(swApp, model)
                    LengthUnit = oLayoutVariables.getMDToolsUnitOfMeasurement(swApp, model, True)
                    IsInitialised = True
                Else
                    IsInitialised = False
                End If
            Else
                IsInitialised = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same flow as the first constructor, except that CheckLessThanAllowedCavitiesCount is
    ''' forwarded to IsOperationAllowed. isDeleteFromBrowser is required here, so three-argument
    ''' calls can only bind to the first overload.
    ''' </summary>
    Public Sub New(ByVal Value As SldWorks, ByVal oDocument As ModelDoc2, ByVal strAccessCode As String, ByVal isDeleteFromBrowser As Boolean, Optional ByVal CheckLessThanAllowedCavitiesCount As Boolean = False)
        If Not Value Is Nothing And Not oDocument Is Nothing Then
            If oDocument.GetType = swDocumentTypes_e.swDocPART Then
                resManager = New VestLocalization.ResManager
                swApp = Value
                model = oDocument

                FaccessCode = strAccessCode

                IsVirtualCavity = LayoutVariables.IsVirtualMode(swApp, model, False)

                If isDeleteFromBrowser Then
                    oLayoutVariables = New LayoutVariables(swApp, model)
                    LengthUnit = oLayoutVariables.getMDToolsUnitOfMeasurement(swApp, model, True)
                    IsInitialised = True

                    Exit Sub
                End If

                If IsOperationAllowed(swApp, strAccessCode, CheckLessThanAllowedCavitiesCount) Then
                    oLayoutVariables = New LayoutVariables(swApp, model)
                    LengthUnit = oLayoutVariables.getMDToolsUnitOfMeasurement(swApp, model, True)
                    IsInitialised = True

                Else
                    IsInitialised = False
                End If
            Else
                IsInitialised = False
            End If
        End If
    End Sub

    Public Property MirrorFPCallHydrawSchematic() As Boolean
        Get
            Return mvarmirrorFPCallHydrawSchematic
        End Get
        Set(value As Boolean)
            mvarmirrorFPCallHydrawSchematic = value
        End Set
    End Property
    ''' <summary>
    ''' The face is written to a member reached through the MOrificePlug type name, not to this
    ''' instance, so the value outlives this object.
    ''' </summary>
    Public WriteOnly Property SelectedFaceForSchmatic As SolidWorks.Interop.sldworks.Face2
        Set(value As SolidWorks.Interop.sldworks.Face2)
            VESTOrificePlug985.MOrificePlug.SelectedFaceSch = value
        End Set
    End Property

    ''' <summary>
    ''' Stored the same way as the face, on the MOrificePlug type rather than on this object.
    ''' </summary>
    Public WriteOnly Property SelectedPointForSchmatic As SolidWorks.Interop.sldworks.MathPoint
        Set(value As SolidWorks.Interop.sldworks.MathPoint)
            VESTOrificePlug985.MOrificePlug.SelectedPointSch = value
        End Set
    End Property


    Public WriteOnly Property MDToolsBrowser() As VESTCavityBrowser985.CavityBrowser
        Set(value As VESTCavityBrowser985.CavityBrowser)
            objMDToolsBrowser = value
        End Set
    End Property


    ''' <summary>
    ''' When a cavity feature is given, it is assigned and processed only after showForm, so the
    ''' form opens first and then starts from that cavity.
    ''' </summary>
    Public Sub ConnectToCavity(Optional ByVal SelectedCav As SolidWorks.Interop.sldworks.Feature = Nothing)
        If IsInitialised = True Then
            ' A blocking state of 0 means no other SolidWorks command is holding the model. Any
            ' other value shows the localized please-wait message instead of opening the form.
            If model.GetBlockingState() = 0 Then
                Dim objCavity As VESTConnectCavities985.frmConnectCavities
                objCavity = VESTConnectCavities985.frmConnectCavities.GetInstance(swApp, model, LengthUnit)
                objCavity.showForm()
                If Not SelectedCav Is Nothing Then
                    objCavity.ConnectingCavity = SelectedCav
                    objCavity.ProcessSelectedCavity()
                End If
                objCavity = Nothing
            Else
                MsgBox(resManager.GetString("PreviousCommandIsStillActivePleaseWait"), MsgBoxStyle.Information, "MDTools")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The mouse-position flag and coordinates are assigned before ShowForm, so they are already in
    ''' place when the form is shown. The selected cavity, if any, is processed afterwards.
    ''' </summary>
    Public Sub Copy(Optional ByVal SelectedCav As SolidWorks.Interop.sldworks.Feature = Nothing, Optional ByVal ShowAtMousePosition As Boolean = False, Optional ByVal xLoc As Integer = 0, Optional ByVal yLoc As Integer = 0)

        If IsInitialised = True Then
            If model.GetBlockingState() = 0 Then


                Dim objCavity As frmCopyCavity
                objCavity = frmCopyCavity.GetInstance(swApp, model, LengthUnit)

                objCavity.ShowAtMouseLocation = ShowAtMousePosition
                objCavity.XLoc = xLoc
                objCavity.YLoc = yLoc


                objCavity.ShowForm()
                If Not SelectedCav Is Nothing Then objCavity.ProcessSelectedCavity(SelectedCav)


                objCavity = Nothing
            Else
                MsgBox(resManager.GetString("PreviousCommandIsStillActivePleaseWait"), MsgBoxStyle.Information, "MDTools")
            End If
        End If
    End Sub


#Region "LocateCavity"
    Public Sub LocateCavity()
        If IsInitialised = True Then
            If model.GetBlockingState() = 0 Then


                Dim objCavity As VESTLocateCavity985.frmLocateCavity

                ' The resource manager is handed to the form class before GetInstance is called.
                ' GetInstance may return Nothing, in which case nothing is shown and no message
                ' appears.
                VESTLocateCavity985.frmLocateCavity.SetResourceManager(resManager)

                objCavity = VESTLocateCavity985.frmLocateCavity.GetInstance(swApp, model)
                If Not objCavity Is Nothing Then
                    objCavity.showForm()
                End If

                objCavity = Nothing
            Else
                MsgBox(resManager.GetString("PreviousCommandIsStillActivePleaseWait"), MsgBoxStyle.Information, "MDTools")
            End If
        End If
    End Sub
#End Region

#Region "InserXDrillPlug"
    Public Sub InsertXDrillPlug()
        If IsInitialised = True Then
            If model.GetBlockingState() = 0 Then


                Dim objCavity As VESTConstructionHole985.Insert_Construction_Holes
                VESTConstructionHole985.Insert_Construction_Holes.SetResourceManager(resManager)


                objCavity = VESTConstructionHole985.Insert_Construction_Holes.GetInstance(swApp, model)

                If Not objCavity Is Nothing Then
                    ' Show with an owner window keeps the form modeless while parenting it to the
                    ' SolidWorks main frame, found through its window handle.
                    objCavity.Show(New SolidWorksWindow(swApp.Frame.GetHWnd))

                End If

                objCavity = Nothing
            Else
                MsgBox(resManager.GetString("PreviousCommandIsStillActivePleaseWait"), MsgBoxStyle.Information, "MDTools")
            End If
        End If
    End Sub
#End Region

#Region "Paste To Swap"
    ''' <summary>
    ''' Unlike most commands here, this one does not check the blocking state. It builds a
    ''' CavityByRevolution helper with the stored unit and passes both cavities, their picked points
    ''' and their faces to SwapTwoCavities.
    ''' </summary>
    Public Sub CutAndPasteForSwapCavities(ByRef CavityObj1 As SolidWorks.Interop.sldworks.Feature, ByRef FacePoint1 As MathPoint,
                                          ByRef FaceObj1 As Face2, ByRef CavityObj2 As SolidWorks.Interop.sldworks.Feature, ByRef FacePoint2 As MathPoint, ByRef FaceObj2 As Face2)
        If IsInitialised = True Then

            ' The swap counter is zeroed before each swap.
            SwapCavityArrCount = 0
            Dim objCav As New BrileRex.CavityByRevolution(swApp, model, LengthUnit)
            Dim blnSwap As Boolean
            blnSwap = objCav.SwapTwoCavities(CavityObj1, FacePoint1, FaceObj1, CavityObj2, FacePoint2, FaceObj2)

            If blnSwap = False Then

            End If

        End If

    End Sub
#End Region

#Region "Cut and Paste"
    Public Sub CutAndPaste(Optional ByVal SelectedCav As SolidWorks.Interop.sldworks.Feature = Nothing)
        If IsInitialised = True Then
            If model.GetBlockingState() = 0 Then


                Dim objCavity As frmCutPaste
                objCavity = BrileRex.frmCutPaste.GetInstance(swApp, model, LengthUnit)


                ' oCav is assigned even when SelectedCav is Nothing. ProcessSelectedCavity only
                ' runs when a cavity was actually given.
                objCavity.oCav = SelectedCav

                objCavity.ShowForm()
                If Not SelectedCav Is Nothing Then objCavity.ProcessSelectedCavity()


                objCavity = Nothing
            Else
                MsgBox(resManager.GetString("PreviousCommandIsStillActivePleaseWait"), MsgBoxStyle.Information, "MDTools")
            End If
        End If
    End Sub
#End Region

#Region "Insert Cavity"
    Public Sub InsertNewCavity()
        If IsInitialised = True Then
            If model.GetBlockingState() = 0 Then
                ' Both toggles are saved before being forced off. Example: with input-dim on and
                ' show-sketch off, both are off while the form runs, and afterwards only input-dim
                ' is switched back on.
                ToggleInputDimnValueOnCreate = swApp.GetUserPreferenceToggle(swUserPreferenceToggle_e.swInputDimValOnCreate)
                ToggleShowSketch = swApp.GetUserPreferenceToggle(swUserPreferenceToggle_e.swShowSketch)
                ' AutoSolveToggle flips the model's auto-solve state, and the matching call after
                ' the form flips it back. The two calls must stay paired, or the model is left in
                ' the opposite mode.
                model.AutoSolveToggle()
                swApp.SetUserPreferenceToggle(swUserPreferenceToggle_e.swInputDimValOnCreate, False)
                swApp.SetUserPreferenceToggle(swUserPreferenceToggle_e.swShowSketch, False)

                Dim objCavity As BrileRex.frmInsertCavity

                objCavity = New BrileRex.frmInsertCavity(swApp, model, LengthUnit)
                objCavity.ShowForm()

                ' Restoration happens right after ShowForm returns. Only settings that were on are
                ' turned back on, since both were forced off above.
                If ToggleInputDimnValueOnCreate = True Then
                    swApp.SetUserPreferenceToggle(swUserPreferenceToggle_e.swInputDimValOnCreate, True)
                End If

                If ToggleShowSketch = True Then
                    swApp.SetUserPreferenceToggle(swUserPreferenceToggle_e.swShowSketch, True)
                End If

                model.AutoSolveToggle()
                objCavity = Nothing
            Else
                MsgBox(resManager.GetString("PreviousCommandIsStillActivePleaseWait"), MsgBoxStyle.Information, "MDTools")
            End If
        End If
    End Sub
#End Region

#Region "Align Cavities"
    ''' <summary>
    ''' The form is shown first. A cavity passed in is then fed to it as the first selection.
    ''' </summary>
    Public Sub AlignCavities(Optional ByVal oCavity As SolidWorks.Interop.sldworks.Feature = Nothing)
        If IsInitialised = True Then
            If model.GetBlockingState() = 0 Then

                Dim objAlignCavity As frmAllignCavity
                objAlignCavity = frmAllignCavity.GetInstance(swApp, model, LengthUnit)

                objAlignCavity.ShowForm()
                If Not oCavity Is Nothing Then objAlignCavity.ProcessFirstCavitySelection(oCavity)

                objAlignCavity = Nothing
            Else
                MsgBox(resManager.GetString("PreviousCommandIsStillActivePleaseWait"), MsgBoxStyle.Information, "MDTools")
            End If
        End If
    End Sub
#End Region

#Region "Show/Hide Cavity ID"
    Public Sub ShowHideCavityID()
        If IsInitialised = True Then
            ' Errors from here on are skipped line by line, so a failure while opening the form
            ' leaves the user with no message.
            On Error Resume Next
            ' Virtual mode is read again here rather than taken from IsVirtualCavity. In that mode
            ' the command refuses to run.
            If LayoutVariables.IsVirtualMode(swApp, model, False) = True Then
                MsgBox(resManager.GetString("ThisCommandDoesNotSupportVirtualCavityDesign"), vbOKOnly, "MDTools")
                Exit Sub
            End If

            frmShowID.SetResourceManager(resManager)

            Dim objShowIdForm As frmShowID = frmShowID.GetInstance(swApp, model, LengthUnit)
            objShowIdForm.ShowForm()
            objShowIdForm = Nothing
        End If


    End Sub
#End Region

    ''' <summary>
    ''' Runs without testing IsInitialised. The data is built from the angle-hole feature held on
    ''' MOrificePlug, with no model and in meters, and the new object replaces the caller's
    ''' reference through ByRef.
    ''' </summary>
    Public Sub GetCavityAngularHoleCavityData(ByRef oCavityData As VESTReadCavityData985.Extensions.classes.CavityData)
        oCavityData = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, VESTOrificePlug985.MOrificePlug.AngleHoleFeature, Nothing, swLengthUnit_e.swMETER)
    End Sub


#Region "Show/Hide FP Envelope"
    Public Sub ShowHideFPEnvelope()
        If IsInitialised = True Then
            frmDisplayFPEnvelope.SetResourceManager(resManager)
            Dim objShowHideVoltage As frmDisplayFPEnvelope
            objShowHideVoltage = frmDisplayFPEnvelope.GetInstance(swApp, model, LengthUnit)

            ' ShowDialog is modal and owned by the SolidWorks frame, so this method returns only
            ' after the form closes. This command does not check the blocking state.
            objShowHideVoltage.ShowDialog(New SolidWorksWindow(swApp.Frame.GetHWnd))


            objShowHideVoltage = Nothing
        End If
    End Sub
#End Region

    Public Sub HideUnHideCavitiesCenter()
        If IsInitialised = True Then

            VESTboresighting985.frmHideUnHideCavitiesCenter.SetResourceManager(resManager)
            Dim objHideUnHideCaviyCenter As VESTboresighting985.frmHideUnHideCavitiesCenter
            objHideUnHideCaviyCenter = VESTboresighting985.frmHideUnHideCavitiesCenter.GetInstance(swApp, model, LengthUnit)

            ' Shown modally over the SolidWorks frame in the same way as the envelope form, again
            ' without a blocking-state check.
            objHideUnHideCaviyCenter.ShowDialog(New SolidWorksWindow(swApp.Frame.GetHWnd))

            objHideUnHideCaviyCenter = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Deletes the cavities in the given collection, or in the stored one when none is passed. When
    ''' no collection is passed, blnWholeFootprint stays False even if isCommandForWholeFootprint is
    ''' True. A confirmation prompt appears only when ShowWarning is True and a message was built.
    ''' </summary>
    Public Sub deleteCavity(Optional ByVal oCavityObjectCollection As Collection = Nothing, Optional ByVal isCommandForWholeFootprint As Boolean = False, Optional ByVal ShowWarning As Boolean = False)
        Dim blnWholeFootprint As Boolean
        If IsInitialised = True Then
            ' With Resume Next in force, a failure in any step below moves on to the next line.
            ' The re-enable, rebuild and undo-finish steps therefore still run after a failed
            ' delete.
            On Error Resume Next
            If model.GetBlockingState() = 0 Then

                If oCavityObjectCollection Is Nothing Then
                Else

                    oCollection = oCavityObjectCollection
                    blnWholeFootprint = isCommandForWholeFootprint
                End If


                Dim l As Boolean


                Dim strMsg As String = String.Empty
                If Not oCollection Is Nothing Then
                    ' A message is built for one cavity only when ShowWarning is True, but for two
                    ' or more cavities always. Example: three cavities with ShowWarning False
                    ' build a message, show no prompt, and delete anyway.
                    If oCollection.Count = 1 Then

                        If ShowWarning = True Then


                            ' Reads the cavity's data in meters. If PrepareCavityForRead fails,
                            ' the prompt falls back to the feature's Name.
                            Dim oData As New VESTReadCavityData985.Extensions.classes.CavityData(swApp, oCollection(1), model, swLengthUnit_e.swMETER)
                            If oData.PrepareCavityForRead = True Then

                                ' A whole-footprint delete names the component ID in the prompt. A
                                ' single-cavity delete uses the cavity's display name.
                                If isCommandForWholeFootprint = True Then
                                    strMsg = resManager.GetString("Delete") & " " & oData.ComponentID & "?"

                                Else

                                    strMsg = resManager.GetString("Delete") & " " & oData.DisplayName & "?"
                                End If
                            Else
                                strMsg = resManager.GetString("Delete") & " " & oCollection(1).Name & "?"
                            End If
                            oData = Nothing
                        End If
                    ElseIf oCollection.Count > 1 Then
                        strMsg = resManager.GetString("DeleteSelectedCavities") & "?"
                    End If


                    l = False
                    ' l becomes True only when the user answers Yes, because the MsgBox result is
                    ' compared with MsgBoxResult.Yes.
                    If strMsg <> String.Empty And ShowWarning = True Then l = MsgBox(strMsg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "MDTools") = MsgBoxResult.Yes


                    ' Deletion is abandoned only when a prompt was shown and not answered Yes. An
                    ' empty message, such as one cavity with ShowWarning False, always goes ahead.
                    If strMsg <> String.Empty Then
                        If ShowWarning = False Then

                        ElseIf l = False Then
                            Exit Sub
                        End If
                    End If

                    ' The selection is cleared and an undo record opened before the feature tree
                    ' and graphics are frozen. Everything up to FinishRecordingUndoObject becomes
                    ' one DeleteCavity undo step.
                    model.ClearSelection2(True)
                    model.Extension.StartRecordingUndoObject()

                    model.FeatureManager.EnableFeatureTree = False
                    model.FeatureManager.EnableFeatureTreeWindow = False
                    model.ActiveView.EnableGraphicsUpdate = False

                    ' A False result only clears Err. The tree, graphics and rebuild steps below
                    ' run either way.
                    If oLayoutVariables.DeleteCollection(swApp, model, oCollection, blnWholeFootprint, True) = True Then

                    Else
                        Err.Clear()
                    End If

                    ' These are switched back on in the same order they were switched off, then
                    ' one rebuild refreshes the model before the undo record is closed.
                    model.FeatureManager.EnableFeatureTree = True
                    model.FeatureManager.EnableFeatureTreeWindow = True
                    model.ActiveView.EnableGraphicsUpdate = True
                    model.EditRebuild3()
                    model.Extension.FinishRecordingUndoObject("DeleteCavity")
                End If

            Else
                MsgBox(resManager.GetString("PreviousCommandIsStillActivePleaseWait"), MsgBoxStyle.Information, "MDTools")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Works like deleteCavity, with two additions. A single cavity that is the footprint's own
    ''' cavity (FootPrintID equal to CavityID) is offered as a whole-footprint delete. For normal
    ''' deletes, the cavity browser is told about the change and refreshed afterwards.
    ''' </summary>
    Public Sub deleteCavityFromFlyout(Optional ByVal oCavityObjectCollection As Collection = Nothing, Optional ByVal isCommandForWholeFootprint As Boolean = False, Optional ByVal ShowWarning As Boolean = False)
        Dim blnWholeFootprint As Boolean

        If IsInitialised = True Then
            On Error Resume Next
            If model.GetBlockingState() = 0 Then

                If oCavityObjectCollection Is Nothing Then
                Else

                    oCollection = oCavityObjectCollection
                    blnWholeFootprint = isCommandForWholeFootprint
                End If


                Dim l As Boolean


                Dim strMsg As String = String.Empty
                If Not oCollection Is Nothing Then
                    If oCollection.Count = 1 Then

                        If ShowWarning = True Then


                            Dim oData As New VESTReadCavityData985.Extensions.classes.CavityData(swApp, oCollection(1), model, swLengthUnit_e.swMETER)
                            If oData.PrepareCavityForRead = True Then

                                If isCommandForWholeFootprint = True Then
                                    strMsg = resManager.GetString("Delete") & " " & oData.ComponentID & "?"

                                Else
                                    ' When the cavity's own ID matches its footprint ID, the
                                    ' prompt asks about the whole footprint. That delete is then
                                    ' done in its own block, which returns before the ordinary
                                    ' path is reached.
                                    If oData.IsFootPrint = True And oData.FootPrintID = oData.CavityID Then
                                        strMsg = resManager.GetString("DoYouWantToDeleteTheWholeFootprint") & " " & oData.ComponentID & "?"

                                        l = False
                                        If strMsg <> String.Empty And ShowWarning = True Then l = MsgBox(strMsg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "MDTools") = MsgBoxResult.Yes


                                        If strMsg <> String.Empty Then
                                            If ShowWarning = False Then

                                            ElseIf l = False Then
                                                Exit Sub
                                            End If
                                        End If

                                        model.ClearSelection2(True)
                                        model.Extension.StartRecordingUndoObject()

                                        model.FeatureManager.EnableFeatureTree = False
                                        model.FeatureManager.EnableFeatureTreeWindow = False
                                        model.ActiveView.EnableGraphicsUpdate = False

                                        ' Whole-footprint is forced to True here, whatever
                                        ' isCommandForWholeFootprint was.
                                        If oLayoutVariables.DeleteCollection(swApp, model, oCollection, True, True) = True Then

                                        Else
                                            Err.Clear()
                                        End If

                                        model.FeatureManager.EnableFeatureTree = True
                                        model.FeatureManager.EnableFeatureTreeWindow = True
                                        model.ActiveView.EnableGraphicsUpdate = True
                                        model.EditRebuild3()
                                        model.Extension.FinishRecordingUndoObject("DeleteCavity")
                                        Exit Sub
                                    Else
                                        strMsg = resManager.GetString("Delete") & " " & oData.DisplayName & "?"
                                    End If
                                End If
                            Else
                                strMsg = resManager.GetString("Delete") & " " & oCollection(1).Name & "?"
                            End If
                            oData = Nothing
                        End If
                    ElseIf oCollection.Count > 1 Then
                        strMsg = resManager.GetString("DeleteSelectedCavities") & "?"
                    End If


                    l = False
                    ' Same prompt rule as the single-footprint case: only a Yes answer lets the
                    ' delete proceed when a warning was shown.
                    If strMsg <> String.Empty And ShowWarning = True Then l = MsgBox(strMsg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "MDTools") = MsgBoxResult.Yes


                    If strMsg <> String.Empty Then
                        If ShowWarning = False Then

                        ElseIf l = False Then
                            Exit Sub
                        End If
                    End If


                    ' The browser's differUpdate flag stays raised for the whole deletion and is
                    ' lowered before UpdateBrowser is called. Each step is skipped when no browser
                    ' is set.
                    If Not mdlInsertCavity.objMDToolsBrowser Is Nothing Then
                        mdlInsertCavity.objMDToolsBrowser.differUpdate = True
                    End If

                    model.ClearSelection2(True)
                    model.Extension.StartRecordingUndoObject()


                    model.FeatureManager.EnableFeatureTree = False
                    model.FeatureManager.EnableFeatureTreeWindow = False
                    model.ActiveView.EnableGraphicsUpdate = False

                    If oLayoutVariables.DeleteCollection(swApp, model, oCollection, blnWholeFootprint, True) = True Then

                    Else
                        Err.Clear()
                    End If

                    model.FeatureManager.EnableFeatureTree = True
                    model.FeatureManager.EnableFeatureTreeWindow = True
                    model.ActiveView.EnableGraphicsUpdate = True
                    model.EditRebuild3()
                    model.Extension.FinishRecordingUndoObject("DeleteCavity")

                    If Not mdlInsertCavity.objMDToolsBrowser Is Nothing Then
                        mdlInsertCavity.objMDToolsBrowser.differUpdate = False
                    End If

                    If Not mdlInsertCavity.objMDToolsBrowser Is Nothing Then
                        mdlInsertCavity.objMDToolsBrowser.UpdateBrowser()
                    End If
                End If


            Else
                MsgBox(resManager.GetString("PreviousCommandIsStillActivePleaseWait"), MsgBoxStyle.Information, "MDTools")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Suppresses or unsuppresses each cavity in the given or stored collection under one
    ''' SuppressUnsuppressCavity undo record. When no collection is passed, blnWholeFootprint stays
    ''' False.
    ''' </summary>
    Public Sub SuppressUnsuppressCavity(Optional ByVal oCavityObjectCollection As Collection = Nothing, Optional ByVal isCommandForWholeFootprint As Boolean = False)
        Dim blnWholeFootprint As Boolean
        If IsInitialised = True Then
            On Error Resume Next
            If model.GetBlockingState() = 0 Then

                If oCavityObjectCollection Is Nothing Then
                Else

                    oCollection = oCavityObjectCollection
                    blnWholeFootprint = isCommandForWholeFootprint
                End If

                If Not oCollection Is Nothing Then

                    model.Extension.StartRecordingUndoObject()

                    ' The tree and graphics are frozen and thawed, and the model rebuilt, once per
                    ' item rather than once for the batch. Ten cavities therefore mean ten
                    ' rebuilds. The Int16 counter cannot hold a Count above 32767.
                    For i As Int16 = 1 To oCollection.Count

                        model.FeatureManager.EnableFeatureTree = False
                        model.FeatureManager.EnableFeatureTreeWindow = False
                        model.ActiveView.EnableGraphicsUpdate = False

                        ' Each call's False result only clears Err, so one failing cavity does not
                        ' stop the rest of the loop.
                        If oLayoutVariables.SuppressUnSuppressCavityOrFP(swApp, oCollection(i), blnWholeFootprint) = True Then
                        Else
                            Err.Clear()
                        End If

                        model.FeatureManager.EnableFeatureTree = True
                        model.FeatureManager.EnableFeatureTreeWindow = True
                        model.ActiveView.EnableGraphicsUpdate = True
                        model.EditRebuild3()
                        model.ClearSelection2(True)

                    Next

                    model.Extension.FinishRecordingUndoObject("SuppressUnsuppressCavity")

                End If
            Else
                MsgBox(resManager.GetString("PreviousCommandIsStillActivePleaseWait"), MsgBoxStyle.Information, "MDTools")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rotates each footprint in the collection by strPAngle, which defaults to "90". With no
    ''' collection, the stored oCollection is rotated by 90. With a collection and an angle, that
    ''' angle is used. With a collection and a blank angle, SelectObject runs first and the passed
    ''' collection is used afterwards.
    ''' </summary>
    Public Sub RotateFootprint(Optional ByVal oCavityObjectCollection As Collection = Nothing, Optional ByVal strFPAngle As String = "")
        If IsInitialised = True Then
            If model.GetBlockingState() = 0 Then

                Dim strPAngle As String = "90"
                Dim oSwSelect As New VESTSelect985.Utility(swApp, model, LengthUnit)
                Dim pt As MathPoint = Nothing


                If oCavityObjectCollection Is Nothing Then
                ElseIf strFPAngle.Trim() = "" Then
                    ' The collection SelectObject returns is dropped right after. The rotation
                    ' uses strPAngle as it stands after this call, together with the passed
                    ' collection.
                    oCollection = oSwSelect.SelectObject(VESTSelect985.Utility.SelectionObject.oCavity, pt, False, False, False, strPAngle, 4, Nothing, Nothing)
                    oCollection = Nothing
                    oCollection = New Collection
                    oCollection = oCavityObjectCollection
                Else

                    oCollection = oCavityObjectCollection
                    strPAngle = strFPAngle
                End If
                oSwSelect = Nothing
                pt = Nothing


                If Not oCollection Is Nothing Then

                    model.Extension.StartRecordingUndoObject()

                    ' Here the tree and graphics are frozen once around the whole loop, and the
                    ' model is rebuilt only once, after every footprint has been rotated.
                    model.FeatureManager.EnableFeatureTree = False
                    model.FeatureManager.EnableFeatureTreeWindow = False
                    model.ActiveView.EnableGraphicsUpdate = False

                    For i As Int16 = 1 To oCollection.Count
                        Dim oFeat As Object = oCollection(i)
                        ' The angle goes to RotateFootprintByAngle as a string. The same value is
                        ' applied to every feature in the collection.
                        EnumAndConst.RotateFootprintByAngle(swApp, model, oFeat, strPAngle)
                        oFeat = Nothing
                    Next
                    model.EditRebuild3()
                    model.ClearSelection2(True)

                    model.FeatureManager.EnableFeatureTree = True
                    model.FeatureManager.EnableFeatureTreeWindow = True
                    model.ActiveView.EnableGraphicsUpdate = True

                    model.Extension.FinishRecordingUndoObject("RotateFootprint")

                End If
            Else
                MsgBox(resManager.GetString("PreviousCommandIsStillActivePleaseWait"), MsgBoxStyle.Information, "MDTools")
            End If

        End If
    End Sub

    'RotateFootprintForXML
    Public Sub RotateFootprintForXML(Optional ByVal oCavityObjectCollection As Collection = Nothing, Optional ByVal strFPAngle As String = "")
        ' Unlike RotateFootprint, this one has no default angle and no interactive selection, and
        ' it does not freeze the tree, rebuild or clear the selection. The caller must rebuild
        ' afterwards. Errors anywhere are skipped line by line, including in the IsInitialised
        ' test.
        On Error Resume Next
        If IsInitialised = True Then
            If model.GetBlockingState() = 0 Then

                Dim strPAngle As String = ""

                If oCavityObjectCollection Is Nothing Then
                Else
                    ' In VB, comparing Nothing with "" gives True, so a Nothing angle is treated
                    ' as blank. Either way strPAngle stays "" and is passed on unchanged to the
                    ' rotation.
                    If strFPAngle = "" Then
                        oCollection = Nothing
                        oCollection = New Collection
                        oCollection = oCavityObjectCollection
                    Else

                        oCollection = oCavityObjectCollection
                        strPAngle = strFPAngle
                    End If

                End If

                ' With no collection passed, the stored oCollection is rotated with an empty angle
                ' string. Everything rotated is recorded under the same RotateFootprint undo name
                ' used by RotateFootprint.
                If Not oCollection Is Nothing Then

                    model.Extension.StartRecordingUndoObject()

                    For i As Int16 = 1 To oCollection.Count
                        Dim oFeat As Object = oCollection(i)
                        EnumAndConst.RotateFootprintByAngle(swApp, model, oFeat, strPAngle)
                        oFeat = Nothing
                    Next

                    model.Extension.FinishRecordingUndoObject("RotateFootprint")

                End If
            Else
                MsgBox(resManager.GetString("PreviousCommandIsStillActivePleaseWait"), MsgBoxStyle.Information, "MDTools")
            End If

        End If
    End Sub

End Class
