<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectLibrary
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
        Me.components = New System.ComponentModel.Container
        Me.Cmdok = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.TxtCommonDB = New System.Windows.Forms.TextBox
        Me.TxtMMDB = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.TxtInchDB = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.ChkUseSqlLibrary = New System.Windows.Forms.CheckBox
        Me.TxtLogin = New System.Windows.Forms.TextBox
        Me.TxtPassword = New System.Windows.Forms.TextBox
        Me.TxtServerName = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.CmdCancel = New System.Windows.Forms.Button
        Me.frmToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cmdok
        '
        Me.Cmdok.Location = New System.Drawing.Point(119, 214)
        Me.Cmdok.Name = "Cmdok"
        Me.Cmdok.Size = New System.Drawing.Size(75, 25)
        Me.Cmdok.TabIndex = 3
        Me.Cmdok.Text = "OK"
        Me.Cmdok.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.TxtCommonDB)
        Me.GroupBox3.Controls.Add(Me.TxtMMDB)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.TxtInchDB)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Location = New System.Drawing.Point(27, 114)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(359, 94)
        Me.GroupBox3.TabIndex = 9
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Database Names"
        '
        'TxtCommonDB
        '
        Me.TxtCommonDB.Location = New System.Drawing.Point(149, 70)
        Me.TxtCommonDB.Name = "TxtCommonDB"
        Me.TxtCommonDB.Size = New System.Drawing.Size(203, 20)
        Me.TxtCommonDB.TabIndex = 2
        Me.TxtCommonDB.Text = "VESTMDToolsCommonData"
        Me.frmToolTip.SetToolTip(Me.TxtCommonDB, "Enter Common Library Database Name")
        '
        'TxtMMDB
        '
        Me.TxtMMDB.Location = New System.Drawing.Point(149, 44)
        Me.TxtMMDB.Name = "TxtMMDB"
        Me.TxtMMDB.Size = New System.Drawing.Size(203, 20)
        Me.TxtMMDB.TabIndex = 1
        Me.TxtMMDB.Text = "MMVESTMDToolsLibrary"
        Me.frmToolTip.SetToolTip(Me.TxtMMDB, "Enter MM Library Database Name")
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 73)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(108, 13)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Miscellaneous Library"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 47)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(108, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Cavity Library (Metric)"
        '
        'TxtInchDB
        '
        Me.TxtInchDB.Location = New System.Drawing.Point(149, 19)
        Me.TxtInchDB.Name = "TxtInchDB"
        Me.TxtInchDB.Size = New System.Drawing.Size(203, 20)
        Me.TxtInchDB.TabIndex = 0
        Me.TxtInchDB.Text = "InchVESTMDToolsLibrary"
        Me.frmToolTip.SetToolTip(Me.TxtInchDB, "Enter Inch Library Database Name")
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Cavity Library (Inch)"
        '
        'ChkUseSqlLibrary
        '
        Me.ChkUseSqlLibrary.Checked = True
        Me.ChkUseSqlLibrary.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkUseSqlLibrary.Location = New System.Drawing.Point(12, 12)
        Me.ChkUseSqlLibrary.Name = "ChkUseSqlLibrary"
        Me.ChkUseSqlLibrary.Size = New System.Drawing.Size(192, 17)
        Me.ChkUseSqlLibrary.TabIndex = 0
        Me.ChkUseSqlLibrary.Text = "Use Microsoft SQL Server Library"
        Me.frmToolTip.SetToolTip(Me.ChkUseSqlLibrary, "Select if you want to use MS-SQL Server Cavity Library")
        Me.ChkUseSqlLibrary.UseVisualStyleBackColor = True
        '
        'TxtLogin
        '
        Me.TxtLogin.Location = New System.Drawing.Point(176, 61)
        Me.TxtLogin.Name = "TxtLogin"
        Me.TxtLogin.Size = New System.Drawing.Size(203, 20)
        Me.TxtLogin.TabIndex = 1
        Me.TxtLogin.Text = "Login"
        Me.frmToolTip.SetToolTip(Me.TxtLogin, "Enter login/username used for Sql-Server")
        '
        'TxtPassword
        '
        Me.TxtPassword.Location = New System.Drawing.Point(176, 88)
        Me.TxtPassword.Name = "TxtPassword"
        Me.TxtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtPassword.Size = New System.Drawing.Size(203, 20)
        Me.TxtPassword.TabIndex = 2
        Me.TxtPassword.Text = "Password"
        Me.frmToolTip.SetToolTip(Me.TxtPassword, "Enter password, if required")
        '
        'TxtServerName
        '
        Me.TxtServerName.Location = New System.Drawing.Point(176, 38)
        Me.TxtServerName.Name = "TxtServerName"
        Me.TxtServerName.Size = New System.Drawing.Size(203, 20)
        Me.TxtServerName.TabIndex = 0
        Me.TxtServerName.Text = "Server Name"
        Me.frmToolTip.SetToolTip(Me.TxtServerName, "Enter Sql-Server as Data Source")
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(33, 61)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(33, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Login"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(33, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Password"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(33, 38)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Server Name"
        '
        'CmdCancel
        '
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.Location = New System.Drawing.Point(205, 214)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.CmdCancel.TabIndex = 4
        Me.CmdCancel.Text = "Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'SelectLibrary
        '
        Me.AcceptButton = Me.Cmdok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(398, 245)
        Me.Controls.Add(Me.Cmdok)
        Me.Controls.Add(Me.TxtLogin)
        Me.Controls.Add(Me.TxtPassword)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.ChkUseSqlLibrary)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtServerName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelectLibrary"
        Me.Text = "MDTools Library Settings"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Cmdok As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtInchDB As System.Windows.Forms.TextBox
    Friend WithEvents ChkUseSqlLibrary As System.Windows.Forms.CheckBox
    Friend WithEvents TxtLogin As System.Windows.Forms.TextBox
    Friend WithEvents TxtPassword As System.Windows.Forms.TextBox
    Friend WithEvents TxtServerName As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents frmToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents TxtCommonDB As System.Windows.Forms.TextBox
    Friend WithEvents TxtMMDB As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
End Class
