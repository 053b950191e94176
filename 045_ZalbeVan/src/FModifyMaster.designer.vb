Partial Friend Class FModifyMaster
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FModifyMaster))
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.BtnAddProp = New System.Windows.Forms.Button()
        Me.BtnRotateRight = New System.Windows.Forms.Button()
        Me.butDeleteProp = New System.Windows.Forms.Button()
        Me.BtnRotateLeft = New System.Windows.Forms.Button()
        Me.BtnAddSol = New System.Windows.Forms.Button()
        Me.butAddUpdateSolInfo = New System.Windows.Forms.Button()
        Me.cmdInsert = New System.Windows.Forms.Button()
        Me.TxtPortName = New System.Windows.Forms.TextBox()
        Me.LabelName = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.TxtOtherName = New System.Windows.Forms.TextBox()
        Me.LabelOtherName = New System.Windows.Forms.Label()
        Me.GroupLine3 = New HyDrawControls.GroupLine()
        Me.GroupLine2 = New HyDrawControls.GroupLine()
        Me.DataGridViewPorts = New System.Windows.Forms.DataGridView()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NewName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.OtherName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ApplicationType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ConnectionType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.PortType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Delete = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.GroupLine5 = New HyDrawControls.GroupLine()
        Me.chkName = New System.Windows.Forms.CheckBox()
        Me.ChkOtherName = New System.Windows.Forms.CheckBox()
        Me.BtnBluildingBlocks = New System.Windows.Forms.Button()
        Me.butMax = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.GroupLine6 = New HyDrawControls.GroupLine()
        Me.DataGridViewSolenoid = New System.Windows.Forms.DataGridView()
        Me.Sol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SolId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.listProps = New System.Windows.Forms.ListBox()
        Me.butDeleteSol = New System.Windows.Forms.Button()
        Me.GroupLine4 = New HyDrawControls.GroupLine()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.PanelBottom = New System.Windows.Forms.Panel()
        CType(Me.DataGridViewPorts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.DataGridViewSolenoid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnAddProp
        '
        Me.BtnAddProp.Enabled = False
        Me.BtnAddProp.Image = CType(resources.GetObject("BtnAddProp.Image"), System.Drawing.Image)
        Me.BtnAddProp.Location = New System.Drawing.Point(166, 129)
        Me.BtnAddProp.Name = "BtnAddProp"
        Me.BtnAddProp.Size = New System.Drawing.Size(33, 25)
        Me.BtnAddProp.TabIndex = 24
        Me.ToolTip1.SetToolTip(Me.BtnAddProp, "Add new display format")
        Me.BtnAddProp.UseVisualStyleBackColor = True
        '
        'BtnRotateRight
        '
        Me.BtnRotateRight.Enabled = False
        Me.BtnRotateRight.Image = CType(resources.GetObject("BtnRotateRight.Image"), System.Drawing.Image)
        Me.BtnRotateRight.Location = New System.Drawing.Point(128, 129)
        Me.BtnRotateRight.Name = "BtnRotateRight"
        Me.BtnRotateRight.Size = New System.Drawing.Size(33, 25)
        Me.BtnRotateRight.TabIndex = 25
        Me.ToolTip1.SetToolTip(Me.BtnRotateRight, "Rotate right")
        Me.BtnRotateRight.UseVisualStyleBackColor = True
        '
        'butDeleteProp
        '
        Me.butDeleteProp.Enabled = False
        Me.butDeleteProp.Image = CType(resources.GetObject("butDeleteProp.Image"), System.Drawing.Image)
        Me.butDeleteProp.Location = New System.Drawing.Point(51, 129)
        Me.butDeleteProp.Name = "butDeleteProp"
        Me.butDeleteProp.Size = New System.Drawing.Size(33, 25)
        Me.butDeleteProp.TabIndex = 26
        Me.ToolTip1.SetToolTip(Me.butDeleteProp, "Delete display format")
        Me.butDeleteProp.UseVisualStyleBackColor = True
        '
        'BtnRotateLeft
        '
        Me.BtnRotateLeft.Enabled = False
        Me.BtnRotateLeft.Image = CType(resources.GetObject("BtnRotateLeft.Image"), System.Drawing.Image)
        Me.BtnRotateLeft.Location = New System.Drawing.Point(90, 129)
        Me.BtnRotateLeft.Name = "BtnRotateLeft"
        Me.BtnRotateLeft.Size = New System.Drawing.Size(33, 25)
        Me.BtnRotateLeft.TabIndex = 27
        Me.ToolTip1.SetToolTip(Me.BtnRotateLeft, "Rotate left")
        Me.BtnRotateLeft.UseVisualStyleBackColor = True
        '
        'BtnAddSol
        '
        Me.BtnAddSol.Image = CType(resources.GetObject("BtnAddSol.Image"), System.Drawing.Image)
        Me.BtnAddSol.Location = New System.Drawing.Point(126, 311)
        Me.BtnAddSol.Name = "BtnAddSol"
        Me.BtnAddSol.Size = New System.Drawing.Size(33, 25)
        Me.BtnAddSol.TabIndex = 30
        Me.ToolTip1.SetToolTip(Me.BtnAddSol, "Add new solenoid")
        Me.BtnAddSol.UseVisualStyleBackColor = True
        '
        'butAddUpdateSolInfo
        '
        Me.butAddUpdateSolInfo.Image = CType(resources.GetObject("butAddUpdateSolInfo.Image"), System.Drawing.Image)
        Me.butAddUpdateSolInfo.Location = New System.Drawing.Point(166, 311)
        Me.butAddUpdateSolInfo.Name = "butAddUpdateSolInfo"
        Me.butAddUpdateSolInfo.Size = New System.Drawing.Size(33, 25)
        Me.butAddUpdateSolInfo.TabIndex = 31
        Me.ToolTip1.SetToolTip(Me.butAddUpdateSolInfo, "Add or Update solenoid information")
        Me.butAddUpdateSolInfo.UseVisualStyleBackColor = True
        '
        'cmdInsert
        '
        Me.cmdInsert.BackColor = System.Drawing.SystemColors.Control
        Me.cmdInsert.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdInsert.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdInsert.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdInsert.Location = New System.Drawing.Point(156, 254)
        Me.cmdInsert.Name = "cmdInsert"
        Me.cmdInsert.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdInsert.Size = New System.Drawing.Size(84, 25)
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
        Me.TxtPortName.Location = New System.Drawing.Point(15, 222)
        Me.TxtPortName.MaxLength = 0
        Me.TxtPortName.Name = "TxtPortName"
        Me.TxtPortName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtPortName.Size = New System.Drawing.Size(92, 20)
        Me.TxtPortName.TabIndex = 4
        '
        'LabelName
        '
        Me.LabelName.AutoSize = True
        Me.LabelName.BackColor = System.Drawing.SystemColors.Control
        Me.LabelName.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelName.Location = New System.Drawing.Point(12, 202)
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
        Me.cmdCancel.Location = New System.Drawing.Point(355, 8)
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
        Me.cmdSave.Location = New System.Drawing.Point(275, 8)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSave.Size = New System.Drawing.Size(75, 25)
        Me.cmdSave.TabIndex = 0
        Me.cmdSave.Text = "OK"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'TxtOtherName
        '
        Me.TxtOtherName.Location = New System.Drawing.Point(148, 222)
        Me.TxtOtherName.Name = "TxtOtherName"
        Me.TxtOtherName.Size = New System.Drawing.Size(92, 20)
        Me.TxtOtherName.TabIndex = 23
        '
        'LabelOtherName
        '
        Me.LabelOtherName.AutoSize = True
        Me.LabelOtherName.Location = New System.Drawing.Point(148, 202)
        Me.LabelOtherName.Name = "LabelOtherName"
        Me.LabelOtherName.Size = New System.Drawing.Size(64, 13)
        Me.LabelOtherName.TabIndex = 22
        Me.LabelOtherName.Text = "Other Name"
        '
        'GroupLine3
        '
        Me.GroupLine3.Caption = "Insert port"
        Me.GroupLine3.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine3.Location = New System.Drawing.Point(9, 174)
        Me.GroupLine3.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine3.Name = "GroupLine3"
        Me.GroupLine3.Size = New System.Drawing.Size(230, 17)
        Me.GroupLine3.TabIndex = 17
        Me.GroupLine3.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'GroupLine2
        '
        Me.GroupLine2.Caption = "Edit port"
        Me.GroupLine2.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine2.Location = New System.Drawing.Point(9, 6)
        Me.GroupLine2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine2.Name = "GroupLine2"
        Me.GroupLine2.Size = New System.Drawing.Size(230, 19)
        Me.GroupLine2.TabIndex = 17
        Me.GroupLine2.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'DataGridViewPorts
        '
        Me.DataGridViewPorts.AllowUserToAddRows = False
        Me.DataGridViewPorts.AllowUserToResizeColumns = False
        Me.DataGridViewPorts.AllowUserToResizeRows = False
        Me.DataGridViewPorts.BackgroundColor = System.Drawing.Color.White
        Me.DataGridViewPorts.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewPorts.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridViewPorts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewPorts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ID, Me.NewName, Me.OtherName, Me.ApplicationType, Me.ConnectionType, Me.PortType, Me.Delete})
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewPorts.DefaultCellStyle = DataGridViewCellStyle7
        Me.DataGridViewPorts.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridViewPorts.Location = New System.Drawing.Point(10, 28)
        Me.DataGridViewPorts.Name = "DataGridViewPorts"
        Me.DataGridViewPorts.RowHeadersVisible = False
        Me.DataGridViewPorts.RowTemplate.Height = 23
        Me.DataGridViewPorts.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DataGridViewPorts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewPorts.Size = New System.Drawing.Size(230, 96)
        Me.DataGridViewPorts.TabIndex = 2
        '
        'ID
        '
        Me.ID.HeaderText = "ID"
        Me.ID.Name = "ID"
        Me.ID.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ID.Visible = False
        Me.ID.Width = 15
        '
        'NewName
        '
        Me.NewName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.NewName.FillWeight = 64.84334!
        Me.NewName.HeaderText = "Name"
        Me.NewName.Name = "NewName"
        Me.NewName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.NewName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'OtherName
        '
        Me.OtherName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.OtherName.FillWeight = 70.0!
        Me.OtherName.HeaderText = "Other Name"
        Me.OtherName.Name = "OtherName"
        Me.OtherName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'ApplicationType
        '
        Me.ApplicationType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.ApplicationType.DefaultCellStyle = DataGridViewCellStyle8
        Me.ApplicationType.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
        Me.ApplicationType.FillWeight = 64.84334!
        Me.ApplicationType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ApplicationType.HeaderText = "Application type"
        Me.ApplicationType.Name = "ApplicationType"
        Me.ApplicationType.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ApplicationType.Visible = False
        '
        'ConnectionType
        '
        Me.ConnectionType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.ConnectionType.DefaultCellStyle = DataGridViewCellStyle1
        Me.ConnectionType.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
        Me.ConnectionType.FillWeight = 64.84334!
        Me.ConnectionType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ConnectionType.HeaderText = "Connection type"
        Me.ConnectionType.Name = "ConnectionType"
        Me.ConnectionType.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ConnectionType.Visible = False
        '
        'PortType
        '
        Me.PortType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.PortType.DefaultCellStyle = DataGridViewCellStyle2
        Me.PortType.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
        Me.PortType.FillWeight = 64.84334!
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
        Me.Delete.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Delete.Width = 30
        '
        'GroupLine5
        '
        Me.GroupLine5.Caption = "Display"
        Me.GroupLine5.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine5.Location = New System.Drawing.Point(9, 127)
        Me.GroupLine5.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine5.Name = "GroupLine5"
        Me.GroupLine5.Size = New System.Drawing.Size(230, 18)
        Me.GroupLine5.TabIndex = 17
        Me.GroupLine5.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'chkName
        '
        Me.chkName.AutoSize = True
        Me.chkName.Checked = True
        Me.chkName.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkName.Location = New System.Drawing.Point(15, 154)
        Me.chkName.Name = "chkName"
        Me.chkName.Size = New System.Drawing.Size(54, 17)
        Me.chkName.TabIndex = 24
        Me.chkName.Text = "Name"
        Me.chkName.UseVisualStyleBackColor = True
        '
        'ChkOtherName
        '
        Me.ChkOtherName.AutoSize = True
        Me.ChkOtherName.Location = New System.Drawing.Point(156, 154)
        Me.ChkOtherName.Name = "ChkOtherName"
        Me.ChkOtherName.Size = New System.Drawing.Size(83, 17)
        Me.ChkOtherName.TabIndex = 25
        Me.ChkOtherName.Text = "Other Name"
        Me.ChkOtherName.UseVisualStyleBackColor = True
        '
        'BtnBluildingBlocks
        '
        Me.BtnBluildingBlocks.Location = New System.Drawing.Point(15, 307)
        Me.BtnBluildingBlocks.Name = "BtnBluildingBlocks"
        Me.BtnBluildingBlocks.Size = New System.Drawing.Size(131, 28)
        Me.BtnBluildingBlocks.TabIndex = 27
        Me.BtnBluildingBlocks.Text = "Building Blocks"
        Me.BtnBluildingBlocks.UseVisualStyleBackColor = True
        '
        'butMax
        '
        Me.butMax.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butMax.Location = New System.Drawing.Point(439, 8)
        Me.butMax.Name = "butMax"
        Me.butMax.Size = New System.Drawing.Size(30, 25)
        Me.butMax.TabIndex = 29
        Me.butMax.Text = ">>"
        Me.butMax.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.DataGridViewPorts)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupLine5)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupLine2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.BtnBluildingBlocks)
        Me.SplitContainer1.Panel1.Controls.Add(Me.chkName)
        Me.SplitContainer1.Panel1.Controls.Add(Me.ChkOtherName)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupLine6)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupLine3)
        Me.SplitContainer1.Panel1.Controls.Add(Me.TxtOtherName)
        Me.SplitContainer1.Panel1.Controls.Add(Me.LabelOtherName)
        Me.SplitContainer1.Panel1.Controls.Add(Me.cmdInsert)
        Me.SplitContainer1.Panel1.Controls.Add(Me.TxtPortName)
        Me.SplitContainer1.Panel1.Controls.Add(Me.LabelName)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.butAddUpdateSolInfo)
        Me.SplitContainer1.Panel2.Controls.Add(Me.BtnAddSol)
        Me.SplitContainer1.Panel2.Controls.Add(Me.DataGridViewSolenoid)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Button1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.listProps)
        Me.SplitContainer1.Panel2.Controls.Add(Me.BtnAddProp)
        Me.SplitContainer1.Panel2.Controls.Add(Me.BtnRotateRight)
        Me.SplitContainer1.Panel2.Controls.Add(Me.butDeleteSol)
        Me.SplitContainer1.Panel2.Controls.Add(Me.butDeleteProp)
        Me.SplitContainer1.Panel2.Controls.Add(Me.BtnRotateLeft)
        Me.SplitContainer1.Panel2.Controls.Add(Me.GroupLine4)
        Me.SplitContainer1.Panel2.Controls.Add(Me.GroupLine1)
        Me.SplitContainer1.Size = New System.Drawing.Size(477, 342)
        Me.SplitContainer1.SplitterDistance = 253
        Me.SplitContainer1.TabIndex = 30
        '
        'GroupLine6
        '
        Me.GroupLine6.Caption = "Create new symbol"
        Me.GroupLine6.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine6.Location = New System.Drawing.Point(9, 282)
        Me.GroupLine6.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine6.Name = "GroupLine6"
        Me.GroupLine6.Size = New System.Drawing.Size(230, 17)
        Me.GroupLine6.TabIndex = 17
        Me.GroupLine6.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'DataGridViewSolenoid
        '
        Me.DataGridViewSolenoid.AllowUserToAddRows = False
        Me.DataGridViewSolenoid.AllowUserToResizeColumns = False
        Me.DataGridViewSolenoid.AllowUserToResizeRows = False
        Me.DataGridViewSolenoid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridViewSolenoid.BackgroundColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewSolenoid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridViewSolenoid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewSolenoid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Sol, Me.SolId})
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewSolenoid.DefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridViewSolenoid.Location = New System.Drawing.Point(14, 199)
        Me.DataGridViewSolenoid.Name = "DataGridViewSolenoid"
        Me.DataGridViewSolenoid.RowHeadersVisible = False
        Me.DataGridViewSolenoid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewSolenoid.Size = New System.Drawing.Size(185, 106)
        Me.DataGridViewSolenoid.TabIndex = 29
        '
        'Sol
        '
        Me.Sol.HeaderText = "Solenoid"
        Me.Sol.Name = "Sol"
        Me.Sol.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'SolId
        '
        Me.SolId.HeaderText = "Solenoid ID"
        Me.SolId.Name = "SolId"
        Me.SolId.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(142, 425)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(0, 0)
        Me.Button1.TabIndex = 24
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'listProps
        '
        Me.listProps.FormattingEnabled = True
        Me.listProps.Location = New System.Drawing.Point(14, 28)
        Me.listProps.Name = "listProps"
        Me.listProps.Size = New System.Drawing.Size(185, 95)
        Me.listProps.TabIndex = 28
        '
        'butDeleteSol
        '
        Me.butDeleteSol.Enabled = False
        Me.butDeleteSol.Image = CType(resources.GetObject("butDeleteSol.Image"), System.Drawing.Image)
        Me.butDeleteSol.Location = New System.Drawing.Point(90, 311)
        Me.butDeleteSol.Name = "butDeleteSol"
        Me.butDeleteSol.Size = New System.Drawing.Size(33, 25)
        Me.butDeleteSol.TabIndex = 26
        Me.butDeleteSol.UseVisualStyleBackColor = True
        '
        'GroupLine4
        '
        Me.GroupLine4.Caption = "Solenoid information"
        Me.GroupLine4.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine4.Location = New System.Drawing.Point(8, 171)
        Me.GroupLine4.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine4.Name = "GroupLine4"
        Me.GroupLine4.Size = New System.Drawing.Size(191, 18)
        Me.GroupLine4.TabIndex = 17
        Me.GroupLine4.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'GroupLine1
        '
        Me.GroupLine1.Caption = "Display formats"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(8, 8)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(191, 17)
        Me.GroupLine1.TabIndex = 17
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'Timer1
        '
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.cmdSave)
        Me.PanelBottom.Controls.Add(Me.butMax)
        Me.PanelBottom.Controls.Add(Me.cmdCancel)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 342)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(477, 38)
        Me.PanelBottom.TabIndex = 31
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
        'BtnAddSol
        '
        Me.BtnAddSol.AccessibleName = "BtnAddSol"
        '
        'butAddUpdateSolInfo
        '
        Me.butAddUpdateSolInfo.AccessibleName = "butAddUpdateSolInfo"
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
        'TxtOtherName
        '
        Me.TxtOtherName.AccessibleName = "TxtOtherName"
        '
        'LabelOtherName
        '
        Me.LabelOtherName.AccessibleName = "LabelOtherName"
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
        'ChkOtherName
        '
        Me.ChkOtherName.AccessibleName = "ChkOtherName"
        '
        'BtnBluildingBlocks
        '
        Me.BtnBluildingBlocks.AccessibleName = "BtnBluildingBlocks"
        '
        'butMax
        '
        Me.butMax.AccessibleName = "butMax"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.AccessibleName = "SplitContainer1"
        '
        'GroupLine6
        '
        Me.GroupLine6.AccessibleName = "GroupLine6"
        '
        'DataGridViewSolenoid
        '
        Me.DataGridViewSolenoid.AccessibleName = "DataGridViewSolenoid"
        '
        'Button1
        '
        Me.Button1.AccessibleName = "Button1"
        '
        'listProps
        '
        Me.listProps.AccessibleName = "listProps"
        '
        'butDeleteSol
        '
        Me.butDeleteSol.AccessibleName = "butDeleteSol"
        '
        'GroupLine4
        '
        Me.GroupLine4.AccessibleName = "GroupLine4"
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        '
        'PanelBottom
        '
        Me.PanelBottom.AccessibleName = "PanelBottom"
        '
        'FModifyMaster
        '
        Me.AcceptButton = Me.cmdSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(477, 380)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.PanelBottom)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(1, 58)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FModifyMaster"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Edit Master Symbol "
        CType(Me.DataGridViewPorts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.DataGridViewSolenoid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub


#End Region
End Class
