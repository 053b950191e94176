Partial Class frmCreateSlot
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCreateSlot))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.CmdOK = New System.Windows.Forms.Button()
        Me.CmdExpend = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ChkConsCavity = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextSFName = New System.Windows.Forms.TextBox()
        Me.FrRotation = New System.Windows.Forms.GroupBox()
        Me.PictureR90 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Option0 = New System.Windows.Forms.RadioButton()
        Me.Option90 = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LstBoxSlots = New System.Windows.Forms.ListBox()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.TxtSlDia = New System.Windows.Forms.TextBox()
        Me.TxtSlwidth = New System.Windows.Forms.TextBox()
        Me.PictureR0 = New System.Windows.Forms.PictureBox()
        Me.TxtSlDepth = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.grpConnectSlotTo = New System.Windows.Forms.GroupBox()
        Me.ComboConnectingCavity1Port = New System.Windows.Forms.ComboBox()
        Me.LblPort = New System.Windows.Forms.Label()
        Me.ChkConnecSlotTo = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.frameShowPorts = New System.Windows.Forms.GroupBox()
        Me.chkCavity = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtMachiningID = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.GroupBoxMachInfo = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Command1 = New System.Windows.Forms.Button()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.FrRotation.SuspendLayout()
        CType(Me.PictureR90, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.Frame1.SuspendLayout()
        CType(Me.PictureR0, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpConnectSlotTo.SuspendLayout()
        Me.frameShowPorts.SuspendLayout()
        Me.GroupBoxMachInfo.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        Me.CmdCancel.Location = New System.Drawing.Point(229, 324)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.CmdCancel.TabIndex = 9
        Me.CmdCancel.Text = "Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'CmdOK
        '
        Me.CmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.CmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdOK.Location = New System.Drawing.Point(149, 324)
        Me.CmdOK.Name = "CmdOK"
        Me.CmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdOK.Size = New System.Drawing.Size(75, 25)
        Me.CmdOK.TabIndex = 8
        Me.CmdOK.Text = "OK"
        Me.CmdOK.UseVisualStyleBackColor = True
        '
        'CmdExpend
        '
        Me.CmdExpend.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdExpend.Location = New System.Drawing.Point(309, 324)
        Me.CmdExpend.Name = "CmdExpend"
        Me.CmdExpend.Size = New System.Drawing.Size(30, 25)
        Me.CmdExpend.TabIndex = 14
        Me.CmdExpend.Text = ">>"
        Me.CmdExpend.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Location = New System.Drawing.Point(2, 4)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.FrRotation)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Frame1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.grpConnectSlotTo)
        Me.SplitContainer1.Panel1.Controls.Add(Me.frameShowPorts)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TxtMachiningID)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label11)
        Me.SplitContainer1.Panel2.Controls.Add(Me.GroupBoxMachInfo)
        Me.SplitContainer1.Size = New System.Drawing.Size(695, 317)
        Me.SplitContainer1.SplitterDistance = 340
        Me.SplitContainer1.TabIndex = 14
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.ChkConsCavity)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.TextSFName)
        Me.GroupBox2.Location = New System.Drawing.Point(186, 258)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(150, 50)
        Me.GroupBox2.TabIndex = 10
        Me.GroupBox2.TabStop = False
        '
        'ChkConsCavity
        '
        Me.ChkConsCavity.AutoSize = True
        Me.ChkConsCavity.Checked = True
        Me.ChkConsCavity.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkConsCavity.Location = New System.Drawing.Point(7, 72)
        Me.ChkConsCavity.Name = "ChkConsCavity"
        Me.ChkConsCavity.Size = New System.Drawing.Size(113, 17)
        Me.ChkConsCavity.TabIndex = 9
        Me.ChkConsCavity.Text = "Constrain to cavity"
        Me.ChkConsCavity.UseVisualStyleBackColor = True
        Me.ChkConsCavity.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(8, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(37, 14)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Slot ID"
        '
        'TextSFName
        '
        Me.TextSFName.AcceptsReturn = True
        Me.TextSFName.BackColor = System.Drawing.SystemColors.Window
        Me.TextSFName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextSFName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextSFName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextSFName.Location = New System.Drawing.Point(48, 17)
        Me.TextSFName.MaxLength = 0
        Me.TextSFName.Name = "TextSFName"
        Me.TextSFName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextSFName.Size = New System.Drawing.Size(86, 21)
        Me.TextSFName.TabIndex = 5
        '
        'FrRotation
        '
        Me.FrRotation.BackColor = System.Drawing.SystemColors.Control
        Me.FrRotation.Controls.Add(Me.PictureR90)
        Me.FrRotation.Controls.Add(Me.PictureBox1)
        Me.FrRotation.Controls.Add(Me.Option0)
        Me.FrRotation.Controls.Add(Me.Option90)
        Me.FrRotation.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrRotation.Location = New System.Drawing.Point(186, 136)
        Me.FrRotation.Name = "FrRotation"
        Me.FrRotation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrRotation.Size = New System.Drawing.Size(150, 119)
        Me.FrRotation.TabIndex = 7
        Me.FrRotation.TabStop = False
        Me.FrRotation.Text = "Orientation"
        '
        'PictureR90
        '
        Me.PictureR90.BackgroundImage = My.Resources.Resources.SlotPictureR90_
        Me.PictureR90.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureR90.Location = New System.Drawing.Point(39, 19)
        Me.PictureR90.Name = "PictureR90"
        Me.PictureR90.Size = New System.Drawing.Size(66, 66)
        Me.PictureR90.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureR90.TabIndex = 0
        Me.PictureR90.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.SlotPictureR0_
        Me.PictureBox1.Location = New System.Drawing.Point(39, 19)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(66, 66)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'Option0
        '
        Me.Option0.AutoSize = True
        Me.Option0.BackColor = System.Drawing.SystemColors.Control
        Me.Option0.Checked = True
        Me.Option0.Cursor = System.Windows.Forms.Cursors.Default
        Me.Option0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Option0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Option0.Location = New System.Drawing.Point(119, 46)
        Me.Option0.Name = "Option0"
        Me.Option0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Option0.Size = New System.Drawing.Size(14, 13)
        Me.Option0.TabIndex = 0
        Me.Option0.TabStop = True
        Me.Option0.UseVisualStyleBackColor = False
        '
        'Option90
        '
        Me.Option90.AutoSize = True
        Me.Option90.BackColor = System.Drawing.SystemColors.Control
        Me.Option90.CausesValidation = False
        Me.Option90.Cursor = System.Windows.Forms.Cursors.Default
        Me.Option90.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Option90.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Option90.Location = New System.Drawing.Point(65, 94)
        Me.Option90.Name = "Option90"
        Me.Option90.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Option90.Size = New System.Drawing.Size(14, 13)
        Me.Option90.TabIndex = 1
        Me.Option90.TabStop = True
        Me.Option90.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Controls.Add(Me.LstBoxSlots)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(186, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBox1.Size = New System.Drawing.Size(150, 126)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Slots In Library"
        '
        'LstBoxSlots
        '
        Me.LstBoxSlots.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LstBoxSlots.FormattingEnabled = True
        Me.LstBoxSlots.Items.AddRange(New Object() {"No Slots in Library"})
        Me.LstBoxSlots.Location = New System.Drawing.Point(10, 19)
        Me.LstBoxSlots.Name = "LstBoxSlots"
        Me.LstBoxSlots.Size = New System.Drawing.Size(129, 95)
        Me.LstBoxSlots.TabIndex = 0
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.TxtSlDia)
        Me.Frame1.Controls.Add(Me.TxtSlwidth)
        Me.Frame1.Controls.Add(Me.PictureR0)
        Me.Frame1.Controls.Add(Me.TxtSlDepth)
        Me.Frame1.Controls.Add(Me.Label1)
        Me.Frame1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(8, 134)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(168, 155)
        Me.Frame1.TabIndex = 12
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Dimensions"
        '
        'TxtSlDia
        '
        Me.TxtSlDia.AcceptsReturn = True
        Me.TxtSlDia.BackColor = System.Drawing.SystemColors.Window
        Me.TxtSlDia.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtSlDia.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtSlDia.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtSlDia.Location = New System.Drawing.Point(113, 59)
        Me.TxtSlDia.MaxLength = 10
        Me.TxtSlDia.Name = "TxtSlDia"
        Me.TxtSlDia.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtSlDia.Size = New System.Drawing.Size(45, 21)
        Me.TxtSlDia.TabIndex = 0
        '
        'TxtSlwidth
        '
        Me.TxtSlwidth.AcceptsReturn = True
        Me.TxtSlwidth.BackColor = System.Drawing.SystemColors.Window
        Me.TxtSlwidth.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtSlwidth.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtSlwidth.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtSlwidth.Location = New System.Drawing.Point(39, 22)
        Me.TxtSlwidth.MaxLength = 10
        Me.TxtSlwidth.Name = "TxtSlwidth"
        Me.TxtSlwidth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtSlwidth.Size = New System.Drawing.Size(45, 21)
        Me.TxtSlwidth.TabIndex = 1
        '
        'PictureR0
        '
        Me.PictureR0.Image = My.Resources.Resources.slot2
        Me.PictureR0.Location = New System.Drawing.Point(2, 13)
        Me.PictureR0.Name = "PictureR0"
        Me.PictureR0.Size = New System.Drawing.Size(163, 102)
        Me.PictureR0.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureR0.TabIndex = 5
        Me.PictureR0.TabStop = False
        '
        'TxtSlDepth
        '
        Me.TxtSlDepth.AcceptsReturn = True
        Me.TxtSlDepth.BackColor = System.Drawing.SystemColors.Window
        Me.TxtSlDepth.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtSlDepth.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtSlDepth.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtSlDepth.Location = New System.Drawing.Point(46, 122)
        Me.TxtSlDepth.MaxLength = 0
        Me.TxtSlDepth.Name = "TxtSlDepth"
        Me.TxtSlDepth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtSlDepth.Size = New System.Drawing.Size(45, 21)
        Me.TxtSlDepth.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(7, 126)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(36, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Depth"
        '
        'grpConnectSlotTo
        '
        Me.grpConnectSlotTo.BackColor = System.Drawing.SystemColors.Control
        Me.grpConnectSlotTo.Controls.Add(Me.ComboConnectingCavity1Port)
        Me.grpConnectSlotTo.Controls.Add(Me.LblPort)
        Me.grpConnectSlotTo.Controls.Add(Me.ChkConnecSlotTo)
        Me.grpConnectSlotTo.Controls.Add(Me.Label3)
        Me.grpConnectSlotTo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpConnectSlotTo.Location = New System.Drawing.Point(8, 70)
        Me.grpConnectSlotTo.Name = "grpConnectSlotTo"
        Me.grpConnectSlotTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.grpConnectSlotTo.Size = New System.Drawing.Size(168, 57)
        Me.grpConnectSlotTo.TabIndex = 11
        Me.grpConnectSlotTo.TabStop = False
        Me.grpConnectSlotTo.Text = "Connect Slot to"
        '
        'ComboConnectingCavity1Port
        '
        Me.ComboConnectingCavity1Port.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboConnectingCavity1Port.FormattingEnabled = True
        Me.ComboConnectingCavity1Port.Location = New System.Drawing.Point(116, 21)
        Me.ComboConnectingCavity1Port.Name = "ComboConnectingCavity1Port"
        Me.ComboConnectingCavity1Port.Size = New System.Drawing.Size(41, 21)
        Me.ComboConnectingCavity1Port.TabIndex = 7
        '
        'LblPort
        '
        Me.LblPort.AutoSize = True
        Me.LblPort.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LblPort.Location = New System.Drawing.Point(87, 25)
        Me.LblPort.Name = "LblPort"
        Me.LblPort.Size = New System.Drawing.Size(26, 13)
        Me.LblPort.TabIndex = 6
        Me.LblPort.Text = "Port"
        '
        'ChkConnecSlotTo
        '
        Me.ChkConnecSlotTo.Appearance = System.Windows.Forms.Appearance.Button
        Me.ChkConnecSlotTo.BackColor = System.Drawing.SystemColors.Control
        Me.ChkConnecSlotTo.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkConnecSlotTo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkConnecSlotTo.Image = CType(resources.GetObject("ChkConnecSlotTo.Image"), System.Drawing.Image)
        Me.ChkConnecSlotTo.Location = New System.Drawing.Point(9, 18)
        Me.ChkConnecSlotTo.Name = "ChkConnecSlotTo"
        Me.ChkConnecSlotTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkConnecSlotTo.Size = New System.Drawing.Size(28, 28)
        Me.ChkConnecSlotTo.TabIndex = 0
        Me.ChkConnecSlotTo.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ChkConnecSlotTo.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(41, 25)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(36, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Cavity"
        '
        'frameShowPorts
        '
        Me.frameShowPorts.BackColor = System.Drawing.SystemColors.Control
        Me.frameShowPorts.Controls.Add(Me.chkCavity)
        Me.frameShowPorts.Controls.Add(Me.Label2)
        Me.frameShowPorts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frameShowPorts.Location = New System.Drawing.Point(8, 4)
        Me.frameShowPorts.Name = "frameShowPorts"
        Me.frameShowPorts.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frameShowPorts.Size = New System.Drawing.Size(168, 59)
        Me.frameShowPorts.TabIndex = 6
        Me.frameShowPorts.TabStop = False
        Me.frameShowPorts.Text = "Select"
        '
        'chkCavity
        '
        Me.chkCavity.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkCavity.BackColor = System.Drawing.SystemColors.Control
        Me.chkCavity.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkCavity.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCavity.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkCavity.Image = CType(resources.GetObject("chkCavity.Image"), System.Drawing.Image)
        Me.chkCavity.Location = New System.Drawing.Point(9, 18)
        Me.chkCavity.Name = "chkCavity"
        Me.chkCavity.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkCavity.Size = New System.Drawing.Size(30, 30)
        Me.chkCavity.TabIndex = 0
        Me.chkCavity.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.chkCavity.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(43, 26)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(36, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Cavity"
        '
        'TxtMachiningID
        '
        Me.TxtMachiningID.AcceptsReturn = True
        Me.TxtMachiningID.BackColor = System.Drawing.SystemColors.Window
        Me.TxtMachiningID.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtMachiningID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMachiningID.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtMachiningID.Location = New System.Drawing.Point(69, 204)
        Me.TxtMachiningID.MaxLength = 0
        Me.TxtMachiningID.Name = "TxtMachiningID"
        Me.TxtMachiningID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtMachiningID.Size = New System.Drawing.Size(63, 20)
        Me.TxtMachiningID.TabIndex = 5
        Me.TxtMachiningID.Visible = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.SystemColors.Control
        Me.Label11.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label11.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(1, 206)
        Me.Label11.Name = "Label11"
        Me.Label11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label11.Size = New System.Drawing.Size(67, 14)
        Me.Label11.TabIndex = 3
        Me.Label11.Text = "Machining ID"
        Me.Label11.Visible = False
        '
        'GroupBoxMachInfo
        '
        Me.GroupBoxMachInfo.Controls.Add(Me.Panel1)
        Me.GroupBoxMachInfo.Location = New System.Drawing.Point(2, 4)
        Me.GroupBoxMachInfo.Name = "GroupBoxMachInfo"
        Me.GroupBoxMachInfo.Size = New System.Drawing.Size(325, 191)
        Me.GroupBoxMachInfo.TabIndex = 0
        Me.GroupBoxMachInfo.TabStop = False
        Me.GroupBoxMachInfo.Text = "Machining Sequence "
        '
        'Panel1
        '
        Me.Panel1.AutoSize = True
        Me.Panel1.Controls.Add(Me.DataGridView2)
        Me.Panel1.Controls.Add(Me.DataGridView1)
        Me.Panel1.Location = New System.Drawing.Point(1, 16)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(316, 166)
        Me.Panel1.TabIndex = 2
        '
        'DataGridView2
        '
        Me.DataGridView2.AllowUserToAddRows = False
        Me.DataGridView2.AllowUserToDeleteRows = False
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
        Me.DataGridView2.Location = New System.Drawing.Point(9, 21)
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
        Me.DataGridView2.Size = New System.Drawing.Size(17, 142)
        Me.DataGridView2.TabIndex = 2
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
        Me.DataGridView1.Location = New System.Drawing.Point(26, 3)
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
        Me.DataGridView1.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DataGridView1.Size = New System.Drawing.Size(287, 160)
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
        'Command1
        '
        Me.Command1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Command1.Image = CType(resources.GetObject("Command1.Image"), System.Drawing.Image)
        Me.Command1.Location = New System.Drawing.Point(9, 324)
        Me.Command1.Name = "Command1"
        Me.Command1.Size = New System.Drawing.Size(75, 25)
        Me.Command1.TabIndex = 13
        Me.Command1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Command1.UseVisualStyleBackColor = True
        Me.Command1.Visible = False
        '
        'frmCreateSlot
        '
        Me.AcceptButton = Me.CmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(348, 358)
        Me.Controls.Add(Me.Command1)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.CmdExpend)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.CmdOK)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 15)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCreateSlot"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Insert Slot"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.FrRotation.ResumeLayout(False)
        Me.FrRotation.PerformLayout()
        CType(Me.PictureR90, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        CType(Me.PictureR0, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpConnectSlotTo.ResumeLayout(False)
        Me.grpConnectSlotTo.PerformLayout()
        Me.frameShowPorts.ResumeLayout(False)
        Me.frameShowPorts.PerformLayout()
        Me.GroupBoxMachInfo.ResumeLayout(False)
        Me.GroupBoxMachInfo.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
