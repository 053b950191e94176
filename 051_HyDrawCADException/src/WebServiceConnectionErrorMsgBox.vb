''' <summary>
''' Tells the user that the web service could not be reached. It offers the HyDraw internet connection
''' settings and a mail to support, and keeps the exception that was thrown.
''' </summary>
Public Class WebServiceConnectionErrorMsgBox
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared by every instance and used in the constructor, so SetResourceManager must be called
    ''' before any instance is created.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    Private mException As Exception
    Friend WithEvents Label2 As New Label With {.Name = "Label2", .Dock = DockStyle.Top, .Height = 70}
    ''' <summary>
    ''' The link covers the 35 characters starting at index 40, which is the settings phrase, so any
    ''' change to this text must also move the LinkArea.
    ''' </summary>
    Friend WithEvents LinkLabel1 As New LinkLabel With {.Name = "LinkLabel1", .Dock = DockStyle.Top, .Height = 40, .Text = "If you are connected to internet, check HyDraw Internet Connection Settings, or contact your IT administrator.", .LinkArea = New LinkArea(40, 35)}
    Friend WithEvents LinkLabel2 As New LinkLabel With {.Name = "LinkLabel2", .Dock = DockStyle.Top, .Height = 20}
    Friend WithEvents Cancel_Button As New Button With {.Name = "Cancel_Button", .Text = "Close", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom}

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New(Ex As Exception)
        mException = Ex
        ' ServerName and SupportAddress are overridable and read here in the base constructor, so
        ' an override runs before the subclass constructor body and must not depend on subclass
        ' fields.
        Text = "Error: " & ServerName & " Not Accessible"
        Label2.Text = "Unable to connect to the " & ServerName & " server. Make sure that you are connected to the internet."
        LinkLabel2.Text = SupportAddress
        ClientSize = New Size(431, 192)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        CancelButton = Cancel_Button
        ' Docking follows the reverse of the add order, so the Top-docked labels appear as Label2,
        ' then LinkLabel1, then LinkLabel2 from the top down.
        Controls.AddRange(New Control() {LinkLabel2, LinkLabel1, Label2, Cancel_Button})
        ' This runs after the caption and all controls are set, so the resource manager sees the
        ' finished dialog.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    ''' <summary>The server the message names.</summary>
    Protected Overridable ReadOnly Property ServerName As String
        Get
            Return "Cydevik"
        End Get
    End Property

    ''' <summary>Where the support mail goes.</summary>
    Protected Overridable ReadOnly Property SupportAddress As String
        Get
            Return "FPTsupport@support.example"
        End Get
    End Property

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' The settings dialog is modal, owned by this form, and disposed when it closes.
        Using FInternetSettings As New FInternetSetting
            FInternetSettings.ShowDialog(Me)
        End Using
    End Sub

    Private Sub LinkLabel2_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        Try
            ' The exception message is escaped so it can be used as the mailto body, and
            ' UseShellExecute lets the shell open the default mail client; the returned Process is
            ' disposed straight away.
            Process.Start(New ProcessStartInfo("mailto:" & SupportAddress & "?body=" & Uri.EscapeDataString(mException.Message)) With {.UseShellExecute = True}).Dispose()
        Catch ex As Exception
            ' Any failure to start the mail client is reported in a message box captioned with
            ' this dialog's title.
            MsgBox(resManager.GetString("UnableToOpenMailClient"), MsgBoxStyle.OkOnly, Me.Text)
        End Try
    End Sub

    Private Sub WebServiceConnectionErrorMsgBox_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' This runs on Shown, after the CenterParent placement, so the shared utility can adjust
        ' the form's position.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

End Class

''' <summary>The same message for the QuickManifolds server.</summary>
Public Class WebServiceConnectionErrorMsgBoxQM
    Inherits WebServiceConnectionErrorMsgBox

    Public Sub New(Ex As Exception)
        ' Only the two address properties differ; the base constructor builds the whole dialog
        ' using these overrides.
        MyBase.New(Ex)
    End Sub

    Protected Overrides ReadOnly Property ServerName As String
        Get
            Return "QuickManifolds"
        End Get
    End Property

    Protected Overrides ReadOnly Property SupportAddress As String
        Get
            Return "helpdesk@designhub.example"
        End Get
    End Property

End Class
