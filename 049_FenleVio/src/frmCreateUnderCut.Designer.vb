<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCreateUnderCut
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
    Public WithEvents chkCavity As System.Windows.Forms.CheckBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents frameShowPorts As System.Windows.Forms.GroupBox
    Public WithEvents CmdOK As System.Windows.Forms.Button
    Public WithEvents CmdCancel As System.Windows.Forms.Button
    Public WithEvents lblMachiningID As System.Windows.Forms.Label
    Public WithEvents TxtMachiningID As System.Windows.Forms.TextBox
    Public WithEvents lblCavityId As System.Windows.Forms.Label
    Public WithEvents SFName As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCreateUnderCut))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frameShowPorts = New System.Windows.Forms.GroupBox()
        Me.CmbLinkedUnderCuts = New System.Windows.Forms.ComboBox()
        Me.LblPort = New System.Windows.Forms.Label()
        Me.LblLinkedUnderCut = New System.Windows.Forms.Label()
        Me.CmbPort = New System.Windows.Forms.ComboBox()
        Me.chkCavity = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CmdOK = New System.Windows.Forms.Button()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.lblMachiningID = New System.Windows.Forms.Label()
        Me.TxtMachiningID = New System.Windows.Forms.TextBox()
        Me.lblCavityId = New System.Windows.Forms.Label()
        Me.SFName = New System.Windows.Forms.TextBox()
        Me.GroupBoxMachInfo = New System.Windows.Forms.GroupBox()
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.LblOrientationDegree = New System.Windows.Forms.Label()
        Me.cmbRotationAngle = New System.Windows.Forms.ComboBox()
        Me.LblOrientation = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ElementHost1 = New System.Windows.Forms.Integration.ElementHost()
        Me.frameShowPorts.SuspendLayout()
        Me.GroupBoxMachInfo.SuspendLayout()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'frameShowPorts
        '
        Me.frameShowPorts.BackColor = System.Drawing.SystemColors.Control
        Me.frameShowPorts.Controls.Add(Me.CmbLinkedUnderCuts)
        Me.frameShowPorts.Controls.Add(Me.LblPort)
        Me.frameShowPorts.Controls.Add(Me.LblLinkedUnderCut)
        Me.frameShowPorts.Controls.Add(Me.CmbPort)
        Me.frameShowPorts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frameShowPorts.Location = New System.Drawing.Point(10, 8)
        Me.frameShowPorts.Name = "frameShowPorts"
        Me.frameShowPorts.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frameShowPorts.Size = New System.Drawing.Size(337, 83)
        Me.frameShowPorts.TabIndex = 2
        Me.frameShowPorts.TabStop = False
        Me.frameShowPorts.Text = "Select"
        '
        'CmbLinkedUnderCuts
        '
        Me.CmbLinkedUnderCuts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbLinkedUnderCuts.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmbLinkedUnderCuts.FormattingEnabled = True
        Me.CmbLinkedUnderCuts.Location = New System.Drawing.Point(105, 50)
        Me.CmbLinkedUnderCuts.Name = "CmbLinkedUnderCuts"
        Me.CmbLinkedUnderCuts.Size = New System.Drawing.Size(197, 21)
        Me.CmbLinkedUnderCuts.TabIndex = 4
        '
        'LblPort
        '
        Me.LblPort.AutoSize = True
        Me.LblPort.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LblPort.Location = New System.Drawing.Point(7, 22)
        Me.LblPort.Name = "LblPort"
        Me.LblPort.Size = New System.Drawing.Size(92, 13)
        Me.LblPort.TabIndex = 2
        Me.LblPort.Text = "Parent Cavity Port"
        '
        'LblLinkedUnderCut
        '
        Me.LblLinkedUnderCut.AutoSize = True
        Me.LblLinkedUnderCut.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LblLinkedUnderCut.Location = New System.Drawing.Point(8, 53)
        Me.LblLinkedUnderCut.Name = "LblLinkedUnderCut"
        Me.LblLinkedUnderCut.Size = New System.Drawing.Size(94, 13)
        Me.LblLinkedUnderCut.TabIndex = 3
        Me.LblLinkedUnderCut.Text = "Optional UnderCut"
        '
        'CmbPort
        '
        Me.CmbPort.FormattingEnabled = True
        Me.CmbPort.Location = New System.Drawing.Point(105, 19)
        Me.CmbPort.Name = "CmbPort"
        Me.CmbPort.Size = New System.Drawing.Size(41, 21)
        Me.CmbPort.TabIndex = 3
        '
        'chkCavity
        '
        Me.chkCavity.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkCavity.BackColor = System.Drawing.SystemColors.Control
        Me.chkCavity.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkCavity.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCavity.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkCavity.Image = CType(resources.GetObject("chkCavity.Image"), System.Drawing.Image)
        Me.chkCavity.Location = New System.Drawing.Point(9, 417)
        Me.chkCavity.Name = "chkCavity"
        Me.chkCavity.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkCavity.Size = New System.Drawing.Size(30, 30)
        Me.chkCavity.TabIndex = 0
        Me.chkCavity.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.chkCavity.UseVisualStyleBackColor = True
        Me.chkCavity.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(43, 427)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(36, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Cavity"
        Me.Label2.Visible = False
        '
        'CmdOK
        '
        Me.CmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.CmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdOK.Location = New System.Drawing.Point(495, 421)
        Me.CmdOK.Name = "CmdOK"
        Me.CmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdOK.Size = New System.Drawing.Size(75, 25)
        Me.CmdOK.TabIndex = 12
        Me.CmdOK.Text = "OK"
        Me.CmdOK.UseVisualStyleBackColor = True
        '
        'CmdCancel
        '
        Me.CmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.CmdCancel.CausesValidation = False
        Me.CmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdCancel.Location = New System.Drawing.Point(575, 421)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.CmdCancel.TabIndex = 13
        Me.CmdCancel.Text = "Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'lblMachiningID
        '
        Me.lblMachiningID.AutoSize = True
        Me.lblMachiningID.BackColor = System.Drawing.SystemColors.Control
        Me.lblMachiningID.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMachiningID.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblMachiningID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMachiningID.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMachiningID.Location = New System.Drawing.Point(8, 52)
        Me.lblMachiningID.Name = "lblMachiningID"
        Me.lblMachiningID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMachiningID.Size = New System.Drawing.Size(70, 13)
        Me.lblMachiningID.TabIndex = 10
        Me.lblMachiningID.Text = "Machining ID"
        '
        'TxtMachiningID
        '
        Me.TxtMachiningID.AcceptsReturn = True
        Me.TxtMachiningID.BackColor = System.Drawing.SystemColors.Window
        Me.TxtMachiningID.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtMachiningID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMachiningID.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtMachiningID.Location = New System.Drawing.Point(81, 49)
        Me.TxtMachiningID.MaxLength = 0
        Me.TxtMachiningID.Name = "TxtMachiningID"
        Me.TxtMachiningID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtMachiningID.Size = New System.Drawing.Size(98, 20)
        Me.TxtMachiningID.TabIndex = 11
        '
        'lblCavityId
        '
        Me.lblCavityId.AutoSize = True
        Me.lblCavityId.BackColor = System.Drawing.SystemColors.Control
        Me.lblCavityId.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCavityId.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblCavityId.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCavityId.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCavityId.Location = New System.Drawing.Point(8, 22)
        Me.lblCavityId.Name = "lblCavityId"
        Me.lblCavityId.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCavityId.Size = New System.Drawing.Size(66, 13)
        Me.lblCavityId.TabIndex = 6
        Me.lblCavityId.Text = "UnderCut ID"
        '
        'SFName
        '
        Me.SFName.AcceptsReturn = True
        Me.SFName.BackColor = System.Drawing.SystemColors.Window
        Me.SFName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.SFName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SFName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SFName.Location = New System.Drawing.Point(81, 19)
        Me.SFName.MaxLength = 0
        Me.SFName.Name = "SFName"
        Me.SFName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SFName.Size = New System.Drawing.Size(98, 20)
        Me.SFName.TabIndex = 7
        '
        'GroupBoxMachInfo
        '
        Me.GroupBoxMachInfo.Controls.Add(Me.DataGridView2)
        Me.GroupBoxMachInfo.Controls.Add(Me.DataGridView1)
        Me.GroupBoxMachInfo.Location = New System.Drawing.Point(10, 217)
        Me.GroupBoxMachInfo.Name = "GroupBoxMachInfo"
        Me.GroupBoxMachInfo.Size = New System.Drawing.Size(337, 192)
        Me.GroupBoxMachInfo.TabIndex = 14
        Me.GroupBoxMachInfo.TabStop = False
        Me.GroupBoxMachInfo.Text = "Machining Sequence "
        '
        'DataGridView2
        '
        Me.DataGridView2.AllowUserToAddRows = False
        Me.DataGridView2.AllowUserToDeleteRows = False
        Me.DataGridView2.AllowUserToOrderColumns = True
        Me.DataGridView2.AllowUserToResizeColumns = False
        Me.DataGridView2.AllowUserToResizeRows = False
        Me.DataGridView2.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DataGridView2.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.DataGridView2.BackgroundColor = System.Drawing.SystemColors.Control
        Me.DataGridView2.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView2.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView2.ColumnHeadersVisible = False
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.ControlLightLight
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView2.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView2.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridView2.Location = New System.Drawing.Point(10, 37)
        Me.DataGridView2.MultiSelect = False
        Me.DataGridView2.Name = "DataGridView2"
        Me.DataGridView2.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView2.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridView2.RowHeadersVisible = False
        Me.DataGridView2.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.DataGridView2.Size = New System.Drawing.Size(15, 142)
        Me.DataGridView2.TabIndex = 1
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DataGridView1.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.DataGridView1.BackgroundColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.Column4})
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.ControlLightLight
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridView1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridView1.EnableHeadersVisualStyles = False
        Me.DataGridView1.Location = New System.Drawing.Point(25, 19)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders
        Me.DataGridView1.RowTemplate.DefaultCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight
        Me.DataGridView1.RowTemplate.DefaultCellStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.DataGridView1.RowTemplate.Height = 45
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DataGridView1.Size = New System.Drawing.Size(301, 161)
        Me.DataGridView1.TabIndex = 0
        '
        'Column1
        '
        Me.Column1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column1.HeaderText = "Operation"
        Me.Column1.Name = "Column1"
        Me.Column1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Column2
        '
        Me.Column2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column2.HeaderText = "Diameter"
        Me.Column2.Name = "Column2"
        Me.Column2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Column3
        '
        Me.Column3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column3.HeaderText = "Depth"
        Me.Column3.Name = "Column3"
        Me.Column3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Column4
        '
        Me.Column4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column4.HeaderText = "Remarks"
        Me.Column4.Name = "Column4"
        Me.Column4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.LblOrientationDegree)
        Me.GroupBox3.Controls.Add(Me.cmbRotationAngle)
        Me.GroupBox3.Controls.Add(Me.LblOrientation)
        Me.GroupBox3.Controls.Add(Me.lblCavityId)
        Me.GroupBox3.Controls.Add(Me.SFName)
        Me.GroupBox3.Controls.Add(Me.lblMachiningID)
        Me.GroupBox3.Controls.Add(Me.TxtMachiningID)
        Me.GroupBox3.Location = New System.Drawing.Point(10, 98)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(337, 112)
        Me.GroupBox3.TabIndex = 15
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Undercut"
        '
        'LblOrientationDegree
        '
        Me.LblOrientationDegree.AutoSize = True
        Me.LblOrientationDegree.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LblOrientationDegree.Location = New System.Drawing.Point(135, 84)
        Me.LblOrientationDegree.Name = "LblOrientationDegree"
        Me.LblOrientationDegree.Size = New System.Drawing.Size(45, 13)
        Me.LblOrientationDegree.TabIndex = 14
        Me.LblOrientationDegree.Text = "degrees"
        '
        'cmbRotationAngle
        '
        Me.cmbRotationAngle.FormattingEnabled = True
        Me.cmbRotationAngle.Items.AddRange(New Object() {"0", "90", "180", "270"})
        Me.cmbRotationAngle.Location = New System.Drawing.Point(81, 79)
        Me.cmbRotationAngle.Name = "cmbRotationAngle"
        Me.cmbRotationAngle.Size = New System.Drawing.Size(51, 21)
        Me.cmbRotationAngle.TabIndex = 13
        Me.cmbRotationAngle.Text = "0"
        '
        'LblOrientation
        '
        Me.LblOrientation.AutoSize = True
        Me.LblOrientation.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LblOrientation.Location = New System.Drawing.Point(9, 83)
        Me.LblOrientation.Name = "LblOrientation"
        Me.LblOrientation.Size = New System.Drawing.Size(58, 13)
        Me.LblOrientation.TabIndex = 12
        Me.LblOrientation.Text = "Orientation"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ElementHost1)
        Me.GroupBox1.Location = New System.Drawing.Point(357, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(292, 401)
        Me.GroupBox1.TabIndex = 16
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Dimensions"
        '
        'ElementHost1
        '
        Me.ElementHost1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElementHost1.Location = New System.Drawing.Point(3, 16)
        Me.ElementHost1.Name = "ElementHost1"
        Me.ElementHost1.Size = New System.Drawing.Size(286, 382)
        Me.ElementHost1.TabIndex = 11
        Me.ElementHost1.Text = "ElementHost1"
        Me.ElementHost1.Child = Nothing
        '
        'frmCreateUnderCut
        '
        Me.AcceptButton = Me.CmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(659, 455)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.chkCavity)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GroupBoxMachInfo)
        Me.Controls.Add(Me.frameShowPorts)
        Me.Controls.Add(Me.CmdOK)
        Me.Controls.Add(Me.CmdCancel)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCreateUnderCut"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Insert UnderCut"
        Me.frameShowPorts.ResumeLayout(False)
        Me.frameShowPorts.PerformLayout()
        Me.GroupBoxMachInfo.ResumeLayout(False)
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblPort As System.Windows.Forms.Label
    Friend WithEvents CmbPort As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBoxMachInfo As System.Windows.Forms.GroupBox
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents CmbLinkedUnderCuts As System.Windows.Forms.ComboBox
    Friend WithEvents LblLinkedUnderCut As System.Windows.Forms.Label
    Friend WithEvents DataGridView2 As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents LblOrientation As System.Windows.Forms.Label
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LblOrientationDegree As System.Windows.Forms.Label
    Friend WithEvents cmbRotationAngle As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ElementHost1 As System.Windows.Forms.Integration.ElementHost
#End Region
End Class
