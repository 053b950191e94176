''' <summary>
''' Login dialog whose DialogResult is OK only after the service accepts the password; every other
''' path closes it without setting a result, so a modal caller sees Cancel.
''' </summary>
Public Class ValidateUser

    'localizer declaration
    Private Shared resManager As VestLocalization.ResManager

    'set resource manager object created in VB application
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        ' The manager is shared by every instance, so this must run before the first New; the
        ' constructor and handlers call it directly and would throw NullReferenceException while
        ' it is still Nothing.
        resManager = oResourceManager
    End Sub
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.lblStatus.Visible = False
        ' A non-empty saved password fills the box and ticks the checkbox, so the next Login click
        ' saves it again.
        If My.Settings.Password <> String.Empty Then
            Me.txtPassword.Text = UnprotectPassword(My.Settings.Password)
            Me.chkRememeber.Checked = True
        Else
            Me.chkRememeber.Checked = False
        End If

        Me.Text = resManager.GetString("UpdateFromExcelLogin")

    End Sub

    Private Sub ButtLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButLogin.Click
        Me.lblStatus.Visible = True
        Me.lblStatus.Text = resManager.GetString("ConnectingToCydevikCom")
        Dim objService As New ERPInterfaceService
        ' The DoEvents calls let the status label repaint before OpenClient and ValidateUser block
        ' the UI thread.
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        Dim bDefault As Boolean = False
        ' If OpenClient returns False, no message is shown and control falls through to the
        ' cleanup and Close below.
        If objService.OpenClient(bDefault) Then
            Me.lblStatus.Text = resManager.GetString("Validating")
            System.Windows.Forms.Application.DoEvents()
            ' Validation uses the trimmed text, while the value saved below is the untrimmed box
            ' text.
            If objService.ValidateUser(Me.txtPassword.Text.Trim) Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Else
                objService.CloseClient()
                Me.lblStatus.Visible = False
                MsgBox(resManager.GetString("InvalidPassword"), , Me.Text)
            End If
        End If

        objService.CloseClient()
        Me.lblStatus.Visible = False

        ' The remember choice is written to user settings after every attempt, whether or not
        ' validation succeeded; unticking clears any stored password.
        If Me.chkRememeber.Checked Then
            My.Settings.Password = ProtectPassword(Me.txtPassword.Text)
        Else
            My.Settings.Password = String.Empty
        End If

        My.Settings.Save()

        ' The dialog closes after every attempt, including a rejected password.
        Me.Close()

    End Sub


    Private Sub butCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    ''' <summary>
    ''' Runs once the form is visible, so it adjusts the position after CenterScreen placement.
    ''' </summary>
    Private Sub ValidateUser_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Shared Function ProtectPassword(ByVal plain As String) As String
        If String.IsNullOrEmpty(plain) Then Return String.Empty
        Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(plain)
        Return Convert.ToBase64String(System.Security.Cryptography.ProtectedData.Protect(data, Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
    End Function

    Private Shared Function UnprotectPassword(ByVal stored As String) As String
        Try
            Dim data As Byte() = System.Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(stored), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser)
            Return System.Text.Encoding.UTF8.GetString(data)
        Catch ex As FormatException
            Return stored
        Catch ex As System.Security.Cryptography.CryptographicException
            Return stored
        End Try
    End Function
End Class
