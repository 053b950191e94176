Partial Class FGenerateItem
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FGenerateItem))
        Me.CommandGenerateItem = New System.Windows.Forms.Button()
        Me.CommandCancel = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtCircuit = New System.Windows.Forms.TextBox()
        Me.TxtInstallation = New System.Windows.Forms.TextBox()
        Me.PanelISO = New System.Windows.Forms.Panel()
        Me.ChkIncludeChildISO = New System.Windows.Forms.CheckBox()
        Me.CmbMediumCode = New System.Windows.Forms.ComboBox()
        Me.GroupLine5 = New HyDrawControls.GroupLine()
        Me.LabelMediumCode = New System.Windows.Forms.Label()
        Me.PanelGen = New System.Windows.Forms.Panel()
        Me.ChkIncludeChild = New System.Windows.Forms.CheckBox()
        Me.ChkAssmblyID = New System.Windows.Forms.CheckBox()
        Me.GrpLineItemIDOp = New HyDrawControls.GroupLine()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtAssemblyID = New System.Windows.Forms.TextBox()
        Me.txtStartWith = New System.Windows.Forms.TextBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ChkUseCurntBalloonType = New System.Windows.Forms.CheckBox()
        Me.GrpLineCompBalloon = New HyDrawControls.GroupLine()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.HoseBalloonControl = New GallaNo.HeadingControl()
        Me.SubSystemBalloonCtrl = New GallaNo.HeadingControl()
        Me.AccessoryBalloonCtrl = New GallaNo.HeadingControl()
        Me.CompBalloonCtrl = New GallaNo.HeadingControl()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ChkHoses = New System.Windows.Forms.CheckBox()
        Me.chkComponents = New System.Windows.Forms.CheckBox()
        Me.GrpLineItemIncluded = New HyDrawControls.GroupLine()
        Me.chkSystemAccessories = New System.Windows.Forms.CheckBox()
        Me.chkCompAccessories = New System.Windows.Forms.CheckBox()
        Me.PanelISO.SuspendLayout()
        Me.PanelGen.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CommandGenerateItem
        '
        Me.CommandGenerateItem.AccessibleName = "CommandGenerateItem"
        Me.CommandGenerateItem.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CommandGenerateItem.BackColor = System.Drawing.SystemColors.Control
        Me.CommandGenerateItem.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandGenerateItem.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandGenerateItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandGenerateItem.Location = New System.Drawing.Point(327, 2)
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
        Me.CommandCancel.Location = New System.Drawing.Point(407, 2)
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
        Me.Label4.Location = New System.Drawing.Point(7, 69)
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
        Me.Label3.Location = New System.Drawing.Point(4, 25)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Installation code"
        '
        'TxtCircuit
        '
        Me.TxtCircuit.AccessibleName = "TxtCircuit"
        Me.TxtCircuit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtCircuit.Location = New System.Drawing.Point(10, 88)
        Me.TxtCircuit.Name = "TxtCircuit"
        Me.TxtCircuit.Size = New System.Drawing.Size(123, 20)
        Me.TxtCircuit.TabIndex = 9
        Me.TxtCircuit.Text = "1"
        '
        'TxtInstallation
        '
        Me.TxtInstallation.AccessibleName = "TxtInstallation"
        Me.TxtInstallation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtInstallation.Location = New System.Drawing.Point(10, 42)
        Me.TxtInstallation.Name = "TxtInstallation"
        Me.TxtInstallation.Size = New System.Drawing.Size(123, 20)
        Me.TxtInstallation.TabIndex = 9
        '
        'PanelISO
        '
        Me.PanelISO.AccessibleName = "PanelISO"
        Me.PanelISO.Controls.Add(Me.ChkIncludeChildISO)
        Me.PanelISO.Controls.Add(Me.CmbMediumCode)
        Me.PanelISO.Controls.Add(Me.GroupLine5)
        Me.PanelISO.Controls.Add(Me.LabelMediumCode)
        Me.PanelISO.Controls.Add(Me.Label4)
        Me.PanelISO.Controls.Add(Me.Label3)
        Me.PanelISO.Controls.Add(Me.TxtCircuit)
        Me.PanelISO.Controls.Add(Me.TxtInstallation)
        Me.PanelISO.Location = New System.Drawing.Point(10, 29)
        Me.PanelISO.Name = "PanelISO"
        Me.PanelISO.Size = New System.Drawing.Size(207, 185)
        Me.PanelISO.TabIndex = 14
        '
        'ChkIncludeChildISO
        '
        Me.ChkIncludeChildISO.AccessibleName = "ChkIncludeChildISO"
        Me.ChkIncludeChildISO.AutoSize = True
        Me.ChkIncludeChildISO.Checked = True
        Me.ChkIncludeChildISO.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkIncludeChildISO.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkIncludeChildISO.Location = New System.Drawing.Point(10, 162)
        Me.ChkIncludeChildISO.Name = "ChkIncludeChildISO"
        Me.ChkIncludeChildISO.Size = New System.Drawing.Size(113, 17)
        Me.ChkIncludeChildISO.TabIndex = 172
        Me.ChkIncludeChildISO.Text = "Include child items"
        Me.ChkIncludeChildISO.UseVisualStyleBackColor = True
        '
        'CmbMediumCode
        '
        Me.CmbMediumCode.AccessibleName = "CmbMediumCode"
        Me.CmbMediumCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbMediumCode.FormattingEnabled = True
        Me.CmbMediumCode.Location = New System.Drawing.Point(10, 132)
        Me.CmbMediumCode.Name = "CmbMediumCode"
        Me.CmbMediumCode.Size = New System.Drawing.Size(197, 21)
        Me.CmbMediumCode.TabIndex = 18
        '
        'GroupLine5
        '
        Me.GroupLine5.AccessibleName = "GroupLine5"
        Me.GroupLine5.Caption = "Item ID options"
        Me.GroupLine5.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine5.Location = New System.Drawing.Point(7, 5)
        Me.GroupLine5.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine5.Name = "GroupLine5"
        Me.GroupLine5.Size = New System.Drawing.Size(190, 19)
        Me.GroupLine5.TabIndex = 19
        Me.GroupLine5.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'LabelMediumCode
        '
        Me.LabelMediumCode.AccessibleName = "LabelMediumCode"
        Me.LabelMediumCode.AutoSize = True
        Me.LabelMediumCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMediumCode.Location = New System.Drawing.Point(7, 116)
        Me.LabelMediumCode.Name = "LabelMediumCode"
        Me.LabelMediumCode.Size = New System.Drawing.Size(71, 13)
        Me.LabelMediumCode.TabIndex = 16
        Me.LabelMediumCode.Text = "Medium code"
        '
        'PanelGen
        '
        Me.PanelGen.AccessibleName = "PanelGen"
        Me.PanelGen.Controls.Add(Me.ChkIncludeChild)
        Me.PanelGen.Controls.Add(Me.ChkAssmblyID)
        Me.PanelGen.Controls.Add(Me.GrpLineItemIDOp)
        Me.PanelGen.Controls.Add(Me.Label8)
        Me.PanelGen.Controls.Add(Me.Label7)
        Me.PanelGen.Controls.Add(Me.txtAssemblyID)
        Me.PanelGen.Controls.Add(Me.txtStartWith)
        Me.PanelGen.Location = New System.Drawing.Point(242, 211)
        Me.PanelGen.Name = "PanelGen"
        Me.PanelGen.Size = New System.Drawing.Size(211, 153)
        Me.PanelGen.TabIndex = 17
        '
        'ChkIncludeChild
        '
        Me.ChkIncludeChild.AccessibleName = "ChkIncludeChild"
        Me.ChkIncludeChild.Checked = True
        Me.ChkIncludeChild.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkIncludeChild.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkIncludeChild.Location = New System.Drawing.Point(10, 135)
        Me.ChkIncludeChild.Name = "ChkIncludeChild"
        Me.ChkIncludeChild.Size = New System.Drawing.Size(155, 20)
        Me.ChkIncludeChild.TabIndex = 171
        Me.ChkIncludeChild.Text = "Include child items"
        Me.ChkIncludeChild.UseVisualStyleBackColor = True
        '
        'ChkAssmblyID
        '
        Me.ChkAssmblyID.AccessibleName = "ChkAssmblyID"
        Me.ChkAssmblyID.AutoSize = True
        Me.ChkAssmblyID.Location = New System.Drawing.Point(10, 116)
        Me.ChkAssmblyID.Name = "ChkAssmblyID"
        Me.ChkAssmblyID.Size = New System.Drawing.Size(153, 17)
        Me.ChkAssmblyID.TabIndex = 19
        Me.ChkAssmblyID.Text = "Reassign only Assembly ID"
        Me.ChkAssmblyID.UseVisualStyleBackColor = True
        '
        'GrpLineItemIDOp
        '
        Me.GrpLineItemIDOp.AccessibleName = "GrpLineItemIDOp"
        Me.GrpLineItemIDOp.Caption = "Item ID options"
        Me.GrpLineItemIDOp.LineColor = System.Drawing.Color.DarkGray
        Me.GrpLineItemIDOp.Location = New System.Drawing.Point(7, 5)
        Me.GrpLineItemIDOp.Margin = New System.Windows.Forms.Padding(0)
        Me.GrpLineItemIDOp.Name = "GrpLineItemIDOp"
        Me.GrpLineItemIDOp.Size = New System.Drawing.Size(190, 19)
        Me.GrpLineItemIDOp.TabIndex = 17
        Me.GrpLineItemIDOp.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Label8
        '
        Me.Label8.AccessibleName = "Label8"
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(7, 69)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label8.Size = New System.Drawing.Size(65, 13)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Assembly ID"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.AccessibleName = "Label7"
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(6, 25)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label7.Size = New System.Drawing.Size(91, 13)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Item ID starts with"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAssemblyID
        '
        Me.txtAssemblyID.AccessibleName = "txtAssemblyID"
        Me.txtAssemblyID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAssemblyID.Location = New System.Drawing.Point(10, 88)
        Me.txtAssemblyID.Name = "txtAssemblyID"
        Me.txtAssemblyID.Size = New System.Drawing.Size(112, 20)
        Me.txtAssemblyID.TabIndex = 9
        '
        'txtStartWith
        '
        Me.txtStartWith.AccessibleName = "txtStartWith"
        Me.txtStartWith.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStartWith.Location = New System.Drawing.Point(10, 42)
        Me.txtStartWith.Name = "txtStartWith"
        Me.txtStartWith.Size = New System.Drawing.Size(112, 20)
        Me.txtStartWith.TabIndex = 9
        Me.txtStartWith.Text = "1"
        '
        'Panel3
        '
        Me.Panel3.AccessibleName = "Panel3"
        Me.Panel3.Controls.Add(Me.lblStatus)
        Me.Panel3.Controls.Add(Me.CommandCancel)
        Me.Panel3.Controls.Add(Me.CommandGenerateItem)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 593)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(491, 36)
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
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "up.ico")
        Me.ImageList1.Images.SetKeyName(1, "down.ico")
        Me.ImageList1.Images.SetKeyName(2, "collapse.ico")
        Me.ImageList1.Images.SetKeyName(3, "expand.ico")
        Me.ImageList1.Images.SetKeyName(4, "CloseButton.png")
        '
        'ChkUseCurntBalloonType
        '
        Me.ChkUseCurntBalloonType.AccessibleName = "ChkUseCurntBalloonType"
        Me.ChkUseCurntBalloonType.Checked = True
        Me.ChkUseCurntBalloonType.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkUseCurntBalloonType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkUseCurntBalloonType.Location = New System.Drawing.Point(223, 25)
        Me.ChkUseCurntBalloonType.Name = "ChkUseCurntBalloonType"
        Me.ChkUseCurntBalloonType.Size = New System.Drawing.Size(172, 20)
        Me.ChkUseCurntBalloonType.TabIndex = 26
        Me.ChkUseCurntBalloonType.Text = "Use current balloon type"
        Me.ChkUseCurntBalloonType.UseVisualStyleBackColor = True
        '
        'GrpLineCompBalloon
        '
        Me.GrpLineCompBalloon.AccessibleName = "GrpLineCompBalloon"
        Me.GrpLineCompBalloon.Caption = "Balloon type"
        Me.GrpLineCompBalloon.LineColor = System.Drawing.Color.DarkGray
        Me.GrpLineCompBalloon.Location = New System.Drawing.Point(220, 5)
        Me.GrpLineCompBalloon.Margin = New System.Windows.Forms.Padding(0)
        Me.GrpLineCompBalloon.Name = "GrpLineCompBalloon"
        Me.GrpLineCompBalloon.Size = New System.Drawing.Size(177, 19)
        Me.GrpLineCompBalloon.TabIndex = 39
        Me.GrpLineCompBalloon.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Label2
        '
        Me.Label2.AccessibleName = "Label2"
        Me.Label2.AutoSize = True
        Me.Label2.Enabled = False
        Me.Label2.Location = New System.Drawing.Point(221, 49)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 13)
        Me.Label2.TabIndex = 181
        Me.Label2.Text = "Component"
        '
        'Label5
        '
        Me.Label5.AccessibleName = "Label5"
        Me.Label5.AutoSize = True
        Me.Label5.Enabled = False
        Me.Label5.Location = New System.Drawing.Point(342, 49)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 13)
        Me.Label5.TabIndex = 182
        Me.Label5.Text = "Accessory"
        '
        'HoseBalloonControl
        '
        Me.HoseBalloonControl.AccessibleName = "HoseBalloonControl"
        Me.HoseBalloonControl.AutoSize = True
        Me.HoseBalloonControl.BackColor = System.Drawing.Color.Transparent
        Me.HoseBalloonControl.Enabled = False
        Me.HoseBalloonControl.Location = New System.Drawing.Point(343, 135)
        Me.HoseBalloonControl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.HoseBalloonControl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.HoseBalloonControl.Name = "HoseBalloonControl"
        Me.HoseBalloonControl.Size = New System.Drawing.Size(50, 45)
        Me.HoseBalloonControl.TabIndex = 21
        '
        'SubSystemBalloonCtrl
        '
        Me.SubSystemBalloonCtrl.AccessibleName = "SubSystemBalloonCtrl"
        Me.SubSystemBalloonCtrl.AutoSize = True
        Me.SubSystemBalloonCtrl.BackColor = System.Drawing.Color.Transparent
        Me.SubSystemBalloonCtrl.Enabled = False
        Me.SubSystemBalloonCtrl.Location = New System.Drawing.Point(222, 135)
        Me.SubSystemBalloonCtrl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.SubSystemBalloonCtrl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.SubSystemBalloonCtrl.Name = "SubSystemBalloonCtrl"
        Me.SubSystemBalloonCtrl.Size = New System.Drawing.Size(50, 45)
        Me.SubSystemBalloonCtrl.TabIndex = 21
        '
        'AccessoryBalloonCtrl
        '
        Me.AccessoryBalloonCtrl.AccessibleName = "AccessoryBalloonCtrl"
        Me.AccessoryBalloonCtrl.AutoSize = True
        Me.AccessoryBalloonCtrl.BackColor = System.Drawing.Color.Transparent
        Me.AccessoryBalloonCtrl.Enabled = False
        Me.AccessoryBalloonCtrl.Location = New System.Drawing.Point(343, 66)
        Me.AccessoryBalloonCtrl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.AccessoryBalloonCtrl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.AccessoryBalloonCtrl.Name = "AccessoryBalloonCtrl"
        Me.AccessoryBalloonCtrl.Size = New System.Drawing.Size(50, 45)
        Me.AccessoryBalloonCtrl.TabIndex = 22
        '
        'CompBalloonCtrl
        '
        Me.CompBalloonCtrl.AccessibleName = "CompBalloonCtrl"
        Me.CompBalloonCtrl.AutoSize = True
        Me.CompBalloonCtrl.BackColor = System.Drawing.Color.Transparent
        Me.CompBalloonCtrl.Enabled = False
        Me.CompBalloonCtrl.Location = New System.Drawing.Point(222, 66)
        Me.CompBalloonCtrl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.CompBalloonCtrl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.CompBalloonCtrl.Name = "CompBalloonCtrl"
        Me.CompBalloonCtrl.Size = New System.Drawing.Size(50, 45)
        Me.CompBalloonCtrl.TabIndex = 20
        '
        'Label6
        '
        Me.Label6.AccessibleName = "Label6"
        Me.Label6.AutoSize = True
        Me.Label6.Enabled = False
        Me.Label6.Location = New System.Drawing.Point(221, 118)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(61, 13)
        Me.Label6.TabIndex = 183
        Me.Label6.Text = "Sub system"
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        Me.Label1.AutoSize = True
        Me.Label1.Enabled = False
        Me.Label1.Location = New System.Drawing.Point(341, 118)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 13)
        Me.Label1.TabIndex = 183
        Me.Label1.Text = "Hose"
        '
        'Panel1
        '
        Me.Panel1.AccessibleName = "Panel1"
        Me.Panel1.Controls.Add(Me.ChkHoses)
        Me.Panel1.Controls.Add(Me.chkComponents)
        Me.Panel1.Controls.Add(Me.GrpLineItemIncluded)
        Me.Panel1.Controls.Add(Me.chkSystemAccessories)
        Me.Panel1.Controls.Add(Me.chkCompAccessories)
        Me.Panel1.Location = New System.Drawing.Point(2, 328)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(209, 104)
        Me.Panel1.TabIndex = 19
        '
        'ChkHoses
        '
        Me.ChkHoses.AccessibleName = "ChkHoses"
        Me.ChkHoses.AutoSize = True
        Me.ChkHoses.Checked = True
        Me.ChkHoses.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkHoses.Location = New System.Drawing.Point(10, 79)
        Me.ChkHoses.Name = "ChkHoses"
        Me.ChkHoses.Size = New System.Drawing.Size(56, 17)
        Me.ChkHoses.TabIndex = 3
        Me.ChkHoses.Text = "Hoses"
        Me.ChkHoses.UseVisualStyleBackColor = True
        '
        'chkComponents
        '
        Me.chkComponents.AccessibleName = "chkComponents"
        Me.chkComponents.AutoSize = True
        Me.chkComponents.Checked = True
        Me.chkComponents.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkComponents.Location = New System.Drawing.Point(10, 19)
        Me.chkComponents.Name = "chkComponents"
        Me.chkComponents.Size = New System.Drawing.Size(155, 17)
        Me.chkComponents.TabIndex = 0
        Me.chkComponents.Text = "Sub systems && components"
        Me.chkComponents.UseVisualStyleBackColor = True
        '
        'GrpLineItemIncluded
        '
        Me.GrpLineItemIncluded.AccessibleName = "GrpLineItemIncluded"
        Me.GrpLineItemIncluded.Caption = "Items included"
        Me.GrpLineItemIncluded.LineColor = System.Drawing.Color.DarkGray
        Me.GrpLineItemIncluded.Location = New System.Drawing.Point(7, 0)
        Me.GrpLineItemIncluded.Margin = New System.Windows.Forms.Padding(0)
        Me.GrpLineItemIncluded.Name = "GrpLineItemIncluded"
        Me.GrpLineItemIncluded.Size = New System.Drawing.Size(190, 19)
        Me.GrpLineItemIncluded.TabIndex = 18
        Me.GrpLineItemIncluded.TabStop = False
        Me.GrpLineItemIncluded.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'chkSystemAccessories
        '
        Me.chkSystemAccessories.AccessibleName = "chkSystemAccessories"
        Me.chkSystemAccessories.AutoSize = True
        Me.chkSystemAccessories.Location = New System.Drawing.Point(10, 59)
        Me.chkSystemAccessories.Name = "chkSystemAccessories"
        Me.chkSystemAccessories.Size = New System.Drawing.Size(119, 17)
        Me.chkSystemAccessories.TabIndex = 2
        Me.chkSystemAccessories.Text = "System accessories"
        Me.chkSystemAccessories.UseVisualStyleBackColor = True
        '
        'chkCompAccessories
        '
        Me.chkCompAccessories.AccessibleName = "chkCompAccessories"
        Me.chkCompAccessories.AutoSize = True
        Me.chkCompAccessories.Checked = True
        Me.chkCompAccessories.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCompAccessories.Location = New System.Drawing.Point(10, 39)
        Me.chkCompAccessories.Name = "chkCompAccessories"
        Me.chkCompAccessories.Size = New System.Drawing.Size(83, 17)
        Me.chkCompAccessories.TabIndex = 1
        Me.chkCompAccessories.Text = "Accessories"
        Me.chkCompAccessories.UseVisualStyleBackColor = True
        '
        'FGenerateItem
        '
        Me.AcceptButton = Me.CommandGenerateItem
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.CommandCancel
        Me.ClientSize = New System.Drawing.Size(491, 629)
        Me.Controls.Add(Me.PanelGen)
        Me.Controls.Add(Me.PanelISO)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.CompBalloonCtrl)
        Me.Controls.Add(Me.GrpLineCompBalloon)
        Me.Controls.Add(Me.AccessoryBalloonCtrl)
        Me.Controls.Add(Me.ChkUseCurntBalloonType)
        Me.Controls.Add(Me.SubSystemBalloonCtrl)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.HoseBalloonControl)
        Me.Controls.Add(Me.Label5)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(1, 58)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FGenerateItem"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Reassign Item ID"
        Me.PanelISO.ResumeLayout(False)
        Me.PanelISO.PerformLayout()
        Me.PanelGen.ResumeLayout(False)
        Me.PanelGen.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxtInstallation As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtCircuit As System.Windows.Forms.TextBox
End Class
