' Implements a modeless picker that waits for the user to select a cavity in the active SolidWorks
' part, then opens frmCreateUnderCut for it. The constructor checks the document type and access
' and sets isInitialised, which Load and ShowForm use to decide whether the form runs at all.
' While chkCavity is checked, each NewSelectionNotify from the part document runs
' chkCavity_CheckStateChanged. That method resolves the latest selection to a feature, reads and
' validates its cavity data, and passes an accepted cavity to cmdOK_Click. FormClosed resets the
' selection filters, releases the SolidWorks references and clears the shared instance.
Option Strict Off
Option Explicit On
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTReadCavityData985._4kUtils
Imports VESTReadCavityData985.Extensions.classes.LayoutVariables
Imports VESTReadCavityData985.Extensions.classes.CavityData
Imports VestLocalization
Public Class frmSelectCavity
    Inherits System.Windows.Forms.Form
    Private AccessCode As String = "1000"
    ''' <summary>
    ''' Set when OK runs, whether it was clicked or called from the selection check.
    ''' </summary>
    Private IsOnOKClicked As Boolean
    Private strSelectedCommand As String
    ''' <summary>
    ''' Single open instance, cleared in Disposed and FormClosed so GetInstance can create a new
    ''' form afterwards.
    ''' </summary>
    Private Shared myInstance As frmSelectCavity
    Private CavityLimitMsgTitle As String = "MDTools (Eval) Version"
    Private oCavData As VESTReadCavityData985.Extensions.classes.CavityData
    ''' <summary>
    ''' True only when the document is a part and access was granted; Load and ShowForm close the
    ''' form otherwise.
    ''' </summary>
    Private isInitialised As Boolean = False
    Private swSelMgr As SelectionMgr
    Private LengthUnit As swLengthUnit_e
    ''' <summary>
    ''' Key code saved in KeyDown so the following KeyPress can detect Escape.
    ''' </summary>
    Private KeyPressKeyCode As System.Windows.Forms.Keys
    Private oCav As Object
    Private Shared oResManager As ResManager
    Public swApp As SldWorks
    Private swModelDoc As ModelDoc2
    Private WithEvents oPartDoc As PartDoc
    ''' <summary>
    ''' Blocks selection processing once the form is cancelled or closing, because notifications can
    ''' still arrive before the event hookup is released.
    ''' </summary>
    Private IsCancel As Boolean = False
    Private oSlots As Slots, oFeat As Feature

    ''' <summary>
    ''' Returns Nothing while an instance already exists, so callers must test the result before
    ''' calling ShowForm.
    ''' </summary>
    Public Shared Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal strAccessCode As String, ByRef objSlots As Slots) As frmSelectCavity
        If myInstance Is Nothing Then
            myInstance = New frmSelectCavity(value, oDocument, strAccessCode, objSlots)
            Return myInstance
        Else
            Return Nothing
        End If
    End Function
    Public Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal strAccessCode As String, ByRef objSlots As Slots, Optional ByRef objFeat As Feature = Nothing)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        oResManager = New ResManager
        If oResManager Is Nothing Then
            oResManager = New ResManager
        End If
        oSlots = objSlots
        ' Localizes the control captions and tooltips before any message strings are needed.
        oResManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        oResManager.UpdateToolTipFromResourseFile(Me.Controls, ToolTip1)
        If Not value Is Nothing And Not oDocument Is Nothing Then
            If CType(oDocument, IModelDoc2).GetType = swDocumentTypes_e.swDocPART Then
                swApp = value
                swModelDoc = oDocument
                ' The selection manager, length unit and part event hookup are set only after
                ' access is granted; if access is refused they stay Nothing and the form closes on
                ' Load.
                If (IsOperationAllowed(swApp, strAccessCode)) Then
                    swSelMgr = swModelDoc.SelectionManager
                    Dim LayoutVariablesObject As New VESTReadCavityData985.Extensions.classes.LayoutVariables(swApp, swModelDoc)
                    LengthUnit = LayoutVariablesObject.getMDToolsUnitOfMeasurement(swApp, swModelDoc, True)
                    isInitialised = True
                    ' Assigning the WithEvents field is what connects NewSelectionNotify to this
                    ' form.
                    oPartDoc = swApp.ActiveDoc
                Else
                    isInitialised = False
                End If
            Else
                isInitialised = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fires on every new selection in the part, but a cavity is evaluated only while the box is
    ''' checked and the form is not cancelled.
    ''' </summary>
    Private Function oPartDoc_NewSelectionNotify() As Integer Handles oPartDoc.NewSelectionNotify

        If chkCavity.Checked = True AndAlso IsCancel = False Then
            chkCavity_CheckStateChanged()
        End If

    End Function
    ''' <summary>
    ''' Not wired to a control event; it runs only from the selection notification, and any
    ''' exception simply ends the check.
    ''' </summary>
    Private Sub chkCavity_CheckStateChanged()
        Try

            If chkCavity.CheckState = System.Windows.Forms.CheckState.Checked Then

                If swSelMgr Is Nothing Then
                    Exit Sub
                End If
                Dim objFace As Face2
                If swSelMgr.GetSelectedObjectCount > 0 Then
                    ' Selection indices are 1-based, so using the count as the index reads the
                    ' most recent selection. A face resolves to its owning feature, and a body
                    ' feature is taken as it is.
                    If swSelMgr.GetSelectedObjectType2(swSelMgr.GetSelectedObjectCount) = swSelectType_e.swSelFACES Then
                        'Check if the face selected is a cavity feature
                        objFace = swSelMgr.GetSelectedObject5(swSelMgr.GetSelectedObjectCount)
                        oFeat = objFace.GetFeature
                        objFace = Nothing
                    ElseIf swSelMgr.GetSelectedObjectType2(swSelMgr.GetSelectedObjectCount) = swSelectType_e.swSelBODYFEATURES Then
                        oFeat = swSelMgr.GetSelectedObject5(swSelMgr.GetSelectedObjectCount)
                    Else
                        oFeat = Nothing
                    End If

                    If oFeat Is Nothing Then
                        If Not swApp Is Nothing Then
                            ' Turns the selection filter off when the selection is neither a face
                            ' nor a body feature.
                            swApp.SetApplySelectionFilter(False)
                        End If
                        Exit Sub
                    End If

                    ' Only these feature types are read as cavities; the hole wizard name is
                    ' compared without regard to case, the others exactly.
                    If oFeat.GetTypeName = "RevCut" Or oFeat.GetTypeName = "Cut" Or oFeat.GetTypeName = "BaseBody" Or oFeat.GetTypeName.ToUpperInvariant = "AdvHoleWzd".ToUpperInvariant Then
                        oCavData = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, oFeat, swModelDoc, LengthUnit)
                        If oCavData.PrepareCavityForRead = True Then
                            Try
                                ' When the feature is flagged as built-in, Free1 holds the GUID
                                ' used to look up the real cavity data and feature. An empty Free1
                                ' drops the selection. A failed lookup is ignored and the first
                                ' cavity data is kept.
                                If oCavData.IsBulitInUC Then
                                    If oCavData.Free1 = String.Empty Then
                                        oFeat = Nothing
                                        Exit Sub
                                    Else
                                        Dim objLayoutVariables As New VESTReadCavityData985.Extensions.classes.LayoutVariables(swApp, swModelDoc)
                                        oCavData = objLayoutVariables.GetCavityDataWithGUID(swApp, swApp.ActiveDoc, oCavData.Free1)
                                        oFeat = oCavData.swFeature
                                        objLayoutVariables = Nothing
                                    End If
                                End If
                            Catch ex As Exception

                            End Try

                            ' Cavities with a CavityVersion below 2 are rejected with a prompt to
                            ' update them first.
                            If oCavData.CavityVersion < 2 Then
                                MsgBox(oResManager.GetString("OldVersionCavity") + vbNewLine + oResManager.GetString("UpdateTheCavitiesBeforeRunningThisCommand"), MsgBoxStyle.Information, "MDTools")
                                oCavData = Nothing
                                ' Unchecking and rechecking leaves the box checked so the next
                                ' selection runs the check again, and it raises CheckedChanged
                                ' twice, which refreshes the box's appearance.
                                chkCavity.CheckState = System.Windows.Forms.CheckState.Unchecked
                                chkCavity.CheckState = System.Windows.Forms.CheckState.Checked
                                If Not swApp Is Nothing Then
                                    swApp.SetApplySelectionFilter(False)
                                End If
                                Exit Sub
                            End If
                            If UCaseN(Trim(oCavData.CavityType)) = "UNDERCUT" And UCaseN(Trim(oCavData.CavityType.ToUpperInvariant)) = "ORING" Then
                                MsgBox(oResManager.GetString("ThisCommandDoesntSupportBoltHolesLocatingPinsSlotsUndercuts"), MsgBoxStyle.OkOnly, "MDTools")
                                chkCavity.CheckState = System.Windows.Forms.CheckState.Unchecked
                                chkCavity.CheckState = System.Windows.Forms.CheckState.Checked
                                Exit Sub
                            ElseIf Not (oCavData.CavityType.ToUpperInvariant = "CV" Or oCavData.CavityType.ToUpperInvariant = "PORT" Or oCavData.CavityType.ToUpperInvariant = "DH") Then
                                MsgBox(oResManager.GetString("ThisCommandDoesntSupportBoltHolesLocatingPinsSlotsUndercuts"), MsgBoxStyle.Information, "MDTools")
                                oCavData = Nothing
                                chkCavity.CheckState = System.Windows.Forms.CheckState.Unchecked
                                chkCavity.CheckState = System.Windows.Forms.CheckState.Checked
                                Exit Sub
                            End If
                        Else
                            MsgBox(oResManager.GetString("SelectedCavityIsNotACavity"), MsgBoxStyle.Information, "MDTools")
                            Err.Clear()
                            chkCavity.CheckState = System.Windows.Forms.CheckState.Unchecked
                            chkCavity.CheckState = System.Windows.Forms.CheckState.Checked
                            If Not swApp Is Nothing Then
                                swApp.SetApplySelectionFilter(False)
                            End If
                            Exit Sub
                        End If
                    End If
                End If
                ' Also reached when nothing is selected. OK acts only if oCavData is set, so an
                ' accepted cavity opens the undercut form and closes this one.
                cmdOK_Click(Nothing, Nothing)
                ' Unchecking stops further notifications from being processed. If no cavity was
                ' accepted, the box is checked again so selection continues.
                chkCavity.Checked = False
                If oCavData Is Nothing Then
                    chkCavity.CheckState = System.Windows.Forms.CheckState.Unchecked
                    chkCavity.CheckState = System.Windows.Forms.CheckState.Checked
                End If
                oFeat = Nothing
                objFace = Nothing
            End If
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Setting IsCancel before Close stops any selection notification that is still pending from
    ''' reopening the flow.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        IsCancel = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' Hands the selected feature and its cavity data to the single frmCreateUnderCut instance,
    ''' then closes this picker.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        IsOnOKClicked = True
        If Not oCavData Is Nothing Then
            frmCreateUnderCut.SetResourceManager(oResManager)
            ' Passes Nothing for the feature argument; the feature is assigned afterwards through
            ' oSelectedCavity.
            Dim objCreateUnderCut As frmCreateUnderCut = frmCreateUnderCut.GetInstance(swApp, swModelDoc, LengthUnit, oSlots, Nothing)
            objCreateUnderCut.oSelectedCavity = oFeat
            objCreateUnderCut.oCavity = oCavData
            objCreateUnderCut.ShowForm()
            Me.Close()
        End If
    End Sub
    Private Sub frmSelectCavity_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            If Not myInstance.IsDisposed Then myInstance.Dispose()
            myInstance = Nothing
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' OK stays disabled, so the form moves on only through a selection. Checking the box here arms
    ''' the selection handler.
    ''' </summary>
    Private Sub frmSelectCavity_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown

        Try

            cmdOK.Enabled = False
            chkCavity.Checked = True

        Catch ex As Exception
            Exit Sub
        End Try
    End Sub
    Private Sub frmSelectCavity_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        IsCancel = False
        ' Clears the shared IsUndercutBuild flag for each new run.
        IsUndercutBuild = False
        ' This is a process-wide switch, so it affects cross-thread checks for every form, not
        ' only this one.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        If isInitialised = True Then
            Try
                SetDialogPosition(Me, swApp, False, False)

            Catch ex As Exception

            End Try
            IsCancel = False
            ' Restricts picking to cavity-relevant entities and puts the document into pick mode,
            ' so the user can select in the model while the form is open.
            SetCavitySelectionFilters(swApp)
            swApp.ActiveDoc.SetPickMode()

        Else
            Try
                Me.Close()
            Catch ex As Exception
                Exit Sub
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Runs for both Cancel and OK. It restores the filters, returns focus to the SolidWorks frame
    ''' and clears the selection before releasing the references.
    ''' </summary>
    Private Sub frmSelectCavity_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            IsCancel = True
            If Not swApp Is Nothing Then
                ResetSelectionFilters(swApp)
                SetForegroundWindow(swApp.Frame.GetHwnd)
            End If
            If Not swModelDoc Is Nothing Then
                swModelDoc.ClearSelection2(True)
            End If
            swApp = Nothing
            swModelDoc = Nothing
            swSelMgr = Nothing
            oCavData = Nothing
            oPartDoc = Nothing
            ' oResManager is shared, so this also clears the manager that SetResourceManager may
            ' have supplied.
            oResManager = Nothing
        Catch ex As Exception
            Exit Sub
        Finally
            ' Done in Finally so the singleton is released even if the cleanup above throws.
            myInstance = Nothing
            System.GC.Collect()
        End Try
    End Sub
    ''' <summary>
    ''' Escape behaves like Cancel, using the key code saved by KeyDown because KeyPress does not
    ''' expose it.
    ''' </summary>
    Private Sub frmSelectCavity_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If KeyPressKeyCode = System.Windows.Forms.Keys.Escape Then
            e.Handled = True
            Me.cmdCancel.PerformClick()
        End If
    End Sub
    Private Sub frmSelectCavity_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Me.KeyPressKeyCode = e.KeyCode
    End Sub
    Public Sub ShowForm()
        If isInitialised = True Then
            ' Shown as a modeless window owned by the SolidWorks frame, so it stays above the main
            ' window.
            Me.Show(New SolidWorksWindow(swApp.Frame.GetHWnd))
        Else
            Try
                Me.Close()
                myInstance = Nothing
            Catch ex As Exception
                Exit Sub
            End Try
        End If
    End Sub
    ''' <summary>
    ''' A code equal to "1000" under UCaseN is allowed directly. Any other code is decided by
    ''' CheckAccess with the ctCreateSlot access type.
    ''' </summary>
    Private Function IsOperationAllowed(ByRef swApp As SldWorks, ByVal AccessCode As String) As Boolean
        IsOperationAllowed = False
        If UCaseN(AccessCode) = UCaseN("1000") Then
            IsOperationAllowed = True
        Else
            Dim chkLock As New RalvoDor.CLockCheck
            If chkLock.CheckAccess(RalvoDor.CLockCheck.AccessType.ctCreateSlot, CavityLimitMsgTitle, swApp) Then
                IsOperationAllowed = True
            Else
                IsOperationAllowed = False
            End If
        End If
    End Function
    ''' <summary>
    ''' Lets another form share its resource manager; the constructor then assigns a new instance.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        oResManager = oResourceManager
    End Sub

    Private Sub chkCavity_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCavity.CheckedChanged
        CommonFunctions.ChangeAppearanceOfCheckBoxForWin11(chkCavity)
    End Sub

    ''' <summary>
    ''' The scale factor is the horizontal DPI over StandardDpi; for example, a 192-dpi display
    ''' against a StandardDpi of 96 gives 2.0. At or above HighScaleFactor, the checkbox gets its
    ''' high-resolution image, and drawing errors are ignored.
    ''' </summary>
    Private Sub frmSelectCavity_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        Try
            Dim g As Graphics = Me.CreateGraphics()
            Dim currentScaleFactor As Single = g.DpiX / StandardDpi
            g.Dispose()
            If currentScaleFactor >= HighScaleFactor Then
                VESTReadCavityData985._4kUtils.SetControlBackgroundImage(chkCavity, My.Resources.chkCavity_high)
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
