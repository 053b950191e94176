''' <summary>
''' HyDraw internet connection settings: a direct connection or a proxy server, with or without
''' authentication, read from and saved to the proxy settings file through CUtility.
''' </summary>
Public Class FInternetSetting
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One CUtility instance serves both the read in the constructor and the save in
    ''' OK_Button_Click.
    ''' </summary>
    Private oUtility As New HyDrawCAD2024_Utility.CUtility
    Friend WithEvents RadDirectConn As New RadioButton With {.Name = "RadDirectConn", .Text = "Direct connection to the internet", .Location = New Point(12, 12), .AutoSize = True}
    Friend WithEvents RadProxy As New RadioButton With {.Name = "RadProxy", .Text = "Proxy server", .Location = New Point(12, 36), .AutoSize = True}
    Friend TxtHost As New TextBox With {.Name = "TxtHost", .Location = New Point(32, 60), .Width = 200}
    Friend TxtPort As New TextBox With {.Name = "TxtPort", .Location = New Point(240, 60), .Width = 60}
    Friend WithEvents ChkAuth As New CheckBox With {.Name = "ChkAuth", .Text = "Authentication required", .Location = New Point(32, 88), .AutoSize = True}
    Friend TxtUserName As New TextBox With {.Name = "TxtUserName", .Location = New Point(32, 112), .Width = 130}
    Friend TxtPassword As New TextBox With {.Name = "TxtPassword", .Location = New Point(170, 112), .Width = 130, .UseSystemPasswordChar = True}
    Friend WithEvents OK_Button As New Button With {.Name = "OK_Button", .Text = "OK", .Location = New Point(144, 148)}
    ''' <summary>
    ''' This DialogResult closes the dialog as Cancel without saving, and CancelButton below also
    ''' ties it to Esc.
    ''' </summary>
    Friend Cancel_Button As New Button With {.Name = "Cancel_Button", .Text = "Cancel", .Location = New Point(228, 148), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "HyDraw Internet Connection Settings"
        ClientSize = New Size(320, 184)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ' Enter triggers OK_Button's Click, so pressing Enter saves just as a click does.
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        Controls.AddRange(New Control() {RadDirectConn, RadProxy, TxtHost, TxtPort, ChkAuth, TxtUserName, TxtPassword, OK_Button, Cancel_Button})
        Dim host As String = "", port As String = "", userName As String = "", password As String = ""
        Dim isProxy As Boolean, isAuth As Boolean
        oUtility.ReadProxySettings(host, port, userName, password, isProxy, isAuth)
        TxtHost.Text = host
        TxtPort.Text = port
        TxtUserName.Text = userName
        TxtPassword.Text = password
        RadProxy.Checked = isProxy
        ' Both radios are set explicitly, so exactly one is checked whatever isProxy holds.
        RadDirectConn.Checked = Not isProxy
        ChkAuth.Checked = isAuth
        ' EnableFields is called directly because assigning Checked a value it already has raises
        ' no CheckedChanged, which would leave every field enabled.
        EnableFields()
    End Sub

    ''' <summary>
    ''' Only RadProxy is handled because the two radios share the form, so checking RadDirectConn
    ''' unchecks RadProxy and raises its event. With the proxy off, every field is disabled. With
    ''' the proxy on, the user name and password also need ChkAuth.
    ''' </summary>
    Private Sub EnableFields() Handles RadProxy.CheckedChanged, ChkAuth.CheckedChanged
        TxtHost.Enabled = RadProxy.Checked
        TxtPort.Enabled = RadProxy.Checked
        ChkAuth.Enabled = RadProxy.Checked
        TxtUserName.Enabled = RadProxy.Checked And ChkAuth.Checked
        TxtPassword.Enabled = TxtUserName.Enabled
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' Host, port and user name are trimmed, but the password is not. Disabled fields are still
        ' passed with their text.
        oUtility.SaveConnectionSettings(ChkAuth.Checked, RadProxy.Checked, TxtHost.Text.Trim(), TxtPort.Text.Trim(), TxtUserName.Text.Trim(), TxtPassword.Text)
        ' Setting DialogResult is what reports OK to the caller of ShowDialog.
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
