<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InternetSettingCtl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.RadDirectConn = New System.Windows.Forms.RadioButton()
        Me.RadProxy = New System.Windows.Forms.RadioButton()
        Me.TxtPwd = New System.Windows.Forms.TextBox()
        Me.ChkAuth = New System.Windows.Forms.CheckBox()
        Me.LblISettingPassword = New System.Windows.Forms.Label()
        Me.GroupLine8 = New HyDrawControls.GroupLine()
        Me.TxtUserName = New System.Windows.Forms.TextBox()
        Me.LblISettingUserName = New System.Windows.Forms.Label()
        Me.LblISettingAddress = New System.Windows.Forms.Label()
        Me.LblISettingsPort = New System.Windows.Forms.Label()
        Me.TxtHost = New System.Windows.Forms.TextBox()
        Me.TxtPort = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'RadDirectConn
        '
        Me.RadDirectConn.AccessibleName = "RadDirectConn"
        Me.RadDirectConn.AutoSize = True
        Me.RadDirectConn.Checked = True
        Me.RadDirectConn.Location = New System.Drawing.Point(6, 20)
        Me.RadDirectConn.Name = "RadDirectConn"
        Me.RadDirectConn.Size = New System.Drawing.Size(159, 17)
        Me.RadDirectConn.TabIndex = 101
        Me.RadDirectConn.TabStop = True
        Me.RadDirectConn.Text = "Automatically detect settings"
        Me.RadDirectConn.UseVisualStyleBackColor = True
        '
        'RadProxy
        '
        Me.RadProxy.AccessibleName = "RadProxy"
        Me.RadProxy.AutoSize = True
        Me.RadProxy.Location = New System.Drawing.Point(6, 40)
        Me.RadProxy.Name = "RadProxy"
        Me.RadProxy.Size = New System.Drawing.Size(104, 17)
        Me.RadProxy.TabIndex = 104
        Me.RadProxy.Text = "Use proxy server"
        Me.RadProxy.UseVisualStyleBackColor = True
        '
        'TxtPwd
        '
        Me.TxtPwd.AccessibleName = "TxtPwd"
        Me.TxtPwd.Enabled = False
        Me.TxtPwd.Location = New System.Drawing.Point(221, 141)
        Me.TxtPwd.Name = "TxtPwd"
        Me.TxtPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtPwd.Size = New System.Drawing.Size(129, 20)
        Me.TxtPwd.TabIndex = 109
        '
        'ChkAuth
        '
        Me.ChkAuth.AccessibleName = "ChkAuth"
        Me.ChkAuth.AutoSize = True
        Me.ChkAuth.Location = New System.Drawing.Point(24, 105)
        Me.ChkAuth.Name = "ChkAuth"
        Me.ChkAuth.Size = New System.Drawing.Size(129, 17)
        Me.ChkAuth.TabIndex = 106
        Me.ChkAuth.Text = "Enable authentication"
        Me.ChkAuth.UseVisualStyleBackColor = True
        '
        'LblISettingPassword
        '
        Me.LblISettingPassword.AccessibleName = "LblISettingPassword"
        Me.LblISettingPassword.AutoSize = True
        Me.LblISettingPassword.Location = New System.Drawing.Point(218, 125)
        Me.LblISettingPassword.Name = "LblISettingPassword"
        Me.LblISettingPassword.Size = New System.Drawing.Size(53, 13)
        Me.LblISettingPassword.TabIndex = 111
        Me.LblISettingPassword.Text = "Password"
        '
        'GroupLine8
        '
        Me.GroupLine8.AccessibleName = "GroupLine8"
        Me.GroupLine8.Caption = "Configuration"
        Me.GroupLine8.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine8.Location = New System.Drawing.Point(3, 0)
        Me.GroupLine8.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine8.Name = "GroupLine8"
        Me.GroupLine8.Size = New System.Drawing.Size(613, 19)
        Me.GroupLine8.TabIndex = 112
        Me.GroupLine8.TabStop = False
        Me.GroupLine8.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'TxtUserName
        '
        Me.TxtUserName.AccessibleName = "TxtUserName"
        Me.TxtUserName.Enabled = False
        Me.TxtUserName.Location = New System.Drawing.Point(42, 141)
        Me.TxtUserName.Name = "TxtUserName"
        Me.TxtUserName.Size = New System.Drawing.Size(172, 20)
        Me.TxtUserName.TabIndex = 108
        '
        'LblISettingUserName
        '
        Me.LblISettingUserName.AccessibleName = "LblISettingUserName"
        Me.LblISettingUserName.AutoSize = True
        Me.LblISettingUserName.Location = New System.Drawing.Point(39, 125)
        Me.LblISettingUserName.Name = "LblISettingUserName"
        Me.LblISettingUserName.Size = New System.Drawing.Size(58, 13)
        Me.LblISettingUserName.TabIndex = 110
        Me.LblISettingUserName.Text = "User name"
        '
        'LblISettingAddress
        '
        Me.LblISettingAddress.AccessibleName = "LblISettingAddress"
        Me.LblISettingAddress.Location = New System.Drawing.Point(22, 60)
        Me.LblISettingAddress.Name = "LblISettingAddress"
        Me.LblISettingAddress.Size = New System.Drawing.Size(45, 12)
        Me.LblISettingAddress.TabIndex = 102
        Me.LblISettingAddress.Text = "Address"
        '
        'LblISettingsPort
        '
        Me.LblISettingsPort.AccessibleName = "LblISettingsPort"
        Me.LblISettingsPort.Location = New System.Drawing.Point(484, 60)
        Me.LblISettingsPort.Name = "LblISettingsPort"
        Me.LblISettingsPort.Size = New System.Drawing.Size(26, 12)
        Me.LblISettingsPort.TabIndex = 107
        Me.LblISettingsPort.Text = "Port"
        '
        'TxtHost
        '
        Me.TxtHost.AccessibleName = "TxtHost"
        Me.TxtHost.Location = New System.Drawing.Point(24, 76)
        Me.TxtHost.Name = "TxtHost"
        Me.TxtHost.Size = New System.Drawing.Size(456, 20)
        Me.TxtHost.TabIndex = 103
        '
        'TxtPort
        '
        Me.TxtPort.AccessibleName = "TxtPort"
        Me.TxtPort.Location = New System.Drawing.Point(487, 76)
        Me.TxtPort.MaxLength = 5
        Me.TxtPort.Name = "TxtPort"
        Me.TxtPort.Size = New System.Drawing.Size(63, 20)
        Me.TxtPort.TabIndex = 105
        '
        'InternetSettingCtl
        '
        Me.AccessibleName = "InternetSettingCtl"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Controls.Add(Me.RadDirectConn)
        Me.Controls.Add(Me.RadProxy)
        Me.Controls.Add(Me.TxtPwd)
        Me.Controls.Add(Me.ChkAuth)
        Me.Controls.Add(Me.LblISettingPassword)
        Me.Controls.Add(Me.GroupLine8)
        Me.Controls.Add(Me.TxtUserName)
        Me.Controls.Add(Me.LblISettingUserName)
        Me.Controls.Add(Me.LblISettingAddress)
        Me.Controls.Add(Me.LblISettingsPort)
        Me.Controls.Add(Me.TxtHost)
        Me.Controls.Add(Me.TxtPort)
        Me.Name = "InternetSettingCtl"
        Me.Size = New System.Drawing.Size(625, 449)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RadDirectConn As System.Windows.Forms.RadioButton
    Friend WithEvents RadProxy As System.Windows.Forms.RadioButton
    Friend WithEvents TxtPwd As System.Windows.Forms.TextBox
    Friend WithEvents ChkAuth As System.Windows.Forms.CheckBox
    Friend WithEvents LblISettingPassword As System.Windows.Forms.Label
    Friend WithEvents GroupLine8 As HyDrawControls.GroupLine
    Friend WithEvents TxtUserName As System.Windows.Forms.TextBox
    Friend WithEvents LblISettingUserName As System.Windows.Forms.Label
    Friend WithEvents LblISettingAddress As System.Windows.Forms.Label
    Friend WithEvents LblISettingsPort As System.Windows.Forms.Label
    Friend WithEvents TxtHost As System.Windows.Forms.TextBox
    Friend WithEvents TxtPort As System.Windows.Forms.TextBox

End Class
