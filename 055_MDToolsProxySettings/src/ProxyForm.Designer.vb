<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProxyForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SaveBtn = New System.Windows.Forms.Button
        Me.cancelBtn = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.RadProxy = New System.Windows.Forms.RadioButton
        Me.RadDirectConn = New System.Windows.Forms.RadioButton
        Me.PanelProxySettings = New System.Windows.Forms.Panel
        Me.TxtPwd = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.TxtUserName = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.ChkAuth = New System.Windows.Forms.CheckBox
        Me.TxtPort = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.TxtHost = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.HelpBtn = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.PanelProxySettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'SaveBtn
        '
        Me.SaveBtn.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.SaveBtn.Location = New System.Drawing.Point(100, 161)
        Me.SaveBtn.Name = "SaveBtn"
        Me.SaveBtn.Size = New System.Drawing.Size(67, 25)
        Me.SaveBtn.TabIndex = 0
        Me.SaveBtn.Text = "Save"
        Me.SaveBtn.UseVisualStyleBackColor = True
        '
        'cancelBtn
        '
        Me.cancelBtn.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancelBtn.Location = New System.Drawing.Point(173, 161)
        Me.cancelBtn.Name = "cancelBtn"
        Me.cancelBtn.Size = New System.Drawing.Size(67, 25)
        Me.cancelBtn.TabIndex = 0
        Me.cancelBtn.Text = "Cancel"
        Me.cancelBtn.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RadProxy)
        Me.GroupBox1.Controls.Add(Me.RadDirectConn)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 1)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(403, 36)
        Me.GroupBox1.TabIndex = 13
        Me.GroupBox1.TabStop = False
        '
        'RadProxy
        '
        Me.RadProxy.AutoSize = True
        Me.RadProxy.Location = New System.Drawing.Point(214, 13)
        Me.RadProxy.Name = "RadProxy"
        Me.RadProxy.Size = New System.Drawing.Size(92, 17)
        Me.RadProxy.TabIndex = 1
        Me.RadProxy.TabStop = True
        Me.RadProxy.Text = "Proxy Settings"
        Me.RadProxy.UseVisualStyleBackColor = True
        '
        'RadDirectConn
        '
        Me.RadDirectConn.AutoSize = True
        Me.RadDirectConn.Location = New System.Drawing.Point(11, 13)
        Me.RadDirectConn.Name = "RadDirectConn"
        Me.RadDirectConn.Size = New System.Drawing.Size(163, 17)
        Me.RadDirectConn.TabIndex = 0
        Me.RadDirectConn.TabStop = True
        Me.RadDirectConn.Text = "Automatically Detect Settings"
        Me.RadDirectConn.UseVisualStyleBackColor = True
        '
        'PanelProxySettings
        '
        Me.PanelProxySettings.Controls.Add(Me.TxtPwd)
        Me.PanelProxySettings.Controls.Add(Me.Label4)
        Me.PanelProxySettings.Controls.Add(Me.TxtUserName)
        Me.PanelProxySettings.Controls.Add(Me.Label3)
        Me.PanelProxySettings.Controls.Add(Me.ChkAuth)
        Me.PanelProxySettings.Controls.Add(Me.TxtPort)
        Me.PanelProxySettings.Controls.Add(Me.Label2)
        Me.PanelProxySettings.Controls.Add(Me.TxtHost)
        Me.PanelProxySettings.Controls.Add(Me.Label1)
        Me.PanelProxySettings.Location = New System.Drawing.Point(8, 48)
        Me.PanelProxySettings.Name = "PanelProxySettings"
        Me.PanelProxySettings.Size = New System.Drawing.Size(400, 90)
        Me.PanelProxySettings.TabIndex = 14
        '
        'TxtPwd
        '
        Me.TxtPwd.Location = New System.Drawing.Point(291, 63)
        Me.TxtPwd.Name = "TxtPwd"
        Me.TxtPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtPwd.Size = New System.Drawing.Size(100, 20)
        Me.TxtPwd.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(234, 66)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Password"
        '
        'TxtUserName
        '
        Me.TxtUserName.Location = New System.Drawing.Point(73, 63)
        Me.TxtUserName.Name = "TxtUserName"
        Me.TxtUserName.Size = New System.Drawing.Size(153, 20)
        Me.TxtUserName.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(60, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "User Name"
        '
        'ChkAuth
        '
        Me.ChkAuth.AutoSize = True
        Me.ChkAuth.Location = New System.Drawing.Point(7, 36)
        Me.ChkAuth.Name = "ChkAuth"
        Me.ChkAuth.Size = New System.Drawing.Size(157, 17)
        Me.ChkAuth.TabIndex = 2
        Me.ChkAuth.Text = "Enable proxy authentication"
        Me.ChkAuth.UseVisualStyleBackColor = True
        '
        'TxtPort
        '
        Me.TxtPort.Location = New System.Drawing.Point(321, 10)
        Me.TxtPort.MaxLength = 5
        Me.TxtPort.Name = "TxtPort"
        Me.TxtPort.Size = New System.Drawing.Size(70, 20)
        Me.TxtPort.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(286, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(26, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Port"
        '
        'TxtHost
        '
        Me.TxtHost.Location = New System.Drawing.Point(39, 10)
        Me.TxtHost.Name = "TxtHost"
        Me.TxtHost.Size = New System.Drawing.Size(243, 20)
        Me.TxtHost.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Host"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 141)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(263, 13)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "You must restart SolidWorks for settings to take effect."
        '
        'HelpBtn
        '
        Me.HelpBtn.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.HelpBtn.Location = New System.Drawing.Point(246, 161)
        Me.HelpBtn.Name = "HelpBtn"
        Me.HelpBtn.Size = New System.Drawing.Size(67, 25)
        Me.HelpBtn.TabIndex = 16
        Me.HelpBtn.Text = "Help"
        Me.HelpBtn.UseVisualStyleBackColor = True
        '
        'ProxyForm
        '
        Me.AcceptButton = Me.SaveBtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cancelBtn
        Me.ClientSize = New System.Drawing.Size(413, 197)
        Me.Controls.Add(Me.HelpBtn)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.PanelProxySettings)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cancelBtn)
        Me.Controls.Add(Me.SaveBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Location = New System.Drawing.Point(1, 58)
        Me.Name = "ProxyForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Connection Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PanelProxySettings.ResumeLayout(False)
        Me.PanelProxySettings.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SaveBtn As System.Windows.Forms.Button
    Friend WithEvents cancelBtn As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RadProxy As System.Windows.Forms.RadioButton
    Friend WithEvents RadDirectConn As System.Windows.Forms.RadioButton
    Friend WithEvents PanelProxySettings As System.Windows.Forms.Panel
    Friend WithEvents TxtPwd As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtUserName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ChkAuth As System.Windows.Forms.CheckBox
    Friend WithEvents TxtPort As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtHost As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents HelpBtn As System.Windows.Forms.Button
End Class
