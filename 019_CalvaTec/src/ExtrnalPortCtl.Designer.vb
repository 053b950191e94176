<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExtrnalPortCtl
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExtrnalPortCtl))
        Me.GroupLine5 = New HyDrawControls.GroupLine()
        Me.ToolTipSettings = New System.Windows.Forms.ToolTip(Me.components)
        Me.PicInformation = New System.Windows.Forms.PictureBox()
        Me.ChkCustom = New System.Windows.Forms.CheckBox()
        Me.ChkSquare = New System.Windows.Forms.CheckBox()
        Me.ChkDline = New System.Windows.Forms.CheckBox()
        Me.ChkRectangle = New System.Windows.Forms.CheckBox()
        Me.chkOval = New System.Windows.Forms.CheckBox()
        Me.chkCircle = New System.Windows.Forms.CheckBox()
        Me.PanelDefaultExtPort = New System.Windows.Forms.Panel()
        Me.CmbDefaultExtPort = New System.Windows.Forms.ComboBox()
        Me.CmbOpenPort = New System.Windows.Forms.ComboBox()
        Me.PanelOpen = New System.Windows.Forms.Panel()
        Me.ExternalPortUserControl = New PortUserControl()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.PicInformation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelDefaultExtPort.SuspendLayout()
        Me.PanelOpen.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupLine5
        '
        Me.GroupLine5.AccessibleName = "GroupLine5"
        Me.GroupLine5.Caption = "Port symbols        "
        Me.GroupLine5.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine5.Location = New System.Drawing.Point(3, 0)
        Me.GroupLine5.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine5.Name = "GroupLine5"
        Me.GroupLine5.Size = New System.Drawing.Size(314, 19)
        Me.GroupLine5.TabIndex = 32
        Me.GroupLine5.TabStop = False
        Me.GroupLine5.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'PicInformation
        '
        Me.PicInformation.AccessibleName = "PicInformation"
        Me.PicInformation.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PicInformation.Image = CType(resources.GetObject("PicInformation.Image"), System.Drawing.Image)
        Me.PicInformation.Location = New System.Drawing.Point(105, 154)
        Me.PicInformation.Name = "PicInformation"
        Me.PicInformation.Size = New System.Drawing.Size(18, 18)
        Me.PicInformation.TabIndex = 120
        Me.PicInformation.TabStop = False
        Me.ToolTipSettings.SetToolTip(Me.PicInformation, "Default symbol for automatic insertion on envelope")
        '
        'ChkCustom
        '
        Me.ChkCustom.AccessibleName = "ChkCustom"
        Me.ChkCustom.Appearance = System.Windows.Forms.Appearance.Button
        Me.ChkCustom.BackColor = System.Drawing.SystemColors.Control
        Me.ChkCustom.FlatAppearance.BorderSize = 0
        Me.ChkCustom.Location = New System.Drawing.Point(161, 79)
        Me.ChkCustom.Name = "ChkCustom"
        Me.ChkCustom.Size = New System.Drawing.Size(70, 50)
        Me.ChkCustom.TabIndex = 55
        Me.ChkCustom.Text = "Custom"
        Me.ChkCustom.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ChkCustom.UseVisualStyleBackColor = True
        '
        'ChkSquare
        '
        Me.ChkSquare.AccessibleName = "ChkSquare"
        Me.ChkSquare.Appearance = System.Windows.Forms.Appearance.Button
        Me.ChkSquare.FlatAppearance.BorderSize = 0
        Me.ChkSquare.Image = My.Resources.Resources._00148Square_modify
        Me.ChkSquare.Location = New System.Drawing.Point(5, 79)
        Me.ChkSquare.Name = "ChkSquare"
        Me.ChkSquare.Size = New System.Drawing.Size(70, 50)
        Me.ChkSquare.TabIndex = 54
        Me.ChkSquare.UseVisualStyleBackColor = True
        '
        'ChkDline
        '
        Me.ChkDline.AccessibleName = "ChkDline"
        Me.ChkDline.Appearance = System.Windows.Forms.Appearance.Button
        Me.ChkDline.BackColor = System.Drawing.SystemColors.Control
        Me.ChkDline.FlatAppearance.BorderSize = 0
        Me.ChkDline.Image = My.Resources.Resources._00148D_Line_modify
        Me.ChkDline.Location = New System.Drawing.Point(83, 79)
        Me.ChkDline.Name = "ChkDline"
        Me.ChkDline.Size = New System.Drawing.Size(70, 50)
        Me.ChkDline.TabIndex = 56
        Me.ChkDline.UseVisualStyleBackColor = True
        '
        'ChkRectangle
        '
        Me.ChkRectangle.AccessibleName = "ChkRectangle"
        Me.ChkRectangle.Appearance = System.Windows.Forms.Appearance.Button
        Me.ChkRectangle.FlatAppearance.BorderSize = 0
        Me.ChkRectangle.Image = My.Resources.Resources._00148Rectangle_modify
        Me.ChkRectangle.Location = New System.Drawing.Point(161, 21)
        Me.ChkRectangle.Name = "ChkRectangle"
        Me.ChkRectangle.Size = New System.Drawing.Size(70, 50)
        Me.ChkRectangle.TabIndex = 58
        Me.ChkRectangle.UseVisualStyleBackColor = True
        '
        'chkOval
        '
        Me.chkOval.AccessibleName = "chkOval"
        Me.chkOval.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkOval.FlatAppearance.BorderSize = 0
        Me.chkOval.Image = My.Resources.Resources._00148DElipse_modify
        Me.chkOval.Location = New System.Drawing.Point(83, 21)
        Me.chkOval.Name = "chkOval"
        Me.chkOval.Size = New System.Drawing.Size(70, 50)
        Me.chkOval.TabIndex = 57
        Me.chkOval.UseVisualStyleBackColor = True
        '
        'chkCircle
        '
        Me.chkCircle.AccessibleName = "chkCircle"
        Me.chkCircle.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkCircle.FlatAppearance.BorderSize = 0
        Me.chkCircle.Image = My.Resources.Resources._00148Circle_modify1
        Me.chkCircle.Location = New System.Drawing.Point(5, 21)
        Me.chkCircle.Name = "chkCircle"
        Me.chkCircle.Size = New System.Drawing.Size(70, 50)
        Me.chkCircle.TabIndex = 53
        Me.chkCircle.UseVisualStyleBackColor = True
        '
        'PanelDefaultExtPort
        '
        Me.PanelDefaultExtPort.AccessibleName = "PanelDefaultExtPort"
        Me.PanelDefaultExtPort.Controls.Add(Me.CmbDefaultExtPort)
        Me.PanelDefaultExtPort.Location = New System.Drawing.Point(493, 306)
        Me.PanelDefaultExtPort.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelDefaultExtPort.Name = "PanelDefaultExtPort"
        Me.PanelDefaultExtPort.Size = New System.Drawing.Size(124, 37)
        Me.PanelDefaultExtPort.TabIndex = 108
        Me.PanelDefaultExtPort.Visible = False
        '
        'CmbDefaultExtPort
        '
        Me.CmbDefaultExtPort.AccessibleName = "CmbDefaultExtPort"
        Me.CmbDefaultExtPort.BackColor = System.Drawing.SystemColors.Control
        Me.CmbDefaultExtPort.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CmbDefaultExtPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbDefaultExtPort.DropDownWidth = 85
        Me.CmbDefaultExtPort.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CmbDefaultExtPort.FormattingEnabled = True
        Me.CmbDefaultExtPort.Location = New System.Drawing.Point(0, 6)
        Me.CmbDefaultExtPort.Margin = New System.Windows.Forms.Padding(10)
        Me.CmbDefaultExtPort.Name = "CmbDefaultExtPort"
        Me.CmbDefaultExtPort.Size = New System.Drawing.Size(114, 21)
        Me.CmbDefaultExtPort.TabIndex = 110
        '
        'CmbOpenPort
        '
        Me.CmbOpenPort.AccessibleName = "CmbOpenPort"
        Me.CmbOpenPort.BackColor = System.Drawing.SystemColors.Control
        Me.CmbOpenPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CmbOpenPort.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CmbOpenPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbOpenPort.DropDownWidth = 85
        Me.CmbOpenPort.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CmbOpenPort.FormattingEnabled = True
        Me.CmbOpenPort.Location = New System.Drawing.Point(0, 0)
        Me.CmbOpenPort.Margin = New System.Windows.Forms.Padding(10)
        Me.CmbOpenPort.Name = "CmbOpenPort"
        Me.CmbOpenPort.Size = New System.Drawing.Size(83, 21)
        Me.CmbOpenPort.TabIndex = 79
        '
        'PanelOpen
        '
        Me.PanelOpen.AccessibleName = "PanelOpen"
        Me.PanelOpen.Controls.Add(Me.CmbOpenPort)
        Me.PanelOpen.Location = New System.Drawing.Point(23, 259)
        Me.PanelOpen.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelOpen.Name = "PanelOpen"
        Me.PanelOpen.Size = New System.Drawing.Size(83, 37)
        Me.PanelOpen.TabIndex = 108
        '
        'ExternalPortUserControl
        '
        Me.ExternalPortUserControl.Location = New System.Drawing.Point(5, 174)
        Me.ExternalPortUserControl.MaximumSize = New System.Drawing.Size(222, 170)
        Me.ExternalPortUserControl.MinimumSize = New System.Drawing.Size(80, 75)
        Me.ExternalPortUserControl.Name = "ExternalPortUserControl"
        Me.ExternalPortUserControl.Size = New System.Drawing.Size(222, 170)
        Me.ExternalPortUserControl.TabIndex = 119
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 155)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 13)
        Me.Label1.TabIndex = 121
        Me.Label1.Text = "Default symbol"
        '
        'ExtrnalPortCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PicInformation)
        Me.Controls.Add(Me.ExternalPortUserControl)
        Me.Controls.Add(Me.PanelDefaultExtPort)
        Me.Controls.Add(Me.ChkCustom)
        Me.Controls.Add(Me.ChkSquare)
        Me.Controls.Add(Me.ChkDline)
        Me.Controls.Add(Me.ChkRectangle)
        Me.Controls.Add(Me.chkOval)
        Me.Controls.Add(Me.chkCircle)
        Me.Controls.Add(Me.GroupLine5)
        Me.Name = "ExtrnalPortCtl"
        Me.Size = New System.Drawing.Size(625, 417)
        CType(Me.PicInformation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelDefaultExtPort.ResumeLayout(False)
        Me.PanelOpen.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents GroupLine5 As HyDrawControls.GroupLine
    Friend WithEvents ToolTipSettings As ToolTip
    Friend WithEvents ChkCustom As CheckBox
    Friend WithEvents ChkSquare As CheckBox
    Friend WithEvents ChkDline As CheckBox
    Friend WithEvents ChkRectangle As CheckBox
    Friend WithEvents chkOval As CheckBox
    Friend WithEvents chkCircle As CheckBox
    Friend WithEvents PanelDefaultExtPort As Panel
    Friend WithEvents CmbOpenPort As ComboBox
    Friend WithEvents PanelOpen As Panel
    Friend WithEvents CmbDefaultExtPort As ComboBox
    Friend WithEvents ExternalPortUserControl As PortUserControl
    Friend WithEvents PicInformation As PictureBox
    Friend WithEvents Label1 As Label
End Class
