''' <summary>
''' Presents four toggle-style radio buttons for a stacking direction and returns OK only after one
''' is checked. The shared resource manager must be set through SetResourceManager before any
''' instance is built, because the constructor uses it to translate captions and tooltips. Load then
''' applies the horizontal or vertical restriction, and Shown moves the form onto the user's screen.
''' Each CheckedChanged handler highlights its own button and enables OK. The caller reads
''' DialogResult and the Checked state of the buttons.
''' </summary>
Public Class FStack
    ''' <summary>
    ''' When bolShowAllOptions is False, bolHorizontalOptionOnly picks which pair stays enabled:
    ''' True keeps left and right, False keeps up and down.
    ''' </summary>
    Private bolShowAllOptions As Boolean = True
    Private bolHorizontalOptionOnly As Boolean = True
    Private Const SelectedColor As Integer = 6936057
    Private Shared resManager As VestLocalization.ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        FStack.resManager = oResourceManager
    End Sub
    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    ''' <summary>
    ''' Radio buttons in one container uncheck each other, so this runs for the newly checked and
    ''' the just-unchecked button alike, restoring the old one's colour. OK starts disabled in the
    ''' designer and is enabled here.
    ''' </summary>
    Private Sub optHorizontalRight_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optRight.CheckedChanged
        If sender.Checked = True Then
            Me.optRight.BackColor = System.Drawing.ColorTranslator.FromOle(SelectedColor)
        Else
            Me.optRight.BackColor = System.Drawing.SystemColors.Control
        End If
        BtnOK.Enabled = True
    End Sub
    Private Sub optHorizontalLeft_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optLeft.CheckedChanged
        If sender.Checked = True Then
            Me.optLeft.BackColor = System.Drawing.ColorTranslator.FromOle(SelectedColor)
        Else
            Me.optLeft.BackColor = System.Drawing.SystemColors.Control
        End If
        BtnOK.Enabled = True
    End Sub
    Private Sub optVerticalDown_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDown.CheckedChanged
        If sender.Checked = True Then
            Me.optDown.BackColor = System.Drawing.ColorTranslator.FromOle(SelectedColor)
        Else
            Me.optDown.BackColor = System.Drawing.SystemColors.Control
        End If
        BtnOK.Enabled = True
    End Sub
    Private Sub optVerticalUp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optUp.CheckedChanged
        If sender.Checked = True Then
            Me.optUp.BackColor = System.Drawing.ColorTranslator.FromOle(SelectedColor)
        Else
            Me.optUp.BackColor = System.Drawing.SystemColors.Control
        End If
        BtnOK.Enabled = True
    End Sub

    ''' <summary>
    ''' The designer gives this button DialogResult Cancel, so the caller sees Cancel.
    ''' </summary>
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.Close()

    End Sub

    Public Sub New(ByVal ShowAlloptions As Boolean, ByVal ShowHorizontalOptions As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        bolShowAllOptions = ShowAlloptions
        bolHorizontalOptionOnly = ShowHorizontalOptions

        ' Runs after InitializeComponent because the controls and ToolTip1 must already exist.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, Me.ToolTip1)

    End Sub

    Private Sub FStack_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A restricted dialog preselects a default, whose CheckedChanged enables OK at once. With
        ' all options shown nothing is preselected.
        If (bolShowAllOptions = False) Then

            If (bolHorizontalOptionOnly = True) Then
                Me.optRight.Checked = True
                Me.optDown.Enabled = False
                Me.optUp.Enabled = False
            Else
                Me.optRight.Enabled = False
                Me.optLeft.Enabled = False
                Me.optUp.Checked = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' StartPosition is Manual, so the designer location applies until this call moves the form.
    ''' </summary>
    Private Sub FStack_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)

    End Sub
End Class
