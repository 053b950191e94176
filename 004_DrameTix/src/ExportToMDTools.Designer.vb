Partial Class ExportToMDTools
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.TabControlEX1 = New Dotnetrix.Controls.TabControlEX()
        Me.TabPageDesign = New Dotnetrix.Controls.TabPageEX()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtMDToolsPath = New System.Windows.Forms.TextBox()
        Me.BtnBrowse = New System.Windows.Forms.Button()
        Me.TabPageGeometry = New Dotnetrix.Controls.TabPageEX()
        Me.SplitContainerGeometry = New System.Windows.Forms.SplitContainer()
        Me.SplitContainerComp = New System.Windows.Forms.SplitContainer()
        Me.DataGridComponents = New System.Windows.Forms.DataGridView()
        Me.NetName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ModelFamily = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Item = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CompOutline = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IsAvailable = New System.Windows.Forms.DataGridViewImageColumn()
        Me.Status = New System.Windows.Forms.DataGridViewImageColumn()
        Me.AsgnCompCavityBtn = New System.Windows.Forms.Button()
        Me.ComponentOutBtn = New System.Windows.Forms.Button()
        Me.SplitContainerPortNOrifice = New System.Windows.Forms.SplitContainer()
        Me.SplitContainerPort = New System.Windows.Forms.SplitContainer()
        Me.DataGridPorts = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CompOutline1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PortIsAvailable = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewImageColumn1 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.AsgnPortCavityBtn = New System.Windows.Forms.Button()
        Me.AssgnPortCompOutBtn = New System.Windows.Forms.Button()
        Me.SplitContainerOrifice = New System.Windows.Forms.SplitContainer()
        Me.DataGridOrifice = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.OrificeIsAvailable = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewImageColumn3 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.AsgnCavOrificeBtn = New System.Windows.Forms.Button()
        Me.TabPageConstraints = New Dotnetrix.Controls.TabPageEX()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.FreePortGrp = New System.Windows.Forms.GroupBox()
        Me.RghtPChk = New System.Windows.Forms.CheckBox()
        Me.TopPChk = New System.Windows.Forms.CheckBox()
        Me.LftPChk = New System.Windows.Forms.CheckBox()
        Me.BtmPChk = New System.Windows.Forms.CheckBox()
        Me.FrntPChk = New System.Windows.Forms.CheckBox()
        Me.BckPChk = New System.Windows.Forms.CheckBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TopPLbl = New System.Windows.Forms.Label()
        Me.RghtPChkList = New System.Windows.Forms.CheckedListBox()
        Me.BckPChkList = New System.Windows.Forms.CheckedListBox()
        Me.BtmPChkList = New System.Windows.Forms.CheckedListBox()
        Me.LftpChkList = New System.Windows.Forms.CheckedListBox()
        Me.FrntPChkList = New System.Windows.Forms.CheckedListBox()
        Me.TopPChkList = New System.Windows.Forms.CheckedListBox()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TAbForCatridgesOrPattern = New System.Windows.Forms.TabControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.RightVChkList = New System.Windows.Forms.CheckedListBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.BtmVChkList = New System.Windows.Forms.CheckedListBox()
        Me.LftVChkList = New System.Windows.Forms.CheckedListBox()
        Me.BackVChkList = New System.Windows.Forms.CheckedListBox()
        Me.TopVChkList = New System.Windows.Forms.CheckedListBox()
        Me.FrontVChkList = New System.Windows.Forms.CheckedListBox()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.DataGridPattern = New System.Windows.Forms.DataGridView()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridPatternFace = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.FreValvesGrp = New System.Windows.Forms.GroupBox()
        Me.LftVChk = New System.Windows.Forms.CheckBox()
        Me.RightChk = New System.Windows.Forms.CheckBox()
        Me.FrontVChk = New System.Windows.Forms.CheckBox()
        Me.TopVChk = New System.Windows.Forms.CheckBox()
        Me.BckVChk = New System.Windows.Forms.CheckBox()
        Me.BtmVchk = New System.Windows.Forms.CheckBox()
        Me.SaveConstrBtn = New System.Windows.Forms.Button()
        Me.TabPageSubmit = New Dotnetrix.Controls.TabPageEX()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.BtnAssignMountingHoleCavity = New System.Windows.Forms.Button()
        Me.MountFaceComb = New System.Windows.Forms.ComboBox()
        Me.thruRdBtn = New System.Windows.Forms.RadioButton()
        Me.ThrdedRdBtn = New System.Windows.Forms.RadioButton()
        Me.NoneRdioBtn = New System.Windows.Forms.RadioButton()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.WallThickTxtBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DrillDiaComb = New System.Windows.Forms.ComboBox()
        Me.BlankSizeComb = New System.Windows.Forms.ComboBox()
        Me.SlenderTxtBox = New System.Windows.Forms.TextBox()
        Me.ClearanceTxtBox = New System.Windows.Forms.TextBox()
        Me.XDrillComb = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.BtnExport = New System.Windows.Forms.Button()
        Me.Save = New System.Windows.Forms.Button()
        Me.SbmtAutoDesgBtn = New System.Windows.Forms.Button()
        Me.CheckedListBox1 = New System.Windows.Forms.CheckedListBox()
        Me.CheckedListBox2 = New System.Windows.Forms.CheckedListBox()
        Me.CheckedListBox3 = New System.Windows.Forms.CheckedListBox()
        Me.CheckedListBox4 = New System.Windows.Forms.CheckedListBox()
        Me.CheckedListBox5 = New System.Windows.Forms.CheckedListBox()
        Me.CheckedListBox6 = New System.Windows.Forms.CheckedListBox()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.Button19 = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.BasePanel = New System.Windows.Forms.Panel()
        Me.DataGridViewImageColumn2 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewImageColumn4 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewImageColumn5 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.TabControlEX1.SuspendLayout()
        Me.TabPageDesign.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPageGeometry.SuspendLayout()
        CType(Me.SplitContainerGeometry, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerGeometry.Panel1.SuspendLayout()
        Me.SplitContainerGeometry.Panel2.SuspendLayout()
        Me.SplitContainerGeometry.SuspendLayout()
        CType(Me.SplitContainerComp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerComp.Panel1.SuspendLayout()
        Me.SplitContainerComp.Panel2.SuspendLayout()
        Me.SplitContainerComp.SuspendLayout()
        CType(Me.DataGridComponents, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainerPortNOrifice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerPortNOrifice.Panel1.SuspendLayout()
        Me.SplitContainerPortNOrifice.Panel2.SuspendLayout()
        Me.SplitContainerPortNOrifice.SuspendLayout()
        CType(Me.SplitContainerPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerPort.Panel1.SuspendLayout()
        Me.SplitContainerPort.Panel2.SuspendLayout()
        Me.SplitContainerPort.SuspendLayout()
        CType(Me.DataGridPorts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainerOrifice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerOrifice.Panel1.SuspendLayout()
        Me.SplitContainerOrifice.Panel2.SuspendLayout()
        Me.SplitContainerOrifice.SuspendLayout()
        CType(Me.DataGridOrifice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageConstraints.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.FreePortGrp.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TAbForCatridgesOrPattern.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        CType(Me.DataGridPattern, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.FreValvesGrp.SuspendLayout()
        Me.TabPageSubmit.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.BasePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControlEX1
        '
        Me.TabControlEX1.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.TabControlEX1.Controls.Add(Me.TabPageDesign)
        Me.TabControlEX1.Controls.Add(Me.TabPageGeometry)
        Me.TabControlEX1.Controls.Add(Me.TabPageConstraints)
        Me.TabControlEX1.Controls.Add(Me.TabPageSubmit)
        Me.TabControlEX1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlEX1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControlEX1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TabControlEX1.ItemSize = New System.Drawing.Size(49, 20)
        Me.TabControlEX1.Location = New System.Drawing.Point(5, 5)
        Me.TabControlEX1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabControlEX1.Multiline = True
        Me.TabControlEX1.Name = "TabControlEX1"
        Me.TabControlEX1.Padding = New System.Drawing.Point(0, 0)
        Me.TabControlEX1.SelectedIndex = 1
        Me.TabControlEX1.Size = New System.Drawing.Size(447, 676)
        Me.TabControlEX1.TabIndex = 0
        '
        'TabPageDesign
        '
        Me.TabPageDesign.AutoScroll = True
        Me.TabPageDesign.Controls.Add(Me.Panel8)
        Me.TabPageDesign.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageDesign.Location = New System.Drawing.Point(24, 4)
        Me.TabPageDesign.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPageDesign.Name = "TabPageDesign"
        Me.TabPageDesign.Size = New System.Drawing.Size(419, 668)
        Me.TabPageDesign.TabIndex = 2
        Me.TabPageDesign.Text = "LIbrary Path"
        '
        'Panel8
        '
        Me.Panel8.AutoScroll = True
        Me.Panel8.Controls.Add(Me.GroupBox2)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel8.Location = New System.Drawing.Point(0, 0)
        Me.Panel8.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(419, 668)
        Me.Panel8.TabIndex = 33
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.TxtMDToolsPath)
        Me.GroupBox2.Controls.Add(Me.BtnBrowse)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Size = New System.Drawing.Size(419, 113)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "MDTools Library Path"
        '
        'Label5
        '
        Me.Label5.ForeColor = System.Drawing.Color.Red
        Me.Label5.Location = New System.Drawing.Point(12, 55)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(293, 47)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "* The library will be update when you restart " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "    the Export to MDTools command."
        '
        'TxtMDToolsPath
        '
        Me.TxtMDToolsPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtMDToolsPath.BackColor = System.Drawing.SystemColors.Window
        Me.TxtMDToolsPath.Location = New System.Drawing.Point(16, 23)
        Me.TxtMDToolsPath.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtMDToolsPath.Name = "TxtMDToolsPath"
        Me.TxtMDToolsPath.ReadOnly = True
        Me.TxtMDToolsPath.Size = New System.Drawing.Size(386, 23)
        Me.TxtMDToolsPath.TabIndex = 1
        '
        'BtnBrowse
        '
        Me.BtnBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnBrowse.Location = New System.Drawing.Point(323, 55)
        Me.BtnBrowse.Margin = New System.Windows.Forms.Padding(4)
        Me.BtnBrowse.Name = "BtnBrowse"
        Me.BtnBrowse.Size = New System.Drawing.Size(80, 31)
        Me.BtnBrowse.TabIndex = 0
        Me.BtnBrowse.Text = "Browse"
        Me.BtnBrowse.UseVisualStyleBackColor = True
        '
        'TabPageGeometry
        '
        Me.TabPageGeometry.AutoScroll = True
        Me.TabPageGeometry.Controls.Add(Me.SplitContainerGeometry)
        Me.TabPageGeometry.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageGeometry.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TabPageGeometry.Location = New System.Drawing.Point(24, 4)
        Me.TabPageGeometry.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPageGeometry.Name = "TabPageGeometry"
        Me.TabPageGeometry.Size = New System.Drawing.Size(419, 668)
        Me.TabPageGeometry.TabIndex = 0
        Me.TabPageGeometry.Text = "Geometry"
        '
        'SplitContainerGeometry
        '
        Me.SplitContainerGeometry.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerGeometry.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainerGeometry.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerGeometry.Margin = New System.Windows.Forms.Padding(4)
        Me.SplitContainerGeometry.Name = "SplitContainerGeometry"
        Me.SplitContainerGeometry.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainerGeometry.Panel1
        '
        Me.SplitContainerGeometry.Panel1.Controls.Add(Me.SplitContainerComp)
        Me.SplitContainerGeometry.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SplitContainerGeometry.Panel1MinSize = 50
        '
        'SplitContainerGeometry.Panel2
        '
        Me.SplitContainerGeometry.Panel2.Controls.Add(Me.SplitContainerPortNOrifice)
        Me.SplitContainerGeometry.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SplitContainerGeometry.Panel2MinSize = 100
        Me.SplitContainerGeometry.Size = New System.Drawing.Size(419, 668)
        Me.SplitContainerGeometry.SplitterDistance = 200
        Me.SplitContainerGeometry.SplitterWidth = 5
        Me.SplitContainerGeometry.TabIndex = 32
        '
        'SplitContainerComp
        '
        Me.SplitContainerComp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerComp.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainerComp.IsSplitterFixed = True
        Me.SplitContainerComp.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerComp.Margin = New System.Windows.Forms.Padding(4)
        Me.SplitContainerComp.Name = "SplitContainerComp"
        Me.SplitContainerComp.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainerComp.Panel1
        '
        Me.SplitContainerComp.Panel1.Controls.Add(Me.DataGridComponents)
        Me.SplitContainerComp.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No
        '
        'SplitContainerComp.Panel2
        '
        Me.SplitContainerComp.Panel2.Controls.Add(Me.AsgnCompCavityBtn)
        Me.SplitContainerComp.Panel2.Controls.Add(Me.ComponentOutBtn)
        Me.SplitContainerComp.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SplitContainerComp.Panel2MinSize = 30
        Me.SplitContainerComp.Size = New System.Drawing.Size(419, 200)
        Me.SplitContainerComp.SplitterDistance = 164
        Me.SplitContainerComp.SplitterWidth = 5
        Me.SplitContainerComp.TabIndex = 0
        '
        'DataGridComponents
        '
        Me.DataGridComponents.AllowUserToAddRows = False
        Me.DataGridComponents.AllowUserToDeleteRows = False
        Me.DataGridComponents.AllowUserToResizeRows = False
        Me.DataGridComponents.BackgroundColor = System.Drawing.SystemColors.ControlLight
        Me.DataGridComponents.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DataGridComponents.ColumnHeadersHeight = 22
        Me.DataGridComponents.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridComponents.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.NetName, Me.ModelFamily, Me.Item, Me.CompOutline, Me.Column1, Me.IsAvailable, Me.Status})
        Me.DataGridComponents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridComponents.Location = New System.Drawing.Point(0, 0)
        Me.DataGridComponents.Margin = New System.Windows.Forms.Padding(4)
        Me.DataGridComponents.MultiSelect = False
        Me.DataGridComponents.Name = "DataGridComponents"
        Me.DataGridComponents.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DataGridComponents.RowHeadersVisible = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DataGridComponents.RowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridComponents.RowTemplate.Height = 17
        Me.DataGridComponents.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridComponents.ShowEditingIcon = False
        Me.DataGridComponents.Size = New System.Drawing.Size(419, 164)
        Me.DataGridComponents.TabIndex = 0
        '
        'NetName
        '
        Me.NetName.FillWeight = 1.0!
        Me.NetName.HeaderText = "Item ID"
        Me.NetName.MinimumWidth = 9
        Me.NetName.Name = "NetName"
        Me.NetName.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.NetName.Width = 50
        '
        'ModelFamily
        '
        Me.ModelFamily.FillWeight = 1.0!
        Me.ModelFamily.HeaderText = "Model"
        Me.ModelFamily.Name = "ModelFamily"
        Me.ModelFamily.ReadOnly = True
        Me.ModelFamily.Width = 55
        '
        'Item
        '
        Me.Item.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Item.FillWeight = 1.0!
        Me.Item.HeaderText = "Cavity"
        Me.Item.MinimumWidth = 50
        Me.Item.Name = "Item"
        Me.Item.ReadOnly = True
        '
        'CompOutline
        '
        Me.CompOutline.FillWeight = 1.0!
        Me.CompOutline.HeaderText = "Outline"
        Me.CompOutline.MinimumWidth = 7
        Me.CompOutline.Name = "CompOutline"
        Me.CompOutline.ReadOnly = True
        Me.CompOutline.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.CompOutline.Width = 50
        '
        'Column1
        '
        Me.Column1.FillWeight = 1.0!
        Me.Column1.HeaderText = "Stamp"
        Me.Column1.MinimumWidth = 6
        Me.Column1.Name = "Column1"
        Me.Column1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column1.Width = 40
        '
        'IsAvailable
        '
        Me.IsAvailable.FillWeight = 1.0!
        Me.IsAvailable.HeaderText = "Available"
        Me.IsAvailable.Image = My.Resources.Resources.Failed
        Me.IsAvailable.MinimumWidth = 60
        Me.IsAvailable.Name = "IsAvailable"
        Me.IsAvailable.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.IsAvailable.Width = 60
        '
        'Status
        '
        Me.Status.FillWeight = 1.0!
        Me.Status.HeaderText = ""
        Me.Status.MinimumWidth = 45
        Me.Status.Name = "Status"
        Me.Status.Visible = False
        '
        'AsgnCompCavityBtn
        '
        Me.AsgnCompCavityBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AsgnCompCavityBtn.BackColor = System.Drawing.Color.Transparent
        Me.AsgnCompCavityBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.AsgnCompCavityBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AsgnCompCavityBtn.Enabled = False
        Me.AsgnCompCavityBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AsgnCompCavityBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AsgnCompCavityBtn.Location = New System.Drawing.Point(286, 2)
        Me.AsgnCompCavityBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.AsgnCompCavityBtn.Name = "AsgnCompCavityBtn"
        Me.AsgnCompCavityBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AsgnCompCavityBtn.Size = New System.Drawing.Size(127, 31)
        Me.AsgnCompCavityBtn.TabIndex = 2
        Me.AsgnCompCavityBtn.Text = "Assign Cavity"
        Me.AsgnCompCavityBtn.UseVisualStyleBackColor = False
        '
        'ComponentOutBtn
        '
        Me.ComponentOutBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComponentOutBtn.BackColor = System.Drawing.Color.Transparent
        Me.ComponentOutBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComponentOutBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ComponentOutBtn.Enabled = False
        Me.ComponentOutBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComponentOutBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ComponentOutBtn.Location = New System.Drawing.Point(139, 2)
        Me.ComponentOutBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.ComponentOutBtn.Name = "ComponentOutBtn"
        Me.ComponentOutBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComponentOutBtn.Size = New System.Drawing.Size(140, 31)
        Me.ComponentOutBtn.TabIndex = 1
        Me.ComponentOutBtn.Text = "Assign Outline"
        Me.ComponentOutBtn.UseVisualStyleBackColor = True
        Me.ComponentOutBtn.Visible = False
        '
        'SplitContainerPortNOrifice
        '
        Me.SplitContainerPortNOrifice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerPortNOrifice.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainerPortNOrifice.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerPortNOrifice.Margin = New System.Windows.Forms.Padding(4)
        Me.SplitContainerPortNOrifice.Name = "SplitContainerPortNOrifice"
        Me.SplitContainerPortNOrifice.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainerPortNOrifice.Panel1
        '
        Me.SplitContainerPortNOrifice.Panel1.Controls.Add(Me.SplitContainerPort)
        Me.SplitContainerPortNOrifice.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No
        '
        'SplitContainerPortNOrifice.Panel2
        '
        Me.SplitContainerPortNOrifice.Panel2.Controls.Add(Me.SplitContainerOrifice)
        Me.SplitContainerPortNOrifice.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SplitContainerPortNOrifice.Panel2MinSize = 96
        Me.SplitContainerPortNOrifice.Size = New System.Drawing.Size(419, 463)
        Me.SplitContainerPortNOrifice.SplitterDistance = 344
        Me.SplitContainerPortNOrifice.SplitterWidth = 5
        Me.SplitContainerPortNOrifice.TabIndex = 34
        '
        'SplitContainerPort
        '
        Me.SplitContainerPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerPort.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainerPort.IsSplitterFixed = True
        Me.SplitContainerPort.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerPort.Margin = New System.Windows.Forms.Padding(4)
        Me.SplitContainerPort.Name = "SplitContainerPort"
        Me.SplitContainerPort.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainerPort.Panel1
        '
        Me.SplitContainerPort.Panel1.Controls.Add(Me.DataGridPorts)
        Me.SplitContainerPort.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SplitContainerPort.Panel1MinSize = 70
        '
        'SplitContainerPort.Panel2
        '
        Me.SplitContainerPort.Panel2.Controls.Add(Me.AsgnPortCavityBtn)
        Me.SplitContainerPort.Panel2.Controls.Add(Me.AssgnPortCompOutBtn)
        Me.SplitContainerPort.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SplitContainerPort.Panel2MinSize = 30
        Me.SplitContainerPort.Size = New System.Drawing.Size(419, 344)
        Me.SplitContainerPort.SplitterDistance = 308
        Me.SplitContainerPort.SplitterWidth = 5
        Me.SplitContainerPort.TabIndex = 0
        '
        'DataGridPorts
        '
        Me.DataGridPorts.AllowUserToAddRows = False
        Me.DataGridPorts.AllowUserToDeleteRows = False
        Me.DataGridPorts.AllowUserToResizeRows = False
        Me.DataGridPorts.BackgroundColor = System.Drawing.SystemColors.ControlLight
        Me.DataGridPorts.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DataGridPorts.ColumnHeadersHeight = 22
        Me.DataGridPorts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridPorts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2, Me.CompOutline1, Me.DataGridViewTextBoxColumn8, Me.PortIsAvailable, Me.DataGridViewImageColumn1})
        Me.DataGridPorts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridPorts.Location = New System.Drawing.Point(0, 0)
        Me.DataGridPorts.Margin = New System.Windows.Forms.Padding(4)
        Me.DataGridPorts.MultiSelect = False
        Me.DataGridPorts.Name = "DataGridPorts"
        Me.DataGridPorts.RightToLeft = System.Windows.Forms.RightToLeft.No
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridPorts.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridPorts.RowHeadersVisible = False
        Me.DataGridPorts.RowHeadersWidth = 50
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DataGridPorts.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridPorts.RowTemplate.Height = 17
        Me.DataGridPorts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridPorts.Size = New System.Drawing.Size(419, 308)
        Me.DataGridPorts.TabIndex = 0
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.FillWeight = 1.0!
        Me.DataGridViewTextBoxColumn1.HeaderText = "Port "
        Me.DataGridViewTextBoxColumn1.MinimumWidth = 4
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Width = 50
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn2.FillWeight = 1.0!
        Me.DataGridViewTextBoxColumn2.HeaderText = "Cavity"
        Me.DataGridViewTextBoxColumn2.MinimumWidth = 60
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'CompOutline1
        '
        Me.CompOutline1.FillWeight = 1.0!
        Me.CompOutline1.HeaderText = "Outline"
        Me.CompOutline1.MinimumWidth = 7
        Me.CompOutline1.Name = "CompOutline1"
        Me.CompOutline1.ReadOnly = True
        Me.CompOutline1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.CompOutline1.Width = 70
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.FillWeight = 1.0!
        Me.DataGridViewTextBoxColumn8.HeaderText = "Stamp"
        Me.DataGridViewTextBoxColumn8.MinimumWidth = 60
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn8.Width = 60
        '
        'PortIsAvailable
        '
        Me.PortIsAvailable.FillWeight = 1.0!
        Me.PortIsAvailable.HeaderText = "Available"
        Me.PortIsAvailable.Image = My.Resources.Resources.Failed
        Me.PortIsAvailable.MinimumWidth = 12
        Me.PortIsAvailable.Name = "PortIsAvailable"
        Me.PortIsAvailable.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PortIsAvailable.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.PortIsAvailable.Width = 60
        '
        'DataGridViewImageColumn1
        '
        Me.DataGridViewImageColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewImageColumn1.HeaderText = ""
        Me.DataGridViewImageColumn1.MinimumWidth = 45
        Me.DataGridViewImageColumn1.Name = "DataGridViewImageColumn1"
        Me.DataGridViewImageColumn1.ReadOnly = True
        Me.DataGridViewImageColumn1.Visible = False
        '
        'AsgnPortCavityBtn
        '
        Me.AsgnPortCavityBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AsgnPortCavityBtn.BackColor = System.Drawing.Color.Transparent
        Me.AsgnPortCavityBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.AsgnPortCavityBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AsgnPortCavityBtn.Enabled = False
        Me.AsgnPortCavityBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AsgnPortCavityBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AsgnPortCavityBtn.Location = New System.Drawing.Point(286, 1)
        Me.AsgnPortCavityBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.AsgnPortCavityBtn.Name = "AsgnPortCavityBtn"
        Me.AsgnPortCavityBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AsgnPortCavityBtn.Size = New System.Drawing.Size(127, 31)
        Me.AsgnPortCavityBtn.TabIndex = 2
        Me.AsgnPortCavityBtn.Text = "Assign Cavity"
        Me.AsgnPortCavityBtn.UseVisualStyleBackColor = False
        '
        'AssgnPortCompOutBtn
        '
        Me.AssgnPortCompOutBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AssgnPortCompOutBtn.BackColor = System.Drawing.Color.Transparent
        Me.AssgnPortCompOutBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.AssgnPortCompOutBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AssgnPortCompOutBtn.Enabled = False
        Me.AssgnPortCompOutBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AssgnPortCompOutBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AssgnPortCompOutBtn.Location = New System.Drawing.Point(139, 1)
        Me.AssgnPortCompOutBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.AssgnPortCompOutBtn.Name = "AssgnPortCompOutBtn"
        Me.AssgnPortCompOutBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AssgnPortCompOutBtn.Size = New System.Drawing.Size(140, 31)
        Me.AssgnPortCompOutBtn.TabIndex = 1
        Me.AssgnPortCompOutBtn.Text = "Assign  Outline"
        Me.AssgnPortCompOutBtn.UseVisualStyleBackColor = False
        Me.AssgnPortCompOutBtn.Visible = False
        '
        'SplitContainerOrifice
        '
        Me.SplitContainerOrifice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerOrifice.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainerOrifice.IsSplitterFixed = True
        Me.SplitContainerOrifice.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerOrifice.Margin = New System.Windows.Forms.Padding(4)
        Me.SplitContainerOrifice.MinimumSize = New System.Drawing.Size(0, 118)
        Me.SplitContainerOrifice.Name = "SplitContainerOrifice"
        Me.SplitContainerOrifice.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainerOrifice.Panel1
        '
        Me.SplitContainerOrifice.Panel1.Controls.Add(Me.DataGridOrifice)
        Me.SplitContainerOrifice.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SplitContainerOrifice.Panel1MinSize = 40
        '
        'SplitContainerOrifice.Panel2
        '
        Me.SplitContainerOrifice.Panel2.Controls.Add(Me.AsgnCavOrificeBtn)
        Me.SplitContainerOrifice.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SplitContainerOrifice.Panel2MinSize = 30
        Me.SplitContainerOrifice.Size = New System.Drawing.Size(419, 118)
        Me.SplitContainerOrifice.SplitterDistance = 82
        Me.SplitContainerOrifice.SplitterWidth = 5
        Me.SplitContainerOrifice.TabIndex = 33
        '
        'DataGridOrifice
        '
        Me.DataGridOrifice.AllowUserToAddRows = False
        Me.DataGridOrifice.AllowUserToDeleteRows = False
        Me.DataGridOrifice.AllowUserToResizeRows = False
        Me.DataGridOrifice.BackgroundColor = System.Drawing.SystemColors.ControlLight
        Me.DataGridOrifice.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DataGridOrifice.ColumnHeadersHeight = 22
        Me.DataGridOrifice.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridOrifice.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn5, Me.DataGridViewTextBoxColumn6, Me.DataGridViewTextBoxColumn7, Me.DataGridViewTextBoxColumn3, Me.OrificeIsAvailable, Me.DataGridViewImageColumn3})
        Me.DataGridOrifice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridOrifice.Location = New System.Drawing.Point(0, 0)
        Me.DataGridOrifice.Margin = New System.Windows.Forms.Padding(4)
        Me.DataGridOrifice.MultiSelect = False
        Me.DataGridOrifice.Name = "DataGridOrifice"
        Me.DataGridOrifice.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DataGridOrifice.RowHeadersVisible = False
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DataGridOrifice.RowsDefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridOrifice.RowTemplate.Height = 17
        Me.DataGridOrifice.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridOrifice.Size = New System.Drawing.Size(419, 82)
        Me.DataGridOrifice.TabIndex = 0
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.FillWeight = 1.0!
        Me.DataGridViewTextBoxColumn5.HeaderText = "Orifice "
        Me.DataGridViewTextBoxColumn5.MinimumWidth = 30
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.Width = 65
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn6.FillWeight = 1.0!
        Me.DataGridViewTextBoxColumn6.HeaderText = "Cavity "
        Me.DataGridViewTextBoxColumn6.MinimumWidth = 50
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.ReadOnly = True
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.FillWeight = 1.0!
        Me.DataGridViewTextBoxColumn7.HeaderText = "Outline"
        Me.DataGridViewTextBoxColumn7.MinimumWidth = 30
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.ReadOnly = True
        Me.DataGridViewTextBoxColumn7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn7.Width = 50
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewTextBoxColumn3.FillWeight = 1.0!
        Me.DataGridViewTextBoxColumn3.HeaderText = "Stamp"
        Me.DataGridViewTextBoxColumn3.MinimumWidth = 60
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn3.Width = 60
        '
        'OrificeIsAvailable
        '
        Me.OrificeIsAvailable.FillWeight = 1.0!
        Me.OrificeIsAvailable.HeaderText = "Available"
        Me.OrificeIsAvailable.Image = My.Resources.Resources.Failed
        Me.OrificeIsAvailable.MinimumWidth = 60
        Me.OrificeIsAvailable.Name = "OrificeIsAvailable"
        Me.OrificeIsAvailable.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.OrificeIsAvailable.Width = 60
        '
        'DataGridViewImageColumn3
        '
        Me.DataGridViewImageColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewImageColumn3.HeaderText = ""
        Me.DataGridViewImageColumn3.MinimumWidth = 45
        Me.DataGridViewImageColumn3.Name = "DataGridViewImageColumn3"
        Me.DataGridViewImageColumn3.ReadOnly = True
        Me.DataGridViewImageColumn3.Visible = False
        '
        'AsgnCavOrificeBtn
        '
        Me.AsgnCavOrificeBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AsgnCavOrificeBtn.BackColor = System.Drawing.Color.Transparent
        Me.AsgnCavOrificeBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.AsgnCavOrificeBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AsgnCavOrificeBtn.Enabled = False
        Me.AsgnCavOrificeBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AsgnCavOrificeBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AsgnCavOrificeBtn.Location = New System.Drawing.Point(286, 2)
        Me.AsgnCavOrificeBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.AsgnCavOrificeBtn.Name = "AsgnCavOrificeBtn"
        Me.AsgnCavOrificeBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AsgnCavOrificeBtn.Size = New System.Drawing.Size(127, 31)
        Me.AsgnCavOrificeBtn.TabIndex = 1
        Me.AsgnCavOrificeBtn.Text = "Assign Cavity"
        Me.AsgnCavOrificeBtn.UseVisualStyleBackColor = False
        '
        'TabPageConstraints
        '
        Me.TabPageConstraints.AutoScroll = True
        Me.TabPageConstraints.Controls.Add(Me.Panel6)
        Me.TabPageConstraints.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageConstraints.Location = New System.Drawing.Point(24, 4)
        Me.TabPageConstraints.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPageConstraints.Name = "TabPageConstraints"
        Me.TabPageConstraints.Size = New System.Drawing.Size(419, 668)
        Me.TabPageConstraints.TabIndex = 3
        Me.TabPageConstraints.Text = "Constraints"
        '
        'Panel6
        '
        Me.Panel6.AutoScroll = True
        Me.Panel6.Controls.Add(Me.TabControl1)
        Me.Panel6.Controls.Add(Me.SaveConstrBtn)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(0, 0)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(419, 668)
        Me.Panel6.TabIndex = 22
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Left
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(417, 668)
        Me.TabControl1.TabIndex = 21
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.FreePortGrp)
        Me.TabPage2.Controls.Add(Me.Label40)
        Me.TabPage2.Controls.Add(Me.Label39)
        Me.TabPage2.Controls.Add(Me.Label38)
        Me.TabPage2.Controls.Add(Me.Label22)
        Me.TabPage2.Controls.Add(Me.Label21)
        Me.TabPage2.Controls.Add(Me.TopPLbl)
        Me.TabPage2.Controls.Add(Me.RghtPChkList)
        Me.TabPage2.Controls.Add(Me.BckPChkList)
        Me.TabPage2.Controls.Add(Me.BtmPChkList)
        Me.TabPage2.Controls.Add(Me.LftpChkList)
        Me.TabPage2.Controls.Add(Me.FrntPChkList)
        Me.TabPage2.Controls.Add(Me.TopPChkList)
        Me.TabPage2.Location = New System.Drawing.Point(4, 26)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(4, 4, 0, 4)
        Me.TabPage2.Size = New System.Drawing.Size(409, 638)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Ports"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'FreePortGrp
        '
        Me.FreePortGrp.BackColor = System.Drawing.Color.Transparent
        Me.FreePortGrp.Controls.Add(Me.RghtPChk)
        Me.FreePortGrp.Controls.Add(Me.TopPChk)
        Me.FreePortGrp.Controls.Add(Me.LftPChk)
        Me.FreePortGrp.Controls.Add(Me.BtmPChk)
        Me.FreePortGrp.Controls.Add(Me.FrntPChk)
        Me.FreePortGrp.Controls.Add(Me.BckPChk)
        Me.FreePortGrp.Location = New System.Drawing.Point(4, 5)
        Me.FreePortGrp.Margin = New System.Windows.Forms.Padding(4)
        Me.FreePortGrp.Name = "FreePortGrp"
        Me.FreePortGrp.Padding = New System.Windows.Forms.Padding(4)
        Me.FreePortGrp.Size = New System.Drawing.Size(376, 80)
        Me.FreePortGrp.TabIndex = 0
        Me.FreePortGrp.TabStop = False
        Me.FreePortGrp.Text = "Faces to be kept free of Ports"
        '
        'RghtPChk
        '
        Me.RghtPChk.AutoSize = True
        Me.RghtPChk.Location = New System.Drawing.Point(121, 52)
        Me.RghtPChk.Margin = New System.Windows.Forms.Padding(4)
        Me.RghtPChk.Name = "RghtPChk"
        Me.RghtPChk.Size = New System.Drawing.Size(63, 21)
        Me.RghtPChk.TabIndex = 4
        Me.RghtPChk.Text = "Right"
        Me.RghtPChk.UseVisualStyleBackColor = True
        '
        'TopPChk
        '
        Me.TopPChk.AutoSize = True
        Me.TopPChk.Location = New System.Drawing.Point(9, 23)
        Me.TopPChk.Margin = New System.Windows.Forms.Padding(4)
        Me.TopPChk.Name = "TopPChk"
        Me.TopPChk.Size = New System.Drawing.Size(55, 21)
        Me.TopPChk.TabIndex = 0
        Me.TopPChk.Text = "Top"
        Me.TopPChk.UseVisualStyleBackColor = True
        '
        'LftPChk
        '
        Me.LftPChk.AutoSize = True
        Me.LftPChk.Location = New System.Drawing.Point(9, 52)
        Me.LftPChk.Margin = New System.Windows.Forms.Padding(4)
        Me.LftPChk.Name = "LftPChk"
        Me.LftPChk.Size = New System.Drawing.Size(54, 21)
        Me.LftPChk.TabIndex = 3
        Me.LftPChk.Text = "Left"
        Me.LftPChk.UseVisualStyleBackColor = True
        '
        'BtmPChk
        '
        Me.BtmPChk.AutoSize = True
        Me.BtmPChk.Location = New System.Drawing.Point(243, 23)
        Me.BtmPChk.Margin = New System.Windows.Forms.Padding(4)
        Me.BtmPChk.Name = "BtmPChk"
        Me.BtmPChk.Size = New System.Drawing.Size(74, 21)
        Me.BtmPChk.TabIndex = 2
        Me.BtmPChk.Text = "Bottom"
        Me.BtmPChk.UseVisualStyleBackColor = True
        '
        'FrntPChk
        '
        Me.FrntPChk.AutoSize = True
        Me.FrntPChk.Location = New System.Drawing.Point(123, 23)
        Me.FrntPChk.Margin = New System.Windows.Forms.Padding(4)
        Me.FrntPChk.Name = "FrntPChk"
        Me.FrntPChk.Size = New System.Drawing.Size(63, 21)
        Me.FrntPChk.TabIndex = 1
        Me.FrntPChk.Text = "Front"
        Me.FrntPChk.UseVisualStyleBackColor = True
        '
        'BckPChk
        '
        Me.BckPChk.AutoSize = True
        Me.BckPChk.Location = New System.Drawing.Point(243, 52)
        Me.BckPChk.Margin = New System.Windows.Forms.Padding(4)
        Me.BckPChk.Name = "BckPChk"
        Me.BckPChk.Size = New System.Drawing.Size(61, 21)
        Me.BckPChk.TabIndex = 5
        Me.BckPChk.Text = "Back"
        Me.BckPChk.UseVisualStyleBackColor = True
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(128, 345)
        Me.Label40.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(41, 17)
        Me.Label40.TabIndex = 5
        Me.Label40.Text = "Right"
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(257, 343)
        Me.Label39.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(39, 17)
        Me.Label39.TabIndex = 6
        Me.Label39.Text = "Back"
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(256, 92)
        Me.Label38.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(52, 17)
        Me.Label38.TabIndex = 3
        Me.Label38.Text = "Bottom"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(8, 343)
        Me.Label22.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(32, 17)
        Me.Label22.TabIndex = 4
        Me.Label22.Text = "Left"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(128, 92)
        Me.Label21.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(41, 17)
        Me.Label21.TabIndex = 2
        Me.Label21.Text = "Front"
        '
        'TopPLbl
        '
        Me.TopPLbl.AutoSize = True
        Me.TopPLbl.Location = New System.Drawing.Point(1, 92)
        Me.TopPLbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TopPLbl.Name = "TopPLbl"
        Me.TopPLbl.Size = New System.Drawing.Size(33, 17)
        Me.TopPLbl.TabIndex = 1
        Me.TopPLbl.Text = "Top"
        '
        'RghtPChkList
        '
        Me.RghtPChkList.CheckOnClick = True
        Me.RghtPChkList.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RghtPChkList.FormattingEnabled = True
        Me.RghtPChkList.Location = New System.Drawing.Point(132, 366)
        Me.RghtPChkList.Margin = New System.Windows.Forms.Padding(4)
        Me.RghtPChkList.Name = "RghtPChkList"
        Me.RghtPChkList.Size = New System.Drawing.Size(119, 212)
        Me.RghtPChkList.TabIndex = 5
        '
        'BckPChkList
        '
        Me.BckPChkList.CheckOnClick = True
        Me.BckPChkList.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BckPChkList.FormattingEnabled = True
        Me.BckPChkList.Location = New System.Drawing.Point(260, 366)
        Me.BckPChkList.Margin = New System.Windows.Forms.Padding(4)
        Me.BckPChkList.Name = "BckPChkList"
        Me.BckPChkList.Size = New System.Drawing.Size(119, 212)
        Me.BckPChkList.TabIndex = 6
        '
        'BtmPChkList
        '
        Me.BtmPChkList.CheckOnClick = True
        Me.BtmPChkList.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtmPChkList.FormattingEnabled = True
        Me.BtmPChkList.Location = New System.Drawing.Point(260, 113)
        Me.BtmPChkList.Margin = New System.Windows.Forms.Padding(4)
        Me.BtmPChkList.Name = "BtmPChkList"
        Me.BtmPChkList.Size = New System.Drawing.Size(119, 212)
        Me.BtmPChkList.TabIndex = 3
        '
        'LftpChkList
        '
        Me.LftpChkList.CheckOnClick = True
        Me.LftpChkList.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LftpChkList.FormattingEnabled = True
        Me.LftpChkList.Location = New System.Drawing.Point(4, 366)
        Me.LftpChkList.Margin = New System.Windows.Forms.Padding(4)
        Me.LftpChkList.Name = "LftpChkList"
        Me.LftpChkList.Size = New System.Drawing.Size(119, 212)
        Me.LftpChkList.TabIndex = 4
        '
        'FrntPChkList
        '
        Me.FrntPChkList.CheckOnClick = True
        Me.FrntPChkList.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrntPChkList.FormattingEnabled = True
        Me.FrntPChkList.Location = New System.Drawing.Point(132, 113)
        Me.FrntPChkList.Margin = New System.Windows.Forms.Padding(4)
        Me.FrntPChkList.Name = "FrntPChkList"
        Me.FrntPChkList.Size = New System.Drawing.Size(119, 212)
        Me.FrntPChkList.TabIndex = 2
        '
        'TopPChkList
        '
        Me.TopPChkList.CheckOnClick = True
        Me.TopPChkList.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TopPChkList.FormattingEnabled = True
        Me.TopPChkList.Location = New System.Drawing.Point(4, 113)
        Me.TopPChkList.Margin = New System.Windows.Forms.Padding(4)
        Me.TopPChkList.Name = "TopPChkList"
        Me.TopPChkList.Size = New System.Drawing.Size(119, 212)
        Me.TopPChkList.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TAbForCatridgesOrPattern)
        Me.TabPage1.Controls.Add(Me.Panel5)
        Me.TabPage1.Location = New System.Drawing.Point(4, 26)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Size = New System.Drawing.Size(409, 638)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Valves"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TAbForCatridgesOrPattern
        '
        Me.TAbForCatridgesOrPattern.Controls.Add(Me.TabPage3)
        Me.TAbForCatridgesOrPattern.Controls.Add(Me.TabPage4)
        Me.TAbForCatridgesOrPattern.Location = New System.Drawing.Point(1, 91)
        Me.TAbForCatridgesOrPattern.Margin = New System.Windows.Forms.Padding(4)
        Me.TAbForCatridgesOrPattern.Name = "TAbForCatridgesOrPattern"
        Me.TAbForCatridgesOrPattern.SelectedIndex = 0
        Me.TAbForCatridgesOrPattern.Size = New System.Drawing.Size(388, 495)
        Me.TAbForCatridgesOrPattern.TabIndex = 0
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Label30)
        Me.TabPage3.Controls.Add(Me.Label26)
        Me.TabPage3.Controls.Add(Me.Label25)
        Me.TabPage3.Controls.Add(Me.Label28)
        Me.TabPage3.Controls.Add(Me.RightVChkList)
        Me.TabPage3.Controls.Add(Me.Label29)
        Me.TabPage3.Controls.Add(Me.Label27)
        Me.TabPage3.Controls.Add(Me.BtmVChkList)
        Me.TabPage3.Controls.Add(Me.LftVChkList)
        Me.TabPage3.Controls.Add(Me.BackVChkList)
        Me.TabPage3.Controls.Add(Me.TopVChkList)
        Me.TabPage3.Controls.Add(Me.FrontVChkList)
        Me.TabPage3.Location = New System.Drawing.Point(4, 26)
        Me.TabPage3.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage3.Size = New System.Drawing.Size(380, 465)
        Me.TabPage3.TabIndex = 0
        Me.TabPage3.Text = "Cartridge Valves"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(1, 7)
        Me.Label30.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(33, 17)
        Me.Label30.TabIndex = 0
        Me.Label30.Text = "Top"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(124, 236)
        Me.Label26.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(41, 17)
        Me.Label26.TabIndex = 21
        Me.Label26.Text = "Right"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(251, 7)
        Me.Label25.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(52, 17)
        Me.Label25.TabIndex = 21
        Me.Label25.Text = "Bottom"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(251, 236)
        Me.Label28.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(39, 17)
        Me.Label28.TabIndex = 21
        Me.Label28.Text = "Back"
        '
        'RightVChkList
        '
        Me.RightVChkList.CheckOnClick = True
        Me.RightVChkList.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RightVChkList.FormattingEnabled = True
        Me.RightVChkList.Location = New System.Drawing.Point(128, 257)
        Me.RightVChkList.Margin = New System.Windows.Forms.Padding(4)
        Me.RightVChkList.Name = "RightVChkList"
        Me.RightVChkList.Size = New System.Drawing.Size(117, 196)
        Me.RightVChkList.TabIndex = 4
        Me.RightVChkList.Tag = "16"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(124, 7)
        Me.Label29.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(41, 17)
        Me.Label29.TabIndex = 21
        Me.Label29.Text = "Front"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(3, 236)
        Me.Label27.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(32, 17)
        Me.Label27.TabIndex = 21
        Me.Label27.Text = "Left"
        '
        'BtmVChkList
        '
        Me.BtmVChkList.CheckOnClick = True
        Me.BtmVChkList.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtmVChkList.FormattingEnabled = True
        Me.BtmVChkList.Location = New System.Drawing.Point(255, 30)
        Me.BtmVChkList.Margin = New System.Windows.Forms.Padding(4)
        Me.BtmVChkList.Name = "BtmVChkList"
        Me.BtmVChkList.Size = New System.Drawing.Size(117, 196)
        Me.BtmVChkList.TabIndex = 2
        Me.BtmVChkList.Tag = "4"
        '
        'LftVChkList
        '
        Me.LftVChkList.CheckOnClick = True
        Me.LftVChkList.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LftVChkList.FormattingEnabled = True
        Me.LftVChkList.Location = New System.Drawing.Point(1, 257)
        Me.LftVChkList.Margin = New System.Windows.Forms.Padding(4)
        Me.LftVChkList.Name = "LftVChkList"
        Me.LftVChkList.Size = New System.Drawing.Size(117, 196)
        Me.LftVChkList.TabIndex = 3
        Me.LftVChkList.Tag = "8"
        '
        'BackVChkList
        '
        Me.BackVChkList.BackColor = System.Drawing.SystemColors.Window
        Me.BackVChkList.CheckOnClick = True
        Me.BackVChkList.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BackVChkList.FormattingEnabled = True
        Me.BackVChkList.Location = New System.Drawing.Point(253, 257)
        Me.BackVChkList.Margin = New System.Windows.Forms.Padding(4)
        Me.BackVChkList.Name = "BackVChkList"
        Me.BackVChkList.Size = New System.Drawing.Size(117, 196)
        Me.BackVChkList.TabIndex = 5
        Me.BackVChkList.Tag = "32"
        '
        'TopVChkList
        '
        Me.TopVChkList.CheckOnClick = True
        Me.TopVChkList.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TopVChkList.FormattingEnabled = True
        Me.TopVChkList.Location = New System.Drawing.Point(1, 30)
        Me.TopVChkList.Margin = New System.Windows.Forms.Padding(4)
        Me.TopVChkList.Name = "TopVChkList"
        Me.TopVChkList.Size = New System.Drawing.Size(117, 196)
        Me.TopVChkList.TabIndex = 0
        Me.TopVChkList.Tag = "1"
        '
        'FrontVChkList
        '
        Me.FrontVChkList.CheckOnClick = True
        Me.FrontVChkList.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrontVChkList.FormattingEnabled = True
        Me.FrontVChkList.Location = New System.Drawing.Point(128, 30)
        Me.FrontVChkList.Margin = New System.Windows.Forms.Padding(4)
        Me.FrontVChkList.Name = "FrontVChkList"
        Me.FrontVChkList.Size = New System.Drawing.Size(117, 196)
        Me.FrontVChkList.TabIndex = 1
        Me.FrontVChkList.Tag = "2"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.DataGridPattern)
        Me.TabPage4.Location = New System.Drawing.Point(4, 26)
        Me.TabPage4.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage4.Size = New System.Drawing.Size(380, 465)
        Me.TabPage4.TabIndex = 1
        Me.TabPage4.Text = "Surface Mounted Valves"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'DataGridPattern
        '
        Me.DataGridPattern.AllowUserToAddRows = False
        Me.DataGridPattern.AllowUserToDeleteRows = False
        Me.DataGridPattern.AllowUserToResizeColumns = False
        Me.DataGridPattern.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DataGridPattern.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DataGridPattern.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridPattern.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column2, Me.DataGridPatternFace, Me.Column4})
        Me.DataGridPattern.Location = New System.Drawing.Point(0, 4)
        Me.DataGridPattern.Margin = New System.Windows.Forms.Padding(4)
        Me.DataGridPattern.Name = "DataGridPattern"
        Me.DataGridPattern.RowHeadersVisible = False
        Me.DataGridPattern.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DataGridPattern.ShowCellErrors = False
        Me.DataGridPattern.Size = New System.Drawing.Size(369, 310)
        Me.DataGridPattern.TabIndex = 0
        '
        'Column2
        '
        Me.Column2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column2.HeaderText = "Component"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        '
        'DataGridPatternFace
        '
        Me.DataGridPatternFace.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridPatternFace.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
        Me.DataGridPatternFace.HeaderText = "Face"
        Me.DataGridPatternFace.Name = "DataGridPatternFace"
        Me.DataGridPatternFace.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridPatternFace.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'Column4
        '
        Me.Column4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column4.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
        Me.Column4.HeaderText = "Rotation"
        Me.Column4.Items.AddRange(New Object() {"0", "90", "180", "270"})
        Me.Column4.Name = "Column4"
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.Transparent
        Me.Panel5.Controls.Add(Me.FreValvesGrp)
        Me.Panel5.Location = New System.Drawing.Point(4, 4)
        Me.Panel5.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(389, 80)
        Me.Panel5.TabIndex = 36
        '
        'FreValvesGrp
        '
        Me.FreValvesGrp.BackColor = System.Drawing.Color.Transparent
        Me.FreValvesGrp.Controls.Add(Me.LftVChk)
        Me.FreValvesGrp.Controls.Add(Me.RightChk)
        Me.FreValvesGrp.Controls.Add(Me.FrontVChk)
        Me.FreValvesGrp.Controls.Add(Me.TopVChk)
        Me.FreValvesGrp.Controls.Add(Me.BckVChk)
        Me.FreValvesGrp.Controls.Add(Me.BtmVchk)
        Me.FreValvesGrp.Location = New System.Drawing.Point(0, 0)
        Me.FreValvesGrp.Margin = New System.Windows.Forms.Padding(4)
        Me.FreValvesGrp.Name = "FreValvesGrp"
        Me.FreValvesGrp.Padding = New System.Windows.Forms.Padding(4)
        Me.FreValvesGrp.Size = New System.Drawing.Size(377, 76)
        Me.FreValvesGrp.TabIndex = 26
        Me.FreValvesGrp.TabStop = False
        Me.FreValvesGrp.Text = "Faces to be kept free of Valves"
        '
        'LftVChk
        '
        Me.LftVChk.AutoSize = True
        Me.LftVChk.Location = New System.Drawing.Point(9, 52)
        Me.LftVChk.Margin = New System.Windows.Forms.Padding(4)
        Me.LftVChk.Name = "LftVChk"
        Me.LftVChk.Size = New System.Drawing.Size(54, 21)
        Me.LftVChk.TabIndex = 3
        Me.LftVChk.Text = "Left"
        Me.LftVChk.UseVisualStyleBackColor = True
        '
        'RightChk
        '
        Me.RightChk.AutoSize = True
        Me.RightChk.Location = New System.Drawing.Point(121, 52)
        Me.RightChk.Margin = New System.Windows.Forms.Padding(4)
        Me.RightChk.Name = "RightChk"
        Me.RightChk.Size = New System.Drawing.Size(63, 21)
        Me.RightChk.TabIndex = 4
        Me.RightChk.Text = "Right"
        Me.RightChk.UseVisualStyleBackColor = True
        '
        'FrontVChk
        '
        Me.FrontVChk.AutoSize = True
        Me.FrontVChk.Location = New System.Drawing.Point(123, 23)
        Me.FrontVChk.Margin = New System.Windows.Forms.Padding(4)
        Me.FrontVChk.Name = "FrontVChk"
        Me.FrontVChk.Size = New System.Drawing.Size(63, 21)
        Me.FrontVChk.TabIndex = 1
        Me.FrontVChk.Text = "Front"
        Me.FrontVChk.UseVisualStyleBackColor = True
        '
        'TopVChk
        '
        Me.TopVChk.AutoSize = True
        Me.TopVChk.Location = New System.Drawing.Point(9, 23)
        Me.TopVChk.Margin = New System.Windows.Forms.Padding(4)
        Me.TopVChk.Name = "TopVChk"
        Me.TopVChk.Size = New System.Drawing.Size(55, 21)
        Me.TopVChk.TabIndex = 0
        Me.TopVChk.Text = "Top"
        Me.TopVChk.UseVisualStyleBackColor = True
        '
        'BckVChk
        '
        Me.BckVChk.AutoSize = True
        Me.BckVChk.Location = New System.Drawing.Point(243, 52)
        Me.BckVChk.Margin = New System.Windows.Forms.Padding(4)
        Me.BckVChk.Name = "BckVChk"
        Me.BckVChk.Size = New System.Drawing.Size(61, 21)
        Me.BckVChk.TabIndex = 5
        Me.BckVChk.Text = "Back"
        Me.BckVChk.UseVisualStyleBackColor = True
        '
        'BtmVchk
        '
        Me.BtmVchk.AutoSize = True
        Me.BtmVchk.Location = New System.Drawing.Point(243, 23)
        Me.BtmVchk.Margin = New System.Windows.Forms.Padding(4)
        Me.BtmVchk.Name = "BtmVchk"
        Me.BtmVchk.Size = New System.Drawing.Size(74, 21)
        Me.BtmVchk.TabIndex = 2
        Me.BtmVchk.Text = "Bottom"
        Me.BtmVchk.UseVisualStyleBackColor = True
        '
        'SaveConstrBtn
        '
        Me.SaveConstrBtn.Location = New System.Drawing.Point(300, 619)
        Me.SaveConstrBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.SaveConstrBtn.Name = "SaveConstrBtn"
        Me.SaveConstrBtn.Size = New System.Drawing.Size(100, 31)
        Me.SaveConstrBtn.TabIndex = 0
        Me.SaveConstrBtn.Text = "Save"
        Me.SaveConstrBtn.UseVisualStyleBackColor = True
        '
        'TabPageSubmit
        '
        Me.TabPageSubmit.AutoScroll = True
        Me.TabPageSubmit.Controls.Add(Me.Panel7)
        Me.TabPageSubmit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageSubmit.Location = New System.Drawing.Point(24, 4)
        Me.TabPageSubmit.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPageSubmit.Name = "TabPageSubmit"
        Me.TabPageSubmit.Size = New System.Drawing.Size(419, 668)
        Me.TabPageSubmit.TabIndex = 4
        Me.TabPageSubmit.Text = "Export"
        '
        'Panel7
        '
        Me.Panel7.AutoScroll = True
        Me.Panel7.Controls.Add(Me.GroupBox5)
        Me.Panel7.Controls.Add(Me.GroupBox1)
        Me.Panel7.Controls.Add(Me.BtnExport)
        Me.Panel7.Controls.Add(Me.Save)
        Me.Panel7.Controls.Add(Me.SbmtAutoDesgBtn)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(0, 0)
        Me.Panel7.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(419, 668)
        Me.Panel7.TabIndex = 35
        '
        'GroupBox5
        '
        Me.GroupBox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox5.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox5.Controls.Add(Me.BtnAssignMountingHoleCavity)
        Me.GroupBox5.Controls.Add(Me.MountFaceComb)
        Me.GroupBox5.Controls.Add(Me.thruRdBtn)
        Me.GroupBox5.Controls.Add(Me.ThrdedRdBtn)
        Me.GroupBox5.Controls.Add(Me.NoneRdioBtn)
        Me.GroupBox5.Controls.Add(Me.Label11)
        Me.GroupBox5.Location = New System.Drawing.Point(9, 4)
        Me.GroupBox5.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox5.Size = New System.Drawing.Size(406, 107)
        Me.GroupBox5.TabIndex = 3
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Mounting"
        '
        'BtnAssignMountingHoleCavity
        '
        Me.BtnAssignMountingHoleCavity.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnAssignMountingHoleCavity.BackColor = System.Drawing.Color.Transparent
        Me.BtnAssignMountingHoleCavity.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnAssignMountingHoleCavity.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnAssignMountingHoleCavity.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAssignMountingHoleCavity.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnAssignMountingHoleCavity.Location = New System.Drawing.Point(281, 68)
        Me.BtnAssignMountingHoleCavity.Margin = New System.Windows.Forms.Padding(4)
        Me.BtnAssignMountingHoleCavity.Name = "BtnAssignMountingHoleCavity"
        Me.BtnAssignMountingHoleCavity.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnAssignMountingHoleCavity.Size = New System.Drawing.Size(115, 31)
        Me.BtnAssignMountingHoleCavity.TabIndex = 4
        Me.BtnAssignMountingHoleCavity.Text = "Assign Cavity"
        Me.BtnAssignMountingHoleCavity.UseVisualStyleBackColor = False
        Me.BtnAssignMountingHoleCavity.Visible = False
        '
        'MountFaceComb
        '
        Me.MountFaceComb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MountFaceComb.FormattingEnabled = True
        Me.MountFaceComb.Location = New System.Drawing.Point(243, 34)
        Me.MountFaceComb.Margin = New System.Windows.Forms.Padding(4)
        Me.MountFaceComb.Name = "MountFaceComb"
        Me.MountFaceComb.Size = New System.Drawing.Size(141, 25)
        Me.MountFaceComb.TabIndex = 3
        '
        'thruRdBtn
        '
        Me.thruRdBtn.AutoSize = True
        Me.thruRdBtn.Location = New System.Drawing.Point(12, 79)
        Me.thruRdBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.thruRdBtn.Name = "thruRdBtn"
        Me.thruRdBtn.Size = New System.Drawing.Size(96, 21)
        Me.thruRdBtn.TabIndex = 2
        Me.thruRdBtn.Text = "Thru. Hole"
        Me.thruRdBtn.UseVisualStyleBackColor = True
        '
        'ThrdedRdBtn
        '
        Me.ThrdedRdBtn.AutoSize = True
        Me.ThrdedRdBtn.Location = New System.Drawing.Point(12, 52)
        Me.ThrdedRdBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.ThrdedRdBtn.Name = "ThrdedRdBtn"
        Me.ThrdedRdBtn.Size = New System.Drawing.Size(152, 21)
        Me.ThrdedRdBtn.TabIndex = 1
        Me.ThrdedRdBtn.Text = "Threaded Bolt Hole"
        Me.ThrdedRdBtn.UseVisualStyleBackColor = True
        '
        'NoneRdioBtn
        '
        Me.NoneRdioBtn.AutoSize = True
        Me.NoneRdioBtn.Checked = True
        Me.NoneRdioBtn.Location = New System.Drawing.Point(12, 23)
        Me.NoneRdioBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.NoneRdioBtn.Name = "NoneRdioBtn"
        Me.NoneRdioBtn.Size = New System.Drawing.Size(63, 21)
        Me.NoneRdioBtn.TabIndex = 0
        Me.NoneRdioBtn.TabStop = True
        Me.NoneRdioBtn.Text = "None"
        Me.NoneRdioBtn.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(243, 15)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(101, 17)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "Mounting Face"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.WallThickTxtBox)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.DrillDiaComb)
        Me.GroupBox1.Controls.Add(Me.BlankSizeComb)
        Me.GroupBox1.Controls.Add(Me.SlenderTxtBox)
        Me.GroupBox1.Controls.Add(Me.ClearanceTxtBox)
        Me.GroupBox1.Controls.Add(Me.XDrillComb)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 118)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(406, 322)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Design Parameters"
        '
        'WallThickTxtBox
        '
        Me.WallThickTxtBox.Location = New System.Drawing.Point(245, 26)
        Me.WallThickTxtBox.Margin = New System.Windows.Forms.Padding(4)
        Me.WallThickTxtBox.Name = "WallThickTxtBox"
        Me.WallThickTxtBox.Size = New System.Drawing.Size(127, 23)
        Me.WallThickTxtBox.TabIndex = 0
        Me.WallThickTxtBox.Text = "0.188"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 203)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(104, 17)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Drill Diameters "
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 263)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(108, 17)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "X-Drill Standard"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 139)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(115, 17)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Manifold Material"
        '
        'DrillDiaComb
        '
        Me.DrillDiaComb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DrillDiaComb.FormattingEnabled = True
        Me.DrillDiaComb.Location = New System.Drawing.Point(13, 226)
        Me.DrillDiaComb.Margin = New System.Windows.Forms.Padding(4)
        Me.DrillDiaComb.Name = "DrillDiaComb"
        Me.DrillDiaComb.Size = New System.Drawing.Size(371, 25)
        Me.DrillDiaComb.Sorted = True
        Me.DrillDiaComb.TabIndex = 5
        '
        'BlankSizeComb
        '
        Me.BlankSizeComb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BlankSizeComb.FormattingEnabled = True
        Me.BlankSizeComb.Location = New System.Drawing.Point(13, 162)
        Me.BlankSizeComb.Margin = New System.Windows.Forms.Padding(4)
        Me.BlankSizeComb.Name = "BlankSizeComb"
        Me.BlankSizeComb.Size = New System.Drawing.Size(371, 25)
        Me.BlankSizeComb.Sorted = True
        Me.BlankSizeComb.TabIndex = 4
        '
        'SlenderTxtBox
        '
        Me.SlenderTxtBox.Location = New System.Drawing.Point(245, 91)
        Me.SlenderTxtBox.Margin = New System.Windows.Forms.Padding(4)
        Me.SlenderTxtBox.Name = "SlenderTxtBox"
        Me.SlenderTxtBox.Size = New System.Drawing.Size(127, 23)
        Me.SlenderTxtBox.TabIndex = 2
        Me.SlenderTxtBox.Text = "35"
        '
        'ClearanceTxtBox
        '
        Me.ClearanceTxtBox.Location = New System.Drawing.Point(245, 58)
        Me.ClearanceTxtBox.Margin = New System.Windows.Forms.Padding(4)
        Me.ClearanceTxtBox.Name = "ClearanceTxtBox"
        Me.ClearanceTxtBox.Size = New System.Drawing.Size(127, 23)
        Me.ClearanceTxtBox.TabIndex = 1
        Me.ClearanceTxtBox.Text = "0.03"
        '
        'XDrillComb
        '
        Me.XDrillComb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.XDrillComb.FormattingEnabled = True
        Me.XDrillComb.Location = New System.Drawing.Point(12, 287)
        Me.XDrillComb.Margin = New System.Windows.Forms.Padding(4)
        Me.XDrillComb.Name = "XDrillComb"
        Me.XDrillComb.Size = New System.Drawing.Size(372, 25)
        Me.XDrillComb.Sorted = True
        Me.XDrillComb.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 95)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 17)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Drill Slenderness Ratio"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(7, 62)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 17)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = " Component Clearance"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(9, 30)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(107, 17)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Wall Thickness "
        '
        'BtnExport
        '
        Me.BtnExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnExport.Location = New System.Drawing.Point(315, 448)
        Me.BtnExport.Margin = New System.Windows.Forms.Padding(4)
        Me.BtnExport.Name = "BtnExport"
        Me.BtnExport.Size = New System.Drawing.Size(100, 31)
        Me.BtnExport.TabIndex = 0
        Me.BtnExport.Text = "Export"
        Me.BtnExport.UseVisualStyleBackColor = True
        '
        'Save
        '
        Me.Save.Location = New System.Drawing.Point(35, 501)
        Me.Save.Margin = New System.Windows.Forms.Padding(4)
        Me.Save.Name = "Save"
        Me.Save.Size = New System.Drawing.Size(100, 31)
        Me.Save.TabIndex = 1
        Me.Save.Text = "Save"
        Me.Save.UseVisualStyleBackColor = True
        Me.Save.Visible = False
        '
        'SbmtAutoDesgBtn
        '
        Me.SbmtAutoDesgBtn.Location = New System.Drawing.Point(143, 501)
        Me.SbmtAutoDesgBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.SbmtAutoDesgBtn.Name = "SbmtAutoDesgBtn"
        Me.SbmtAutoDesgBtn.Size = New System.Drawing.Size(100, 31)
        Me.SbmtAutoDesgBtn.TabIndex = 2
        Me.SbmtAutoDesgBtn.Text = "Submit"
        Me.SbmtAutoDesgBtn.UseVisualStyleBackColor = True
        Me.SbmtAutoDesgBtn.Visible = False
        '
        'CheckedListBox1
        '
        Me.CheckedListBox1.FormattingEnabled = True
        Me.CheckedListBox1.Location = New System.Drawing.Point(271, 259)
        Me.CheckedListBox1.Name = "CheckedListBox1"
        Me.CheckedListBox1.Size = New System.Drawing.Size(120, 184)
        Me.CheckedListBox1.TabIndex = 28
        Me.CheckedListBox1.Tag = "4"
        '
        'CheckedListBox2
        '
        Me.CheckedListBox2.FormattingEnabled = True
        Me.CheckedListBox2.Location = New System.Drawing.Point(138, 259)
        Me.CheckedListBox2.Name = "CheckedListBox2"
        Me.CheckedListBox2.Size = New System.Drawing.Size(120, 184)
        Me.CheckedListBox2.TabIndex = 27
        Me.CheckedListBox2.Tag = "16"
        '
        'CheckedListBox3
        '
        Me.CheckedListBox3.FormattingEnabled = True
        Me.CheckedListBox3.Location = New System.Drawing.Point(7, 259)
        Me.CheckedListBox3.Name = "CheckedListBox3"
        Me.CheckedListBox3.Size = New System.Drawing.Size(120, 184)
        Me.CheckedListBox3.TabIndex = 26
        Me.CheckedListBox3.Tag = "8"
        '
        'CheckedListBox4
        '
        Me.CheckedListBox4.FormattingEnabled = True
        Me.CheckedListBox4.Location = New System.Drawing.Point(271, 22)
        Me.CheckedListBox4.Name = "CheckedListBox4"
        Me.CheckedListBox4.Size = New System.Drawing.Size(120, 184)
        Me.CheckedListBox4.TabIndex = 25
        Me.CheckedListBox4.Tag = "32"
        '
        'CheckedListBox5
        '
        Me.CheckedListBox5.FormattingEnabled = True
        Me.CheckedListBox5.Location = New System.Drawing.Point(138, 22)
        Me.CheckedListBox5.Name = "CheckedListBox5"
        Me.CheckedListBox5.Size = New System.Drawing.Size(120, 184)
        Me.CheckedListBox5.TabIndex = 24
        Me.CheckedListBox5.Tag = "2"
        '
        'CheckedListBox6
        '
        Me.CheckedListBox6.FormattingEnabled = True
        Me.CheckedListBox6.Location = New System.Drawing.Point(7, 22)
        Me.CheckedListBox6.Name = "CheckedListBox6"
        Me.CheckedListBox6.Size = New System.Drawing.Size(120, 184)
        Me.CheckedListBox6.TabIndex = 23
        Me.CheckedListBox6.Tag = "1"
        '
        'Button12
        '
        Me.Button12.Location = New System.Drawing.Point(322, 448)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(75, 23)
        Me.Button12.TabIndex = 22
        Me.Button12.Text = "Edit List"
        Me.Button12.UseVisualStyleBackColor = True
        Me.Button12.Visible = False
        '
        'Button14
        '
        Me.Button14.Location = New System.Drawing.Point(188, 447)
        Me.Button14.Name = "Button14"
        Me.Button14.Size = New System.Drawing.Size(75, 23)
        Me.Button14.TabIndex = 22
        Me.Button14.Text = "Edit List"
        Me.Button14.UseVisualStyleBackColor = True
        Me.Button14.Visible = False
        '
        'Button15
        '
        Me.Button15.Location = New System.Drawing.Point(55, 447)
        Me.Button15.Name = "Button15"
        Me.Button15.Size = New System.Drawing.Size(75, 23)
        Me.Button15.TabIndex = 22
        Me.Button15.Text = "Edit List"
        Me.Button15.UseVisualStyleBackColor = True
        Me.Button15.Visible = False
        '
        'Button17
        '
        Me.Button17.Location = New System.Drawing.Point(322, 210)
        Me.Button17.Name = "Button17"
        Me.Button17.Size = New System.Drawing.Size(75, 23)
        Me.Button17.TabIndex = 22
        Me.Button17.Text = "Edit List"
        Me.Button17.UseVisualStyleBackColor = True
        Me.Button17.Visible = False
        '
        'Button18
        '
        Me.Button18.Location = New System.Drawing.Point(188, 210)
        Me.Button18.Name = "Button18"
        Me.Button18.Size = New System.Drawing.Size(75, 23)
        Me.Button18.TabIndex = 22
        Me.Button18.Text = "Edit List"
        Me.Button18.UseVisualStyleBackColor = True
        Me.Button18.Visible = False
        '
        'Button19
        '
        Me.Button19.Location = New System.Drawing.Point(55, 210)
        Me.Button19.Name = "Button19"
        Me.Button19.Size = New System.Drawing.Size(75, 23)
        Me.Button19.TabIndex = 22
        Me.Button19.Text = "Edit List"
        Me.Button19.UseVisualStyleBackColor = True
        Me.Button19.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(269, 241)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(67, 13)
        Me.Label7.TabIndex = 21
        Me.Label7.Text = "Bottom Face"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(135, 241)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(59, 13)
        Me.Label8.TabIndex = 21
        Me.Label8.Text = "Right Face"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(2, 241)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(52, 13)
        Me.Label10.TabIndex = 21
        Me.Label10.Text = "Left Face"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(269, 4)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(59, 13)
        Me.Label17.TabIndex = 21
        Me.Label17.Text = "Back Face"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(135, 4)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(58, 13)
        Me.Label18.TabIndex = 21
        Me.Label18.Text = "Front Face"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(2, 4)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(53, 13)
        Me.Label19.TabIndex = 21
        Me.Label19.Text = "Top Face"
        '
        'BasePanel
        '
        Me.BasePanel.AutoScroll = True
        Me.BasePanel.BackColor = System.Drawing.SystemColors.HighlightText
        Me.BasePanel.Controls.Add(Me.TabControlEX1)
        Me.BasePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BasePanel.Location = New System.Drawing.Point(3, 2)
        Me.BasePanel.Margin = New System.Windows.Forms.Padding(4)
        Me.BasePanel.Name = "BasePanel"
        Me.BasePanel.Padding = New System.Windows.Forms.Padding(5)
        Me.BasePanel.Size = New System.Drawing.Size(457, 686)
        Me.BasePanel.TabIndex = 2
        '
        'DataGridViewImageColumn2
        '
        Me.DataGridViewImageColumn2.FillWeight = 1.0!
        Me.DataGridViewImageColumn2.HeaderText = "Available"
        Me.DataGridViewImageColumn2.Image = My.Resources.Resources.Failed
        Me.DataGridViewImageColumn2.MinimumWidth = 12
        Me.DataGridViewImageColumn2.Name = "DataGridViewImageColumn2"
        Me.DataGridViewImageColumn2.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewImageColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.DataGridViewImageColumn2.Width = 60
        '
        'DataGridViewImageColumn4
        '
        Me.DataGridViewImageColumn4.FillWeight = 1.0!
        Me.DataGridViewImageColumn4.HeaderText = "Available"
        Me.DataGridViewImageColumn4.Image = My.Resources.Resources.Failed
        Me.DataGridViewImageColumn4.MinimumWidth = 50
        Me.DataGridViewImageColumn4.Name = "DataGridViewImageColumn4"
        Me.DataGridViewImageColumn4.Width = 52
        '
        'DataGridViewImageColumn5
        '
        Me.DataGridViewImageColumn5.FillWeight = 1.0!
        Me.DataGridViewImageColumn5.HeaderText = "Available"
        Me.DataGridViewImageColumn5.Image = My.Resources.Resources.Failed
        Me.DataGridViewImageColumn5.MinimumWidth = 12
        Me.DataGridViewImageColumn5.Name = "DataGridViewImageColumn5"
        Me.DataGridViewImageColumn5.Width = 52
        '
        'TabControlEX1
        '
        Me.TabControlEX1.AccessibleName = "TabControlEX1"
        '
        'TabPageDesign
        '
        Me.TabPageDesign.AccessibleName = "TabPageDesign"
        '
        'Panel8
        '
        Me.Panel8.AccessibleName = "Panel8"
        '
        'GroupBox2
        '
        Me.GroupBox2.AccessibleName = "GroupBox2"
        '
        'Label5
        '
        Me.Label5.AccessibleName = "Label5"
        '
        'TxtMDToolsPath
        '
        Me.TxtMDToolsPath.AccessibleName = "TxtMDToolsPath"
        '
        'BtnBrowse
        '
        Me.BtnBrowse.AccessibleName = "BtnBrowse"
        '
        'TabPageGeometry
        '
        Me.TabPageGeometry.AccessibleName = "TabPageGeometry"
        '
        'SplitContainerGeometry
        '
        Me.SplitContainerGeometry.AccessibleName = "SplitContainerGeometry"
        '
        'SplitContainerComp
        '
        Me.SplitContainerComp.AccessibleName = "SplitContainerComp"
        '
        'DataGridComponents
        '
        Me.DataGridComponents.AccessibleName = "DataGridComponents"
        '
        'AsgnCompCavityBtn
        '
        Me.AsgnCompCavityBtn.AccessibleName = "AsgnCompCavityBtn"
        '
        'ComponentOutBtn
        '
        Me.ComponentOutBtn.AccessibleName = "ComponentOutBtn"
        '
        'SplitContainerPortNOrifice
        '
        Me.SplitContainerPortNOrifice.AccessibleName = "SplitContainerPortNOrifice"
        '
        'SplitContainerPort
        '
        Me.SplitContainerPort.AccessibleName = "SplitContainerPort"
        '
        'DataGridPorts
        '
        Me.DataGridPorts.AccessibleName = "DataGridPorts"
        '
        'AsgnPortCavityBtn
        '
        Me.AsgnPortCavityBtn.AccessibleName = "AsgnPortCavityBtn"
        '
        'AssgnPortCompOutBtn
        '
        Me.AssgnPortCompOutBtn.AccessibleName = "AssgnPortCompOutBtn"
        '
        'SplitContainerOrifice
        '
        Me.SplitContainerOrifice.AccessibleName = "SplitContainerOrifice"
        '
        'DataGridOrifice
        '
        Me.DataGridOrifice.AccessibleName = "DataGridOrifice"
        '
        'AsgnCavOrificeBtn
        '
        Me.AsgnCavOrificeBtn.AccessibleName = "AsgnCavOrificeBtn"
        '
        'TabPageConstraints
        '
        Me.TabPageConstraints.AccessibleName = "TabPageConstraints"
        '
        'Panel6
        '
        Me.Panel6.AccessibleName = "Panel6"
        '
        'TabControl1
        '
        Me.TabControl1.AccessibleName = "TabControl1"
        '
        'TabPage2
        '
        Me.TabPage2.AccessibleName = "TabPage2"
        '
        'FreePortGrp
        '
        Me.FreePortGrp.AccessibleName = "FreePortGrp"
        '
        'RghtPChk
        '
        Me.RghtPChk.AccessibleName = "RghtPChk"
        '
        'TopPChk
        '
        Me.TopPChk.AccessibleName = "TopPChk"
        '
        'LftPChk
        '
        Me.LftPChk.AccessibleName = "LftPChk"
        '
        'BtmPChk
        '
        Me.BtmPChk.AccessibleName = "BtmPChk"
        '
        'FrntPChk
        '
        Me.FrntPChk.AccessibleName = "FrntPChk"
        '
        'BckPChk
        '
        Me.BckPChk.AccessibleName = "BckPChk"
        '
        'Label40
        '
        Me.Label40.AccessibleName = "Label40"
        '
        'Label39
        '
        Me.Label39.AccessibleName = "Label39"
        '
        'Label38
        '
        Me.Label38.AccessibleName = "Label38"
        '
        'Label22
        '
        Me.Label22.AccessibleName = "Label22"
        '
        'Label21
        '
        Me.Label21.AccessibleName = "Label21"
        '
        'TopPLbl
        '
        Me.TopPLbl.AccessibleName = "TopPLbl"
        '
        'RghtPChkList
        '
        Me.RghtPChkList.AccessibleName = "RghtPChkList"
        '
        'BckPChkList
        '
        Me.BckPChkList.AccessibleName = "BckPChkList"
        '
        'BtmPChkList
        '
        Me.BtmPChkList.AccessibleName = "BtmPChkList"
        '
        'LftpChkList
        '
        Me.LftpChkList.AccessibleName = "LftpChkList"
        '
        'FrntPChkList
        '
        Me.FrntPChkList.AccessibleName = "FrntPChkList"
        '
        'TopPChkList
        '
        Me.TopPChkList.AccessibleName = "TopPChkList"
        '
        'TabPage1
        '
        Me.TabPage1.AccessibleName = "TabPage1"
        '
        'TAbForCatridgesOrPattern
        '
        Me.TAbForCatridgesOrPattern.AccessibleName = "TAbForCatridgesOrPattern"
        '
        'TabPage3
        '
        Me.TabPage3.AccessibleName = "TabPage3"
        '
        'Label30
        '
        Me.Label30.AccessibleName = "Label30"
        '
        'Label26
        '
        Me.Label26.AccessibleName = "Label26"
        '
        'Label25
        '
        Me.Label25.AccessibleName = "Label25"
        '
        'Label28
        '
        Me.Label28.AccessibleName = "Label28"
        '
        'RightVChkList
        '
        Me.RightVChkList.AccessibleName = "RightVChkList"
        '
        'Label29
        '
        Me.Label29.AccessibleName = "Label29"
        '
        'Label27
        '
        Me.Label27.AccessibleName = "Label27"
        '
        'BtmVChkList
        '
        Me.BtmVChkList.AccessibleName = "BtmVChkList"
        '
        'LftVChkList
        '
        Me.LftVChkList.AccessibleName = "LftVChkList"
        '
        'BackVChkList
        '
        Me.BackVChkList.AccessibleName = "BackVChkList"
        '
        'TopVChkList
        '
        Me.TopVChkList.AccessibleName = "TopVChkList"
        '
        'FrontVChkList
        '
        Me.FrontVChkList.AccessibleName = "FrontVChkList"
        '
        'TabPage4
        '
        Me.TabPage4.AccessibleName = "TabPage4"
        '
        'DataGridPattern
        '
        Me.DataGridPattern.AccessibleName = "DataGridPattern"
        '
        'Panel5
        '
        Me.Panel5.AccessibleName = "Panel5"
        '
        'FreValvesGrp
        '
        Me.FreValvesGrp.AccessibleName = "FreValvesGrp"
        '
        'LftVChk
        '
        Me.LftVChk.AccessibleName = "LftVChk"
        '
        'RightChk
        '
        Me.RightChk.AccessibleName = "RightChk"
        '
        'FrontVChk
        '
        Me.FrontVChk.AccessibleName = "FrontVChk"
        '
        'TopVChk
        '
        Me.TopVChk.AccessibleName = "TopVChk"
        '
        'BckVChk
        '
        Me.BckVChk.AccessibleName = "BckVChk"
        '
        'BtmVchk
        '
        Me.BtmVchk.AccessibleName = "BtmVchk"
        '
        'SaveConstrBtn
        '
        Me.SaveConstrBtn.AccessibleName = "SaveConstrBtn"
        '
        'TabPageSubmit
        '
        Me.TabPageSubmit.AccessibleName = "TabPageSubmit"
        '
        'Panel7
        '
        Me.Panel7.AccessibleName = "Panel7"
        '
        'GroupBox5
        '
        Me.GroupBox5.AccessibleName = "GroupBox5"
        '
        'BtnAssignMountingHoleCavity
        '
        Me.BtnAssignMountingHoleCavity.AccessibleName = "BtnAssignMountingHoleCavity"
        '
        'MountFaceComb
        '
        Me.MountFaceComb.AccessibleName = "MountFaceComb"
        '
        'thruRdBtn
        '
        Me.thruRdBtn.AccessibleName = "thruRdBtn"
        '
        'ThrdedRdBtn
        '
        Me.ThrdedRdBtn.AccessibleName = "ThrdedRdBtn"
        '
        'NoneRdioBtn
        '
        Me.NoneRdioBtn.AccessibleName = "NoneRdioBtn"
        '
        'Label11
        '
        Me.Label11.AccessibleName = "Label11"
        '
        'GroupBox1
        '
        Me.GroupBox1.AccessibleName = "GroupBox1"
        '
        'WallThickTxtBox
        '
        Me.WallThickTxtBox.AccessibleName = "WallThickTxtBox"
        '
        'Label4
        '
        Me.Label4.AccessibleName = "Label4"
        '
        'Label2
        '
        Me.Label2.AccessibleName = "Label2"
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        '
        'DrillDiaComb
        '
        Me.DrillDiaComb.AccessibleName = "DrillDiaComb"
        '
        'BlankSizeComb
        '
        Me.BlankSizeComb.AccessibleName = "BlankSizeComb"
        '
        'SlenderTxtBox
        '
        Me.SlenderTxtBox.AccessibleName = "SlenderTxtBox"
        '
        'ClearanceTxtBox
        '
        Me.ClearanceTxtBox.AccessibleName = "ClearanceTxtBox"
        '
        'XDrillComb
        '
        Me.XDrillComb.AccessibleName = "XDrillComb"
        '
        'Label3
        '
        Me.Label3.AccessibleName = "Label3"
        '
        'Label6
        '
        Me.Label6.AccessibleName = "Label6"
        '
        'Label9
        '
        Me.Label9.AccessibleName = "Label9"
        '
        'BtnExport
        '
        Me.BtnExport.AccessibleName = "BtnExport"
        '
        'Save
        '
        Me.Save.AccessibleName = "Save"
        '
        'SbmtAutoDesgBtn
        '
        Me.SbmtAutoDesgBtn.AccessibleName = "SbmtAutoDesgBtn"
        '
        'CheckedListBox1
        '
        Me.CheckedListBox1.AccessibleName = "CheckedListBox1"
        '
        'CheckedListBox2
        '
        Me.CheckedListBox2.AccessibleName = "CheckedListBox2"
        '
        'CheckedListBox3
        '
        Me.CheckedListBox3.AccessibleName = "CheckedListBox3"
        '
        'CheckedListBox4
        '
        Me.CheckedListBox4.AccessibleName = "CheckedListBox4"
        '
        'CheckedListBox5
        '
        Me.CheckedListBox5.AccessibleName = "CheckedListBox5"
        '
        'CheckedListBox6
        '
        Me.CheckedListBox6.AccessibleName = "CheckedListBox6"
        '
        'Button12
        '
        Me.Button12.AccessibleName = "Button12"
        '
        'Button14
        '
        Me.Button14.AccessibleName = "Button14"
        '
        'Button15
        '
        Me.Button15.AccessibleName = "Button15"
        '
        'Button17
        '
        Me.Button17.AccessibleName = "Button17"
        '
        'Button18
        '
        Me.Button18.AccessibleName = "Button18"
        '
        'Button19
        '
        Me.Button19.AccessibleName = "Button19"
        '
        'Label7
        '
        Me.Label7.AccessibleName = "Label7"
        '
        'Label8
        '
        Me.Label8.AccessibleName = "Label8"
        '
        'Label10
        '
        Me.Label10.AccessibleName = "Label10"
        '
        'Label17
        '
        Me.Label17.AccessibleName = "Label17"
        '
        'Label18
        '
        Me.Label18.AccessibleName = "Label18"
        '
        'Label19
        '
        Me.Label19.AccessibleName = "Label19"
        '
        'BasePanel
        '
        Me.BasePanel.AccessibleName = "BasePanel"
        '
        'ExportToMDTools
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.Controls.Add(Me.BasePanel)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "ExportToMDTools"
        Me.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Size = New System.Drawing.Size(463, 690)
        Me.TabControlEX1.ResumeLayout(False)
        Me.TabPageDesign.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TabPageGeometry.ResumeLayout(False)
        Me.SplitContainerGeometry.Panel1.ResumeLayout(False)
        Me.SplitContainerGeometry.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerGeometry, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerGeometry.ResumeLayout(False)
        Me.SplitContainerComp.Panel1.ResumeLayout(False)
        Me.SplitContainerComp.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerComp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerComp.ResumeLayout(False)
        CType(Me.DataGridComponents, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerPortNOrifice.Panel1.ResumeLayout(False)
        Me.SplitContainerPortNOrifice.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerPortNOrifice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerPortNOrifice.ResumeLayout(False)
        Me.SplitContainerPort.Panel1.ResumeLayout(False)
        Me.SplitContainerPort.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerPort.ResumeLayout(False)
        CType(Me.DataGridPorts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerOrifice.Panel1.ResumeLayout(False)
        Me.SplitContainerOrifice.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerOrifice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerOrifice.ResumeLayout(False)
        CType(Me.DataGridOrifice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageConstraints.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.FreePortGrp.ResumeLayout(False)
        Me.FreePortGrp.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TAbForCatridgesOrPattern.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        CType(Me.DataGridPattern, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel5.ResumeLayout(False)
        Me.FreValvesGrp.ResumeLayout(False)
        Me.FreValvesGrp.PerformLayout()
        Me.TabPageSubmit.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.BasePanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
