Partial Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart5()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LibraryExplorer))
        Me.ChkSubSystemSearchExploded.Dock = System.Windows.Forms.DockStyle.Left
        Me.ChkSubSystemSearchExploded.Location = New System.Drawing.Point(0, 0)
        Me.ChkSubSystemSearchExploded.Name = "ChkSubSystemSearchExploded"
        Me.ChkSubSystemSearchExploded.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.ChkSubSystemSearchExploded.Size = New System.Drawing.Size(133, 25)
        Me.ChkSubSystemSearchExploded.TabIndex = 32
        Me.ChkSubSystemSearchExploded.Text = "Explode Sub-System"
        Me.ChkSubSystemSearchExploded.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AccessibleName = "Label21"
        Me.Label21.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label21.BackColor = System.Drawing.SystemColors.Window
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.ForeColor = System.Drawing.SystemColors.Highlight
        Me.Label21.Location = New System.Drawing.Point(4789, 3215)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(263, 29)
        Me.Label21.TabIndex = 124
        Me.Label21.Text = "There is no symbol to display."
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label21.Visible = False
        '
        'GroupLineSubsystem
        '
        Me.GroupLineSubsystem.AccessibleName = "GroupLineSubsystem"
        Me.GroupLineSubsystem.BackColor = System.Drawing.SystemColors.Window
        Me.GroupLineSubsystem.Caption = "Sub Systems"
        Me.GroupLineSubsystem.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupLineSubsystem.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLineSubsystem.Location = New System.Drawing.Point(0, 0)
        Me.GroupLineSubsystem.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLineSubsystem.Name = "GroupLineSubsystem"
        Me.GroupLineSubsystem.Size = New System.Drawing.Size(148, 19)
        Me.GroupLineSubsystem.TabIndex = 35
        Me.GroupLineSubsystem.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'Panel26
        '
        Me.Panel26.AccessibleName = "Panel26"
        Me.Panel26.BackColor = System.Drawing.Color.AliceBlue
        Me.Panel26.Controls.Add(Me.Label23)
        Me.Panel26.Controls.Add(Me.Button1)
        Me.Panel26.Controls.Add(Me.LblSubSysSearchResultColapse)
        Me.Panel26.Controls.Add(Me.PicCloseSubSysResult)
        Me.Panel26.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel26.Location = New System.Drawing.Point(0, 58)
        Me.Panel26.Name = "Panel26"
        Me.Panel26.Size = New System.Drawing.Size(150, 24)
        Me.Panel26.TabIndex = 19
        '
        'Label23
        '
        Me.Label23.AccessibleName = "Label23"
        Me.Label23.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label23.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label23.Location = New System.Drawing.Point(23, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(124, 24)
        Me.Label23.TabIndex = 1
        Me.Label23.Text = "Search result"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button1
        '
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Button1.FlatAppearance.BorderSize = 0
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Button1.Location = New System.Drawing.Point(0, 0)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(23, 24)
        Me.Button1.TabIndex = 169
        Me.Button1.UseVisualStyleBackColor = False
        '
        'LblSubSysSearchResultColapse
        '
        Me.LblSubSysSearchResultColapse.AccessibleName = "LblSubSysSearchResultColapse"
        Me.LblSubSysSearchResultColapse.Dock = System.Windows.Forms.DockStyle.Right
        Me.LblSubSysSearchResultColapse.ImageIndex = 1
        Me.LblSubSysSearchResultColapse.ImageList = Me.ImageList3
        Me.LblSubSysSearchResultColapse.Location = New System.Drawing.Point(110, 0)
        Me.LblSubSysSearchResultColapse.Name = "LblSubSysSearchResultColapse"
        Me.LblSubSysSearchResultColapse.Size = New System.Drawing.Size(17, 24)
        Me.LblSubSysSearchResultColapse.TabIndex = 168
        '
        'PicCloseSubSysResult
        '
        Me.PicCloseSubSysResult.AccessibleName = "PicCloseSubSysResult"
        Me.PicCloseSubSysResult.BackColor = System.Drawing.Color.AliceBlue
        Me.PicCloseSubSysResult.Dock = System.Windows.Forms.DockStyle.Right
        Me.PicCloseSubSysResult.Image = CType(resources.GetObject("PicCloseSubSysResult.Image"), System.Drawing.Image)
        Me.PicCloseSubSysResult.Location = New System.Drawing.Point(127, 0)
        Me.PicCloseSubSysResult.Name = "PicCloseSubSysResult"
        Me.PicCloseSubSysResult.Size = New System.Drawing.Size(23, 24)
        Me.PicCloseSubSysResult.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PicCloseSubSysResult.TabIndex = 0
        Me.PicCloseSubSysResult.TabStop = False
        '
        'PanelEditSubsysSearch
        '
        Me.PanelEditSubsysSearch.AccessibleName = "PanelEditSubsysSearch"
        Me.PanelEditSubsysSearch.Controls.Add(Me.Panel24)
        Me.PanelEditSubsysSearch.Controls.Add(Me.ToolStrip2)
        Me.PanelEditSubsysSearch.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelEditSubsysSearch.Location = New System.Drawing.Point(0, 0)
        Me.PanelEditSubsysSearch.Name = "PanelEditSubsysSearch"
        Me.PanelEditSubsysSearch.Size = New System.Drawing.Size(150, 58)
        Me.PanelEditSubsysSearch.TabIndex = 21
        Me.PanelEditSubsysSearch.Visible = False
        '
        'Panel24
        '
        Me.Panel24.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.Panel24.Controls.Add(Me.Btn_CloseEditorSubSearch)
        Me.Panel24.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel24.Location = New System.Drawing.Point(127, 0)
        Me.Panel24.Name = "Panel24"
        Me.Panel24.Size = New System.Drawing.Size(23, 58)
        Me.Panel24.TabIndex = 19
        '
        'Btn_CloseEditorSubSearch
        '
        Me.Btn_CloseEditorSubSearch.AccessibleName = "Btn_CloseEditorSubSearch"
        Me.Btn_CloseEditorSubSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.Btn_CloseEditorSubSearch.Dock = System.Windows.Forms.DockStyle.Top
        Me.Btn_CloseEditorSubSearch.Image = CType(resources.GetObject("Btn_CloseEditorSubSearch.Image"), System.Drawing.Image)
        Me.Btn_CloseEditorSubSearch.Location = New System.Drawing.Point(0, 0)
        Me.Btn_CloseEditorSubSearch.Name = "Btn_CloseEditorSubSearch"
        Me.Btn_CloseEditorSubSearch.Size = New System.Drawing.Size(23, 24)
        Me.Btn_CloseEditorSubSearch.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.Btn_CloseEditorSubSearch.TabIndex = 3
        Me.Btn_CloseEditorSubSearch.TabStop = False
        Me.ToolTip1.SetToolTip(Me.Btn_CloseEditorSubSearch, "Close Library Editor")
        '
        'ToolStrip2
        '
        Me.ToolStrip2.AccessibleName = "ToolStripSubSystem"
        Me.ToolStrip2.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnEditSubsysFromSearch, Me.BtnDeleteSubsysFromSearch, Me.ToolStripSeparator5, Me.BtnAddSubsysFromSearch})
        Me.ToolStrip2.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip2.Size = New System.Drawing.Size(150, 58)
        Me.ToolStrip2.TabIndex = 18
        Me.ToolStrip2.Text = "ToolStrip1"
        '
        'BtnEditSubsysFromSearch
        '
        Me.BtnEditSubsysFromSearch.AccessibleName = "BtnEditSubsysFromSearch"
        Me.BtnEditSubsysFromSearch.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.BtnEditSubsysFromSearch.Image = CType(resources.GetObject("BtnEditSubsysFromSearch.Image"), System.Drawing.Image)
        Me.BtnEditSubsysFromSearch.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnEditSubsysFromSearch.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnEditSubsysFromSearch.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnEditSubsysFromSearch.Name = "BtnEditSubsysFromSearch"
        Me.BtnEditSubsysFromSearch.Padding = New System.Windows.Forms.Padding(1)
        Me.BtnEditSubsysFromSearch.Size = New System.Drawing.Size(33, 55)
        Me.BtnEditSubsysFromSearch.Text = "Edit"
        Me.BtnEditSubsysFromSearch.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnEditSubsysFromSearch.ToolTipText = "Edit the selected subsystem"
        '
        'BtnDeleteSubsysFromSearch
        '
        Me.BtnDeleteSubsysFromSearch.AccessibleName = "BtnDeleteSubsysFromSearch"
        Me.BtnDeleteSubsysFromSearch.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.BtnDeleteSubsysFromSearch.Image = CType(resources.GetObject("BtnDeleteSubsysFromSearch.Image"), System.Drawing.Image)
        Me.BtnDeleteSubsysFromSearch.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnDeleteSubsysFromSearch.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnDeleteSubsysFromSearch.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnDeleteSubsysFromSearch.Name = "BtnDeleteSubsysFromSearch"
        Me.BtnDeleteSubsysFromSearch.Padding = New System.Windows.Forms.Padding(1)
        Me.BtnDeleteSubsysFromSearch.Size = New System.Drawing.Size(46, 55)
        Me.BtnDeleteSubsysFromSearch.Text = "Delete"
        Me.BtnDeleteSubsysFromSearch.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnDeleteSubsysFromSearch.ToolTipText = "Permanently delete the selected subsystem"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 58)
        '
        'BtnAddSubsysFromSearch
        '
        Me.BtnAddSubsysFromSearch.AccessibleName = "BtnAddSubsysFromSearch"
        Me.BtnAddSubsysFromSearch.Enabled = False
        Me.BtnAddSubsysFromSearch.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.BtnAddSubsysFromSearch.Image = CType(resources.GetObject("BtnAddSubsysFromSearch.Image"), System.Drawing.Image)
        Me.BtnAddSubsysFromSearch.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnAddSubsysFromSearch.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnAddSubsysFromSearch.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnAddSubsysFromSearch.Name = "BtnAddSubsysFromSearch"
        Me.BtnAddSubsysFromSearch.Padding = New System.Windows.Forms.Padding(1)
        Me.BtnAddSubsysFromSearch.Size = New System.Drawing.Size(37, 55)
        Me.BtnAddSubsysFromSearch.Text = "Add "
        Me.BtnAddSubsysFromSearch.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnAddSubsysFromSearch.ToolTipText = "Add a subsystem from drawing " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "into the Library."
        '
        'ImageList4
        '
        Me.ImageList4.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList4.ImageStream = CType(resources.GetObject("ImageList4.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList4.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList4.Images.SetKeyName(0, "EditMode.png")
        Me.ImageList4.Images.SetKeyName(1, "SubSys-v170531.png")
        Me.ImageList4.Images.SetKeyName(2, "Symbol-v170531.png")
        Me.ImageList4.Images.SetKeyName(3, "")
        Me.ImageList4.Images.SetKeyName(4, "Port-v170605.ico")
        Me.ImageList4.Images.SetKeyName(5, "EditModeEnabled.png")
        '
        'PanelGrpTop
        '
        Me.PanelGrpTop.AutoSize = True
        Me.PanelGrpTop.Controls.Add(Me.TxtPortName)
        Me.PanelGrpTop.Controls.Add(Me.Label11)
        Me.PanelGrpTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelGrpTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelGrpTop.Name = "PanelGrpTop"
        Me.PanelGrpTop.Size = New System.Drawing.Size(342, 31)
        Me.PanelGrpTop.TabIndex = 39
        '
        'TxtPortName
        '
        Me.TxtPortName.AccessibleName = "TxtPortName"
        Me.TxtPortName.Location = New System.Drawing.Point(110, 3)
        Me.TxtPortName.Name = "TxtPortName"
        Me.TxtPortName.ShortcutsEnabled = False
        Me.TxtPortName.Size = New System.Drawing.Size(75, 23)
        Me.TxtPortName.TabIndex = 2
        Me.TxtPortName.Text = "?"
        '
        'Label11
        '
        Me.Label11.AccessibleName = "Label11"
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.SystemColors.Window
        Me.Label11.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label11.Location = New System.Drawing.Point(14, 6)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(64, 15)
        Me.Label11.TabIndex = 1
        Me.Label11.Text = "Port Name"
        '
        'PanelGrpBottom
        '
        Me.PanelGrpBottom.AutoSize = True
        Me.PanelGrpBottom.Controls.Add(Me.ChkMiddleAligned)
        Me.PanelGrpBottom.Controls.Add(Me.ChkReplacePort)
        Me.PanelGrpBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelGrpBottom.Location = New System.Drawing.Point(0, 305)
        Me.PanelGrpBottom.Name = "PanelGrpBottom"
        Me.PanelGrpBottom.Size = New System.Drawing.Size(342, 29)
        Me.PanelGrpBottom.TabIndex = 38
        '
        'ChkMiddleAligned
        '
        Me.ChkMiddleAligned.AccessibleName = "ChkMiddleAligned"
        Me.ChkMiddleAligned.AutoSize = True
        Me.ChkMiddleAligned.Checked = True
        Me.ChkMiddleAligned.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkMiddleAligned.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ChkMiddleAligned.Location = New System.Drawing.Point(11, 7)
        Me.ChkMiddleAligned.Name = "ChkMiddleAligned"
        Me.ChkMiddleAligned.Size = New System.Drawing.Size(100, 20)
        Me.ChkMiddleAligned.TabIndex = 37
        Me.ChkMiddleAligned.Text = "Middle Align"
        Me.ChkMiddleAligned.UseVisualStyleBackColor = True
        '
        'ChkReplacePort
        '
        Me.ChkReplacePort.AccessibleName = "ChkReplacePort"
        Me.ChkReplacePort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChkReplacePort.AutoSize = True
        Me.ChkReplacePort.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ChkReplacePort.Location = New System.Drawing.Point(161, 7)
        Me.ChkReplacePort.Margin = New System.Windows.Forms.Padding(80, 0, 0, 0)
        Me.ChkReplacePort.Name = "ChkReplacePort"
        Me.ChkReplacePort.Size = New System.Drawing.Size(115, 20)
        Me.ChkReplacePort.TabIndex = 37
        Me.ChkReplacePort.Text = "Replace symbol"
        Me.ChkReplacePort.UseVisualStyleBackColor = True
        '
        'PanelPortList
        '
        Me.PanelPortList.AccessibleName = "Panel2"
        Me.PanelPortList.Location = New System.Drawing.Point(53, 14)
        Me.PanelPortList.Name = "PanelPortList"
        Me.PanelPortList.Size = New System.Drawing.Size(324, 123)
        Me.PanelPortList.TabIndex = 17
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "up.ico")
        Me.ImageList1.Images.SetKeyName(1, "down.ico")
        Me.ImageList1.Images.SetKeyName(2, "collapse.ico")
        Me.ImageList1.Images.SetKeyName(3, "expand.ico")
        Me.ImageList1.Images.SetKeyName(4, "CloseButton.png")
        '
        'EditImageList
        '
        Me.EditImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.EditImageList.ImageStream = CType(resources.GetObject("EditImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.EditImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.EditImageList.Images.SetKeyName(0, "Library-Editor-Mode-24.png")
        Me.EditImageList.Images.SetKeyName(1, "Library-Editor-Mode-24 - Active.png")
        Me.EditImageList.Images.SetKeyName(2, "Library-Editor-Mode-24_Active.png")
        Me.EditImageList.Images.SetKeyName(3, "Library-Editor-Mode-24.png")
        Me.EditImageList.Images.SetKeyName(4, "EditModeEnabled_20x20.png")
        Me.EditImageList.Images.SetKeyName(5, "EditMode.png")
        Me.EditImageList.Images.SetKeyName(6, "")
        Me.EditImageList.Images.SetKeyName(7, "")
        '
        'ContextMenuStripFolder
        '
        Me.ContextMenuStripFolder.AccessibleName = "ContextMenuStripFolder"
        Me.ContextMenuStripFolder.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuStripFolder.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddNewFolderToolStripMenuItem, Me.RenameToolStripMenuItem, Me.DeleteToolStripMenuItem, Me.MoveUpToolStripMenuItem, Me.MoveDownToolStripMenuItem, Me.ToolStripSeparatorCompFolder, Me.ExpandToolStripMenuItem, Me.CollapseToolStripMenuItem, Me.UpdateToolStripMenuItem})
        Me.ContextMenuStripFolder.Name = "ContextMenuStripFolder"
        Me.ContextMenuStripFolder.Size = New System.Drawing.Size(150, 186)
        '
        'AddNewFolderToolStripMenuItem
        '
        Me.AddNewFolderToolStripMenuItem.AccessibleName = "AddNewFolderToolStripMenuItem"
        Me.AddNewFolderToolStripMenuItem.Image = CType(resources.GetObject("AddNewFolderToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AddNewFolderToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AddNewFolderToolStripMenuItem.Name = "AddNewFolderToolStripMenuItem"
        Me.AddNewFolderToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.AddNewFolderToolStripMenuItem.Text = "Add New"
        '
        'RenameToolStripMenuItem
        '
        Me.RenameToolStripMenuItem.AccessibleName = "RenameToolStripMenuItem"
        Me.RenameToolStripMenuItem.Image = CType(resources.GetObject("RenameToolStripMenuItem.Image"), System.Drawing.Image)
        Me.RenameToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.RenameToolStripMenuItem.Name = "RenameToolStripMenuItem"
        Me.RenameToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.RenameToolStripMenuItem.Text = "Rename"
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.AccessibleName = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Image = CType(resources.GetObject("DeleteToolStripMenuItem.Image"), System.Drawing.Image)
        Me.DeleteToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete"
        '
        'MoveUpToolStripMenuItem
        '
        Me.MoveUpToolStripMenuItem.AccessibleName = "MoveUpToolStripMenuItem"
        Me.MoveUpToolStripMenuItem.Image = CType(resources.GetObject("MoveUpToolStripMenuItem.Image"), System.Drawing.Image)
        Me.MoveUpToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.MoveUpToolStripMenuItem.Name = "MoveUpToolStripMenuItem"
        Me.MoveUpToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.MoveUpToolStripMenuItem.Text = "Move Up"
        '
        'MoveDownToolStripMenuItem
        '
        Me.MoveDownToolStripMenuItem.Image = CType(resources.GetObject("MoveDownToolStripMenuItem.Image"), System.Drawing.Image)
        Me.MoveDownToolStripMenuItem.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.MoveDownToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.MoveDownToolStripMenuItem.Name = "MoveDownToolStripMenuItem"
        Me.MoveDownToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.MoveDownToolStripMenuItem.Text = "Move Down"
        '
        'ToolStripSeparatorCompFolder
        '
        Me.ToolStripSeparatorCompFolder.AccessibleName = "ToolStripSeparatorCompFolder"
        Me.ToolStripSeparatorCompFolder.Name = "ToolStripSeparatorCompFolder"
        Me.ToolStripSeparatorCompFolder.Size = New System.Drawing.Size(146, 6)
        '
        'ExpandToolStripMenuItem
        '
        Me.ExpandToolStripMenuItem.AccessibleName = "ExpandToolStripMenuItem"
        Me.ExpandToolStripMenuItem.Name = "ExpandToolStripMenuItem"
        Me.ExpandToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.ExpandToolStripMenuItem.Text = "Expand All"
        '
        'CollapseToolStripMenuItem
        '
        Me.CollapseToolStripMenuItem.AccessibleName = "CollapseToolStripMenuItem"
        Me.CollapseToolStripMenuItem.Name = "CollapseToolStripMenuItem"
        Me.CollapseToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.CollapseToolStripMenuItem.Text = "Collapse All"
        '
        'UpdateToolStripMenuItem
        '
        Me.UpdateToolStripMenuItem.AccessibleName = "UpdateToolStripMenuItem"
        Me.UpdateToolStripMenuItem.Name = "UpdateToolStripMenuItem"
        Me.UpdateToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.UpdateToolStripMenuItem.Text = "Update Ext/Int"
        Me.UpdateToolStripMenuItem.Visible = False
        '
        'ContextMenuStripSubSysModelProp
        '
        Me.ContextMenuStripSubSysModelProp.AccessibleName = "ContextMenuStripSubSysModelProp"
        Me.ContextMenuStripSubSysModelProp.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewModelPropSubSys})
        Me.ContextMenuStripSubSysModelProp.Name = "ContextMenuStripSubSysModelProp"
        Me.ContextMenuStripSubSysModelProp.Size = New System.Drawing.Size(259, 26)
        '
        'ViewModelPropSubSys
        '
        Me.ViewModelPropSubSys.AccessibleName = "ViewModelPropSubSys"
        Me.ViewModelPropSubSys.Name = "ViewModelPropSubSys"
        Me.ViewModelPropSubSys.Size = New System.Drawing.Size(258, 22)
        Me.ViewModelPropSubSys.Text = "View Sub-System Model Properties"
        '
        'ContextMenuStripSubSys
        '
        Me.ContextMenuStripSubSys.AccessibleName = "ContextMenuStripSubSys"
        Me.ContextMenuStripSubSys.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddNewFolderToolStripMenuItemSubSys, Me.RenameToolStripMenuItemSubSys, Me.DeleteToolStripMenuItemSubSys, Me.MoveUpToolStripMenuItemSubSys, Me.MoveDownToolStripMenuItemSubSys, Me.ExpandToolStripMenuItemSubSys, Me.CollapseToolStripMenuItemSubSys})
        Me.ContextMenuStripSubSys.Name = "ContextMenuStripSubSys"
        Me.ContextMenuStripSubSys.Size = New System.Drawing.Size(139, 158)
        '
        'AddNewFolderToolStripMenuItemSubSys
        '
        Me.AddNewFolderToolStripMenuItemSubSys.AccessibleName = "AddNewFolderToolStripMenuItemSubSys"
        Me.AddNewFolderToolStripMenuItemSubSys.Image = CType(resources.GetObject("AddNewFolderToolStripMenuItemSubSys.Image"), System.Drawing.Image)
        Me.AddNewFolderToolStripMenuItemSubSys.Name = "AddNewFolderToolStripMenuItemSubSys"
        Me.AddNewFolderToolStripMenuItemSubSys.Size = New System.Drawing.Size(138, 22)
        Me.AddNewFolderToolStripMenuItemSubSys.Text = "Add New "
        '
        'RenameToolStripMenuItemSubSys
        '
        Me.RenameToolStripMenuItemSubSys.AccessibleName = "RenameToolStripMenuItemSubSys"
        Me.RenameToolStripMenuItemSubSys.Image = CType(resources.GetObject("RenameToolStripMenuItemSubSys.Image"), System.Drawing.Image)
        Me.RenameToolStripMenuItemSubSys.Name = "RenameToolStripMenuItemSubSys"
        Me.RenameToolStripMenuItemSubSys.Size = New System.Drawing.Size(138, 22)
        Me.RenameToolStripMenuItemSubSys.Text = "Rename"
        '
        'DeleteToolStripMenuItemSubSys
        '
        Me.DeleteToolStripMenuItemSubSys.AccessibleName = "DeleteToolStripMenuItemSubSys"
        Me.DeleteToolStripMenuItemSubSys.Image = CType(resources.GetObject("DeleteToolStripMenuItemSubSys.Image"), System.Drawing.Image)
        Me.DeleteToolStripMenuItemSubSys.Name = "DeleteToolStripMenuItemSubSys"
        Me.DeleteToolStripMenuItemSubSys.Size = New System.Drawing.Size(138, 22)
        Me.DeleteToolStripMenuItemSubSys.Text = "Delete"
        '
        'MoveUpToolStripMenuItemSubSys
        '
        Me.MoveUpToolStripMenuItemSubSys.AccessibleName = "MoveUpToolStripMenuItemSubSys"
        Me.MoveUpToolStripMenuItemSubSys.Image = CType(resources.GetObject("MoveUpToolStripMenuItemSubSys.Image"), System.Drawing.Image)
        Me.MoveUpToolStripMenuItemSubSys.Name = "MoveUpToolStripMenuItemSubSys"
        Me.MoveUpToolStripMenuItemSubSys.Size = New System.Drawing.Size(138, 22)
        Me.MoveUpToolStripMenuItemSubSys.Text = "Move Up"
        '
        'MoveDownToolStripMenuItemSubSys
        '
        Me.MoveDownToolStripMenuItemSubSys.AccessibleName = "MoveDownToolStripMenuItemSubSys"
        Me.MoveDownToolStripMenuItemSubSys.Image = CType(resources.GetObject("MoveDownToolStripMenuItemSubSys.Image"), System.Drawing.Image)
        Me.MoveDownToolStripMenuItemSubSys.Name = "MoveDownToolStripMenuItemSubSys"
        Me.MoveDownToolStripMenuItemSubSys.Size = New System.Drawing.Size(138, 22)
        Me.MoveDownToolStripMenuItemSubSys.Text = "Move Down"
        '
        'ExpandToolStripMenuItemSubSys
        '
        Me.ExpandToolStripMenuItemSubSys.AccessibleName = "ExpandToolStripMenuItemSubSys"
        Me.ExpandToolStripMenuItemSubSys.Name = "ExpandToolStripMenuItemSubSys"
        Me.ExpandToolStripMenuItemSubSys.Size = New System.Drawing.Size(138, 22)
        Me.ExpandToolStripMenuItemSubSys.Text = "Expand All"
        '
        'CollapseToolStripMenuItemSubSys
        '
        Me.CollapseToolStripMenuItemSubSys.AccessibleName = "CollapseToolStripMenuItemSubSys"
        Me.CollapseToolStripMenuItemSubSys.Name = "CollapseToolStripMenuItemSubSys"
        Me.CollapseToolStripMenuItemSubSys.Size = New System.Drawing.Size(138, 22)
        Me.CollapseToolStripMenuItemSubSys.Text = "Collapse All"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnEditMode})
        Me.ToolStrip1.Location = New System.Drawing.Point(291, -2)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(62, 28)
        Me.ToolStrip1.TabIndex = 8
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'BtnEditMode
        '
        Me.BtnEditMode.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.BtnEditMode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnEditMode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnEditMode.Image = CType(resources.GetObject("BtnEditMode.Image"), System.Drawing.Image)
        Me.BtnEditMode.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnEditMode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnEditMode.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnEditMode.Name = "BtnEditMode"
        Me.BtnEditMode.Size = New System.Drawing.Size(28, 28)
        Me.BtnEditMode.Text = "Edit Mode"
        Me.BtnEditMode.ToolTipText = "Open Library Editor"
        '
        'LibraryExplorer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel7)
        Me.Name = "LibraryExplorer"
        Me.Size = New System.Drawing.Size(356, 575)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ContextMenuListViewMenu.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabInsert.ResumeLayout(False)
        Me.SplitContainerMain.Panel1.ResumeLayout(False)
        Me.SplitContainerMain.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerMain.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        Me.PanelSearch.ResumeLayout(False)
        Me.PanelSearch.PerformLayout()
        Me.PanelSearchButton.ResumeLayout(False)
        Me.PanelInsideAdvanceSearch.ResumeLayout(False)
        Me.PanelInsideAdvanceSearch.PerformLayout()
        Me.PanelModelCodeSearch.ResumeLayout(False)
        Me.PanelModelCode.ResumeLayout(False)
        Me.PanelModelCode.PerformLayout()
        Me.PanelOEM.ResumeLayout(False)
        Me.PanelOEM.PerformLayout()
        Me.PanelFPT.ResumeLayout(False)
        Me.PanelFPT.PerformLayout()
        Me.PanelTopSearch.ResumeLayout(False)
        Me.PanelAdvSearch.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelEditControls.ResumeLayout(False)
        Me.PanelEditControls.PerformLayout()
        Me.Panel17.ResumeLayout(False)
        CType(Me.Btn_CloseEditMode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbSymols.ResumeLayout(False)
        Me.tbSymols.PerformLayout()
        Me.PanelLibrary.ResumeLayout(False)
        Me.PanelInsideComponentLibrary.ResumeLayout(False)
        Me.SplitContainerInsertComponent.Panel1.ResumeLayout(False)
        Me.SplitContainerInsertComponent.Panel1.PerformLayout()
        Me.SplitContainerInsertComponent.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerInsertComponent, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerInsertComponent.ResumeLayout(False)
        Me.SplitContainerLibrary.Panel1.ResumeLayout(False)
        Me.SplitContainerLibrary.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerLibrary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerLibrary.ResumeLayout(False)
        Me.PanelInfo.ResumeLayout(False)
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelReplaceChk.ResumeLayout(False)
        Me.PanelLibraryManage.ResumeLayout(False)
        Me.PanelLibraryManage.PerformLayout()
        Me.Panel11.ResumeLayout(False)
        Me.PanelManufaturerDropDown.ResumeLayout(False)
        Me.Panel30.ResumeLayout(False)
        Me.Panel30.PerformLayout()
        Me.PanelSearchResult.ResumeLayout(False)
        Me.SplitContainerSearch.Panel1.ResumeLayout(False)
        Me.SplitContainerSearch.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerSearch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerSearch.ResumeLayout(False)
        CType(Me.DGVBaseModels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerLinkedSymbol.Panel1.ResumeLayout(False)
        Me.SplitContainerLinkedSymbol.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerLinkedSymbol, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerLinkedSymbol.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.PanelReplaceSymbolBottm.ResumeLayout(False)
        CType(Me.DGVLinkedSymbol, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelAvailableLinkedSymbol.ResumeLayout(False)
        Me.PanelAvailableLinkedSymbol.PerformLayout()
        Me.PanelAvlSymbols.ResumeLayout(False)
        Me.PanelSearchClose.ResumeLayout(False)
        CType(Me.PictureBoxClrSymbolSearch, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxClose, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelEditControlsInSearch.ResumeLayout(False)
        Me.PanelEditControlsInSearch.PerformLayout()
        Me.ToolStripEditInSearch.ResumeLayout(False)
        Me.ToolStripEditInSearch.PerformLayout()
        Me.Panel22.ResumeLayout(False)
        CType(Me.Btn_CloseEditModeInSearch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPort.ResumeLayout(False)
        Me.PanelPort.ResumeLayout(False)
        Me.SplitContainerPort.Panel1.ResumeLayout(False)
        Me.SplitContainerPort.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerPort.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.PanelConfigPort.ResumeLayout(False)
        Me.PanelConfigPort.PerformLayout()
        CType(Me.PictureBoxCollapse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxExpand, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelConfigurePort.ResumeLayout(False)
        Me.PanelClearData.ResumeLayout(False)
        Me.PanelClearData.PerformLayout()
        CType(Me.DataGridPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.PanelPortEdit.ResumeLayout(False)
        Me.PanelPortEdit.PerformLayout()
        Me.Panel20.ResumeLayout(False)
        CType(Me.Btn_CloseEditorPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStripPort.ResumeLayout(False)
        Me.ToolStripPort.PerformLayout()
        Me.TabSubstem.ResumeLayout(False)
        Me.SplitContainerSubSystemMain.Panel1.ResumeLayout(False)
        Me.SplitContainerSubSystemMain.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerSubSystemMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerSubSystemMain.ResumeLayout(False)
        Me.Panel10.ResumeLayout(False)
        Me.Panel10.PerformLayout()
        Me.PanelSubSystemSearch.ResumeLayout(False)
        Me.PanelSubSysModelCode.ResumeLayout(False)
        Me.PanelSubSysModelCode.PerformLayout()
        Me.PanelSubSysSrchBtm.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.PanelSubsystemSearchCriteria.ResumeLayout(False)
        Me.PanelSubsystemSearchCriteria.PerformLayout()
        Me.PanelSubsystemTop.ResumeLayout(False)
        Me.PanelSubsystemTop.PerformLayout()
        Me.PanelAdvControlSubSystem.ResumeLayout(False)
        Me.PanelAdvSearchSubsystem.ResumeLayout(False)
        Me.PanelAdvSearchSubsystem.PerformLayout()
        CType(Me.PictureBoxCloseSubsystem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelEditControlSubsystem.ResumeLayout(False)
        Me.PanelEditControlSubsystem.PerformLayout()
        Me.Panel18.ResumeLayout(False)
        CType(Me.Btn_CloseEditorSub, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStripSubSystem.ResumeLayout(False)
        Me.ToolStripSubSystem.PerformLayout()
        Me.Panel19.ResumeLayout(False)
        Me.PanelSubSystemLibrary.ResumeLayout(False)
        Me.SplitContainerSubsysMainBottom.Panel1.ResumeLayout(False)
        Me.SplitContainerSubsysMainBottom.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerSubsysMainBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerSubsysMainBottom.ResumeLayout(False)
        Me.SplitContainerSubSysLibrary.Panel1.ResumeLayout(False)
        Me.SplitContainerSubSysLibrary.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerSubSysLibrary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerSubSysLibrary.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.PanelSubSystemLibManager.ResumeLayout(False)
        Me.Panel13.ResumeLayout(False)
        Me.Panel23.ResumeLayout(False)
        Me.SplitContainerSubsysSearch.Panel1.ResumeLayout(False)
        Me.SplitContainerSubsysSearch.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerSubsysSearch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerSubsysSearch.ResumeLayout(False)
        CType(Me.DGVSubSystem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel25.ResumeLayout(False)
        Me.Panel25.PerformLayout()
        Me.Panel26.ResumeLayout(False)
        CType(Me.PicCloseSubSysResult, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelEditSubsysSearch.ResumeLayout(False)
        Me.PanelEditSubsysSearch.PerformLayout()
        Me.Panel24.ResumeLayout(False)
        CType(Me.Btn_CloseEditorSubSearch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.PanelGrpTop.ResumeLayout(False)
        Me.PanelGrpTop.PerformLayout()
        Me.PanelGrpBottom.ResumeLayout(False)
        Me.PanelGrpBottom.PerformLayout()
        Me.ContextMenuStripFolder.ResumeLayout(False)
        Me.ContextMenuStripSubSysModelProp.ResumeLayout(False)
        Me.ContextMenuStripSubSys.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
