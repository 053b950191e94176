<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ValidateUser
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.ButLogin = New System.Windows.Forms.Button
        Me.butCancel = New System.Windows.Forms.Button
        Me.chkRememeber = New System.Windows.Forms.CheckBox
        Me.lblStatus = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.AccessibleName = "Label3"
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Password"
        '
        'txtPassword
        '
        Me.txtPassword.AccessibleName = "txtPassword"
        Me.txtPassword.Location = New System.Drawing.Point(10, 24)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(205, 20)
        Me.txtPassword.TabIndex = 1
        '
        'ButLogin
        '
        Me.ButLogin.AccessibleName = "ButLogin"
        Me.ButLogin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButLogin.Location = New System.Drawing.Point(61, 95)
        Me.ButLogin.Name = "ButLogin"
        Me.ButLogin.Size = New System.Drawing.Size(75, 25)
        Me.ButLogin.TabIndex = 2
        Me.ButLogin.Text = "Login"
        Me.ButLogin.UseVisualStyleBackColor = True
        '
        'butCancel
        '
        Me.butCancel.AccessibleName = "butCancel"
        Me.butCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butCancel.Location = New System.Drawing.Point(141, 95)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.Size = New System.Drawing.Size(75, 25)
        Me.butCancel.TabIndex = 7
        Me.butCancel.Text = "Cancel"
        Me.butCancel.UseVisualStyleBackColor = True
        '
        'chkRememeber
        '
        Me.chkRememeber.AccessibleName = "chkRememeber"
        Me.chkRememeber.AutoSize = True
        Me.chkRememeber.Location = New System.Drawing.Point(10, 52)
        Me.chkRememeber.Name = "chkRememeber"
        Me.chkRememeber.Size = New System.Drawing.Size(175, 17)
        Me.chkRememeber.TabIndex = 8
        Me.chkRememeber.Text = "Remember me on this computer"
        Me.chkRememeber.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.AccessibleName = "lblStatus"
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.Color.Navy
        Me.lblStatus.Location = New System.Drawing.Point(4, 67)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(235, 24)
        Me.lblStatus.TabIndex = 9
        Me.lblStatus.Text = "Validating user"
        Me.lblStatus.Visible = False
        '
        'ValidateUser
        '
        Me.AcceptButton = Me.ButLogin
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.butCancel
        Me.ClientSize = New System.Drawing.Size(225, 129)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.chkRememeber)
        Me.Controls.Add(Me.butCancel)
        Me.Controls.Add(Me.ButLogin)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.Label3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ValidateUser"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Update From Excel : Login"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents ButLogin As System.Windows.Forms.Button
    Friend WithEvents butCancel As System.Windows.Forms.Button
    Friend WithEvents chkRememeber As System.Windows.Forms.CheckBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
End Class
