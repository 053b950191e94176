Partial Friend Class FSettings
  Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSettings))
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.TabSettings = New System.Windows.Forms.TabControl()
        Me.TabApp = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.RadElectrical = New System.Windows.Forms.RadioButton()
        Me.RadHydraulic = New System.Windows.Forms.RadioButton()
        Me.RadPneumatic = New System.Windows.Forms.RadioButton()
        Me.TabUnit = New System.Windows.Forms.TabPage()
        Me.ChkAdvancedUnit = New System.Windows.Forms.CheckBox()
        Me.PanelUnit = New System.Windows.Forms.Panel()
        Me.DataGridViewUnit = New System.Windows.Forms.DataGridView()
        Me.oUnitCategory = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewComboBoxUnit = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.DataGridViewComboBoxAlternateUnit = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.GroupLine4 = New HyDrawControls.GroupLine()
        Me.ChkDualUnit = New System.Windows.Forms.CheckBox()
        Me.ButtonResetUnit = New System.Windows.Forms.Button()
        Me.PanelDwingUnit = New System.Windows.Forms.Panel()
        Me.RadMetric = New System.Windows.Forms.RadioButton()
        Me.RadImperial = New System.Windows.Forms.RadioButton()
        Me.GroupLine14 = New HyDrawControls.GroupLine()
        Me.CombApplicationType = New System.Windows.Forms.ComboBox()
        Me.ComCategory = New System.Windows.Forms.ComboBox()
        Me.TabBalloon = New System.Windows.Forms.TabPage()
        Me.ItemIDCtl1 = New ItemIDCtl()
        Me.TabLine = New System.Windows.Forms.TabPage()
        Me.ConnectionCtl1 = New ConnectionCtl()
        Me.TabPort = New System.Windows.Forms.TabPage()
        Me.ExtrnalPortCtl1 = New ExtrnalPortCtl()
        Me.TabaDataPath = New System.Windows.Forms.TabPage()
        Me.DataPathCtl1 = New DataPathCtl()
        Me.TabMisc = New System.Windows.Forms.TabPage()
        Me.MiscClt1 = New MiscClt()
        Me.TabConnSetting = New System.Windows.Forms.TabPage()
        Me.RadDirectConn = New System.Windows.Forms.RadioButton()
        Me.RadProxy = New System.Windows.Forms.RadioButton()
        Me.TxtPwd = New System.Windows.Forms.TextBox()
        Me.ChkAuth = New System.Windows.Forms.CheckBox()
        Me.LblISettingPassword = New System.Windows.Forms.Label()
        Me.GroupLine8 = New HyDrawControls.GroupLine()
        Me.TxtUserName = New System.Windows.Forms.TextBox()
        Me.LblISettingUserName = New System.Windows.Forms.Label()
        Me.LblISettingAddress = New System.Windows.Forms.Label()
        Me.LblISettingsPort = New System.Windows.Forms.Label()
        Me.TxtHost = New System.Windows.Forms.TextBox()
        Me.TxtPort = New System.Windows.Forms.TextBox()
        Me.ERPSettings = New System.Windows.Forms.TabPage()
        Me.ERPSettingsCtl1 = New ERPSettingsCtl()
        Me.GaugePort = New System.Windows.Forms.TabPage()
        Me.GaugePortCtl1 = New GaugePortCtl()
        Me.Lists = New System.Windows.Forms.TabPage()
        Me.ListsCtl1 = New ListsCtl()
        Me.TabPropertyDisplay = New System.Windows.Forms.TabPage()
        Me.BtnSelectDispProp = New System.Windows.Forms.Button()
        Me.BtnReset = New System.Windows.Forms.Button()
        Me.PortDataGridView = New System.Windows.Forms.DataGridView()
        Me.PortPropertyName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewCheckBoxColumn1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ConnDataGridView = New System.Windows.Forms.DataGridView()
        Me.ConnPropertyName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewCheckBoxColumn2 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.GroupLineConn = New HyDrawControls.GroupLine()
        Me.GroupLinePort = New HyDrawControls.GroupLine()
        Me.CompDataGridView = New System.Windows.Forms.DataGridView()
        Me.PropertyName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PropShow = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.GroupLineComp = New HyDrawControls.GroupLine()
        Me.TitleBlock = New System.Windows.Forms.TabPage()
        Me.DGVTitleSize = New System.Windows.Forms.DataGridView()
        Me.oSize = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnFileName = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.TitleBlockBrowse = New System.Windows.Forms.Button()
        Me.TxtBoderName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtPath = New System.Windows.Forms.TextBox()
        Me.TxtTitleName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupLine2 = New HyDrawControls.GroupLine()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.TabNewBalloon = New System.Windows.Forms.TabPage()
        Me.HoseBalloonCtrl = New HeadingControlBalloon()
        Me.SubSystemBalloonCtrl = New HeadingControlBalloon()
        Me.AccessoryBalloonCtrl = New HeadingControlBalloon()
        Me.CompBalloonCtrl = New HeadingControlBalloon()
        Me.GroupLine7 = New HyDrawControls.GroupLine()
        Me.GroupLine6 = New HyDrawControls.GroupLine()
        Me.GroupLine5 = New HyDrawControls.GroupLine()
        Me.ChkPortBalloons = New System.Windows.Forms.CheckBox()
        Me.GroupLine3 = New HyDrawControls.GroupLine()
        Me.SearchCriteria = New System.Windows.Forms.TabPage()
        Me.SearchCriteriaDataGridColumnView = New System.Windows.Forms.DataGridView()
        Me.Col_PropertyName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.oRange = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupLineSearchCriteria = New HyDrawControls.GroupLine()
        Me.SearchUsing = New HyDrawControls.GroupLine()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.SearchCriteriaAddNewBtn = New System.Windows.Forms.Button()
        Me.SearchCriteriaDeleteColumnBtn = New System.Windows.Forms.Button()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.RadPartNo = New System.Windows.Forms.RadioButton()
        Me.RadModelCode = New System.Windows.Forms.RadioButton()
        Me.MDToolsLibrary = New System.Windows.Forms.TabPage()
        Me.PanelSQLMDTools = New System.Windows.Forms.Panel()
        Me.LblCavityCommon = New System.Windows.Forms.Label()
        Me.TextMDMM = New System.Windows.Forms.TextBox()
        Me.LblCavityMM = New System.Windows.Forms.Label()
        Me.LblCavityInch = New System.Windows.Forms.Label()
        Me.TextMDCommon = New System.Windows.Forms.TextBox()
        Me.TextMDInch = New System.Windows.Forms.TextBox()
        Me.LblMDLib = New System.Windows.Forms.Label()
        Me.TextMDToolPath = New System.Windows.Forms.TextBox()
        Me.MDToolPathBrowse = New System.Windows.Forms.Button()
        Me.ButtOK = New System.Windows.Forms.Button()
        Me.ButtCancel = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ToolTipSettings = New System.Windows.Forms.ToolTip(Me.components)
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabSettings.SuspendLayout()
        Me.TabApp.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TabUnit.SuspendLayout()
        Me.PanelUnit.SuspendLayout()
        CType(Me.DataGridViewUnit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelDwingUnit.SuspendLayout()
        Me.TabBalloon.SuspendLayout()
        Me.TabLine.SuspendLayout()
        Me.TabPort.SuspendLayout()
        Me.TabaDataPath.SuspendLayout()
        Me.TabMisc.SuspendLayout()
        Me.TabConnSetting.SuspendLayout()
        Me.ERPSettings.SuspendLayout()
        Me.GaugePort.SuspendLayout()
        Me.Lists.SuspendLayout()
        Me.TabPropertyDisplay.SuspendLayout()
        CType(Me.PortDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConnDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CompDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TitleBlock.SuspendLayout()
        CType(Me.DGVTitleSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabNewBalloon.SuspendLayout()
        Me.SearchCriteria.SuspendLayout()
        CType(Me.SearchCriteriaDataGridColumnView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.MDToolsLibrary.SuspendLayout()
        Me.PanelSQLMDTools.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabSettings
        '
        Me.TabSettings.AccessibleName = "TabSettings"
        Me.TabSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabSettings.Controls.Add(Me.TabApp)
        Me.TabSettings.Controls.Add(Me.TabUnit)
        Me.TabSettings.Controls.Add(Me.TabBalloon)
        Me.TabSettings.Controls.Add(Me.TabLine)
        Me.TabSettings.Controls.Add(Me.TabPort)
        Me.TabSettings.Controls.Add(Me.TabaDataPath)
        Me.TabSettings.Controls.Add(Me.TabMisc)
        Me.TabSettings.Controls.Add(Me.TabConnSetting)
        Me.TabSettings.Controls.Add(Me.ERPSettings)
        Me.TabSettings.Controls.Add(Me.GaugePort)
        Me.TabSettings.Controls.Add(Me.Lists)
        Me.TabSettings.Controls.Add(Me.TabPropertyDisplay)
        Me.TabSettings.Controls.Add(Me.TitleBlock)
        Me.TabSettings.Controls.Add(Me.TabNewBalloon)
        Me.TabSettings.Controls.Add(Me.SearchCriteria)
        Me.TabSettings.Controls.Add(Me.MDToolsLibrary)
        Me.TabSettings.Location = New System.Drawing.Point(0, 0)
        Me.TabSettings.Multiline = True
        Me.TabSettings.Name = "TabSettings"
        Me.TabSettings.SelectedIndex = 0
        Me.TabSettings.ShowToolTips = True
        Me.TabSettings.Size = New System.Drawing.Size(632, 493)
        Me.TabSettings.SizeMode = System.Windows.Forms.TabSizeMode.FillToRight
        Me.TabSettings.TabIndex = 0
        '
        'TabApp
        '
        Me.TabApp.AccessibleName = "TabApp"
        Me.TabApp.BackColor = System.Drawing.Color.Transparent
        Me.TabApp.Controls.Add(Me.Panel1)
        Me.TabApp.Location = New System.Drawing.Point(4, 40)
        Me.TabApp.Name = "TabApp"
        Me.TabApp.Padding = New System.Windows.Forms.Padding(3)
        Me.TabApp.Size = New System.Drawing.Size(624, 449)
        Me.TabApp.TabIndex = 9
        Me.TabApp.Text = "Application"
        Me.TabApp.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.AccessibleName = "Panel1"
        Me.Panel1.Controls.Add(Me.RadElectrical)
        Me.Panel1.Controls.Add(Me.RadHydraulic)
        Me.Panel1.Controls.Add(Me.RadPneumatic)
        Me.Panel1.Location = New System.Drawing.Point(10, 11)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(531, 186)
        Me.Panel1.TabIndex = 0
        '
        'RadElectrical
        '
        Me.RadElectrical.AccessibleName = "RadElectrical"
        Me.RadElectrical.AutoSize = True
        Me.RadElectrical.Location = New System.Drawing.Point(12, 80)
        Me.RadElectrical.Name = "RadElectrical"
        Me.RadElectrical.Size = New System.Drawing.Size(68, 17)
        Me.RadElectrical.TabIndex = 2
        Me.RadElectrical.Text = "Electrical"
        Me.RadElectrical.UseVisualStyleBackColor = True
        '
        'RadHydraulic
        '
        Me.RadHydraulic.AccessibleName = "RadHydraulic"
        Me.RadHydraulic.AutoSize = True
        Me.RadHydraulic.Checked = True
        Me.RadHydraulic.Location = New System.Drawing.Point(12, 10)
        Me.RadHydraulic.Name = "RadHydraulic"
        Me.RadHydraulic.Size = New System.Drawing.Size(69, 17)
        Me.RadHydraulic.TabIndex = 0
        Me.RadHydraulic.TabStop = True
        Me.RadHydraulic.Text = "Hydraulic"
        Me.RadHydraulic.UseVisualStyleBackColor = True
        '
        'RadPneumatic
        '
        Me.RadPneumatic.AccessibleName = "RadPneumatic"
        Me.RadPneumatic.AutoSize = True
        Me.RadPneumatic.Location = New System.Drawing.Point(12, 45)
        Me.RadPneumatic.Name = "RadPneumatic"
        Me.RadPneumatic.Size = New System.Drawing.Size(75, 17)
        Me.RadPneumatic.TabIndex = 1
        Me.RadPneumatic.Text = "Pneumatic"
        Me.RadPneumatic.UseVisualStyleBackColor = True
        '
        'TabUnit
        '
        Me.TabUnit.AccessibleName = "TabUnit"
        Me.TabUnit.BackColor = System.Drawing.Color.Transparent
        Me.TabUnit.Controls.Add(Me.ChkAdvancedUnit)
        Me.TabUnit.Controls.Add(Me.PanelUnit)
        Me.TabUnit.Controls.Add(Me.PanelDwingUnit)
        Me.TabUnit.Controls.Add(Me.GroupLine14)
        Me.TabUnit.Controls.Add(Me.CombApplicationType)
        Me.TabUnit.Controls.Add(Me.ComCategory)
        Me.TabUnit.Location = New System.Drawing.Point(4, 40)
        Me.TabUnit.Name = "TabUnit"
        Me.TabUnit.Padding = New System.Windows.Forms.Padding(3)
        Me.TabUnit.Size = New System.Drawing.Size(624, 449)
        Me.TabUnit.TabIndex = 8
        Me.TabUnit.Text = "Units"
        Me.TabUnit.UseVisualStyleBackColor = True
        '
        'ChkAdvancedUnit
        '
        Me.ChkAdvancedUnit.AccessibleName = "ChkAdvancedUnit"
        Me.ChkAdvancedUnit.Appearance = System.Windows.Forms.Appearance.Button
        Me.ChkAdvancedUnit.AutoSize = True
        Me.ChkAdvancedUnit.Location = New System.Drawing.Point(508, 30)
        Me.ChkAdvancedUnit.Name = "ChkAdvancedUnit"
        Me.ChkAdvancedUnit.Size = New System.Drawing.Size(105, 23)
        Me.ChkAdvancedUnit.TabIndex = 6
        Me.ChkAdvancedUnit.Text = "Advanced Options"
        Me.ChkAdvancedUnit.UseVisualStyleBackColor = True
        '
        'PanelUnit
        '
        Me.PanelUnit.AccessibleName = "PanelUnit"
        Me.PanelUnit.Controls.Add(Me.DataGridViewUnit)
        Me.PanelUnit.Controls.Add(Me.GroupLine4)
        Me.PanelUnit.Controls.Add(Me.ChkDualUnit)
        Me.PanelUnit.Controls.Add(Me.ButtonResetUnit)
        Me.PanelUnit.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelUnit.Location = New System.Drawing.Point(3, 67)
        Me.PanelUnit.Name = "PanelUnit"
        Me.PanelUnit.Size = New System.Drawing.Size(618, 379)
        Me.PanelUnit.TabIndex = 4
        '
        'DataGridViewUnit
        '
        Me.DataGridViewUnit.AccessibleName = "DataGridViewUnit"
        Me.DataGridViewUnit.AllowUserToAddRows = False
        Me.DataGridViewUnit.AllowUserToDeleteRows = False
        Me.DataGridViewUnit.AllowUserToResizeRows = False
        Me.DataGridViewUnit.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridViewUnit.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.2!)
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewUnit.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridViewUnit.ColumnHeadersHeight = 30
        Me.DataGridViewUnit.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridViewUnit.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.oUnitCategory, Me.DataGridViewComboBoxUnit, Me.DataGridViewComboBoxAlternateUnit})
        Me.DataGridViewUnit.Cursor = System.Windows.Forms.Cursors.Default
        Me.DataGridViewUnit.Location = New System.Drawing.Point(7, 31)
        Me.DataGridViewUnit.Name = "DataGridViewUnit"
        Me.DataGridViewUnit.RowHeadersVisible = False
        Me.DataGridViewUnit.RowHeadersWidth = 20
        Me.DataGridViewUnit.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewUnit.ShowCellErrors = False
        Me.DataGridViewUnit.ShowRowErrors = False
        Me.DataGridViewUnit.Size = New System.Drawing.Size(605, 304)
        Me.DataGridViewUnit.TabIndex = 9
        Me.DataGridViewUnit.TabStop = False
        '
        'oUnitCategory
        '
        Me.oUnitCategory.HeaderText = "Unit Category"
        Me.oUnitCategory.Name = "oUnitCategory"
        Me.oUnitCategory.ReadOnly = True
        '
        'DataGridViewComboBoxUnit
        '
        Me.DataGridViewComboBoxUnit.FillWeight = 75.59898!
        Me.DataGridViewComboBoxUnit.HeaderText = "Primary Unit"
        Me.DataGridViewComboBoxUnit.Name = "DataGridViewComboBoxUnit"
        '
        'DataGridViewComboBoxAlternateUnit
        '
        Me.DataGridViewComboBoxAlternateUnit.FillWeight = 139.8645!
        Me.DataGridViewComboBoxAlternateUnit.HeaderText = "Alternate Unit"
        Me.DataGridViewComboBoxAlternateUnit.Name = "DataGridViewComboBoxAlternateUnit"
        '
        'GroupLine4
        '
        Me.GroupLine4.AccessibleName = "GroupLine4"
        Me.GroupLine4.Caption = "Modify units"
        Me.GroupLine4.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine4.Location = New System.Drawing.Point(5, 7)
        Me.GroupLine4.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine4.Name = "GroupLine4"
        Me.GroupLine4.Size = New System.Drawing.Size(605, 18)
        Me.GroupLine4.TabIndex = 7
        Me.GroupLine4.TabStop = False
        Me.GroupLine4.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'ChkDualUnit
        '
        Me.ChkDualUnit.AccessibleName = "ChkDualUnit"
        Me.ChkDualUnit.AutoSize = True
        Me.ChkDualUnit.Location = New System.Drawing.Point(3, 340)
        Me.ChkDualUnit.Name = "ChkDualUnit"
        Me.ChkDualUnit.Size = New System.Drawing.Size(124, 17)
        Me.ChkDualUnit.TabIndex = 6
        Me.ChkDualUnit.Text = "Display alternate unit"
        Me.ChkDualUnit.UseVisualStyleBackColor = True
        '
        'ButtonResetUnit
        '
        Me.ButtonResetUnit.AccessibleName = "ButtonResetUnit"
        Me.ButtonResetUnit.Location = New System.Drawing.Point(529, 340)
        Me.ButtonResetUnit.Name = "ButtonResetUnit"
        Me.ButtonResetUnit.Size = New System.Drawing.Size(81, 25)
        Me.ButtonResetUnit.TabIndex = 4
        Me.ButtonResetUnit.Text = "Reset"
        Me.ButtonResetUnit.UseVisualStyleBackColor = True
        '
        'PanelDwingUnit
        '
        Me.PanelDwingUnit.AccessibleName = "PanelDwingUnit"
        Me.PanelDwingUnit.Controls.Add(Me.RadMetric)
        Me.PanelDwingUnit.Controls.Add(Me.RadImperial)
        Me.PanelDwingUnit.Location = New System.Drawing.Point(8, 22)
        Me.PanelDwingUnit.Name = "PanelDwingUnit"
        Me.PanelDwingUnit.Size = New System.Drawing.Size(476, 39)
        Me.PanelDwingUnit.TabIndex = 0
        '
        'RadMetric
        '
        Me.RadMetric.AccessibleName = "RadMetric"
        Me.RadMetric.AutoSize = True
        Me.RadMetric.Location = New System.Drawing.Point(262, 11)
        Me.RadMetric.Name = "RadMetric"
        Me.RadMetric.Size = New System.Drawing.Size(54, 17)
        Me.RadMetric.TabIndex = 1
        Me.RadMetric.Text = "Metric"
        Me.RadMetric.UseVisualStyleBackColor = True
        '
        'RadImperial
        '
        Me.RadImperial.AccessibleName = "RadImperial"
        Me.RadImperial.AutoSize = True
        Me.RadImperial.Location = New System.Drawing.Point(39, 11)
        Me.RadImperial.Name = "RadImperial"
        Me.RadImperial.Size = New System.Drawing.Size(61, 17)
        Me.RadImperial.TabIndex = 0
        Me.RadImperial.Text = "Imperial"
        Me.RadImperial.UseVisualStyleBackColor = True
        '
        'GroupLine14
        '
        Me.GroupLine14.AccessibleName = "GroupLine14"
        Me.GroupLine14.Caption = "Drawing units"
        Me.GroupLine14.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine14.Location = New System.Drawing.Point(8, 3)
        Me.GroupLine14.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine14.Name = "GroupLine14"
        Me.GroupLine14.Size = New System.Drawing.Size(608, 19)
        Me.GroupLine14.TabIndex = 0
        Me.GroupLine14.TabStop = False
        Me.GroupLine14.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'CombApplicationType
        '
        Me.CombApplicationType.AccessibleName = "CombApplicationType"
        Me.CombApplicationType.FormattingEnabled = True
        Me.CombApplicationType.Location = New System.Drawing.Point(589, 347)
        Me.CombApplicationType.Name = "CombApplicationType"
        Me.CombApplicationType.Size = New System.Drawing.Size(150, 21)
        Me.CombApplicationType.TabIndex = 3
        Me.CombApplicationType.Visible = False
        '
        'ComCategory
        '
        Me.ComCategory.AccessibleName = "ComCategory"
        Me.ComCategory.FormattingEnabled = True
        Me.ComCategory.Location = New System.Drawing.Point(637, 394)
        Me.ComCategory.Name = "ComCategory"
        Me.ComCategory.Size = New System.Drawing.Size(106, 21)
        Me.ComCategory.TabIndex = 0
        '
        'TabBalloon
        '
        Me.TabBalloon.AccessibleName = "TabBalloon"
        Me.TabBalloon.BackColor = System.Drawing.Color.Transparent
        Me.TabBalloon.Controls.Add(Me.ItemIDCtl1)
        Me.TabBalloon.Location = New System.Drawing.Point(4, 40)
        Me.TabBalloon.Name = "TabBalloon"
        Me.TabBalloon.Size = New System.Drawing.Size(624, 449)
        Me.TabBalloon.TabIndex = 2
        Me.TabBalloon.Text = "Item ID"
        Me.TabBalloon.UseVisualStyleBackColor = True
        '
        'ItemIDCtl1
        '
        Me.ItemIDCtl1.AccessibleName = "ItemIDCtl"
        Me.ItemIDCtl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemIDCtl1.Location = New System.Drawing.Point(0, 0)
        Me.ItemIDCtl1.Name = "ItemIDCtl1"
        Me.ItemIDCtl1.Size = New System.Drawing.Size(624, 449)
        Me.ItemIDCtl1.TabIndex = 0
        '
        'TabLine
        '
        Me.TabLine.AccessibleName = "TabLine"
        Me.TabLine.AutoScroll = True
        Me.TabLine.BackColor = System.Drawing.Color.Transparent
        Me.TabLine.Controls.Add(Me.ConnectionCtl1)
        Me.TabLine.ForeColor = System.Drawing.Color.Black
        Me.TabLine.Location = New System.Drawing.Point(4, 40)
        Me.TabLine.Name = "TabLine"
        Me.TabLine.Size = New System.Drawing.Size(624, 449)
        Me.TabLine.TabIndex = 7
        Me.TabLine.Text = "Connection"
        Me.TabLine.UseVisualStyleBackColor = True
        '
        'ConnectionCtl1
        '
        Me.ConnectionCtl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConnectionCtl1.Location = New System.Drawing.Point(0, 0)
        Me.ConnectionCtl1.Name = "ConnectionCtl1"
        Me.ConnectionCtl1.Size = New System.Drawing.Size(624, 449)
        Me.ConnectionCtl1.TabIndex = 0
        '
        'TabPort
        '
        Me.TabPort.AccessibleName = "TabPort"
        Me.TabPort.BackColor = System.Drawing.Color.Transparent
        Me.TabPort.Controls.Add(Me.ExtrnalPortCtl1)
        Me.TabPort.Location = New System.Drawing.Point(4, 40)
        Me.TabPort.Name = "TabPort"
        Me.TabPort.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPort.Size = New System.Drawing.Size(624, 449)
        Me.TabPort.TabIndex = 1
        Me.TabPort.Text = "External Port"
        Me.TabPort.UseVisualStyleBackColor = True
        '
        'ExtrnalPortCtl1
        '
        Me.ExtrnalPortCtl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExtrnalPortCtl1.Location = New System.Drawing.Point(3, 3)
        Me.ExtrnalPortCtl1.Name = "ExtrnalPortCtl1"
        Me.ExtrnalPortCtl1.Size = New System.Drawing.Size(618, 443)
        Me.ExtrnalPortCtl1.TabIndex = 0
        '
        'TabaDataPath
        '
        Me.TabaDataPath.AccessibleName = "TabaDataPath"
        Me.TabaDataPath.BackColor = System.Drawing.Color.Transparent
        Me.TabaDataPath.Controls.Add(Me.DataPathCtl1)
        Me.TabaDataPath.Location = New System.Drawing.Point(4, 40)
        Me.TabaDataPath.Name = "TabaDataPath"
        Me.TabaDataPath.Size = New System.Drawing.Size(624, 449)
        Me.TabaDataPath.TabIndex = 3
        Me.TabaDataPath.Text = "Library Path"
        Me.TabaDataPath.UseVisualStyleBackColor = True
        '
        'DataPathCtl1
        '
        Me.DataPathCtl1.BackColor = System.Drawing.Color.Transparent
        Me.DataPathCtl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataPathCtl1.Location = New System.Drawing.Point(0, 0)
        Me.DataPathCtl1.Name = "DataPathCtl1"
        Me.DataPathCtl1.Size = New System.Drawing.Size(624, 449)
        Me.DataPathCtl1.TabIndex = 0
        '
        'TabMisc
        '
        Me.TabMisc.AccessibleName = "TabMisc"
        Me.TabMisc.BackColor = System.Drawing.Color.Transparent
        Me.TabMisc.Controls.Add(Me.MiscClt1)
        Me.TabMisc.Location = New System.Drawing.Point(4, 40)
        Me.TabMisc.Name = "TabMisc"
        Me.TabMisc.Size = New System.Drawing.Size(624, 449)
        Me.TabMisc.TabIndex = 4
        Me.TabMisc.Text = "Misc."
        Me.TabMisc.UseVisualStyleBackColor = True
        '
        'MiscClt1
        '
        Me.MiscClt1.BackColor = System.Drawing.Color.Transparent
        Me.MiscClt1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MiscClt1.Location = New System.Drawing.Point(0, 0)
        Me.MiscClt1.Name = "MiscClt1"
        Me.MiscClt1.Size = New System.Drawing.Size(624, 449)
        Me.MiscClt1.TabIndex = 0
        '
        'TabConnSetting
        '
        Me.TabConnSetting.AccessibleName = "TabConnSetting"
        Me.TabConnSetting.BackColor = System.Drawing.Color.Transparent
        Me.TabConnSetting.Controls.Add(Me.RadDirectConn)
        Me.TabConnSetting.Controls.Add(Me.RadProxy)
        Me.TabConnSetting.Controls.Add(Me.TxtPwd)
        Me.TabConnSetting.Controls.Add(Me.ChkAuth)
        Me.TabConnSetting.Controls.Add(Me.LblISettingPassword)
        Me.TabConnSetting.Controls.Add(Me.GroupLine8)
        Me.TabConnSetting.Controls.Add(Me.TxtUserName)
        Me.TabConnSetting.Controls.Add(Me.LblISettingUserName)
        Me.TabConnSetting.Controls.Add(Me.LblISettingAddress)
        Me.TabConnSetting.Controls.Add(Me.LblISettingsPort)
        Me.TabConnSetting.Controls.Add(Me.TxtHost)
        Me.TabConnSetting.Controls.Add(Me.TxtPort)
        Me.TabConnSetting.Location = New System.Drawing.Point(4, 40)
        Me.TabConnSetting.Name = "TabConnSetting"
        Me.TabConnSetting.Padding = New System.Windows.Forms.Padding(3)
        Me.TabConnSetting.Size = New System.Drawing.Size(624, 449)
        Me.TabConnSetting.TabIndex = 10
        Me.TabConnSetting.Text = "Internet Settings"
        Me.TabConnSetting.UseVisualStyleBackColor = True
        '
        'RadDirectConn
        '
        Me.RadDirectConn.AccessibleName = "RadDirectConn"
        Me.RadDirectConn.AutoSize = True
        Me.RadDirectConn.Checked = True
        Me.RadDirectConn.Location = New System.Drawing.Point(28, 25)
        Me.RadDirectConn.Name = "RadDirectConn"
        Me.RadDirectConn.Size = New System.Drawing.Size(159, 17)
        Me.RadDirectConn.TabIndex = 0
        Me.RadDirectConn.TabStop = True
        Me.RadDirectConn.Text = "Automatically detect settings"
        Me.RadDirectConn.UseVisualStyleBackColor = True
        '
        'RadProxy
        '
        Me.RadProxy.AccessibleName = "RadProxy"
        Me.RadProxy.AutoSize = True
        Me.RadProxy.Location = New System.Drawing.Point(28, 52)
        Me.RadProxy.Name = "RadProxy"
        Me.RadProxy.Size = New System.Drawing.Size(104, 17)
        Me.RadProxy.TabIndex = 1
        Me.RadProxy.Text = "Use proxy server"
        Me.RadProxy.UseVisualStyleBackColor = True
        '
        'TxtPwd
        '
        Me.TxtPwd.AccessibleName = "TxtPwd"
        Me.TxtPwd.Enabled = False
        Me.TxtPwd.Location = New System.Drawing.Point(301, 204)
        Me.TxtPwd.Name = "TxtPwd"
        Me.TxtPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtPwd.Size = New System.Drawing.Size(129, 20)
        Me.TxtPwd.TabIndex = 4
        '
        'ChkAuth
        '
        Me.ChkAuth.AccessibleName = "ChkAuth"
        Me.ChkAuth.AutoSize = True
        Me.ChkAuth.Location = New System.Drawing.Point(28, 160)
        Me.ChkAuth.Name = "ChkAuth"
        Me.ChkAuth.Size = New System.Drawing.Size(129, 17)
        Me.ChkAuth.TabIndex = 2
        Me.ChkAuth.Text = "Enable authentication"
        Me.ChkAuth.UseVisualStyleBackColor = True
        '
        'LblISettingPassword
        '
        Me.LblISettingPassword.AccessibleName = "LblISettingPassword"
        Me.LblISettingPassword.AutoSize = True
        Me.LblISettingPassword.Location = New System.Drawing.Point(298, 186)
        Me.LblISettingPassword.Name = "LblISettingPassword"
        Me.LblISettingPassword.Size = New System.Drawing.Size(53, 13)
        Me.LblISettingPassword.TabIndex = 7
        Me.LblISettingPassword.Text = "Password"
        '
        'GroupLine8
        '
        Me.GroupLine8.AccessibleName = "GroupLine8"
        Me.GroupLine8.Caption = "Configuration"
        Me.GroupLine8.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine8.Location = New System.Drawing.Point(8, 3)
        Me.GroupLine8.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine8.Name = "GroupLine8"
        Me.GroupLine8.Size = New System.Drawing.Size(526, 19)
        Me.GroupLine8.TabIndex = 100
        Me.GroupLine8.TabStop = False
        Me.GroupLine8.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'TxtUserName
        '
        Me.TxtUserName.AccessibleName = "TxtUserName"
        Me.TxtUserName.Enabled = False
        Me.TxtUserName.Location = New System.Drawing.Point(53, 204)
        Me.TxtUserName.Name = "TxtUserName"
        Me.TxtUserName.Size = New System.Drawing.Size(172, 20)
        Me.TxtUserName.TabIndex = 3
        '
        'LblISettingUserName
        '
        Me.LblISettingUserName.AccessibleName = "LblISettingUserName"
        Me.LblISettingUserName.AutoSize = True
        Me.LblISettingUserName.Location = New System.Drawing.Point(50, 186)
        Me.LblISettingUserName.Name = "LblISettingUserName"
        Me.LblISettingUserName.Size = New System.Drawing.Size(58, 13)
        Me.LblISettingUserName.TabIndex = 5
        Me.LblISettingUserName.Text = "User name"
        '
        'LblISettingAddress
        '
        Me.LblISettingAddress.AccessibleName = "LblISettingAddress"
        Me.LblISettingAddress.AutoSize = True
        Me.LblISettingAddress.Location = New System.Drawing.Point(50, 84)
        Me.LblISettingAddress.Name = "LblISettingAddress"
        Me.LblISettingAddress.Size = New System.Drawing.Size(45, 13)
        Me.LblISettingAddress.TabIndex = 0
        Me.LblISettingAddress.Text = "Address"
        '
        'LblISettingsPort
        '
        Me.LblISettingsPort.AccessibleName = "LblISettingsPort"
        Me.LblISettingsPort.AutoSize = True
        Me.LblISettingsPort.Location = New System.Drawing.Point(452, 84)
        Me.LblISettingsPort.Name = "LblISettingsPort"
        Me.LblISettingsPort.Size = New System.Drawing.Size(26, 13)
        Me.LblISettingsPort.TabIndex = 2
        Me.LblISettingsPort.Text = "Port"
        '
        'TxtHost
        '
        Me.TxtHost.AccessibleName = "TxtHost"
        Me.TxtHost.Location = New System.Drawing.Point(53, 102)
        Me.TxtHost.Name = "TxtHost"
        Me.TxtHost.Size = New System.Drawing.Size(377, 20)
        Me.TxtHost.TabIndex = 0
        '
        'TxtPort
        '
        Me.TxtPort.AccessibleName = "TxtPort"
        Me.TxtPort.Location = New System.Drawing.Point(455, 102)
        Me.TxtPort.MaxLength = 5
        Me.TxtPort.Name = "TxtPort"
        Me.TxtPort.Size = New System.Drawing.Size(63, 20)
        Me.TxtPort.TabIndex = 1
        '
        'ERPSettings
        '
        Me.ERPSettings.AccessibleName = "ERPSettings"
        Me.ERPSettings.Controls.Add(Me.ERPSettingsCtl1)
        Me.ERPSettings.Location = New System.Drawing.Point(4, 40)
        Me.ERPSettings.Name = "ERPSettings"
        Me.ERPSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.ERPSettings.Size = New System.Drawing.Size(624, 449)
        Me.ERPSettings.TabIndex = 12
        Me.ERPSettings.Text = "Update From Excel"
        Me.ERPSettings.UseVisualStyleBackColor = True
        '
        'ERPSettingsCtl1
        '
        Me.ERPSettingsCtl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ERPSettingsCtl1.Location = New System.Drawing.Point(3, 3)
        Me.ERPSettingsCtl1.Name = "ERPSettingsCtl1"
        Me.ERPSettingsCtl1.Size = New System.Drawing.Size(618, 443)
        Me.ERPSettingsCtl1.TabIndex = 0
        '
        'GaugePort
        '
        Me.GaugePort.AccessibleName = "GaugePort"
        Me.GaugePort.Controls.Add(Me.GaugePortCtl1)
        Me.GaugePort.Location = New System.Drawing.Point(4, 40)
        Me.GaugePort.Name = "GaugePort"
        Me.GaugePort.Size = New System.Drawing.Size(624, 449)
        Me.GaugePort.TabIndex = 13
        Me.GaugePort.Text = "Gauge Port"
        Me.GaugePort.UseVisualStyleBackColor = True
        '
        'GaugePortCtl1
        '
        Me.GaugePortCtl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GaugePortCtl1.Location = New System.Drawing.Point(0, 0)
        Me.GaugePortCtl1.Name = "GaugePortCtl1"
        Me.GaugePortCtl1.Size = New System.Drawing.Size(624, 449)
        Me.GaugePortCtl1.TabIndex = 0
        '
        'Lists
        '
        Me.Lists.AccessibleName = "Lists"
        Me.Lists.Controls.Add(Me.ListsCtl1)
        Me.Lists.Location = New System.Drawing.Point(4, 40)
        Me.Lists.Name = "Lists"
        Me.Lists.Size = New System.Drawing.Size(624, 449)
        Me.Lists.TabIndex = 14
        Me.Lists.Text = "Lists && Charts"
        Me.Lists.UseVisualStyleBackColor = True
        '
        'ListsCtl1
        '
        Me.ListsCtl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListsCtl1.Location = New System.Drawing.Point(0, 0)
        Me.ListsCtl1.Name = "ListsCtl1"
        Me.ListsCtl1.Size = New System.Drawing.Size(624, 449)
        Me.ListsCtl1.TabIndex = 0
        '
        'TabPropertyDisplay
        '
        Me.TabPropertyDisplay.AccessibleName = "TabPropertyDisplay"
        Me.TabPropertyDisplay.Controls.Add(Me.BtnSelectDispProp)
        Me.TabPropertyDisplay.Controls.Add(Me.BtnReset)
        Me.TabPropertyDisplay.Controls.Add(Me.PortDataGridView)
        Me.TabPropertyDisplay.Controls.Add(Me.ConnDataGridView)
        Me.TabPropertyDisplay.Controls.Add(Me.GroupLineConn)
        Me.TabPropertyDisplay.Controls.Add(Me.GroupLinePort)
        Me.TabPropertyDisplay.Controls.Add(Me.CompDataGridView)
        Me.TabPropertyDisplay.Controls.Add(Me.GroupLineComp)
        Me.TabPropertyDisplay.Location = New System.Drawing.Point(4, 40)
        Me.TabPropertyDisplay.Name = "TabPropertyDisplay"
        Me.TabPropertyDisplay.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPropertyDisplay.Size = New System.Drawing.Size(624, 449)
        Me.TabPropertyDisplay.TabIndex = 15
        Me.TabPropertyDisplay.Text = "Property Display"
        Me.TabPropertyDisplay.UseVisualStyleBackColor = True
        '
        'BtnSelectDispProp
        '
        Me.BtnSelectDispProp.AccessibleName = "BtnSelectDispProp"
        Me.BtnSelectDispProp.Location = New System.Drawing.Point(8, 386)
        Me.BtnSelectDispProp.Name = "BtnSelectDispProp"
        Me.BtnSelectDispProp.Size = New System.Drawing.Size(88, 26)
        Me.BtnSelectDispProp.TabIndex = 24
        Me.BtnSelectDispProp.Tag = "0"
        Me.BtnSelectDispProp.Text = "None"
        Me.BtnSelectDispProp.UseVisualStyleBackColor = True
        '
        'BtnReset
        '
        Me.BtnReset.AccessibleName = "BtnReset"
        Me.BtnReset.Location = New System.Drawing.Point(528, 387)
        Me.BtnReset.Name = "BtnReset"
        Me.BtnReset.Size = New System.Drawing.Size(85, 25)
        Me.BtnReset.TabIndex = 23
        Me.BtnReset.Text = "Reset"
        Me.BtnReset.UseVisualStyleBackColor = True
        '
        'PortDataGridView
        '
        Me.PortDataGridView.AccessibleName = "PortDataGridView"
        Me.PortDataGridView.AllowUserToAddRows = False
        Me.PortDataGridView.AllowUserToDeleteRows = False
        Me.PortDataGridView.AllowUserToResizeColumns = False
        Me.PortDataGridView.AllowUserToResizeRows = False
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.Beige
        Me.PortDataGridView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle2
        Me.PortDataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.PortDataGridView.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.PortDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.PortDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.PortPropertyName, Me.DataGridViewCheckBoxColumn1})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PortDataGridView.DefaultCellStyle = DataGridViewCellStyle3
        Me.PortDataGridView.Location = New System.Drawing.Point(355, 25)
        Me.PortDataGridView.Name = "PortDataGridView"
        Me.PortDataGridView.RowHeadersVisible = False
        Me.PortDataGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.PortDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.PortDataGridView.Size = New System.Drawing.Size(258, 167)
        Me.PortDataGridView.TabIndex = 20
        '
        'PortPropertyName
        '
        Me.PortPropertyName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.PortPropertyName.FillWeight = 98.47716!
        Me.PortPropertyName.HeaderText = "Property Name"
        Me.PortPropertyName.Name = "PortPropertyName"
        '
        'DataGridViewCheckBoxColumn1
        '
        Me.DataGridViewCheckBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewCheckBoxColumn1.FillWeight = 101.5228!
        Me.DataGridViewCheckBoxColumn1.HeaderText = "Show"
        Me.DataGridViewCheckBoxColumn1.MinimumWidth = 20
        Me.DataGridViewCheckBoxColumn1.Name = "DataGridViewCheckBoxColumn1"
        '
        'ConnDataGridView
        '
        Me.ConnDataGridView.AccessibleName = "ConnDataGridView"
        Me.ConnDataGridView.AllowUserToAddRows = False
        Me.ConnDataGridView.AllowUserToDeleteRows = False
        Me.ConnDataGridView.AllowUserToOrderColumns = True
        Me.ConnDataGridView.AllowUserToResizeColumns = False
        Me.ConnDataGridView.AllowUserToResizeRows = False
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.Beige
        Me.ConnDataGridView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle4
        Me.ConnDataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.ConnDataGridView.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.ConnDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ConnDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ConnPropertyName, Me.DataGridViewCheckBoxColumn2})
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ConnDataGridView.DefaultCellStyle = DataGridViewCellStyle5
        Me.ConnDataGridView.Location = New System.Drawing.Point(355, 213)
        Me.ConnDataGridView.Name = "ConnDataGridView"
        Me.ConnDataGridView.RowHeadersVisible = False
        Me.ConnDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ConnDataGridView.Size = New System.Drawing.Size(258, 167)
        Me.ConnDataGridView.TabIndex = 21
        '
        'ConnPropertyName
        '
        Me.ConnPropertyName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ConnPropertyName.HeaderText = "Property Name"
        Me.ConnPropertyName.Name = "ConnPropertyName"
        '
        'DataGridViewCheckBoxColumn2
        '
        Me.DataGridViewCheckBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewCheckBoxColumn2.HeaderText = "Show"
        Me.DataGridViewCheckBoxColumn2.MinimumWidth = 20
        Me.DataGridViewCheckBoxColumn2.Name = "DataGridViewCheckBoxColumn2"
        '
        'GroupLineConn
        '
        Me.GroupLineConn.AccessibleName = "GroupLineConn"
        Me.GroupLineConn.Caption = "Connections"
        Me.GroupLineConn.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLineConn.Location = New System.Drawing.Point(355, 195)
        Me.GroupLineConn.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLineConn.Name = "GroupLineConn"
        Me.GroupLineConn.Size = New System.Drawing.Size(258, 20)
        Me.GroupLineConn.TabIndex = 17
        Me.GroupLineConn.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'GroupLinePort
        '
        Me.GroupLinePort.AccessibleName = "GroupLinePort"
        Me.GroupLinePort.Caption = "External Ports"
        Me.GroupLinePort.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLinePort.Location = New System.Drawing.Point(355, 6)
        Me.GroupLinePort.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLinePort.Name = "GroupLinePort"
        Me.GroupLinePort.Size = New System.Drawing.Size(258, 20)
        Me.GroupLinePort.TabIndex = 18
        Me.GroupLinePort.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'CompDataGridView
        '
        Me.CompDataGridView.AccessibleName = "CompDataGridView"
        Me.CompDataGridView.AllowUserToAddRows = False
        Me.CompDataGridView.AllowUserToDeleteRows = False
        Me.CompDataGridView.AllowUserToOrderColumns = True
        Me.CompDataGridView.AllowUserToResizeColumns = False
        Me.CompDataGridView.AllowUserToResizeRows = False
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.Beige
        Me.CompDataGridView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle6
        Me.CompDataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.CompDataGridView.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.CompDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.CompDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.PropertyName, Me.PropShow})
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.CompDataGridView.DefaultCellStyle = DataGridViewCellStyle7
        Me.CompDataGridView.Location = New System.Drawing.Point(8, 25)
        Me.CompDataGridView.Name = "CompDataGridView"
        Me.CompDataGridView.RowHeadersVisible = False
        Me.CompDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.CompDataGridView.Size = New System.Drawing.Size(326, 355)
        Me.CompDataGridView.TabIndex = 22
        '
        'PropertyName
        '
        Me.PropertyName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.PropertyName.HeaderText = "Property Name"
        Me.PropertyName.Name = "PropertyName"
        '
        'PropShow
        '
        Me.PropShow.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.PropShow.HeaderText = "Show"
        Me.PropShow.MinimumWidth = 20
        Me.PropShow.Name = "PropShow"
        '
        'GroupLineComp
        '
        Me.GroupLineComp.AccessibleName = "GroupLineComp"
        Me.GroupLineComp.Caption = "Components"
        Me.GroupLineComp.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLineComp.Location = New System.Drawing.Point(7, 5)
        Me.GroupLineComp.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLineComp.Name = "GroupLineComp"
        Me.GroupLineComp.Size = New System.Drawing.Size(327, 21)
        Me.GroupLineComp.TabIndex = 19
        Me.GroupLineComp.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'TitleBlock
        '
        Me.TitleBlock.AccessibleName = "TitleBlock"
        Me.TitleBlock.Controls.Add(Me.DGVTitleSize)
        Me.TitleBlock.Controls.Add(Me.TitleBlockBrowse)
        Me.TitleBlock.Controls.Add(Me.TxtBoderName)
        Me.TitleBlock.Controls.Add(Me.Label2)
        Me.TitleBlock.Controls.Add(Me.TxtPath)
        Me.TitleBlock.Controls.Add(Me.TxtTitleName)
        Me.TitleBlock.Controls.Add(Me.Label3)
        Me.TitleBlock.Controls.Add(Me.Label1)
        Me.TitleBlock.Controls.Add(Me.GroupLine2)
        Me.TitleBlock.Controls.Add(Me.GroupLine1)
        Me.TitleBlock.Location = New System.Drawing.Point(4, 40)
        Me.TitleBlock.Name = "TitleBlock"
        Me.TitleBlock.Padding = New System.Windows.Forms.Padding(3)
        Me.TitleBlock.Size = New System.Drawing.Size(624, 449)
        Me.TitleBlock.TabIndex = 16
        Me.TitleBlock.Text = "Drawing Template"
        Me.TitleBlock.UseVisualStyleBackColor = True
        '
        'DGVTitleSize
        '
        Me.DGVTitleSize.AccessibleName = "DGVTitleSize"
        Me.DGVTitleSize.AllowUserToAddRows = False
        Me.DGVTitleSize.AllowUserToDeleteRows = False
        Me.DGVTitleSize.AllowUserToOrderColumns = True
        Me.DGVTitleSize.AllowUserToResizeColumns = False
        Me.DGVTitleSize.AllowUserToResizeRows = False
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.Beige
        Me.DGVTitleSize.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle8
        Me.DGVTitleSize.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.DGVTitleSize.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVTitleSize.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.oSize, Me.ColumnFileName})
        Me.DGVTitleSize.Location = New System.Drawing.Point(33, 185)
        Me.DGVTitleSize.Name = "DGVTitleSize"
        Me.DGVTitleSize.RowHeadersVisible = False
        Me.DGVTitleSize.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVTitleSize.ShowRowErrors = False
        Me.DGVTitleSize.Size = New System.Drawing.Size(328, 136)
        Me.DGVTitleSize.TabIndex = 22
        '
        'oSize
        '
        Me.oSize.HeaderText = "Size"
        Me.oSize.Name = "oSize"
        '
        'ColumnFileName
        '
        Me.ColumnFileName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnFileName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ColumnFileName.HeaderText = "File Name"
        Me.ColumnFileName.Name = "ColumnFileName"
        '
        'TitleBlockBrowse
        '
        Me.TitleBlockBrowse.AccessibleName = "TitleBlockBrowse"
        Me.TitleBlockBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.TitleBlockBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.TitleBlockBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleBlockBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TitleBlockBrowse.Location = New System.Drawing.Point(469, 146)
        Me.TitleBlockBrowse.Name = "TitleBlockBrowse"
        Me.TitleBlockBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TitleBlockBrowse.Size = New System.Drawing.Size(75, 25)
        Me.TitleBlockBrowse.TabIndex = 104
        Me.TitleBlockBrowse.Text = "Browse..."
        Me.TitleBlockBrowse.UseVisualStyleBackColor = True
        '
        'TxtBoderName
        '
        Me.TxtBoderName.AccessibleName = "TxtBoderName"
        Me.TxtBoderName.Location = New System.Drawing.Point(279, 50)
        Me.TxtBoderName.Name = "TxtBoderName"
        Me.TxtBoderName.Size = New System.Drawing.Size(172, 20)
        Me.TxtBoderName.TabIndex = 103
        '
        'Label2
        '
        Me.Label2.AccessibleName = "Label2"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(276, 31)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 102
        Me.Label2.Text = "Border"
        '
        'TxtPath
        '
        Me.TxtPath.AccessibleName = "TxtPath"
        Me.TxtPath.Location = New System.Drawing.Point(33, 149)
        Me.TxtPath.Name = "TxtPath"
        Me.TxtPath.ReadOnly = True
        Me.TxtPath.Size = New System.Drawing.Size(430, 20)
        Me.TxtPath.TabIndex = 103
        '
        'TxtTitleName
        '
        Me.TxtTitleName.AccessibleName = "TxtTitleName"
        Me.TxtTitleName.Location = New System.Drawing.Point(33, 50)
        Me.TxtTitleName.Name = "TxtTitleName"
        Me.TxtTitleName.Size = New System.Drawing.Size(172, 20)
        Me.TxtTitleName.TabIndex = 103
        '
        'Label3
        '
        Me.Label3.AccessibleName = "Label3"
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(30, 132)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 13)
        Me.Label3.TabIndex = 102
        Me.Label3.Text = "Path"
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(30, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 13)
        Me.Label1.TabIndex = 102
        Me.Label1.Text = "Title Block"
        '
        'GroupLine2
        '
        Me.GroupLine2.AccessibleName = "GroupLine2"
        Me.GroupLine2.Caption = "Template Path && Size"
        Me.GroupLine2.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine2.Location = New System.Drawing.Point(7, 96)
        Me.GroupLine2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine2.Name = "GroupLine2"
        Me.GroupLine2.Size = New System.Drawing.Size(537, 19)
        Me.GroupLine2.TabIndex = 101
        Me.GroupLine2.TabStop = False
        Me.GroupLine2.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.GroupLine1.Caption = "Name"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(7, 3)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(537, 19)
        Me.GroupLine1.TabIndex = 101
        Me.GroupLine1.TabStop = False
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'TabNewBalloon
        '
        Me.TabNewBalloon.AccessibleName = "TabNewBalloon"
        Me.TabNewBalloon.Controls.Add(Me.HoseBalloonCtrl)
        Me.TabNewBalloon.Controls.Add(Me.SubSystemBalloonCtrl)
        Me.TabNewBalloon.Controls.Add(Me.AccessoryBalloonCtrl)
        Me.TabNewBalloon.Controls.Add(Me.CompBalloonCtrl)
        Me.TabNewBalloon.Controls.Add(Me.GroupLine7)
        Me.TabNewBalloon.Controls.Add(Me.GroupLine6)
        Me.TabNewBalloon.Controls.Add(Me.GroupLine5)
        Me.TabNewBalloon.Controls.Add(Me.ChkPortBalloons)
        Me.TabNewBalloon.Controls.Add(Me.GroupLine3)
        Me.TabNewBalloon.Location = New System.Drawing.Point(4, 40)
        Me.TabNewBalloon.Name = "TabNewBalloon"
        Me.TabNewBalloon.Padding = New System.Windows.Forms.Padding(3)
        Me.TabNewBalloon.Size = New System.Drawing.Size(624, 449)
        Me.TabNewBalloon.TabIndex = 17
        Me.TabNewBalloon.Text = "Balloon"
        Me.TabNewBalloon.UseVisualStyleBackColor = True
        '
        'HoseBalloonCtrl
        '
        Me.HoseBalloonCtrl.AccessibleName = "HoseBalloonCtrl"
        Me.HoseBalloonCtrl.AutoSize = True
        Me.HoseBalloonCtrl.BackColor = System.Drawing.Color.Transparent
        Me.HoseBalloonCtrl.Location = New System.Drawing.Point(400, 236)
        Me.HoseBalloonCtrl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.HoseBalloonCtrl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.HoseBalloonCtrl.Name = "HoseBalloonCtrl"
        Me.HoseBalloonCtrl.Size = New System.Drawing.Size(50, 45)
        Me.HoseBalloonCtrl.TabIndex = 59
        '
        'SubSystemBalloonCtrl
        '
        Me.SubSystemBalloonCtrl.AccessibleName = "SubSystemBalloonCtrl"
        Me.SubSystemBalloonCtrl.AutoSize = True
        Me.SubSystemBalloonCtrl.BackColor = System.Drawing.Color.Transparent
        Me.SubSystemBalloonCtrl.Location = New System.Drawing.Point(57, 236)
        Me.SubSystemBalloonCtrl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.SubSystemBalloonCtrl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.SubSystemBalloonCtrl.Name = "SubSystemBalloonCtrl"
        Me.SubSystemBalloonCtrl.Size = New System.Drawing.Size(50, 45)
        Me.SubSystemBalloonCtrl.TabIndex = 58
        '
        'AccessoryBalloonCtrl
        '
        Me.AccessoryBalloonCtrl.AccessibleName = "AccessoryBalloonCtrl"
        Me.AccessoryBalloonCtrl.AutoSize = True
        Me.AccessoryBalloonCtrl.BackColor = System.Drawing.Color.Transparent
        Me.AccessoryBalloonCtrl.Location = New System.Drawing.Point(400, 45)
        Me.AccessoryBalloonCtrl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.AccessoryBalloonCtrl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.AccessoryBalloonCtrl.Name = "AccessoryBalloonCtrl"
        Me.AccessoryBalloonCtrl.Size = New System.Drawing.Size(50, 45)
        Me.AccessoryBalloonCtrl.TabIndex = 57
        '
        'CompBalloonCtrl
        '
        Me.CompBalloonCtrl.AccessibleName = "CompBalloonCtrl"
        Me.CompBalloonCtrl.AutoSize = True
        Me.CompBalloonCtrl.BackColor = System.Drawing.Color.Transparent
        Me.CompBalloonCtrl.Location = New System.Drawing.Point(57, 45)
        Me.CompBalloonCtrl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.CompBalloonCtrl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.CompBalloonCtrl.Name = "CompBalloonCtrl"
        Me.CompBalloonCtrl.Size = New System.Drawing.Size(50, 45)
        Me.CompBalloonCtrl.TabIndex = 56
        '
        'GroupLine7
        '
        Me.GroupLine7.AccessibleName = "GroupLine7"
        Me.GroupLine7.Caption = "Hose Balloon Type"
        Me.GroupLine7.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine7.Location = New System.Drawing.Point(359, 181)
        Me.GroupLine7.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine7.Name = "GroupLine7"
        Me.GroupLine7.Size = New System.Drawing.Size(247, 19)
        Me.GroupLine7.TabIndex = 55
        Me.GroupLine7.TabStop = False
        Me.GroupLine7.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'GroupLine6
        '
        Me.GroupLine6.AccessibleName = "GroupLine6"
        Me.GroupLine6.Caption = "Accessory Balloon Type"
        Me.GroupLine6.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine6.Location = New System.Drawing.Point(359, 11)
        Me.GroupLine6.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine6.Name = "GroupLine6"
        Me.GroupLine6.Size = New System.Drawing.Size(247, 19)
        Me.GroupLine6.TabIndex = 55
        Me.GroupLine6.TabStop = False
        Me.GroupLine6.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'GroupLine5
        '
        Me.GroupLine5.AccessibleName = "GroupLine5"
        Me.GroupLine5.Caption = "Sub-System Balloon Type"
        Me.GroupLine5.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine5.Location = New System.Drawing.Point(10, 178)
        Me.GroupLine5.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine5.Name = "GroupLine5"
        Me.GroupLine5.Size = New System.Drawing.Size(247, 19)
        Me.GroupLine5.TabIndex = 47
        Me.GroupLine5.TabStop = False
        Me.GroupLine5.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'ChkPortBalloons
        '
        Me.ChkPortBalloons.AccessibleName = "ChkPortBalloons"
        Me.ChkPortBalloons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkPortBalloons.Location = New System.Drawing.Point(23, 118)
        Me.ChkPortBalloons.Name = "ChkPortBalloons"
        Me.ChkPortBalloons.Size = New System.Drawing.Size(234, 28)
        Me.ChkPortBalloons.TabIndex = 45
        Me.ChkPortBalloons.Text = "No balloons on external ports"
        Me.ChkPortBalloons.UseVisualStyleBackColor = True
        '
        'GroupLine3
        '
        Me.GroupLine3.AccessibleName = "GroupLine3"
        Me.GroupLine3.Caption = "Component Balloon Type"
        Me.GroupLine3.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine3.Location = New System.Drawing.Point(10, 11)
        Me.GroupLine3.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine3.Name = "GroupLine3"
        Me.GroupLine3.Size = New System.Drawing.Size(247, 19)
        Me.GroupLine3.TabIndex = 39
        Me.GroupLine3.TabStop = False
        Me.GroupLine3.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'SearchCriteria
        '
        Me.SearchCriteria.AccessibleName = "SearchCriteria"
        Me.SearchCriteria.Controls.Add(Me.SearchCriteriaDataGridColumnView)
        Me.SearchCriteria.Controls.Add(Me.GroupLineSearchCriteria)
        Me.SearchCriteria.Controls.Add(Me.SearchUsing)
        Me.SearchCriteria.Controls.Add(Me.Panel3)
        Me.SearchCriteria.Controls.Add(Me.Panel4)
        Me.SearchCriteria.Location = New System.Drawing.Point(4, 40)
        Me.SearchCriteria.Name = "SearchCriteria"
        Me.SearchCriteria.Size = New System.Drawing.Size(624, 449)
        Me.SearchCriteria.TabIndex = 18
        Me.SearchCriteria.Text = "Search Criteria"
        Me.SearchCriteria.UseVisualStyleBackColor = True
        '
        'SearchCriteriaDataGridColumnView
        '
        Me.SearchCriteriaDataGridColumnView.AccessibleName = "SearchCriteriaDataGridColumnView"
        Me.SearchCriteriaDataGridColumnView.AllowUserToAddRows = False
        Me.SearchCriteriaDataGridColumnView.AllowUserToDeleteRows = False
        Me.SearchCriteriaDataGridColumnView.AllowUserToResizeRows = False
        DataGridViewCellStyle9.BackColor = System.Drawing.Color.Beige
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.Color.Black
        Me.SearchCriteriaDataGridColumnView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle9
        Me.SearchCriteriaDataGridColumnView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.SearchCriteriaDataGridColumnView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.SearchCriteriaDataGridColumnView.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.SearchCriteriaDataGridColumnView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle10
        Me.SearchCriteriaDataGridColumnView.ColumnHeadersHeight = 30
        Me.SearchCriteriaDataGridColumnView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.SearchCriteriaDataGridColumnView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Col_PropertyName, Me.oRange})
        Me.SearchCriteriaDataGridColumnView.Cursor = System.Windows.Forms.Cursors.Default
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SearchCriteriaDataGridColumnView.DefaultCellStyle = DataGridViewCellStyle11
        Me.SearchCriteriaDataGridColumnView.Location = New System.Drawing.Point(5, 75)
        Me.SearchCriteriaDataGridColumnView.MultiSelect = False
        Me.SearchCriteriaDataGridColumnView.Name = "SearchCriteriaDataGridColumnView"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SearchCriteriaDataGridColumnView.RowHeadersDefaultCellStyle = DataGridViewCellStyle12
        Me.SearchCriteriaDataGridColumnView.RowHeadersVisible = False
        Me.SearchCriteriaDataGridColumnView.RowHeadersWidth = 20
        Me.SearchCriteriaDataGridColumnView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.SearchCriteriaDataGridColumnView.Size = New System.Drawing.Size(575, 349)
        Me.SearchCriteriaDataGridColumnView.TabIndex = 138
        Me.SearchCriteriaDataGridColumnView.TabStop = False
        '
        'Col_PropertyName
        '
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Col_PropertyName.DefaultCellStyle = DataGridViewCellStyle13
        Me.Col_PropertyName.FillWeight = 86.73244!
        Me.Col_PropertyName.HeaderText = "Property Name"
        Me.Col_PropertyName.MinimumWidth = 85
        Me.Col_PropertyName.Name = "Col_PropertyName"
        Me.Col_PropertyName.ReadOnly = True
        Me.Col_PropertyName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'oRange
        '
        Me.oRange.FillWeight = 114.2828!
        Me.oRange.HeaderText = "Tolerance (%)"
        Me.oRange.MinimumWidth = 40
        Me.oRange.Name = "oRange"
        Me.oRange.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'GroupLineSearchCriteria
        '
        Me.GroupLineSearchCriteria.AccessibleName = "GroupLineSearchCriteria"
        Me.GroupLineSearchCriteria.Caption = "Available Search Criterias"
        Me.GroupLineSearchCriteria.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLineSearchCriteria.Location = New System.Drawing.Point(5, 53)
        Me.GroupLineSearchCriteria.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLineSearchCriteria.Name = "GroupLineSearchCriteria"
        Me.GroupLineSearchCriteria.Size = New System.Drawing.Size(575, 19)
        Me.GroupLineSearchCriteria.TabIndex = 139
        Me.GroupLineSearchCriteria.TabStop = False
        Me.GroupLineSearchCriteria.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'SearchUsing
        '
        Me.SearchUsing.AccessibleName = "SearchUsing"
        Me.SearchUsing.Caption = "Search using"
        Me.SearchUsing.LineColor = System.Drawing.Color.DarkGray
        Me.SearchUsing.Location = New System.Drawing.Point(5, 0)
        Me.SearchUsing.Margin = New System.Windows.Forms.Padding(0)
        Me.SearchUsing.Name = "SearchUsing"
        Me.SearchUsing.Size = New System.Drawing.Size(575, 19)
        Me.SearchUsing.TabIndex = 139
        Me.SearchUsing.TabStop = False
        Me.SearchUsing.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'Panel3
        '
        Me.Panel3.AccessibleName = "Panel3"
        Me.Panel3.Controls.Add(Me.SearchCriteriaAddNewBtn)
        Me.Panel3.Controls.Add(Me.SearchCriteriaDeleteColumnBtn)
        Me.Panel3.Location = New System.Drawing.Point(586, 75)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(32, 349)
        Me.Panel3.TabIndex = 24
        '
        'SearchCriteriaAddNewBtn
        '
        Me.SearchCriteriaAddNewBtn.AccessibleName = "SearchCriteriaAddNewBtn"
        Me.SearchCriteriaAddNewBtn.BackColor = System.Drawing.Color.Transparent
        Me.SearchCriteriaAddNewBtn.Image = CType(resources.GetObject("SearchCriteriaAddNewBtn.Image"), System.Drawing.Image)
        Me.SearchCriteriaAddNewBtn.Location = New System.Drawing.Point(3, 117)
        Me.SearchCriteriaAddNewBtn.Name = "SearchCriteriaAddNewBtn"
        Me.SearchCriteriaAddNewBtn.Size = New System.Drawing.Size(29, 27)
        Me.SearchCriteriaAddNewBtn.TabIndex = 0
        Me.ToolTipSettings.SetToolTip(Me.SearchCriteriaAddNewBtn, "Add New")
        Me.SearchCriteriaAddNewBtn.UseVisualStyleBackColor = False
        '
        'SearchCriteriaDeleteColumnBtn
        '
        Me.SearchCriteriaDeleteColumnBtn.AccessibleName = "SearchCriteriaDeleteColumnBtn"
        Me.SearchCriteriaDeleteColumnBtn.BackColor = System.Drawing.Color.Transparent
        Me.SearchCriteriaDeleteColumnBtn.Image = CType(resources.GetObject("SearchCriteriaDeleteColumnBtn.Image"), System.Drawing.Image)
        Me.SearchCriteriaDeleteColumnBtn.Location = New System.Drawing.Point(3, 152)
        Me.SearchCriteriaDeleteColumnBtn.Name = "SearchCriteriaDeleteColumnBtn"
        Me.SearchCriteriaDeleteColumnBtn.Size = New System.Drawing.Size(29, 27)
        Me.SearchCriteriaDeleteColumnBtn.TabIndex = 0
        Me.ToolTipSettings.SetToolTip(Me.SearchCriteriaDeleteColumnBtn, "Delete")
        Me.SearchCriteriaDeleteColumnBtn.UseVisualStyleBackColor = False
        '
        'Panel4
        '
        Me.Panel4.AccessibleName = "Panel4"
        Me.Panel4.Controls.Add(Me.RadPartNo)
        Me.Panel4.Controls.Add(Me.RadModelCode)
        Me.Panel4.Location = New System.Drawing.Point(5, 22)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(305, 28)
        Me.Panel4.TabIndex = 140
        '
        'RadPartNo
        '
        Me.RadPartNo.AccessibleName = "RadPartNo"
        Me.RadPartNo.AutoSize = True
        Me.RadPartNo.Location = New System.Drawing.Point(144, 4)
        Me.RadPartNo.Name = "RadPartNo"
        Me.RadPartNo.Size = New System.Drawing.Size(84, 17)
        Me.RadPartNo.TabIndex = 8
        Me.RadPartNo.Text = "Part Number"
        Me.RadPartNo.UseVisualStyleBackColor = True
        '
        'RadModelCode
        '
        Me.RadModelCode.AccessibleName = "RadModelCode"
        Me.RadModelCode.AutoSize = True
        Me.RadModelCode.Checked = True
        Me.RadModelCode.Location = New System.Drawing.Point(3, 4)
        Me.RadModelCode.Name = "RadModelCode"
        Me.RadModelCode.Size = New System.Drawing.Size(82, 17)
        Me.RadModelCode.TabIndex = 8
        Me.RadModelCode.TabStop = True
        Me.RadModelCode.Text = "Model Code"
        Me.RadModelCode.UseVisualStyleBackColor = True
        '
        'MDToolsLibrary
        '
        Me.MDToolsLibrary.Controls.Add(Me.PanelSQLMDTools)
        Me.MDToolsLibrary.Controls.Add(Me.LblMDLib)
        Me.MDToolsLibrary.Controls.Add(Me.TextMDToolPath)
        Me.MDToolsLibrary.Controls.Add(Me.MDToolPathBrowse)
        Me.MDToolsLibrary.Location = New System.Drawing.Point(4, 40)
        Me.MDToolsLibrary.Name = "MDToolsLibrary"
        Me.MDToolsLibrary.Padding = New System.Windows.Forms.Padding(3)
        Me.MDToolsLibrary.Size = New System.Drawing.Size(624, 449)
        Me.MDToolsLibrary.TabIndex = 19
        Me.MDToolsLibrary.Text = "MDTools Library"
        Me.MDToolsLibrary.UseVisualStyleBackColor = True
        '
        'PanelSQLMDTools
        '
        Me.PanelSQLMDTools.AccessibleName = "PanelSQLMDTools"
        Me.PanelSQLMDTools.Controls.Add(Me.LblCavityCommon)
        Me.PanelSQLMDTools.Controls.Add(Me.TextMDMM)
        Me.PanelSQLMDTools.Controls.Add(Me.LblCavityMM)
        Me.PanelSQLMDTools.Controls.Add(Me.LblCavityInch)
        Me.PanelSQLMDTools.Controls.Add(Me.TextMDCommon)
        Me.PanelSQLMDTools.Controls.Add(Me.TextMDInch)
        Me.PanelSQLMDTools.Location = New System.Drawing.Point(0, 58)
        Me.PanelSQLMDTools.Name = "PanelSQLMDTools"
        Me.PanelSQLMDTools.Size = New System.Drawing.Size(314, 149)
        Me.PanelSQLMDTools.TabIndex = 143
        '
        'LblCavityCommon
        '
        Me.LblCavityCommon.AccessibleName = "LblCavityCommon"
        Me.LblCavityCommon.AutoSize = True
        Me.LblCavityCommon.Location = New System.Drawing.Point(9, 92)
        Me.LblCavityCommon.Name = "LblCavityCommon"
        Me.LblCavityCommon.Size = New System.Drawing.Size(108, 13)
        Me.LblCavityCommon.TabIndex = 144
        Me.LblCavityCommon.Text = "Miscellaneous Library"
        '
        'TextMDMM
        '
        Me.TextMDMM.AcceptsReturn = True
        Me.TextMDMM.AccessibleName = "TextMDMM"
        Me.TextMDMM.BackColor = System.Drawing.SystemColors.Window
        Me.TextMDMM.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextMDMM.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextMDMM.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextMDMM.Location = New System.Drawing.Point(9, 24)
        Me.TextMDMM.MaxLength = 0
        Me.TextMDMM.Name = "TextMDMM"
        Me.TextMDMM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextMDMM.Size = New System.Drawing.Size(198, 20)
        Me.TextMDMM.TabIndex = 137
        '
        'LblCavityMM
        '
        Me.LblCavityMM.AccessibleName = "LblCavityMM"
        Me.LblCavityMM.AutoSize = True
        Me.LblCavityMM.Location = New System.Drawing.Point(9, 6)
        Me.LblCavityMM.Name = "LblCavityMM"
        Me.LblCavityMM.Size = New System.Drawing.Size(108, 13)
        Me.LblCavityMM.TabIndex = 146
        Me.LblCavityMM.Text = "Cavity Library (Metric)"
        '
        'LblCavityInch
        '
        Me.LblCavityInch.AccessibleName = "LblCavityInch"
        Me.LblCavityInch.AutoSize = True
        Me.LblCavityInch.Location = New System.Drawing.Point(9, 49)
        Me.LblCavityInch.Name = "LblCavityInch"
        Me.LblCavityInch.Size = New System.Drawing.Size(100, 13)
        Me.LblCavityInch.TabIndex = 145
        Me.LblCavityInch.Text = "Cavity Library (Inch)"
        '
        'TextMDCommon
        '
        Me.TextMDCommon.AcceptsReturn = True
        Me.TextMDCommon.AccessibleName = "TextMDCommon"
        Me.TextMDCommon.BackColor = System.Drawing.SystemColors.Window
        Me.TextMDCommon.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextMDCommon.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextMDCommon.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextMDCommon.Location = New System.Drawing.Point(9, 110)
        Me.TextMDCommon.MaxLength = 0
        Me.TextMDCommon.Name = "TextMDCommon"
        Me.TextMDCommon.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextMDCommon.Size = New System.Drawing.Size(198, 20)
        Me.TextMDCommon.TabIndex = 141
        '
        'TextMDInch
        '
        Me.TextMDInch.AcceptsReturn = True
        Me.TextMDInch.AccessibleName = "TextMDInch"
        Me.TextMDInch.BackColor = System.Drawing.SystemColors.Window
        Me.TextMDInch.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextMDInch.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextMDInch.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextMDInch.Location = New System.Drawing.Point(9, 67)
        Me.TextMDInch.MaxLength = 0
        Me.TextMDInch.Name = "TextMDInch"
        Me.TextMDInch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextMDInch.Size = New System.Drawing.Size(198, 20)
        Me.TextMDInch.TabIndex = 139
        '
        'LblMDLib
        '
        Me.LblMDLib.AccessibleName = "LblMDLib"
        Me.LblMDLib.AutoSize = True
        Me.LblMDLib.Location = New System.Drawing.Point(6, 15)
        Me.LblMDLib.Name = "LblMDLib"
        Me.LblMDLib.Size = New System.Drawing.Size(63, 13)
        Me.LblMDLib.TabIndex = 136
        Me.LblMDLib.Text = "Library Path"
        '
        'TextMDToolPath
        '
        Me.TextMDToolPath.AcceptsReturn = True
        Me.TextMDToolPath.AccessibleName = "TextMDToolPath"
        Me.TextMDToolPath.BackColor = System.Drawing.SystemColors.Window
        Me.TextMDToolPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextMDToolPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextMDToolPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextMDToolPath.Location = New System.Drawing.Point(9, 32)
        Me.TextMDToolPath.MaxLength = 0
        Me.TextMDToolPath.Name = "TextMDToolPath"
        Me.TextMDToolPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextMDToolPath.Size = New System.Drawing.Size(467, 20)
        Me.TextMDToolPath.TabIndex = 134
        '
        'MDToolPathBrowse
        '
        Me.MDToolPathBrowse.AccessibleName = "MDToolPathBrowse"
        Me.MDToolPathBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.MDToolPathBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.MDToolPathBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MDToolPathBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MDToolPathBrowse.Location = New System.Drawing.Point(491, 30)
        Me.MDToolPathBrowse.Name = "MDToolPathBrowse"
        Me.MDToolPathBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.MDToolPathBrowse.Size = New System.Drawing.Size(75, 25)
        Me.MDToolPathBrowse.TabIndex = 135
        Me.MDToolPathBrowse.Text = "Browse..."
        Me.ToolTipSettings.SetToolTip(Me.MDToolPathBrowse, "…\MDTools Library Path")
        Me.MDToolPathBrowse.UseVisualStyleBackColor = True
        '
        'ButtOK
        '
        Me.ButtOK.AccessibleName = "ButtOK"
        Me.ButtOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtOK.Location = New System.Drawing.Point(470, 499)
        Me.ButtOK.Name = "ButtOK"
        Me.ButtOK.Size = New System.Drawing.Size(75, 25)
        Me.ButtOK.TabIndex = 50
        Me.ButtOK.Text = "OK"
        Me.ButtOK.UseVisualStyleBackColor = True
        '
        'ButtCancel
        '
        Me.ButtCancel.AccessibleName = "ButtCancel"
        Me.ButtCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtCancel.CausesValidation = False
        Me.ButtCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtCancel.Location = New System.Drawing.Point(550, 499)
        Me.ButtCancel.Name = "ButtCancel"
        Me.ButtCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButtCancel.TabIndex = 51
        Me.ButtCancel.Text = "Cancel"
        Me.ButtCancel.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn1.FillWeight = 98.47716!
        Me.DataGridViewTextBoxColumn1.HeaderText = "Size"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn2.HeaderText = "Property Name"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn3.HeaderText = "Property Name"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "Size"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        '
        'DataGridViewTextBoxColumn5
        '
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.ControlLight
        Me.DataGridViewTextBoxColumn5.DefaultCellStyle = DataGridViewCellStyle14
        Me.DataGridViewTextBoxColumn5.FillWeight = 99.49239!
        Me.DataGridViewTextBoxColumn5.HeaderText = "Property Name"
        Me.DataGridViewTextBoxColumn5.MinimumWidth = 85
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn5.Width = 190
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.FillWeight = 101.5228!
        Me.DataGridViewTextBoxColumn6.HeaderText = "Range"
        Me.DataGridViewTextBoxColumn6.MinimumWidth = 40
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn6.Width = 192
        '
        'FSettings
        '
        Me.AcceptButton = Me.ButtOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.ButtCancel
        Me.ClientSize = New System.Drawing.Size(629, 529)
        Me.Controls.Add(Me.ButtCancel)
        Me.Controls.Add(Me.ButtOK)
        Me.Controls.Add(Me.TabSettings)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FSettings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "HyDraw Options"
        Me.TabSettings.ResumeLayout(False)
        Me.TabApp.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TabUnit.ResumeLayout(False)
        Me.TabUnit.PerformLayout()
        Me.PanelUnit.ResumeLayout(False)
        Me.PanelUnit.PerformLayout()
        CType(Me.DataGridViewUnit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelDwingUnit.ResumeLayout(False)
        Me.PanelDwingUnit.PerformLayout()
        Me.TabBalloon.ResumeLayout(False)
        Me.TabLine.ResumeLayout(False)
        Me.TabPort.ResumeLayout(False)
        Me.TabaDataPath.ResumeLayout(False)
        Me.TabMisc.ResumeLayout(False)
        Me.TabConnSetting.ResumeLayout(False)
        Me.TabConnSetting.PerformLayout()
        Me.ERPSettings.ResumeLayout(False)
        Me.GaugePort.ResumeLayout(False)
        Me.Lists.ResumeLayout(False)
        Me.TabPropertyDisplay.ResumeLayout(False)
        CType(Me.PortDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConnDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CompDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TitleBlock.ResumeLayout(False)
        Me.TitleBlock.PerformLayout()
        CType(Me.DGVTitleSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabNewBalloon.ResumeLayout(False)
        Me.TabNewBalloon.PerformLayout()
        Me.SearchCriteria.ResumeLayout(False)
        CType(Me.SearchCriteriaDataGridColumnView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.MDToolsLibrary.ResumeLayout(False)
        Me.MDToolsLibrary.PerformLayout()
        Me.PanelSQLMDTools.ResumeLayout(False)
        Me.PanelSQLMDTools.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
