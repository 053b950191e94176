<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FModifyPort
#Region "Windows Form Designer generated code "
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdInsert As System.Windows.Forms.Button
    Public WithEvents TxtPortName As System.Windows.Forms.TextBox
    Public WithEvents LabelName As System.Windows.Forms.Label
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdSave As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FModifyPort))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.BtnAddProp = New System.Windows.Forms.Button()
        Me.BtnRotateRight = New System.Windows.Forms.Button()
        Me.butDeleteProp = New System.Windows.Forms.Button()
        Me.BtnRotateLeft = New System.Windows.Forms.Button()
        Me.cmdInsert = New System.Windows.Forms.Button()
        Me.TxtPortName = New System.Windows.Forms.TextBox()
        Me.LabelName = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.GroupLine3 = New HyDrawControls.GroupLine()
        Me.GroupLine2 = New HyDrawControls.GroupLine()
        Me.DataGridViewPorts = New System.Windows.Forms.DataGridView()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NewName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ApplicationType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ConnectionType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.PortType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Delete = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.GroupLine5 = New HyDrawControls.GroupLine()
        Me.chkName = New System.Windows.Forms.CheckBox()
        Me.BtnAddDispProp = New System.Windows.Forms.Button()
        Me.BtnSolenoidInfo = New System.Windows.Forms.Button()
        Me.butMax = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.listProps = New System.Windows.Forms.ListBox()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.DataGridViewPorts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnAddProp
        '
        Me.BtnAddProp.Enabled = False
        Me.BtnAddProp.Image = CType(resources.GetObject("BtnAddProp.Image"), System.Drawing.Image)
        Me.BtnAddProp.Location = New System.Drawing.Point(154, 247)
        Me.BtnAddProp.Name = "BtnAddProp"
        Me.BtnAddProp.Size = New System.Drawing.Size(34, 25)
        Me.BtnAddProp.TabIndex = 24
        Me.ToolTip1.SetToolTip(Me.BtnAddProp, "Add new display format")
        Me.BtnAddProp.UseVisualStyleBackColor = True
        '
        'BtnRotateRight
        '
        Me.BtnRotateRight.Enabled = False
        Me.BtnRotateRight.Image = CType(resources.GetObject("BtnRotateRight.Image"), System.Drawing.Image)
        Me.BtnRotateRight.Location = New System.Drawing.Point(116, 247)
        Me.BtnRotateRight.Name = "BtnRotateRight"
        Me.BtnRotateRight.Size = New System.Drawing.Size(34, 25)
        Me.BtnRotateRight.TabIndex = 25
        Me.ToolTip1.SetToolTip(Me.BtnRotateRight, "Rotate right")
        Me.BtnRotateRight.UseVisualStyleBackColor = True
        '
        'butDeleteProp
        '
        Me.butDeleteProp.Enabled = False
        Me.butDeleteProp.Image = CType(resources.GetObject("butDeleteProp.Image"), System.Drawing.Image)
        Me.butDeleteProp.Location = New System.Drawing.Point(40, 247)
        Me.butDeleteProp.Name = "butDeleteProp"
        Me.butDeleteProp.Size = New System.Drawing.Size(34, 25)
        Me.butDeleteProp.TabIndex = 26
        Me.ToolTip1.SetToolTip(Me.butDeleteProp, "Delete display format")
        Me.butDeleteProp.UseVisualStyleBackColor = True
        '
        'BtnRotateLeft
        '
        Me.BtnRotateLeft.Enabled = False
        Me.BtnRotateLeft.Image = CType(resources.GetObject("BtnRotateLeft.Image"), System.Drawing.Image)
        Me.BtnRotateLeft.Location = New System.Drawing.Point(78, 247)
        Me.BtnRotateLeft.Name = "BtnRotateLeft"
        Me.BtnRotateLeft.Size = New System.Drawing.Size(34, 25)
        Me.BtnRotateLeft.TabIndex = 27
        Me.ToolTip1.SetToolTip(Me.BtnRotateLeft, "Rotate left")
        Me.BtnRotateLeft.UseVisualStyleBackColor = True
        '
        'cmdInsert
        '
        Me.cmdInsert.BackColor = System.Drawing.SystemColors.Control
        Me.cmdInsert.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdInsert.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdInsert.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdInsert.Location = New System.Drawing.Point(104, 81)
        Me.cmdInsert.Name = "cmdInsert"
        Me.cmdInsert.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdInsert.Size = New System.Drawing.Size(75, 25)
        Me.cmdInsert.TabIndex = 3
        Me.cmdInsert.Text = "Insert"
        Me.cmdInsert.UseVisualStyleBackColor = True
        '
        'TxtPortName
        '
        Me.TxtPortName.AcceptsReturn = True
        Me.TxtPortName.BackColor = System.Drawing.SystemColors.Window
        Me.TxtPortName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtPortName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPortName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtPortName.Location = New System.Drawing.Point(16, 48)
        Me.TxtPortName.MaxLength = 0
        Me.TxtPortName.Name = "TxtPortName"
        Me.TxtPortName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtPortName.Size = New System.Drawing.Size(163, 20)
        Me.TxtPortName.TabIndex = 4
        '
        'LabelName
        '
        Me.LabelName.AutoSize = True
        Me.LabelName.BackColor = System.Drawing.SystemColors.Control
        Me.LabelName.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelName.Location = New System.Drawing.Point(13, 29)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelName.Size = New System.Drawing.Size(35, 13)
        Me.LabelName.TabIndex = 10
        Me.LabelName.Text = "Name"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(295, 295)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSave.Location = New System.Drawing.Point(213, 295)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSave.Size = New System.Drawing.Size(75, 25)
        Me.cmdSave.TabIndex = 0
        Me.cmdSave.Text = "OK"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'GroupLine3
        '
        Me.GroupLine3.Caption = "Insert port"
        Me.GroupLine3.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine3.Location = New System.Drawing.Point(4, 8)
        Me.GroupLine3.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine3.Name = "GroupLine3"
        Me.GroupLine3.Size = New System.Drawing.Size(184, 17)
        Me.GroupLine3.TabIndex = 17
        Me.GroupLine3.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'GroupLine2
        '
        Me.GroupLine2.Caption = "Edit port"
        Me.GroupLine2.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine2.Location = New System.Drawing.Point(8, 6)
        Me.GroupLine2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine2.Name = "GroupLine2"
        Me.GroupLine2.Size = New System.Drawing.Size(184, 19)
        Me.GroupLine2.TabIndex = 17
        Me.GroupLine2.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'DataGridViewPorts
        '
        Me.DataGridViewPorts.AllowUserToAddRows = False
        Me.DataGridViewPorts.BackgroundColor = System.Drawing.Color.White
        Me.DataGridViewPorts.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewPorts.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridViewPorts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewPorts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ID, Me.NewName, Me.ApplicationType, Me.ConnectionType, Me.PortType, Me.Delete})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewPorts.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridViewPorts.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridViewPorts.Location = New System.Drawing.Point(12, 28)
        Me.DataGridViewPorts.Name = "DataGridViewPorts"
        Me.DataGridViewPorts.RowHeadersVisible = False
        Me.DataGridViewPorts.RowTemplate.Height = 23
        Me.DataGridViewPorts.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DataGridViewPorts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewPorts.Size = New System.Drawing.Size(180, 190)
        Me.DataGridViewPorts.TabIndex = 2
        '
        'ID
        '
        Me.ID.HeaderText = "ID"
        Me.ID.Name = "ID"
        Me.ID.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ID.Visible = False
        '
        'NewName
        '
        Me.NewName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.NewName.HeaderText = "Name"
        Me.NewName.Name = "NewName"
        Me.NewName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.NewName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'ApplicationType
        '
        Me.ApplicationType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ApplicationType.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
        Me.ApplicationType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ApplicationType.HeaderText = "Application type"
        Me.ApplicationType.Name = "ApplicationType"
        Me.ApplicationType.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ApplicationType.Visible = False
        '
        'ConnectionType
        '
        Me.ConnectionType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ConnectionType.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
        Me.ConnectionType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ConnectionType.HeaderText = "Connection type"
        Me.ConnectionType.Name = "ConnectionType"
        Me.ConnectionType.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ConnectionType.Visible = False
        '
        'PortType
        '
        Me.PortType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.PortType.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
        Me.PortType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PortType.HeaderText = "Port type"
        Me.PortType.Name = "PortType"
        Me.PortType.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.PortType.Visible = False
        '
        'Delete
        '
        Me.Delete.HeaderText = ""
        Me.Delete.Name = "Delete"
        Me.Delete.ReadOnly = True
        Me.Delete.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Delete.Width = 30
        '
        'GroupLine5
        '
        Me.GroupLine5.Caption = "Display"
        Me.GroupLine5.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine5.Location = New System.Drawing.Point(8, 221)
        Me.GroupLine5.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine5.Name = "GroupLine5"
        Me.GroupLine5.Size = New System.Drawing.Size(184, 16)
        Me.GroupLine5.TabIndex = 17
        Me.GroupLine5.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'chkName
        '
        Me.chkName.AutoSize = True
        Me.chkName.Checked = True
        Me.chkName.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkName.Location = New System.Drawing.Point(16, 249)
        Me.chkName.Name = "chkName"
        Me.chkName.Size = New System.Drawing.Size(54, 17)
        Me.chkName.TabIndex = 24
        Me.chkName.Text = "Name"
        Me.chkName.UseVisualStyleBackColor = True
        '
        'BtnAddDispProp
        '
        Me.BtnAddDispProp.Enabled = False
        Me.BtnAddDispProp.Location = New System.Drawing.Point(142, 355)
        Me.BtnAddDispProp.Name = "BtnAddDispProp"
        Me.BtnAddDispProp.Size = New System.Drawing.Size(125, 25)
        Me.BtnAddDispProp.TabIndex = 28
        Me.BtnAddDispProp.Text = "Add Property Text"
        Me.BtnAddDispProp.UseVisualStyleBackColor = True
        Me.BtnAddDispProp.Visible = False
        '
        'BtnSolenoidInfo
        '
        Me.BtnSolenoidInfo.Enabled = False
        Me.BtnSolenoidInfo.Location = New System.Drawing.Point(8, 357)
        Me.BtnSolenoidInfo.Name = "BtnSolenoidInfo"
        Me.BtnSolenoidInfo.Size = New System.Drawing.Size(149, 25)
        Me.BtnSolenoidInfo.TabIndex = 28
        Me.BtnSolenoidInfo.Text = "Add Solenoid Information"
        Me.BtnSolenoidInfo.UseVisualStyleBackColor = True
        Me.BtnSolenoidInfo.Visible = False
        '
        'butMax
        '
        Me.butMax.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butMax.Location = New System.Drawing.Point(376, 295)
        Me.butMax.Name = "butMax"
        Me.butMax.Size = New System.Drawing.Size(30, 25)
        Me.butMax.TabIndex = 29
        Me.butMax.Text = ">>"
        Me.butMax.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(1, 6)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.DataGridViewPorts)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupLine5)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupLine2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.chkName)
        Me.SplitContainer1.Panel1MinSize = 20
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.BtnSolenoidInfo)
        Me.SplitContainer1.Panel2.Controls.Add(Me.BtnAddDispProp)
        Me.SplitContainer1.Panel2.Controls.Add(Me.listProps)
        Me.SplitContainer1.Panel2.Controls.Add(Me.BtnAddProp)
        Me.SplitContainer1.Panel2.Controls.Add(Me.LabelName)
        Me.SplitContainer1.Panel2.Controls.Add(Me.GroupLine3)
        Me.SplitContainer1.Panel2.Controls.Add(Me.cmdInsert)
        Me.SplitContainer1.Panel2.Controls.Add(Me.BtnRotateRight)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TxtPortName)
        Me.SplitContainer1.Panel2.Controls.Add(Me.butDeleteProp)
        Me.SplitContainer1.Panel2.Controls.Add(Me.BtnRotateLeft)
        Me.SplitContainer1.Panel2.Controls.Add(Me.GroupLine1)
        Me.SplitContainer1.Size = New System.Drawing.Size(408, 284)
        Me.SplitContainer1.SplitterDistance = 206
        Me.SplitContainer1.TabIndex = 30
        '
        'listProps
        '
        Me.listProps.FormattingEnabled = True
        Me.listProps.Location = New System.Drawing.Point(16, 142)
        Me.listProps.Name = "listProps"
        Me.listProps.Size = New System.Drawing.Size(172, 95)
        Me.listProps.TabIndex = 28
        '
        'GroupLine1
        '
        Me.GroupLine1.Caption = "Display formats"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(4, 119)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(184, 17)
        Me.GroupLine1.TabIndex = 17
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'BtnAddProp
        '
        Me.BtnAddProp.AccessibleName = "BtnAddProp"
        '
        'BtnRotateRight
        '
        Me.BtnRotateRight.AccessibleName = "BtnRotateRight"
        '
        'butDeleteProp
        '
        Me.butDeleteProp.AccessibleName = "butDeleteProp"
        '
        'BtnRotateLeft
        '
        Me.BtnRotateLeft.AccessibleName = "BtnRotateLeft"
        '
        'cmdInsert
        '
        Me.cmdInsert.AccessibleName = "cmdInsert"
        '
        'TxtPortName
        '
        Me.TxtPortName.AccessibleName = "TxtPortName"
        '
        'LabelName
        '
        Me.LabelName.AccessibleName = "LabelName"
        '
        'cmdCancel
        '
        Me.cmdCancel.AccessibleName = "cmdCancel"
        '
        'cmdSave
        '
        Me.cmdSave.AccessibleName = "cmdSave"
        '
        'GroupLine3
        '
        Me.GroupLine3.AccessibleName = "GroupLine3"
        '
        'GroupLine2
        '
        Me.GroupLine2.AccessibleName = "GroupLine2"
        '
        'DataGridViewPorts
        '
        Me.DataGridViewPorts.AccessibleName = "DataGridViewPorts"
        '
        'GroupLine5
        '
        Me.GroupLine5.AccessibleName = "GroupLine5"
        '
        'chkName
        '
        Me.chkName.AccessibleName = "chkName"
        '
        'BtnAddDispProp
        '
        Me.BtnAddDispProp.AccessibleName = "BtnAddDispProp"
        '
        'BtnSolenoidInfo
        '
        Me.BtnSolenoidInfo.AccessibleName = "BtnSolenoidInfo"
        '
        'butMax
        '
        Me.butMax.AccessibleName = "butMax"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.AccessibleName = "SplitContainer1"
        '
        'listProps
        '
        Me.listProps.AccessibleName = "listProps"
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        '
        'FModifyPort
        '
        Me.AcceptButton = Me.cmdSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(411, 327)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.butMax)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSave)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(1, 58)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FModifyPort"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Edit Port Master Symbol "
        CType(Me.DataGridViewPorts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region
    Friend WithEvents DataGridViewPorts As System.Windows.Forms.DataGridView
    Friend WithEvents GroupLine3 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
    Friend WithEvents chkName As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine5 As HyDrawControls.GroupLine
    Friend WithEvents BtnAddDispProp As System.Windows.Forms.Button
    Friend WithEvents BtnSolenoidInfo As System.Windows.Forms.Button
    Friend WithEvents butMax As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents listProps As System.Windows.Forms.ListBox
    Friend WithEvents BtnAddProp As System.Windows.Forms.Button
    Friend WithEvents BtnRotateRight As System.Windows.Forms.Button
    Friend WithEvents butDeleteProp As System.Windows.Forms.Button
    Friend WithEvents BtnRotateLeft As System.Windows.Forms.Button
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NewName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ApplicationType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ConnectionType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents PortType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Delete As System.Windows.Forms.DataGridViewButtonColumn
End Class
