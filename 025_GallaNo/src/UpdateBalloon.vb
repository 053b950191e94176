Option Explicit On

Imports HyDrawCAD2024_Utility
Imports System.Windows.Forms

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports HyDrawCAD2024_Utility.CUtility
Imports HyDrawCAD2024_Utility.CDimension

''' <summary>
''' Code half of the dialog; the designer half builds the controls in InitializeComponent. The
''' constructor copies the four style fields from the settings object, LoadControl shows them in the
''' HeadingControls, and butOk_Click overwrites each field with whichever option is checked in its
''' group.
''' </summary>
Public Class UpdateBalloon
    ''' <summary>
    ''' Component balloon style. butOk_Click keeps this value unchanged when no component option is
    ''' checked, so the copy made in the constructor is what remains in that case.
    ''' </summary>
    Private BalloonStyle As Settings.EnumBalloonType
    Private SubsystemBalloonStyle As Settings.EnumBalloonType
    Private AccessoryBalloonStyle As Settings.EnumBalloonType
    Private HoseBalloonStyle As Settings.EnumBalloonType
    ''' <summary>
    ''' Kept after construction so ChkUseCurntBalloonType_CheckedChanged can read the stored types
    ''' again when it refills groups that were cleared.
    ''' </summary>
    Private oHyDwSetting As Settings

    ''' <summary>
    ''' Shared across all instances. It must be assigned through SetResourceManager before the first
    ''' New, because the constructor calls it unconditionally and a Nothing value would throw
    ''' NullReferenceException.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager

    ''' <summary>
    ''' One call serves every dialog built afterwards because the field is Shared. A later call
    ''' replaces it only for dialogs constructed after that point.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub


    ''' <summary>
    ''' The four types are copied into fields rather than read live from the settings object, so
    ''' LoadControl shows the values as they stood at construction.
    ''' </summary>
    Public Sub New(HyDwSetting As Settings)

        ' This call is required by the designer.
        InitializeComponent()
        oHyDwSetting = HyDwSetting
        BalloonStyle = oHyDwSetting.BalloonType
        AccessoryBalloonStyle = oHyDwSetting.AccessoryBalloonType
        SubsystemBalloonStyle = oHyDwSetting.SubSystemBalloonType
        HoseBalloonStyle = oHyDwSetting.HoseBalloonType

        ' This must follow InitializeComponent. It receives the control collection and caption
        ' that call builds, and before that call the collection is empty.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub

    ''' <summary>
    ''' The designer sets butCancel's DialogResult to Cancel, so a modal caller sees Cancel. Neither
    ''' My.Settings nor the style fields are touched on this path.
    ''' </summary>
    Private Sub butCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The checkbox states are written first, then DialogResult, then the shape fields are read,
    ''' and Close comes last so every field is settled before FormClosed disposes the form.
    ''' </summary>
    Private Sub butOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butOk.Click
        ' These assignments change My.Settings in memory, and LoadControl reads the same two
        ' values the next time a dialog loads.
        My.Settings.UseUpdateCurrentBalloon = Me.ChkUseCurntBalloonType.Checked
        My.Settings.IncludeUpdateChildItems = Me.ChkIncludeChild.Checked
        ' DialogResult is set to OK so a ShowDialog caller receives OK. Each group below takes the
        ' first checked option in the order circle, oval, rectangle, rounded rectangle, hexagon,
        ' none. If no option is checked, as after ChkUseCurntBalloonType_CheckedChanged clears
        ' them all, no branch runs and the field keeps the value copied in the constructor.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        'Component
        If CompBalloonCtrl.RbtnCircle.Checked = True Then
            BalloonStyle = Settings.EnumBalloonType.eCircle
        ElseIf CompBalloonCtrl.RbtnOval.Checked = True Then
            BalloonStyle = Settings.EnumBalloonType.eOval
        ElseIf CompBalloonCtrl.RbtnRectangle.Checked = True Then
            BalloonStyle = Settings.EnumBalloonType.eRectangle
        ElseIf CompBalloonCtrl.RbtnRoundedRectangle.Checked = True Then
            BalloonStyle = Settings.EnumBalloonType.eRoundedRectangle
        ElseIf CompBalloonCtrl.RbtnHexagon.Checked = True Then
            BalloonStyle = Settings.EnumBalloonType.eHexagon
        ElseIf CompBalloonCtrl.RbtnNone.Checked = True Then
            ' RbtnNone is a real choice that sets eNone. This differs from having nothing checked,
            ' where the field stays unchanged.
            BalloonStyle = Settings.EnumBalloonType.eNone
        End If
        'Subsystem
        If SubSystemBalloonCtrl.RbtnCircle.Checked = True Then
            ' Each group is read on its own, so the four item groups may end up with different
            ' shapes.
            SubsystemBalloonStyle = Settings.EnumBalloonType.eCircle
        ElseIf SubSystemBalloonCtrl.RbtnOval.Checked = True Then
            SubsystemBalloonStyle = Settings.EnumBalloonType.eOval
        ElseIf SubSystemBalloonCtrl.RbtnRectangle.Checked = True Then
            SubsystemBalloonStyle = Settings.EnumBalloonType.eRectangle
        ElseIf SubSystemBalloonCtrl.RbtnRoundedRectangle.Checked = True Then
            SubsystemBalloonStyle = Settings.EnumBalloonType.eRoundedRectangle
        ElseIf SubSystemBalloonCtrl.RbtnHexagon.Checked = True Then
            SubsystemBalloonStyle = Settings.EnumBalloonType.eHexagon
        ElseIf SubSystemBalloonCtrl.RbtnNone.Checked = True Then
            SubsystemBalloonStyle = Settings.EnumBalloonType.eNone
        End If
        'Accessory
        If AccessoryBalloonCtrl.RbtnCircle.Checked = True Then
            AccessoryBalloonStyle = Settings.EnumBalloonType.eCircle
        ElseIf AccessoryBalloonCtrl.RbtnOval.Checked = True Then
            AccessoryBalloonStyle = Settings.EnumBalloonType.eOval
        ElseIf AccessoryBalloonCtrl.RbtnRectangle.Checked = True Then
            AccessoryBalloonStyle = Settings.EnumBalloonType.eRectangle
        ElseIf AccessoryBalloonCtrl.RbtnRoundedRectangle.Checked = True Then
            AccessoryBalloonStyle = Settings.EnumBalloonType.eRoundedRectangle
        ElseIf AccessoryBalloonCtrl.RbtnHexagon.Checked = True Then
            AccessoryBalloonStyle = Settings.EnumBalloonType.eHexagon
        ElseIf AccessoryBalloonCtrl.RbtnNone.Checked = True Then
            AccessoryBalloonStyle = Settings.EnumBalloonType.eNone
        End If
        'Hose
        If HoseBalloonCtrl.RbtnCircle.Checked = True Then
            HoseBalloonStyle = Settings.EnumBalloonType.eCircle
        ElseIf HoseBalloonCtrl.RbtnOval.Checked = True Then
            HoseBalloonStyle = Settings.EnumBalloonType.eOval
        ElseIf HoseBalloonCtrl.RbtnRectangle.Checked = True Then
            HoseBalloonStyle = Settings.EnumBalloonType.eRectangle
        ElseIf HoseBalloonCtrl.RbtnRoundedRectangle.Checked = True Then
            HoseBalloonStyle = Settings.EnumBalloonType.eRoundedRectangle
        ElseIf HoseBalloonCtrl.RbtnHexagon.Checked = True Then
            HoseBalloonStyle = Settings.EnumBalloonType.eHexagon
        ElseIf HoseBalloonCtrl.RbtnNone.Checked = True Then
            HoseBalloonStyle = Settings.EnumBalloonType.eNone
        End If
        ' Close raises FormClosed, and its handler disposes this form.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Because the form is disposed on close, an instance serves only one showing. Calling
    ''' ShowDialog on it again would throw ObjectDisposedException, so callers need a new
    ''' UpdateBalloon each time.
    ''' </summary>
    Private Sub UpdateBalloon_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Load runs after the constructor, so the style fields are already seeded when LoadControl
    ''' reads them.
    ''' </summary>
    Private Sub UpdateBalloon_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadControl()

    End Sub
    ''' <summary>
    ''' Pushes saved state into the controls. The checkboxes come from My.Settings, and each group's
    ''' shape goes through HeadingControl.StateChanged with index 1 circle, 2 oval, 3 rectangle, 4
    ''' rounded rectangle, 5 hexagon, 6 none. For example, a hose style of eHexagon reaches
    ''' HoseBalloonCtrl.StateChanged(5). A value outside the six cases calls no StateChanged and
    ''' leaves that control as the designer built it.
    ''' </summary>
    Private Sub LoadControl()
        Me.ChkUseCurntBalloonType.Checked = My.Settings.UseUpdateCurrentBalloon
        Me.ChkIncludeChild.Checked = My.Settings.IncludeUpdateChildItems
        Select Case BalloonStyle
            Case Settings.EnumBalloonType.eCircle
                CompBalloonCtrl.StateChanged(1)
            Case Settings.EnumBalloonType.eHexagon
                CompBalloonCtrl.StateChanged(5)
            Case Settings.EnumBalloonType.eNone
                CompBalloonCtrl.StateChanged(6)
            Case Settings.EnumBalloonType.eOval
                CompBalloonCtrl.StateChanged(2)
            Case Settings.EnumBalloonType.eRectangle
                CompBalloonCtrl.StateChanged(3)
            Case Settings.EnumBalloonType.eRoundedRectangle
                CompBalloonCtrl.StateChanged(4)
        End Select
        ' Only the component and accessory controls are raised in the z-order. The designer lets
        ' each HeadingControl auto-size from 50×45 up to 150×125, so these two are drawn above any
        ' sibling they come to overlap.
        CompBalloonCtrl.BringToFront()
        ' ScaleControls is called after StateChanged in every group, so it always runs on a
        ' control whose option is already set.
        CompBalloonCtrl.ScaleControls()

        Select Case AccessoryBalloonStyle
            Case Settings.EnumBalloonType.eCircle
                AccessoryBalloonCtrl.StateChanged(1)
            Case Settings.EnumBalloonType.eHexagon
                AccessoryBalloonCtrl.StateChanged(5)
            Case Settings.EnumBalloonType.eNone
                AccessoryBalloonCtrl.StateChanged(6)
            Case Settings.EnumBalloonType.eOval
                AccessoryBalloonCtrl.StateChanged(2)
            Case Settings.EnumBalloonType.eRectangle
                AccessoryBalloonCtrl.StateChanged(3)
            Case Settings.EnumBalloonType.eRoundedRectangle
                AccessoryBalloonCtrl.StateChanged(4)
        End Select
        AccessoryBalloonCtrl.BringToFront()
        AccessoryBalloonCtrl.ScaleControls()

        ' Uses the same index mapping as the component group, without BringToFront.
        Select Case SubsystemBalloonStyle
            Case Settings.EnumBalloonType.eCircle
                SubSystemBalloonCtrl.StateChanged(1)
            Case Settings.EnumBalloonType.eHexagon
                SubSystemBalloonCtrl.StateChanged(5)
            Case Settings.EnumBalloonType.eNone
                SubSystemBalloonCtrl.StateChanged(6)
            Case Settings.EnumBalloonType.eOval
                SubSystemBalloonCtrl.StateChanged(2)
            Case Settings.EnumBalloonType.eRectangle
                SubSystemBalloonCtrl.StateChanged(3)
            Case Settings.EnumBalloonType.eRoundedRectangle
                SubSystemBalloonCtrl.StateChanged(4)
        End Select
        SubSystemBalloonCtrl.ScaleControls()

        Select Case HoseBalloonStyle
            Case Settings.EnumBalloonType.eCircle
                HoseBalloonCtrl.StateChanged(1)
            Case Settings.EnumBalloonType.eHexagon
                HoseBalloonCtrl.StateChanged(5)
            Case Settings.EnumBalloonType.eNone
                HoseBalloonCtrl.StateChanged(6)
            Case Settings.EnumBalloonType.eOval
                HoseBalloonCtrl.StateChanged(2)
            Case Settings.EnumBalloonType.eRectangle
                HoseBalloonCtrl.StateChanged(3)
            Case Settings.EnumBalloonType.eRoundedRectangle
                HoseBalloonCtrl.StateChanged(4)
        End Select
        HoseBalloonCtrl.ScaleControls()

    End Sub

    ''' <summary>
    ''' When checked, this clears every option in all four groups, which is how "use current type"
    ''' reaches butOk_Click: with nothing checked, each style field keeps its settings value. When
    ''' unchecked, it refills only the groups left with nothing selected, from oHyDwSetting, so a
    ''' group where the user already picked a shape keeps that choice.
    ''' </summary>
    Private Sub ChkUseCurntBalloonType_CheckedChanged(sender As Object, e As EventArgs)
        If Me.ChkUseCurntBalloonType.Checked = True Then
            CompBalloonCtrl.RbtnCircle.Checked = False
            CompBalloonCtrl.RbtnOval.Checked = False
            CompBalloonCtrl.RbtnRectangle.Checked = False
            CompBalloonCtrl.RbtnRoundedRectangle.Checked = False
            CompBalloonCtrl.RbtnHexagon.Checked = False
            CompBalloonCtrl.RbtnNone.Checked = False

            SubSystemBalloonCtrl.RbtnCircle.Checked = False
            SubSystemBalloonCtrl.RbtnOval.Checked = False
            SubSystemBalloonCtrl.RbtnRectangle.Checked = False
            SubSystemBalloonCtrl.RbtnRoundedRectangle.Checked = False
            SubSystemBalloonCtrl.RbtnHexagon.Checked = False
            SubSystemBalloonCtrl.RbtnNone.Checked = False

            AccessoryBalloonCtrl.RbtnCircle.Checked = False
            AccessoryBalloonCtrl.RbtnOval.Checked = False
            AccessoryBalloonCtrl.RbtnRectangle.Checked = False
            AccessoryBalloonCtrl.RbtnRoundedRectangle.Checked = False
            AccessoryBalloonCtrl.RbtnHexagon.Checked = False
            AccessoryBalloonCtrl.RbtnNone.Checked = False

            HoseBalloonCtrl.RbtnCircle.Checked = False
            HoseBalloonCtrl.RbtnOval.Checked = False
            HoseBalloonCtrl.RbtnRectangle.Checked = False
            HoseBalloonCtrl.RbtnRoundedRectangle.Checked = False
            HoseBalloonCtrl.RbtnHexagon.Checked = False
            HoseBalloonCtrl.RbtnNone.Checked = False
        Else
            ' True only when all six options are clear, which is the state the Checked branch
            ' leaves behind.
            If CompBalloonCtrl.RbtnCircle.Checked = False And CompBalloonCtrl.RbtnOval.Checked = False And CompBalloonCtrl.RbtnRectangle.Checked = False And
               CompBalloonCtrl.RbtnRoundedRectangle.Checked = False And CompBalloonCtrl.RbtnHexagon.Checked = False And CompBalloonCtrl.RbtnNone.Checked = False Then
                With oHyDwSetting
                    ' Compares the stored type as a number with 1 to 6, in the same shape order as
                    ' the StateChanged arguments in LoadControl. Any other value falls back to
                    ' circle. For example, a stored 4 checks RbtnRoundedRectangle and a stored 0
                    ' checks RbtnCircle.
                    Select Case .BalloonType
                        Case 1
                            CompBalloonCtrl.RbtnCircle.Checked = True
                        Case 2
                            CompBalloonCtrl.RbtnOval.Checked = True
                        Case 3
                            CompBalloonCtrl.RbtnRectangle.Checked = True
                        Case 4
                            CompBalloonCtrl.RbtnRoundedRectangle.Checked = True
                        Case 5
                            CompBalloonCtrl.RbtnHexagon.Checked = True
                        Case 6
                            CompBalloonCtrl.RbtnNone.Checked = True

                        Case Else
                            CompBalloonCtrl.RbtnCircle.Checked = True
                    End Select
                End With

            End If
            ' Refills from SubSystemBalloonType in oHyDwSetting, not from SubsystemBalloonStyle,
            ' with the same circle fallback.
            If SubSystemBalloonCtrl.RbtnCircle.Checked = False And SubSystemBalloonCtrl.RbtnOval.Checked = False And SubSystemBalloonCtrl.RbtnRectangle.Checked = False And
               SubSystemBalloonCtrl.RbtnRoundedRectangle.Checked = False And SubSystemBalloonCtrl.RbtnHexagon.Checked = False And SubSystemBalloonCtrl.RbtnNone.Checked = False Then

                With oHyDwSetting
                    Select Case .SubSystemBalloonType
                        Case 1
                            SubSystemBalloonCtrl.RbtnCircle.Checked = True
                        Case 2
                            SubSystemBalloonCtrl.RbtnOval.Checked = True
                        Case 3
                            SubSystemBalloonCtrl.RbtnRectangle.Checked = True
                        Case 4
                            SubSystemBalloonCtrl.RbtnRoundedRectangle.Checked = True
                        Case 5
                            SubSystemBalloonCtrl.RbtnHexagon.Checked = True
                        Case 6
                            SubSystemBalloonCtrl.RbtnNone.Checked = True

                        Case Else
                            SubSystemBalloonCtrl.RbtnCircle.Checked = True
                    End Select
                End With

            End If
            ' Refills from AccessoryBalloonType in the settings object, with unknown values
            ' falling back to circle.
            If AccessoryBalloonCtrl.RbtnCircle.Checked = False And AccessoryBalloonCtrl.RbtnOval.Checked = False And AccessoryBalloonCtrl.RbtnRectangle.Checked = False And
               AccessoryBalloonCtrl.RbtnRoundedRectangle.Checked = False And AccessoryBalloonCtrl.RbtnHexagon.Checked = False And AccessoryBalloonCtrl.RbtnNone.Checked = False Then

                With oHyDwSetting
                    Select Case .AccessoryBalloonType
                        Case 1
                            AccessoryBalloonCtrl.RbtnCircle.Checked = True
                        Case 2
                            AccessoryBalloonCtrl.RbtnOval.Checked = True
                        Case 3
                            AccessoryBalloonCtrl.RbtnRectangle.Checked = True
                        Case 4
                            AccessoryBalloonCtrl.RbtnRoundedRectangle.Checked = True
                        Case 5
                            AccessoryBalloonCtrl.RbtnHexagon.Checked = True
                        Case 6
                            AccessoryBalloonCtrl.RbtnNone.Checked = True

                        Case Else
                            AccessoryBalloonCtrl.RbtnCircle.Checked = True
                    End Select
                End With
            End If
            ' Refills from HoseBalloonType in the settings object, with unknown values falling
            ' back to circle, exactly like the other three groups.
            If HoseBalloonCtrl.RbtnCircle.Checked = False And HoseBalloonCtrl.RbtnOval.Checked = False And HoseBalloonCtrl.RbtnRectangle.Checked = False And
               HoseBalloonCtrl.RbtnRoundedRectangle.Checked = False And HoseBalloonCtrl.RbtnHexagon.Checked = False And HoseBalloonCtrl.RbtnNone.Checked = False Then
                With oHyDwSetting
                    Select Case .HoseBalloonType
                        Case 1
                            HoseBalloonCtrl.RbtnCircle.Checked = True
                        Case 2
                            HoseBalloonCtrl.RbtnOval.Checked = True
                        Case 3
                            HoseBalloonCtrl.RbtnRectangle.Checked = True
                        Case 4
                            HoseBalloonCtrl.RbtnRoundedRectangle.Checked = True
                        Case 5
                            HoseBalloonCtrl.RbtnHexagon.Checked = True
                        Case 6
                            HoseBalloonCtrl.RbtnNone.Checked = True
                        Case Else
                            HoseBalloonCtrl.RbtnCircle.Checked = True
                    End Select
                End With
            End If
        End If
    End Sub


    ''' <summary>
    ''' The designer sets StartPosition to Manual at (1, 58). This call runs only once the window is
    ''' visible and passes the form to the shared CUtility helper for placement.
    ''' </summary>
    Private Sub UpdateBalloon_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Call CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class
