<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FHoseID
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents CommandGenerateItem As System.Windows.Forms.Button
	Public WithEvents CommandCancel As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.CommandGenerateItem = New System.Windows.Forms.Button()
        Me.CommandCancel = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtCircuit = New System.Windows.Forms.TextBox()
        Me.TxtInstallation = New System.Windows.Forms.TextBox()
        Me.PanelISO = New System.Windows.Forms.Panel()
        Me.CmbMediumCode = New System.Windows.Forms.ComboBox()
        Me.GroupLine5 = New HyDrawControls.GroupLine()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PanelGen = New System.Windows.Forms.Panel()
        Me.GroupLine2 = New HyDrawControls.GroupLine()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtPrefix = New System.Windows.Forms.TextBox()
        Me.txtStartWith = New System.Windows.Forms.TextBox()
        Me.ChkSubSystem = New System.Windows.Forms.CheckBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainerItemIDOptions = New System.Windows.Forms.SplitContainer()
        Me.CompBalloonCtrl = New HeadingControl()
        Me.GroupLine3 = New HyDrawControls.GroupLine()
        Me.ChkUseCurntBalloonType = New System.Windows.Forms.CheckBox()
        Me.PanelISO.SuspendLayout()
        Me.PanelGen.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainerItemIDOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerItemIDOptions.Panel1.SuspendLayout()
        Me.SplitContainerItemIDOptions.Panel2.SuspendLayout()
        Me.SplitContainerItemIDOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'CommandGenerateItem
        '
        Me.CommandGenerateItem.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CommandGenerateItem.BackColor = System.Drawing.SystemColors.Control
        Me.CommandGenerateItem.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandGenerateItem.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandGenerateItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandGenerateItem.Location = New System.Drawing.Point(193, 2)
        Me.CommandGenerateItem.Name = "CommandGenerateItem"
        Me.CommandGenerateItem.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandGenerateItem.Size = New System.Drawing.Size(75, 25)
        Me.CommandGenerateItem.TabIndex = 1
        Me.CommandGenerateItem.Text = "OK"
        Me.CommandGenerateItem.UseVisualStyleBackColor = True
        '
        'CommandCancel
        '
        Me.CommandCancel.AccessibleName = "CommandCancel"
        Me.CommandCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CommandCancel.BackColor = System.Drawing.SystemColors.Control
        Me.CommandCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CommandCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandCancel.Location = New System.Drawing.Point(273, 2)
        Me.CommandCancel.Name = "CommandCancel"
        Me.CommandCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandCancel.Size = New System.Drawing.Size(75, 25)
        Me.CommandCancel.TabIndex = 2
        Me.CommandCancel.Text = "Cancel"
        Me.CommandCancel.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AccessibleName = "Label4"
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(10, 75)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(74, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Circuit number"
        '
        'Label3
        '
        Me.Label3.AccessibleName = "Label3"
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(10, 30)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Installation code"
        '
        'TxtCircuit
        '
        Me.TxtCircuit.AccessibleName = "TxtCircuit"
        Me.TxtCircuit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtCircuit.Location = New System.Drawing.Point(12, 95)
        Me.TxtCircuit.Name = "TxtCircuit"
        Me.TxtCircuit.Size = New System.Drawing.Size(113, 20)
        Me.TxtCircuit.TabIndex = 9
        Me.TxtCircuit.Text = "1"
        '
        'TxtInstallation
        '
        Me.TxtInstallation.AccessibleName = "TxtInstallation"
        Me.TxtInstallation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtInstallation.Location = New System.Drawing.Point(12, 49)
        Me.TxtInstallation.Name = "TxtInstallation"
        Me.TxtInstallation.Size = New System.Drawing.Size(113, 20)
        Me.TxtInstallation.TabIndex = 9
        '
        'PanelISO
        '
        Me.PanelISO.AccessibleName = "PanelISO"
        Me.PanelISO.Controls.Add(Me.CmbMediumCode)
        Me.PanelISO.Controls.Add(Me.GroupLine5)
        Me.PanelISO.Controls.Add(Me.Label1)
        Me.PanelISO.Controls.Add(Me.Label4)
        Me.PanelISO.Controls.Add(Me.Label3)
        Me.PanelISO.Controls.Add(Me.TxtCircuit)
        Me.PanelISO.Controls.Add(Me.TxtInstallation)
        Me.PanelISO.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelISO.Location = New System.Drawing.Point(0, 0)
        Me.PanelISO.Name = "PanelISO"
        Me.PanelISO.Size = New System.Drawing.Size(150, 109)
        Me.PanelISO.TabIndex = 14
        '
        'CmbMediumCode
        '
        Me.CmbMediumCode.AccessibleName = "CmbMediumCode"
        Me.CmbMediumCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbMediumCode.FormattingEnabled = True
        Me.CmbMediumCode.Location = New System.Drawing.Point(12, 142)
        Me.CmbMediumCode.Name = "CmbMediumCode"
        Me.CmbMediumCode.Size = New System.Drawing.Size(160, 21)
        Me.CmbMediumCode.TabIndex = 18
        '
        'GroupLine5
        '
        Me.GroupLine5.AccessibleName = "GroupLine5"
        Me.GroupLine5.Caption = "Hose ID options"
        Me.GroupLine5.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine5.Location = New System.Drawing.Point(7, 3)
        Me.GroupLine5.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine5.Name = "GroupLine5"
        Me.GroupLine5.Size = New System.Drawing.Size(165, 19)
        Me.GroupLine5.TabIndex = 19
        Me.GroupLine5.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 126)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 13)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Medium code"
        '
        'PanelGen
        '
        Me.PanelGen.AccessibleName = "PanelGen"
        Me.PanelGen.Controls.Add(Me.GroupLine2)
        Me.PanelGen.Controls.Add(Me.Label8)
        Me.PanelGen.Controls.Add(Me.Label7)
        Me.PanelGen.Controls.Add(Me.txtPrefix)
        Me.PanelGen.Controls.Add(Me.txtStartWith)
        Me.PanelGen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelGen.Location = New System.Drawing.Point(0, 0)
        Me.PanelGen.Name = "PanelGen"
        Me.PanelGen.Size = New System.Drawing.Size(179, 193)
        Me.PanelGen.TabIndex = 17
        '
        'GroupLine2
        '
        Me.GroupLine2.AccessibleName = "GroupLine2"
        Me.GroupLine2.Caption = "Hose ID options"
        Me.GroupLine2.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine2.Location = New System.Drawing.Point(7, 5)
        Me.GroupLine2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine2.Name = "GroupLine2"
        Me.GroupLine2.Size = New System.Drawing.Size(172, 19)
        Me.GroupLine2.TabIndex = 17
        Me.GroupLine2.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Label8
        '
        Me.Label8.AccessibleName = "Label8"
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(7, 68)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label8.Size = New System.Drawing.Size(33, 13)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Prefix"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.AccessibleName = "Label7"
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(6, 24)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label7.Size = New System.Drawing.Size(96, 13)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Hose ID starts with"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPrefix
        '
        Me.txtPrefix.AccessibleName = "txtPrefix"
        Me.txtPrefix.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPrefix.Location = New System.Drawing.Point(10, 85)
        Me.txtPrefix.Name = "txtPrefix"
        Me.txtPrefix.Size = New System.Drawing.Size(112, 20)
        Me.txtPrefix.TabIndex = 9
        '
        'txtStartWith
        '
        Me.txtStartWith.AccessibleName = "txtStartWith"
        Me.txtStartWith.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStartWith.Location = New System.Drawing.Point(10, 41)
        Me.txtStartWith.Name = "txtStartWith"
        Me.txtStartWith.Size = New System.Drawing.Size(112, 20)
        Me.txtStartWith.TabIndex = 9
        Me.txtStartWith.Text = "080"
        '
        'ChkSubSystem
        '
        Me.ChkSubSystem.AccessibleName = "ChkSubSystem"
        Me.ChkSubSystem.AutoSize = True
        Me.ChkSubSystem.Location = New System.Drawing.Point(63, 68)
        Me.ChkSubSystem.Name = "ChkSubSystem"
        Me.ChkSubSystem.Size = New System.Drawing.Size(113, 17)
        Me.ChkSubSystem.TabIndex = 18
        Me.ChkSubSystem.Text = "Include child items"
        Me.ChkSubSystem.UseVisualStyleBackColor = True
        Me.ChkSubSystem.Visible = False
        '
        'Panel3
        '
        Me.Panel3.AccessibleName = "Panel3"
        Me.Panel3.Controls.Add(Me.lblStatus)
        Me.Panel3.Controls.Add(Me.CommandCancel)
        Me.Panel3.Controls.Add(Me.CommandGenerateItem)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 174)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(357, 36)
        Me.Panel3.TabIndex = 15
        '
        'lblStatus
        '
        Me.lblStatus.AccessibleName = "lblStatus"
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(7, 14)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(0, 13)
        Me.lblStatus.TabIndex = 4
        '
        'SplitContainer1
        '
        Me.SplitContainer1.AccessibleName = "SplitContainer1"
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.SplitContainerItemIDOptions)
        Me.SplitContainer1.Panel1MinSize = 20
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.CompBalloonCtrl)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ChkSubSystem)
        Me.SplitContainer1.Panel2.Controls.Add(Me.GroupLine3)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ChkUseCurntBalloonType)
        Me.SplitContainer1.Size = New System.Drawing.Size(357, 210)
        Me.SplitContainer1.SplitterDistance = 179
        Me.SplitContainer1.TabIndex = 18
        '
        'SplitContainerItemIDOptions
        '
        Me.SplitContainerItemIDOptions.AccessibleName = "SplitContainerItemIDOptions"
        Me.SplitContainerItemIDOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitContainerItemIDOptions.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainerItemIDOptions.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerItemIDOptions.Name = "SplitContainerItemIDOptions"
        Me.SplitContainerItemIDOptions.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainerItemIDOptions.Panel1
        '
        Me.SplitContainerItemIDOptions.Panel1.Controls.Add(Me.PanelISO)
        Me.SplitContainerItemIDOptions.Panel1Collapsed = True
        '
        'SplitContainerItemIDOptions.Panel2
        '
        Me.SplitContainerItemIDOptions.Panel2.Controls.Add(Me.PanelGen)
        Me.SplitContainerItemIDOptions.Size = New System.Drawing.Size(179, 193)
        Me.SplitContainerItemIDOptions.SplitterDistance = 109
        Me.SplitContainerItemIDOptions.SplitterWidth = 1
        Me.SplitContainerItemIDOptions.TabIndex = 0
        '
        'CompBalloonCtrl
        '
        Me.CompBalloonCtrl.AccessibleName = "CompBalloonCtrl"
        Me.CompBalloonCtrl.AutoSize = True
        Me.CompBalloonCtrl.BackColor = System.Drawing.Color.Transparent
        Me.CompBalloonCtrl.Location = New System.Drawing.Point(9, 49)
        Me.CompBalloonCtrl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.CompBalloonCtrl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.CompBalloonCtrl.Name = "CompBalloonCtrl"
        Me.CompBalloonCtrl.Size = New System.Drawing.Size(50, 45)
        Me.CompBalloonCtrl.TabIndex = 18
        '
        'GroupLine3
        '
        Me.GroupLine3.AccessibleName = "GroupLine3"
        Me.GroupLine3.Caption = "Balloon type"
        Me.GroupLine3.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine3.Location = New System.Drawing.Point(7, 5)
        Me.GroupLine3.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine3.Name = "GroupLine3"
        Me.GroupLine3.Size = New System.Drawing.Size(156, 19)
        Me.GroupLine3.TabIndex = 17
        Me.GroupLine3.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'ChkUseCurntBalloonType
        '
        Me.ChkUseCurntBalloonType.AccessibleName = "ChkUseCurntBalloonType"
        Me.ChkUseCurntBalloonType.Checked = True
        Me.ChkUseCurntBalloonType.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkUseCurntBalloonType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkUseCurntBalloonType.Location = New System.Drawing.Point(10, 23)
        Me.ChkUseCurntBalloonType.Name = "ChkUseCurntBalloonType"
        Me.ChkUseCurntBalloonType.Size = New System.Drawing.Size(175, 23)
        Me.ChkUseCurntBalloonType.TabIndex = 5
        Me.ChkUseCurntBalloonType.Text = "Use current balloon type"
        Me.ChkUseCurntBalloonType.UseVisualStyleBackColor = True
        '
        'FHoseID
        '
        Me.AcceptButton = Me.CommandGenerateItem
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.CommandCancel
        Me.ClientSize = New System.Drawing.Size(357, 210)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(1, 58)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FHoseID"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Reassign Hose ID"
        Me.PanelISO.ResumeLayout(False)
        Me.PanelISO.PerformLayout()
        Me.PanelGen.ResumeLayout(False)
        Me.PanelGen.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainerItemIDOptions.Panel1.ResumeLayout(False)
        Me.SplitContainerItemIDOptions.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerItemIDOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerItemIDOptions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TxtInstallation As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtCircuit As System.Windows.Forms.TextBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents PanelISO As System.Windows.Forms.Panel
    Friend WithEvents PanelGen As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtStartWith As System.Windows.Forms.TextBox
    Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtPrefix As System.Windows.Forms.TextBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainerItemIDOptions As System.Windows.Forms.SplitContainer
    Friend WithEvents ChkUseCurntBalloonType As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine3 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine5 As HyDrawControls.GroupLine
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CmbMediumCode As System.Windows.Forms.ComboBox
    Friend WithEvents ChkSubSystem As System.Windows.Forms.CheckBox
    Friend WithEvents CompBalloonCtrl As HeadingControl
#End Region
End Class
