Imports HyDrawCAD2024_Utility.CUtility
Friend Class FChangeTextHeight 
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Shared by every instance, so SetResourceManager must be called before any form is
    ''' constructed, because the constructor calls UpdateFromResourceFile on it.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub
    Public Sub New(ItemIDTextSize As String)
        InitializeComponent()
        ' Setting the text here raises TextChanged, so a size string that does not parse as a
        ' Double shows red as soon as the dialog opens.
        TxtHeight.Text = (ItemIDTextSize)
        resManager.UpdateFromResourceFile(Me.Controls, Text)
    End Sub
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Checks run in order: blank or whitespace text gives the EnterTextHeight message, otherwise
    ''' text such as "abc" gives EnterNumericValue; either way focus returns to the box and the
    ''' dialog stays open.
    ''' </summary>
    Private Sub butOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles butOK.Click
        If TxtHeight.Text.Trim = String.Empty Then
            MsgBox(resManager.GetString("EnterTextHeight"), MsgBoxStyle.OkOnly, Text)
            TxtHeight.Focus()
            Exit Sub
        End If
        Dim dblTextSize As Double
        If Double.TryParse(TxtHeight.Text, dblTextSize) = False Then
            MsgBox(resManager.GetString("EnterNumericValue"), MsgBoxStyle.OkOnly, Text)
            TxtHeight.Focus()
            Exit Sub
        End If
        ' This is the only path that sets OK; Cancel, Escape and closing the window leave the
        ' result as Cancel.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub TxtHeight_GotFocus(sender As Object, e As EventArgs) Handles TxtHeight.GotFocus
        TxtHeight.SelectAll()
    End Sub

    ''' <summary>
    ''' Red text only flags input such as "2.5x"; it does not disable OK, so butOK_Click repeats the
    ''' same parse.
    ''' </summary>
    Private Sub TxtHeight_TextChanged(sender As Object, e As EventArgs) Handles TxtHeight.TextChanged
        Dim dblTextSize As Double
        If Double.TryParse(TxtHeight.Text, dblTextSize) = False Then
            TxtHeight.ForeColor = Color.Red
            Exit Sub
        End If
        TxtHeight.ForeColor = SystemColors.WindowText
    End Sub


    Private Sub chkItemID_CheckedChanged(sender As Object, e As EventArgs) Handles chkItemID.CheckedChanged
        SetButtonState()
    End Sub
    ''' <summary>
    ''' chkChildItems is not counted, so with only that box checked OK is disabled.
    ''' </summary>
    Private Sub SetButtonState()
        If chkItemID.Checked = False And
           ChkDisplay.Checked = False And
           ChkHoseID.Checked = False And
           chkSolenoidText.Checked = False Then
            butOK.Enabled = False
        Else
            butOK.Enabled = True
        End If
    End Sub
    Private Sub ChkDisplay_CheckedChanged(sender As Object, e As EventArgs) Handles ChkDisplay.CheckedChanged
        SetButtonState()
    End Sub

    Private Sub FChangeTextHeight_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        GetFormLocationAsPerScreen(Me)
        ' Focus is set on Shown, once the form is visible; the GotFocus handler then selects the
        ' whole height text.
        TxtHeight.Focus()
    End Sub

    Private Sub ChkHoseID_CheckedChanged(sender As Object, e As EventArgs) Handles ChkHoseID.CheckedChanged
        SetButtonState()
    End Sub

    Private Sub chkSolenoidText_CheckedChanged(sender As Object, e As EventArgs) Handles chkSolenoidText.CheckedChanged
        SetButtonState()
    End Sub
End Class
