Imports HyDrawControls

''' <summary>
''' Code-behind for the options page. The constructor localizes the controls and tooltips and loads
''' the message-box caption, which every handler then uses. Each text-size box checks its entry when
''' focus leaves it, shows a warning and puts focus back. The envelope-color button keeps the chosen
''' color only in its own BackColor.
''' </summary>
Public Class MiscClt

    Dim resManager As VestLocalization.ResManager
    Private msgCaption As String

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager = New VestLocalization.ResManager
        ' This must run after InitializeComponent, because it walks Me.Controls and needs the
        ' controls to exist already.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, Me.ToolTipSettings)
        ' This caption is the title of every warning box shown below.
        msgCaption = resManager.GetString("HyDrawOptions")
    End Sub

    Private Sub NumericItemID_Leave(sender As Object, e As EventArgs) Handles NumericItemID.Leave
        Try
            ' The check reads Text rather than Value, so a box the user has cleared is caught as
            ' blank. Trimmed text is compared with a number by late-bound conversion, so "12.50"
            ' becomes 12.5 and fails the greater-than-ten test. Text that is not a number throws
            ' InvalidCastException, which is swallowed, so no warning appears.
            If String.IsNullOrEmpty(Trim(Me.NumericItemID.Text)) Then
                MsgBox(resManager.GetString("TextSizeCanNotBeBlank"), MsgBoxStyle.OkOnly, msgCaption)
                Me.NumericItemID.Focus()
            ElseIf Trim(Me.NumericItemID.Text) > 10 Then
                MsgBox(resManager.GetString("TextSizeShouldNotBeMoreThanTen"), MsgBoxStyle.OkOnly, msgCaption)
                Me.NumericItemID.Focus()
            End If
        Catch ex As InvalidCastException
        End Try
    End Sub

    Private Sub NumericDisplayProp_Leave(sender As Object, e As EventArgs) Handles NumericDisplayProp.Leave
        Try
            If String.IsNullOrEmpty(Trim(Me.NumericDisplayProp.Text)) Then
                MsgBox(resManager.GetString("TextSizeCanNotBeBlank"), MsgBoxStyle.OkOnly, msgCaption)
                Me.NumericDisplayProp.Focus()
            ElseIf Trim(Me.NumericDisplayProp.Text) > 10 Then
                MsgBox(resManager.GetString("TextSizeShouldNotBeMoreThanTen"), MsgBoxStyle.OkOnly, msgCaption)
                Me.NumericDisplayProp.Focus()
            End If
        Catch ex As InvalidCastException
        End Try
    End Sub

    ''' <summary>
    ''' The order of checks is blank, then zero or less, then over ten. An entry of "0.00" stops at
    ''' the second check with the zero message.
    ''' </summary>
    Private Sub NumericList_Leave(sender As Object, e As EventArgs) Handles NumericList.Leave
        Try
            If String.IsNullOrEmpty(Trim(Me.NumericList.Text)) Then
                MsgBox(resManager.GetString("TextSizeCanNotBeBlank"), MsgBoxStyle.OkOnly, msgCaption)
                Me.NumericList.Focus()
            ElseIf Trim(Me.NumericList.Text) <= 0 Then
                MsgBox(resManager.GetString("TextSizeCanNotBeZero"), MsgBoxStyle.OkOnly, msgCaption)
                Me.NumericList.Focus()
            ElseIf Trim(Me.NumericList.Text) > 10 Then
                MsgBox(resManager.GetString("TextSizeShouldNotBeMoreThanTen"), MsgBoxStyle.OkOnly, msgCaption)
                Me.NumericList.Focus()
            End If
        Catch ex As InvalidCastException
        End Try
    End Sub

    Private Sub ButtEnvelopeColor_Click(sender As Object, e As EventArgs) Handles ButtEnvelopeColor.Click
        ChangeColor(Me.ButtEnvelopeColor)
    End Sub

    Private Sub ChangeColor(buttonCtrl As Button)
        ' The dialog opens on the button's current color. On Cancel, BackColor stays unchanged.
        Me.ColorDialog1.Color = buttonCtrl.BackColor
        If (Me.ColorDialog1.ShowDialog(buttonCtrl) = Windows.Forms.DialogResult.OK) Then
            buttonCtrl.BackColor = Me.ColorDialog1.Color
        End If
    End Sub

    ''' <summary>
    ''' This follows the same three-step validation as NumericList_Leave.
    ''' </summary>
    Private Sub NumericSolTextProp_Leave(sender As Object, e As EventArgs) Handles NumericSolTextProp.Leave
        Try
            If String.IsNullOrEmpty(Trim(Me.NumericSolTextProp.Text)) Then
                MsgBox(resManager.GetString("TextSizeCanNotBeBlank"), MsgBoxStyle.OkOnly, msgCaption)
                Me.NumericSolTextProp.Focus()
            ElseIf Trim(Me.NumericSolTextProp.Text) <= 0 Then
                MsgBox(resManager.GetString("TextSizeCanNotBeZero"), MsgBoxStyle.OkOnly, msgCaption)
                Me.NumericSolTextProp.Focus()
            ElseIf Trim(Me.NumericSolTextProp.Text) > 10 Then
                MsgBox(resManager.GetString("TextSizeShouldNotBeMoreThanTen"), MsgBoxStyle.OkOnly, msgCaption)
                Me.NumericSolTextProp.Focus()
            End If
        Catch ex As InvalidCastException
        End Try
    End Sub
End Class
