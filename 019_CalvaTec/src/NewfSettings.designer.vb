Partial Class NewfSettings
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabHyDrawOption = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.SplitContDocSetting = New System.Windows.Forms.SplitContainer()
        Me.TreeDocSettings = New System.Windows.Forms.TreeView()
        Me.MiscDocClt1 = New CalvaTec.MiscDocClt()
        Me.ConnectionDocCtl1 = New CalvaTec.ConnectionDocCtl1()
        Me.BallloonCtl1 = New CalvaTec.BallloonCtl()
        Me.ItemIDCtl1 = New CalvaTec.ItemIDCtl()
        Me.UnitsCtl1 = New CalvaTec.UnitsCtl()
        Me.ApplicationCtl1 = New CalvaTec.ApplicationCtl()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.SplitContAppSetting = New System.Windows.Forms.SplitContainer()
        Me.TreeAppSetting = New System.Windows.Forms.TreeView()
        Me.SearchCriteriaCtl1 = New CalvaTec.SearchCriteriaCtl()
        Me.MiscAppCtl1 = New CalvaTec.MiscAppCtl()
        Me.ListsCtl1 = New CalvaTec.ListsCtl()
        Me.GaugePortCtl1 = New CalvaTec.GaugePortCtl()
        Me.InternetSettingCtl1 = New CalvaTec.InternetSettingCtl()
        Me.MdToolsLibraryCtl1 = New CalvaTec.MDToolsLibraryCtl()
        Me.DrawingTemplateCtl1 = New CalvaTec.DrawingTemplateCtl()
        Me.PropertyDisplayCtl1 = New CalvaTec.PropertyDisplayCtl()
        Me.ErpSettingsCtl1 = New CalvaTec.ERPSettingsCtl()
        Me.DataPathCtl1 = New CalvaTec.DataPathCtl()
        Me.ExtrnalPortCtl1 = New CalvaTec.ExtrnalPortCtl()
        Me.ConnectionAppCtl1 = New CalvaTec.ConnectionAppCtl()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.BtnHelp = New System.Windows.Forms.Button()
        Me.ToolTipSettings = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabHyDrawOption.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.SplitContDocSetting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContDocSetting.Panel1.SuspendLayout()
        Me.SplitContDocSetting.Panel2.SuspendLayout()
        Me.SplitContDocSetting.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.SplitContAppSetting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContAppSetting.Panel1.SuspendLayout()
        Me.SplitContAppSetting.Panel2.SuspendLayout()
        Me.SplitContAppSetting.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabHyDrawOption
        '
        Me.TabHyDrawOption.AccessibleName = "TabSettings"
        Me.TabHyDrawOption.Controls.Add(Me.TabPage2)
        Me.TabHyDrawOption.Controls.Add(Me.TabPage1)
        Me.TabHyDrawOption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabHyDrawOption.Location = New System.Drawing.Point(10, 10)
        Me.TabHyDrawOption.Margin = New System.Windows.Forms.Padding(0)
        Me.TabHyDrawOption.Multiline = True
        Me.TabHyDrawOption.Name = "TabHyDrawOption"
        Me.TabHyDrawOption.Padding = New System.Drawing.Point(6, 6)
        Me.TabHyDrawOption.SelectedIndex = 0
        Me.TabHyDrawOption.Size = New System.Drawing.Size(1791, 688)
        Me.TabHyDrawOption.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.AccessibleName = "Document Settings"
        Me.TabPage2.Controls.Add(Me.SplitContDocSetting)
        Me.TabPage2.Location = New System.Drawing.Point(4, 28)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(4, 6, 0, 5)
        Me.TabPage2.Size = New System.Drawing.Size(1783, 656)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Document Settings"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'SplitContDocSetting
        '
        Me.SplitContDocSetting.AccessibleName = "SplitContDocSetting"
        Me.SplitContDocSetting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContDocSetting.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContDocSetting.IsSplitterFixed = True
        Me.SplitContDocSetting.Location = New System.Drawing.Point(4, 6)
        Me.SplitContDocSetting.Margin = New System.Windows.Forms.Padding(0)
        Me.SplitContDocSetting.Name = "SplitContDocSetting"
        '
        'SplitContDocSetting.Panel1
        '
        Me.SplitContDocSetting.Panel1.AccessibleDescription = "Panel1SplitDocSetting"
        Me.SplitContDocSetting.Panel1.Controls.Add(Me.TreeDocSettings)
        Me.SplitContDocSetting.Panel1MinSize = 140
        '
        'SplitContDocSetting.Panel2
        '
        Me.SplitContDocSetting.Panel2.AccessibleName = "Panel2SplitDocSetting"
        Me.SplitContDocSetting.Panel2.Controls.Add(Me.MiscDocClt1)
        Me.SplitContDocSetting.Panel2.Controls.Add(Me.ConnectionDocCtl1)
        Me.SplitContDocSetting.Panel2.Controls.Add(Me.BallloonCtl1)
        Me.SplitContDocSetting.Panel2.Controls.Add(Me.ItemIDCtl1)
        Me.SplitContDocSetting.Panel2.Controls.Add(Me.UnitsCtl1)
        Me.SplitContDocSetting.Panel2.Controls.Add(Me.ApplicationCtl1)
        Me.SplitContDocSetting.Panel2.Controls.Add(Me.Panel3)
        Me.SplitContDocSetting.Size = New System.Drawing.Size(1779, 645)
        Me.SplitContDocSetting.SplitterDistance = 143
        Me.SplitContDocSetting.TabIndex = 0
        '
        'TreeDocSettings
        '
        Me.TreeDocSettings.AccessibleName = "TreeDocSettings"
        Me.TreeDocSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeDocSettings.HideSelection = False
        Me.TreeDocSettings.ItemHeight = 16
        Me.TreeDocSettings.Location = New System.Drawing.Point(0, 0)
        Me.TreeDocSettings.Margin = New System.Windows.Forms.Padding(0)
        Me.TreeDocSettings.Name = "TreeDocSettings"
        Me.TreeDocSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TreeDocSettings.ShowRootLines = False
        Me.TreeDocSettings.Size = New System.Drawing.Size(143, 645)
        Me.TreeDocSettings.TabIndex = 0
        '
        'MiscDocClt1
        '
        Me.MiscDocClt1.AccessibleName = "TabMisc"
        Me.MiscDocClt1.BackColor = System.Drawing.SystemColors.Control
        Me.MiscDocClt1.Location = New System.Drawing.Point(1026, -3)
        Me.MiscDocClt1.Name = "MiscDocClt1"
        Me.MiscDocClt1.Size = New System.Drawing.Size(567, 431)
        Me.MiscDocClt1.TabIndex = 6
        Me.MiscDocClt1.Tag = "Misc"
        '
        'ConnectionDocCtl1
        '
        Me.ConnectionDocCtl1.AccessibleName = "TabLine"
        Me.ConnectionDocCtl1.BackColor = System.Drawing.SystemColors.Control
        Me.ConnectionDocCtl1.Location = New System.Drawing.Point(16, 3)
        Me.ConnectionDocCtl1.Name = "ConnectionDocCtl1"
        Me.ConnectionDocCtl1.Size = New System.Drawing.Size(629, 351)
        Me.ConnectionDocCtl1.TabIndex = 5
        Me.ConnectionDocCtl1.Tag = "Connections"
        '
        'BallloonCtl1
        '
        Me.BallloonCtl1.AccessibleName = "TabNewBalloon"
        Me.BallloonCtl1.BackColor = System.Drawing.SystemColors.Control
        Me.BallloonCtl1.Location = New System.Drawing.Point(998, 286)
        Me.BallloonCtl1.Name = "BallloonCtl1"
        Me.BallloonCtl1.Size = New System.Drawing.Size(612, 378)
        Me.BallloonCtl1.TabIndex = 3
        Me.BallloonCtl1.Tag = "Balloon"
        '
        'ItemIDCtl1
        '
        Me.ItemIDCtl1.AccessibleName = "TabBalloon"
        Me.ItemIDCtl1.BackColor = System.Drawing.SystemColors.Control
        Me.ItemIDCtl1.Location = New System.Drawing.Point(3, 261)
        Me.ItemIDCtl1.Name = "ItemIDCtl1"
        Me.ItemIDCtl1.Size = New System.Drawing.Size(596, 410)
        Me.ItemIDCtl1.TabIndex = 2
        Me.ItemIDCtl1.Tag = "ItemId"
        '
        'UnitsCtl1
        '
        Me.UnitsCtl1.AccessibleName = "TabUnit"
        Me.UnitsCtl1.BackColor = System.Drawing.SystemColors.Control
        Me.UnitsCtl1.Location = New System.Drawing.Point(516, 3)
        Me.UnitsCtl1.Name = "UnitsCtl1"
        Me.UnitsCtl1.Size = New System.Drawing.Size(661, 500)
        Me.UnitsCtl1.TabIndex = 1
        Me.UnitsCtl1.Tag = "Units"
        '
        'ApplicationCtl1
        '
        Me.ApplicationCtl1.AccessibleName = "TabApp"
        Me.ApplicationCtl1.BackColor = System.Drawing.SystemColors.Control
        Me.ApplicationCtl1.Location = New System.Drawing.Point(3, 3)
        Me.ApplicationCtl1.Name = "ApplicationCtl1"
        Me.ApplicationCtl1.Size = New System.Drawing.Size(482, 337)
        Me.ApplicationCtl1.TabIndex = 0
        Me.ApplicationCtl1.Tag = "Application"
        '
        'Panel3
        '
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(1632, 645)
        Me.Panel3.TabIndex = 7
        '
        'TabPage1
        '
        Me.TabPage1.AccessibleName = "Application Settings"
        Me.TabPage1.Controls.Add(Me.SplitContAppSetting)
        Me.TabPage1.Location = New System.Drawing.Point(4, 28)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4, 6, 0, 5)
        Me.TabPage1.Size = New System.Drawing.Size(1783, 656)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Application Settings"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'SplitContAppSetting
        '
        Me.SplitContAppSetting.AccessibleName = "SplitContAppSetting"
        Me.SplitContAppSetting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContAppSetting.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContAppSetting.IsSplitterFixed = True
        Me.SplitContAppSetting.Location = New System.Drawing.Point(4, 6)
        Me.SplitContAppSetting.Margin = New System.Windows.Forms.Padding(0)
        Me.SplitContAppSetting.Name = "SplitContAppSetting"
        '
        'SplitContAppSetting.Panel1
        '
        Me.SplitContAppSetting.Panel1.AccessibleName = "Panel1SplitAppSetting"
        Me.SplitContAppSetting.Panel1.Controls.Add(Me.TreeAppSetting)
        Me.SplitContAppSetting.Panel1MinSize = 140
        '
        'SplitContAppSetting.Panel2
        '
        Me.SplitContAppSetting.Panel2.AccessibleName = "Panel2SplitAppSetting"
        Me.SplitContAppSetting.Panel2.Controls.Add(Me.SearchCriteriaCtl1)
        Me.SplitContAppSetting.Panel2.Controls.Add(Me.MiscAppCtl1)
        Me.SplitContAppSetting.Panel2.Controls.Add(Me.ListsCtl1)
        Me.SplitContAppSetting.Panel2.Controls.Add(Me.GaugePortCtl1)
        Me.SplitContAppSetting.Panel2.Controls.Add(Me.InternetSettingCtl1)
        Me.SplitContAppSetting.Panel2.Controls.Add(Me.MdToolsLibraryCtl1)
        Me.SplitContAppSetting.Panel2.Controls.Add(Me.DrawingTemplateCtl1)
        Me.SplitContAppSetting.Panel2.Controls.Add(Me.PropertyDisplayCtl1)
        Me.SplitContAppSetting.Panel2.Controls.Add(Me.ErpSettingsCtl1)
        Me.SplitContAppSetting.Panel2.Controls.Add(Me.DataPathCtl1)
        Me.SplitContAppSetting.Panel2.Controls.Add(Me.ExtrnalPortCtl1)
        Me.SplitContAppSetting.Panel2.Controls.Add(Me.ConnectionAppCtl1)
        Me.SplitContAppSetting.Size = New System.Drawing.Size(1779, 645)
        Me.SplitContAppSetting.SplitterDistance = 143
        Me.SplitContAppSetting.TabIndex = 0
        '
        'TreeAppSetting
        '
        Me.TreeAppSetting.AccessibleName = "TreeAppSetting"
        Me.TreeAppSetting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeAppSetting.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeAppSetting.HideSelection = False
        Me.TreeAppSetting.ItemHeight = 16
        Me.TreeAppSetting.LineColor = System.Drawing.Color.LimeGreen
        Me.TreeAppSetting.Location = New System.Drawing.Point(0, 0)
        Me.TreeAppSetting.Margin = New System.Windows.Forms.Padding(0)
        Me.TreeAppSetting.Name = "TreeAppSetting"
        Me.TreeAppSetting.ShowRootLines = False
        Me.TreeAppSetting.Size = New System.Drawing.Size(143, 645)
        Me.TreeAppSetting.TabIndex = 1
        '
        'SearchCriteriaCtl1
        '
        Me.SearchCriteriaCtl1.AccessibleName = "SearchCriteriaCtl"
        Me.SearchCriteriaCtl1.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.SearchCriteriaCtl1.Location = New System.Drawing.Point(587, 307)
        Me.SearchCriteriaCtl1.Margin = New System.Windows.Forms.Padding(0)
        Me.SearchCriteriaCtl1.Name = "SearchCriteriaCtl1"
        Me.SearchCriteriaCtl1.Size = New System.Drawing.Size(625, 490)
        Me.SearchCriteriaCtl1.TabIndex = 15
        Me.SearchCriteriaCtl1.Tag = "SearchCriteria"
        '
        'MiscAppCtl1
        '
        Me.MiscAppCtl1.AccessibleName = "TabMisc"
        Me.MiscAppCtl1.Location = New System.Drawing.Point(450, 32)
        Me.MiscAppCtl1.Name = "MiscAppCtl1"
        Me.MiscAppCtl1.Size = New System.Drawing.Size(625, 449)
        Me.MiscAppCtl1.TabIndex = 14
        Me.MiscAppCtl1.Tag = "Misc"
        '
        'ListsCtl1
        '
        Me.ListsCtl1.Location = New System.Drawing.Point(130, 287)
        Me.ListsCtl1.Margin = New System.Windows.Forms.Padding(0)
        Me.ListsCtl1.Name = "ListsCtl1"
        Me.ListsCtl1.Padding = New System.Windows.Forms.Padding(6, 0, 0, 0)
        Me.ListsCtl1.Size = New System.Drawing.Size(1298, 921)
        Me.ListsCtl1.TabIndex = 13
        Me.ListsCtl1.Tag = "ListsANDCharts"
        '
        'GaugePortCtl1
        '
        Me.GaugePortCtl1.AccessibleName = "GaugePort"
        Me.GaugePortCtl1.BackColor = System.Drawing.SystemColors.Control
        Me.GaugePortCtl1.Location = New System.Drawing.Point(919, 64)
        Me.GaugePortCtl1.Name = "GaugePortCtl1"
        Me.GaugePortCtl1.Size = New System.Drawing.Size(547, 441)
        Me.GaugePortCtl1.TabIndex = 12
        Me.GaugePortCtl1.Tag = "GaugePort"
        '
        'InternetSettingCtl1
        '
        Me.InternetSettingCtl1.AccessibleName = "TabConnSetting"
        Me.InternetSettingCtl1.BackColor = System.Drawing.SystemColors.Control
        Me.InternetSettingCtl1.Location = New System.Drawing.Point(751, 325)
        Me.InternetSettingCtl1.Name = "InternetSettingCtl1"
        Me.InternetSettingCtl1.Size = New System.Drawing.Size(536, 317)
        Me.InternetSettingCtl1.TabIndex = 11
        Me.InternetSettingCtl1.Tag = "InternetSettings"
        '
        'MdToolsLibraryCtl1
        '
        Me.MdToolsLibraryCtl1.AccessibleName = "TabMDTool"
        Me.MdToolsLibraryCtl1.BackColor = System.Drawing.SystemColors.Control
        Me.MdToolsLibraryCtl1.Location = New System.Drawing.Point(1030, 276)
        Me.MdToolsLibraryCtl1.Name = "MdToolsLibraryCtl1"
        Me.MdToolsLibraryCtl1.Size = New System.Drawing.Size(584, 289)
        Me.MdToolsLibraryCtl1.TabIndex = 10
        Me.MdToolsLibraryCtl1.Tag = "MdtoolsLibrary"
        '
        'DrawingTemplateCtl1
        '
        Me.DrawingTemplateCtl1.AccessibleName = "TitleBlock"
        Me.DrawingTemplateCtl1.BackColor = System.Drawing.SystemColors.Control
        Me.DrawingTemplateCtl1.Location = New System.Drawing.Point(1045, 32)
        Me.DrawingTemplateCtl1.Name = "DrawingTemplateCtl1"
        Me.DrawingTemplateCtl1.Size = New System.Drawing.Size(552, 330)
        Me.DrawingTemplateCtl1.TabIndex = 8
        Me.DrawingTemplateCtl1.Tag = "DrawingTemplate"
        '
        'PropertyDisplayCtl1
        '
        Me.PropertyDisplayCtl1.AccessibleName = "TabPropertyDisplay"
        Me.PropertyDisplayCtl1.BackColor = System.Drawing.SystemColors.Control
        Me.PropertyDisplayCtl1.Location = New System.Drawing.Point(600, 13)
        Me.PropertyDisplayCtl1.Margin = New System.Windows.Forms.Padding(0)
        Me.PropertyDisplayCtl1.Name = "PropertyDisplayCtl1"
        Me.PropertyDisplayCtl1.Size = New System.Drawing.Size(618, 426)
        Me.PropertyDisplayCtl1.TabIndex = 7
        Me.PropertyDisplayCtl1.Tag = "PropertyDisplay"
        '
        'ErpSettingsCtl1
        '
        Me.ErpSettingsCtl1.AccessibleName = "ERPSettings"
        Me.ErpSettingsCtl1.BackColor = System.Drawing.Color.Transparent
        Me.ErpSettingsCtl1.Location = New System.Drawing.Point(587, 254)
        Me.ErpSettingsCtl1.MaximumSize = New System.Drawing.Size(620, 410)
        Me.ErpSettingsCtl1.MinimumSize = New System.Drawing.Size(620, 410)
        Me.ErpSettingsCtl1.Name = "ErpSettingsCtl1"
        Me.ErpSettingsCtl1.Size = New System.Drawing.Size(620, 410)
        Me.ErpSettingsCtl1.TabIndex = 4
        Me.ErpSettingsCtl1.Tag = "UpdateFromExcel"
        '
        'DataPathCtl1
        '
        Me.DataPathCtl1.AccessibleName = "TabDataPath"
        Me.DataPathCtl1.BackColor = System.Drawing.SystemColors.Control
        Me.DataPathCtl1.Location = New System.Drawing.Point(1022, 3)
        Me.DataPathCtl1.Name = "DataPathCtl1"
        Me.DataPathCtl1.Size = New System.Drawing.Size(601, 404)
        Me.DataPathCtl1.TabIndex = 2
        Me.DataPathCtl1.Tag = "LibraryPath"
        '
        'ExtrnalPortCtl1
        '
        Me.ExtrnalPortCtl1.AccessibleName = "TabPort"
        Me.ExtrnalPortCtl1.BackColor = System.Drawing.SystemColors.Control
        Me.ExtrnalPortCtl1.Location = New System.Drawing.Point(628, 3)
        Me.ExtrnalPortCtl1.Name = "ExtrnalPortCtl1"
        Me.ExtrnalPortCtl1.Size = New System.Drawing.Size(514, 417)
        Me.ExtrnalPortCtl1.TabIndex = 1
        Me.ExtrnalPortCtl1.Tag = "ExternalPort"
        '
        'ConnectionAppCtl1
        '
        Me.ConnectionAppCtl1.AccessibleName = "TabLine"
        Me.ConnectionAppCtl1.BackColor = System.Drawing.SystemColors.Control
        Me.ConnectionAppCtl1.Location = New System.Drawing.Point(195, 101)
        Me.ConnectionAppCtl1.Margin = New System.Windows.Forms.Padding(0)
        Me.ConnectionAppCtl1.Name = "ConnectionAppCtl1"
        Me.ConnectionAppCtl1.Size = New System.Drawing.Size(619, 464)
        Me.ConnectionAppCtl1.TabIndex = 0
        Me.ConnectionAppCtl1.Tag = "Connections"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.BtnOK)
        Me.Panel2.Controls.Add(Me.BtnCancel)
        Me.Panel2.Controls.Add(Me.BtnHelp)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(10, 698)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0, 14, 0, 2)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1791, 40)
        Me.Panel2.TabIndex = 2
        '
        'BtnOK
        '
        Me.BtnOK.AccessibleName = "ButtOK"
        Me.BtnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnOK.Location = New System.Drawing.Point(1635, 12)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(75, 25)
        Me.BtnOK.TabIndex = 4
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.AccessibleName = "ButtCancel"
        Me.BtnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(1715, 12)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 25)
        Me.BtnCancel.TabIndex = 5
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'BtnHelp
        '
        Me.BtnHelp.AccessibleName = "BtnHelp"
        Me.BtnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnHelp.Location = New System.Drawing.Point(-1, 12)
        Me.BtnHelp.Name = "BtnHelp"
        Me.BtnHelp.Size = New System.Drawing.Size(75, 25)
        Me.BtnHelp.TabIndex = 3
        Me.BtnHelp.Text = "Help"
        Me.BtnHelp.UseVisualStyleBackColor = True
        '
        'NewfSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(1809, 744)
        Me.Controls.Add(Me.TabHyDrawOption)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NewfSettings"
        Me.Padding = New System.Windows.Forms.Padding(10, 10, 8, 6)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "HyDraw Options"
        Me.TabHyDrawOption.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.SplitContDocSetting.Panel1.ResumeLayout(False)
        Me.SplitContDocSetting.Panel2.ResumeLayout(False)
        CType(Me.SplitContDocSetting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContDocSetting.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.SplitContAppSetting.Panel1.ResumeLayout(False)
        Me.SplitContAppSetting.Panel2.ResumeLayout(False)
        CType(Me.SplitContAppSetting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContAppSetting.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabHyDrawOption As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents SplitContAppSetting As System.Windows.Forms.SplitContainer
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TreeAppSetting As System.Windows.Forms.TreeView
    Friend WithEvents SplitContDocSetting As System.Windows.Forms.SplitContainer
    Friend WithEvents TreeDocSettings As System.Windows.Forms.TreeView
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnHelp As System.Windows.Forms.Button
    Friend WithEvents ToolTipSettings As System.Windows.Forms.ToolTip
    Friend WithEvents ErpSettingsCtl1 As CalvaTec.ERPSettingsCtl
    Friend WithEvents DataPathCtl1 As CalvaTec.DataPathCtl

End Class
