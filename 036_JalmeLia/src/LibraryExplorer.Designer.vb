Partial Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LibraryExplorer))
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        RbtOEM.Text = "Manufacturer Supplied"
        RbtOEM.UseVisualStyleBackColor = True
        PanelFPT.Controls.Add(rbVESTOnlineData)
        PanelFPT.Controls.Add(rbLocalComponentData)
        PanelFPT.Dock = System.Windows.Forms.DockStyle.Top
        PanelFPT.Location = New System.Drawing.Point(0, 0)
        PanelFPT.MinimumSize = New System.Drawing.Size(342, 28)
        PanelFPT.Name = "PanelFPT"
        PanelFPT.Size = New System.Drawing.Size(342, 28)
        PanelFPT.TabIndex = 227
        '
        'rbVESTOnlineData
        '
        rbVESTOnlineData.AccessibleName = "rbVESTOnlineData"
        rbVESTOnlineData.Anchor = System.Windows.Forms.AnchorStyles.Top
        rbVESTOnlineData.AutoSize = True
        rbVESTOnlineData.FlatStyle = System.Windows.Forms.FlatStyle.System
        rbVESTOnlineData.Location = New System.Drawing.Point(151, 5)
        rbVESTOnlineData.Name = "rbVESTOnlineData"
        rbVESTOnlineData.Size = New System.Drawing.Size(145, 20)
        rbVESTOnlineData.TabIndex = 2
        rbVESTOnlineData.Text = "ComponentPortal.example"
        rbVESTOnlineData.UseVisualStyleBackColor = True
        '
        'rbLocalComponentData
        '
        rbLocalComponentData.AccessibleName = "rbLocalComponentData"
        rbLocalComponentData.AutoSize = True
        rbLocalComponentData.Checked = True
        rbLocalComponentData.Location = New System.Drawing.Point(8, 5)
        rbLocalComponentData.Name = "rbLocalComponentData"
        rbLocalComponentData.Size = New System.Drawing.Size(124, 19)
        rbLocalComponentData.TabIndex = 0
        rbLocalComponentData.TabStop = True
        rbLocalComponentData.Text = "My Local Database"
        rbLocalComponentData.UseVisualStyleBackColor = True
        '
        'PanelTopSearch
        '
        PanelTopSearch.AccessibleName = "PanelTopSearch"
        PanelTopSearch.AutoSize = True
        PanelTopSearch.BackColor = System.Drawing.Color.AliceBlue
        PanelTopSearch.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        PanelTopSearch.Controls.Add(PanelAdvSearch)
        PanelTopSearch.Controls.Add(PanelEditControls)
        PanelTopSearch.Dock = System.Windows.Forms.DockStyle.Top
        PanelTopSearch.Location = New System.Drawing.Point(0, 0)
        PanelTopSearch.Name = "PanelTopSearch"
        PanelTopSearch.Size = New System.Drawing.Size(150, 73)
        PanelTopSearch.TabIndex = 167
        '
        'PanelAdvSearch
        '
        PanelAdvSearch.AccessibleName = "PanelAdvSearch"
        PanelAdvSearch.Controls.Add(PictureBox2)
        PanelAdvSearch.Controls.Add(BlbAdvSearch)
        PanelAdvSearch.Dock = System.Windows.Forms.DockStyle.Top
        PanelAdvSearch.Location = New System.Drawing.Point(0, 49)
        PanelAdvSearch.Name = "PanelAdvSearch"
        PanelAdvSearch.Size = New System.Drawing.Size(150, 24)
        PanelAdvSearch.TabIndex = 225
        PanelAdvSearch.Visible = False
        '
        'PictureBox2
        '
        PictureBox2.AccessibleName = "PictureBoxClose"
        PictureBox2.BackColor = System.Drawing.Color.AliceBlue
        PictureBox2.Dock = System.Windows.Forms.DockStyle.Right
        PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        PictureBox2.InitialImage = CType(resources.GetObject("PictureBox2.InitialImage"), System.Drawing.Image)
        PictureBox2.Location = New System.Drawing.Point(127, 0)
        PictureBox2.Name = "PictureBox2"
        PictureBox2.Size = New System.Drawing.Size(23, 24)
        PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        PictureBox2.TabIndex = 2
        PictureBox2.TabStop = False
        ToolTip1.SetToolTip(PictureBox2, "Close Advanced search")
        '
        'BlbAdvSearch
        '
        BlbAdvSearch.AccessibleName = "BlbAdvSearch"
        BlbAdvSearch.Dock = System.Windows.Forms.DockStyle.Left
        BlbAdvSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CByte(0))
        BlbAdvSearch.Location = New System.Drawing.Point(0, 0)
        BlbAdvSearch.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        BlbAdvSearch.Name = "BlbAdvSearch"
        BlbAdvSearch.Padding = New System.Windows.Forms.Padding(0, 4, 0, 0)
        BlbAdvSearch.Size = New System.Drawing.Size(106, 24)
        BlbAdvSearch.TabIndex = 0
        BlbAdvSearch.Text = "Advanced search"
        '
        'PanelEditControls
        '
        PanelEditControls.AccessibleName = "PanelEditControls"
        PanelEditControls.BorderColor = System.Drawing.SystemColors.InactiveCaptionText
        PanelEditControls.Controls.Add(Panel17)
        PanelEditControls.Controls.Add(tbSymols)
        PanelEditControls.Dock = System.Windows.Forms.DockStyle.Top
        PanelEditControls.Location = New System.Drawing.Point(0, 0)
        PanelEditControls.Name = "PanelEditControls"
        PanelEditControls.Size = New System.Drawing.Size(150, 49)
        PanelEditControls.TabIndex = 226
        '
        'Panel17
        '
        Panel17.BackColor = System.Drawing.SystemColors.InactiveBorder
        Panel17.Controls.Add(Btn_CloseEditMode)
        Panel17.Dock = System.Windows.Forms.DockStyle.Right
        Panel17.Location = New System.Drawing.Point(127, 0)
        Panel17.Name = "Panel17"
        Panel17.Size = New System.Drawing.Size(23, 49)
        Panel17.TabIndex = 18
        '
        'Btn_CloseEditMode
        '
        Btn_CloseEditMode.AccessibleName = "Btn_CloseEditMode"
        Btn_CloseEditMode.BackColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        Btn_CloseEditMode.Dock = System.Windows.Forms.DockStyle.Top
        Btn_CloseEditMode.Image = CType(resources.GetObject("Btn_CloseEditMode.Image"), System.Drawing.Image)
        Btn_CloseEditMode.InitialImage = CType(resources.GetObject("Btn_CloseEditMode.InitialImage"), System.Drawing.Image)
        Btn_CloseEditMode.Location = New System.Drawing.Point(0, 0)
        Btn_CloseEditMode.Name = "Btn_CloseEditMode"
        Btn_CloseEditMode.Size = New System.Drawing.Size(23, 24)
        Btn_CloseEditMode.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Btn_CloseEditMode.TabIndex = 3
        Btn_CloseEditMode.TabStop = False
        ToolTip1.SetToolTip(Btn_CloseEditMode, "Close Library Editor")
        '
        'tbSymols
        '
        tbSymols.AccessibleName = "tbSymols"
        tbSymols.BackColor = System.Drawing.SystemColors.InactiveBorder
        tbSymols.Dock = System.Windows.Forms.DockStyle.Fill
        tbSymols.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        tbSymols.ImageScalingSize = New System.Drawing.Size(20, 20)
        tbSymols.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Btn_AddNewFolder_Component, Btn_RenameFolder_Component, Btn_DeleteFolder_Component, tsbFolderSeperator, tsbMoveUp, tsbMoveDown, Btn_EditSymbol_Component, Btn_DeleteSymbol_Component, tsbSymbolSeperator, Btn_BuildNewSymbol_Component, Btn_AddSymbol, AddNewFolderDrpDown})
        tbSymols.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        tbSymols.Location = New System.Drawing.Point(0, 0)
        tbSymols.Name = "tbSymols"
        tbSymols.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        tbSymols.Size = New System.Drawing.Size(150, 49)
        tbSymols.TabIndex = 17
        tbSymols.Text = "ToolStrip1"
        '
        'Btn_AddNewFolder_Component
        '
        Btn_AddNewFolder_Component.AccessibleName = "Btn_AddNewFolder_Component"
        Btn_AddNewFolder_Component.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Btn_AddNewFolder_Component.Image = CType(resources.GetObject("Btn_AddNewFolder_Component.Image"), System.Drawing.Image)
        Btn_AddNewFolder_Component.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Btn_AddNewFolder_Component.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Btn_AddNewFolder_Component.ImageTransparentColor = System.Drawing.Color.Magenta
        Btn_AddNewFolder_Component.Margin = New System.Windows.Forms.Padding(2, 1, 0, 2)
        Btn_AddNewFolder_Component.Name = "Btn_AddNewFolder_Component"
        Btn_AddNewFolder_Component.Padding = New System.Windows.Forms.Padding(1)
        Btn_AddNewFolder_Component.Size = New System.Drawing.Size(36, 46)
        Btn_AddNewFolder_Component.Text = "New"
        Btn_AddNewFolder_Component.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Btn_AddNewFolder_Component.ToolTipText = "Add a new folder"
        '
        'Btn_RenameFolder_Component
        '
        Btn_RenameFolder_Component.AccessibleName = "Btn_RenameFolder_Component"
        Btn_RenameFolder_Component.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Btn_RenameFolder_Component.Image = CType(resources.GetObject("Btn_RenameFolder_Component.Image"), System.Drawing.Image)
        Btn_RenameFolder_Component.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Btn_RenameFolder_Component.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Btn_RenameFolder_Component.ImageTransparentColor = System.Drawing.Color.Magenta
        Btn_RenameFolder_Component.Margin = New System.Windows.Forms.Padding(1, 1, 0, 2)
        Btn_RenameFolder_Component.Name = "Btn_RenameFolder_Component"
        Btn_RenameFolder_Component.Padding = New System.Windows.Forms.Padding(1)
        Btn_RenameFolder_Component.Size = New System.Drawing.Size(54, 46)
        Btn_RenameFolder_Component.Text = "Rename"
        Btn_RenameFolder_Component.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Btn_RenameFolder_Component.ToolTipText = "Rename the selected folder"
        Btn_RenameFolder_Component.Visible = False
        '
        'Btn_DeleteFolder_Component
        '
        Btn_DeleteFolder_Component.AccessibleName = "Btn_DeleteFolder_Component"
        Btn_DeleteFolder_Component.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Btn_DeleteFolder_Component.Image = CType(resources.GetObject("Btn_DeleteFolder_Component.Image"), System.Drawing.Image)
        Btn_DeleteFolder_Component.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Btn_DeleteFolder_Component.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Btn_DeleteFolder_Component.ImageTransparentColor = System.Drawing.Color.Magenta
        Btn_DeleteFolder_Component.Margin = New System.Windows.Forms.Padding(1, 1, 0, 2)
        Btn_DeleteFolder_Component.Name = "Btn_DeleteFolder_Component"
        Btn_DeleteFolder_Component.Padding = New System.Windows.Forms.Padding(1)
        Btn_DeleteFolder_Component.Size = New System.Drawing.Size(46, 46)
        Btn_DeleteFolder_Component.Text = "Delete"
        Btn_DeleteFolder_Component.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Btn_DeleteFolder_Component.ToolTipText = "Delete the selected folder"
        Btn_DeleteFolder_Component.Visible = False
        '
        'tsbFolderSeperator
        '
        tsbFolderSeperator.AutoSize = False
        tsbFolderSeperator.ForeColor = System.Drawing.SystemColors.Control
        tsbFolderSeperator.Name = "tsbFolderSeperator"
        tsbFolderSeperator.Size = New System.Drawing.Size(4, 58)
        '
        'tsbMoveUp
        '
        tsbMoveUp.AccessibleName = "tsbMoveUp"
        tsbMoveUp.Font = New System.Drawing.Font("Segoe UI", 8.5F)
        tsbMoveUp.Image = CType(resources.GetObject("tsbMoveUp.Image"), System.Drawing.Image)
        tsbMoveUp.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        tsbMoveUp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        tsbMoveUp.ImageTransparentColor = System.Drawing.Color.Magenta
        tsbMoveUp.Margin = New System.Windows.Forms.Padding(1, 1, 0, 2)
        tsbMoveUp.Name = "tsbMoveUp"
        tsbMoveUp.Padding = New System.Windows.Forms.Padding(1)
        tsbMoveUp.Size = New System.Drawing.Size(30, 46)
        tsbMoveUp.Text = "Up"
        tsbMoveUp.TextDirection = System.Windows.Forms.ToolStripTextDirection.Horizontal
        tsbMoveUp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        tsbMoveUp.ToolTipText = "Move the selected folder up"
        tsbMoveUp.Visible = False
        '
        'tsbMoveDown
        '
        tsbMoveDown.AccessibleName = "tsbMoveDown"
        tsbMoveDown.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        tsbMoveDown.Image = CType(resources.GetObject("tsbMoveDown.Image"), System.Drawing.Image)
        tsbMoveDown.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        tsbMoveDown.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        tsbMoveDown.ImageTransparentColor = System.Drawing.Color.Magenta
        tsbMoveDown.Margin = New System.Windows.Forms.Padding(1, 1, 0, 2)
        tsbMoveDown.Name = "tsbMoveDown"
        tsbMoveDown.Padding = New System.Windows.Forms.Padding(1)
        tsbMoveDown.Size = New System.Drawing.Size(44, 46)
        tsbMoveDown.Text = "Down"
        tsbMoveDown.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        tsbMoveDown.ToolTipText = "Move the selected folder down"
        tsbMoveDown.Visible = False
        '
        'Btn_EditSymbol_Component
        '
        Btn_EditSymbol_Component.AccessibleName = "Btn_EditSymbol_Component"
        Btn_EditSymbol_Component.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Btn_EditSymbol_Component.Image = CType(resources.GetObject("Btn_EditSymbol_Component.Image"), System.Drawing.Image)
        Btn_EditSymbol_Component.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Btn_EditSymbol_Component.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Btn_EditSymbol_Component.ImageTransparentColor = System.Drawing.Color.Magenta
        Btn_EditSymbol_Component.Margin = New System.Windows.Forms.Padding(1, 1, 0, 2)
        Btn_EditSymbol_Component.Name = "Btn_EditSymbol_Component"
        Btn_EditSymbol_Component.Padding = New System.Windows.Forms.Padding(1)
        Btn_EditSymbol_Component.Size = New System.Drawing.Size(33, 46)
        Btn_EditSymbol_Component.Text = "Edit"
        Btn_EditSymbol_Component.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Btn_EditSymbol_Component.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Btn_EditSymbol_Component.ToolTipText = "Edit the selected symbol"
        Btn_EditSymbol_Component.Visible = False
        '
        'Btn_DeleteSymbol_Component
        '
        Btn_DeleteSymbol_Component.AccessibleName = "Btn_DeleteSymbol_Component"
        Btn_DeleteSymbol_Component.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Btn_DeleteSymbol_Component.Image = CType(resources.GetObject("Btn_DeleteSymbol_Component.Image"), System.Drawing.Image)
        Btn_DeleteSymbol_Component.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Btn_DeleteSymbol_Component.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Btn_DeleteSymbol_Component.ImageTransparentColor = System.Drawing.Color.Magenta
        Btn_DeleteSymbol_Component.Margin = New System.Windows.Forms.Padding(1, 1, 0, 2)
        Btn_DeleteSymbol_Component.Name = "Btn_DeleteSymbol_Component"
        Btn_DeleteSymbol_Component.Padding = New System.Windows.Forms.Padding(1)
        Btn_DeleteSymbol_Component.Size = New System.Drawing.Size(46, 46)
        Btn_DeleteSymbol_Component.Text = "Delete"
        Btn_DeleteSymbol_Component.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Btn_DeleteSymbol_Component.ToolTipText = "Permanently delete the selected symbol"
        Btn_DeleteSymbol_Component.Visible = False
        '
        'tsbSymbolSeperator
        '
        tsbSymbolSeperator.AccessibleName = "tsbSymbolSeperator"
        tsbSymbolSeperator.AutoSize = False
        tsbSymbolSeperator.ForeColor = System.Drawing.SystemColors.Control
        tsbSymbolSeperator.Name = "tsbSymbolSeperator"
        tsbSymbolSeperator.Size = New System.Drawing.Size(4, 61)
        tsbSymbolSeperator.Visible = False
        '
        'Btn_BuildNewSymbol_Component
        '
        Btn_BuildNewSymbol_Component.AccessibleName = "Btn_BuildNewSymbol_Component"
        Btn_BuildNewSymbol_Component.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Btn_BuildNewSymbol_Component.Image = CType(resources.GetObject("Btn_BuildNewSymbol_Component.Image"), System.Drawing.Image)
        Btn_BuildNewSymbol_Component.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Btn_BuildNewSymbol_Component.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Btn_BuildNewSymbol_Component.ImageTransparentColor = System.Drawing.Color.Magenta
        Btn_BuildNewSymbol_Component.Margin = New System.Windows.Forms.Padding(2, 1, 0, 2)
        Btn_BuildNewSymbol_Component.Name = "Btn_BuildNewSymbol_Component"
        Btn_BuildNewSymbol_Component.Padding = New System.Windows.Forms.Padding(1)
        Btn_BuildNewSymbol_Component.Size = New System.Drawing.Size(40, 46)
        Btn_BuildNewSymbol_Component.Text = "Build"
        Btn_BuildNewSymbol_Component.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Btn_BuildNewSymbol_Component.ToolTipText = "Build a new symbol"
        Btn_BuildNewSymbol_Component.Visible = False
        '
        'Btn_AddSymbol
        '
        Btn_AddSymbol.AccessibleName = "Btn_AddSymbol"
        Btn_AddSymbol.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Btn_AddSymbol.Image = CType(resources.GetObject("Btn_AddSymbol.Image"), System.Drawing.Image)
        Btn_AddSymbol.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Btn_AddSymbol.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Btn_AddSymbol.ImageTransparentColor = System.Drawing.Color.Magenta
        Btn_AddSymbol.Margin = New System.Windows.Forms.Padding(1, 1, 0, 2)
        Btn_AddSymbol.Name = "Btn_AddSymbol"
        Btn_AddSymbol.Size = New System.Drawing.Size(32, 46)
        Btn_AddSymbol.Text = "Add"
        Btn_AddSymbol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Btn_AddSymbol.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Btn_AddSymbol.ToolTipText = "Add a symbol from drawing " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "into the Library."
        '
        'AddNewFolderDrpDown
        '
        AddNewFolderDrpDown.AccessibleName = "AddNewFolderDrpDown"
        AddNewFolderDrpDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        AddNewFolderDrpDown.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {tsbAddNewFolder, tsbRenameFolder, tsbDeleteFolderBut})
        AddNewFolderDrpDown.Image = CType(resources.GetObject("AddNewFolderDrpDown.Image"), System.Drawing.Image)
        AddNewFolderDrpDown.ImageTransparentColor = System.Drawing.Color.Magenta
        AddNewFolderDrpDown.Name = "AddNewFolderDrpDown"
        AddNewFolderDrpDown.Size = New System.Drawing.Size(99, 19)
        AddNewFolderDrpDown.Text = "Manage Folder"
        AddNewFolderDrpDown.Visible = False
        '
        'tsbAddNewFolder
        '
        tsbAddNewFolder.AccessibleName = "tsbAddNewFolder"
        tsbAddNewFolder.Image = CType(resources.GetObject("tsbAddNewFolder.Image"), System.Drawing.Image)
        tsbAddNewFolder.Name = "tsbAddNewFolder"
        tsbAddNewFolder.Size = New System.Drawing.Size(123, 22)
        tsbAddNewFolder.Text = "Add New"
        '
        'tsbRenameFolder
        '
        tsbRenameFolder.AccessibleName = "tsbRenameFolder"
        tsbRenameFolder.Image = CType(resources.GetObject("tsbRenameFolder.Image"), System.Drawing.Image)
        tsbRenameFolder.Name = "tsbRenameFolder"
        tsbRenameFolder.Size = New System.Drawing.Size(123, 22)
        tsbRenameFolder.Text = "Rename"
        '
        'tsbDeleteFolderBut
        '
        tsbDeleteFolderBut.AccessibleName = "tsbDeleteFolderBut"
        tsbDeleteFolderBut.Image = CType(resources.GetObject("tsbDeleteFolderBut.Image"), System.Drawing.Image)
        tsbDeleteFolderBut.Name = "tsbDeleteFolderBut"
        tsbDeleteFolderBut.Size = New System.Drawing.Size(123, 22)
        tsbDeleteFolderBut.Text = "Delete"
        '
        'PanelLibrary
        '
        PanelLibrary.AccessibleName = "PanelLibrary"
        PanelLibrary.Controls.Add(PanelInsideComponentLibrary)
        PanelLibrary.Dock = System.Windows.Forms.DockStyle.Fill
        PanelLibrary.Location = New System.Drawing.Point(0, 0)
        PanelLibrary.Name = "PanelLibrary"
        PanelLibrary.Size = New System.Drawing.Size(344, 512)
        PanelLibrary.TabIndex = 23
        '
        'PanelInsideComponentLibrary
        '
        PanelInsideComponentLibrary.AccessibleName = "PanelInsideComponentLibrary"
        PanelInsideComponentLibrary.Controls.Add(SplitContainerInsertComponent)
        PanelInsideComponentLibrary.Dock = System.Windows.Forms.DockStyle.Fill
        PanelInsideComponentLibrary.Location = New System.Drawing.Point(0, 0)
        PanelInsideComponentLibrary.Name = "PanelInsideComponentLibrary"
        PanelInsideComponentLibrary.Size = New System.Drawing.Size(344, 512)
        PanelInsideComponentLibrary.TabIndex = 161
        '
        'SplitContainerInsertComponent
        '
        SplitContainerInsertComponent.AccessibleName = "SplitContainerInsertComponent"
        SplitContainerInsertComponent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        SplitContainerInsertComponent.Dock = System.Windows.Forms.DockStyle.Fill
        SplitContainerInsertComponent.IsSplitterFixed = True
        SplitContainerInsertComponent.Location = New System.Drawing.Point(0, 0)
        SplitContainerInsertComponent.Name = "SplitContainerInsertComponent"
        SplitContainerInsertComponent.Orientation = System.Windows.Forms.Orientation.Vertical
        '
        'SplitContainerInsertComponent.Panel1
        '
        SplitContainerInsertComponent.Panel1.Controls.Add(SplitContainerLibrary)
        SplitContainerInsertComponent.Panel1.Controls.Add(PanelLibraryManage)
        '
        'SplitContainerInsertComponent.Panel2
        '
        SplitContainerInsertComponent.Panel2.Controls.Add(PanelSearchResult)
        SplitContainerInsertComponent.Panel2Collapsed = True
        SplitContainerInsertComponent.Size = New System.Drawing.Size(344, 512)
        SplitContainerInsertComponent.SplitterDistance = 25
        SplitContainerInsertComponent.TabIndex = 161
        '
        'SplitContainerLibrary
        '
        SplitContainerLibrary.AccessibleName = "SplitContainerLibrary"
        SplitContainerLibrary.Dock = System.Windows.Forms.DockStyle.Fill
        SplitContainerLibrary.Location = New System.Drawing.Point(0, 108)
        SplitContainerLibrary.Name = "SplitContainerLibrary"
        SplitContainerLibrary.Orientation = System.Windows.Forms.Orientation.Vertical
        '
        'SplitContainerLibrary.Panel1
        '
        SplitContainerLibrary.Panel1.Controls.Add(TreeViewComponent)
        SplitContainerLibrary.Panel1.Controls.Add(PanelInfo)
        '
        'SplitContainerLibrary.Panel2
        '
        SplitContainerLibrary.Panel2.Controls.Add(PanelLSMenuView)
        SplitContainerLibrary.Panel2.Controls.Add(PanelReplaceChk)
        SplitContainerLibrary.Panel2.Controls.Add(lblResultStatus)
        SplitContainerLibrary.Panel2Collapsed = True
        SplitContainerLibrary.Size = New System.Drawing.Size(342, 402)
        SplitContainerLibrary.SplitterDistance = 25
        SplitContainerLibrary.TabIndex = 13
        '
        'TreeViewComponent
        '
        TreeViewComponent.AccessibleName = "TreeViewComponent"
        TreeViewComponent.AllowDrop = True
        TreeViewComponent.Dock = System.Windows.Forms.DockStyle.Fill
        TreeViewComponent.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
        TreeViewComponent.FullRowSelect = True
        TreeViewComponent.HideSelection = False
        TreeViewComponent.Location = New System.Drawing.Point(0, 45)
        TreeViewComponent.Name = "TreeViewComponent"
        TreeViewComponent.ShowLines = False
        TreeViewComponent.ShowRootLines = False
        TreeViewComponent.Size = New System.Drawing.Size(342, 357)
        TreeViewComponent.StateImageList = ImageList2
        TreeViewComponent.TabIndex = 15
        '
        'ImageList2
        '
        ImageList2.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        ImageList2.TransparentColor = System.Drawing.Color.Transparent
        ImageList2.Images.SetKeyName(0, "Folder.gif")
        ImageList2.Images.SetKeyName(1, "openfolder.gif")
        ImageList2.Images.SetKeyName(2, "SelFolder.gif")
        ImageList2.Images.SetKeyName(3, "Closed-standing-folder-16x16.png")
        ImageList2.Images.SetKeyName(4, "Open-standing-folder-16.png")
        '
        'PanelInfo
        '
        PanelInfo.AccessibleName = "PanelInfo"
        PanelInfo.BackColor = System.Drawing.Color.Beige
        PanelInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        PanelInfo.Controls.Add(PictureBox3)
        PanelInfo.Controls.Add(Label1)
        PanelInfo.Dock = System.Windows.Forms.DockStyle.Top
        PanelInfo.Location = New System.Drawing.Point(0, 0)
        PanelInfo.Name = "PanelInfo"
        PanelInfo.Size = New System.Drawing.Size(342, 45)
        PanelInfo.TabIndex = 14
        '
        'PictureBox3
        '
        PictureBox3.AccessibleName = "PictureBox3"
        PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        PictureBox3.Location = New System.Drawing.Point(5, 6)
        PictureBox3.Name = "PictureBox3"
        PictureBox3.Size = New System.Drawing.Size(42, 30)
        PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        PictureBox3.TabIndex = 1
        PictureBox3.TabStop = False
        '
        'Label1
        '
        Label1.AccessibleName = "Label1"
        Label1.BackColor = System.Drawing.Color.Transparent
        Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CByte(0))
        Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Label1.Location = New System.Drawing.Point(48, 5)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(315, 33)
        Label1.TabIndex = 0
        Label1.Text = "No OEM data found for"
        Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelLSMenuView
        '
        PanelLSMenuView.Dock = System.Windows.Forms.DockStyle.Fill
        PanelLSMenuView.Location = New System.Drawing.Point(0, 0)
        PanelLSMenuView.Name = "PanelLSMenuView"
        PanelLSMenuView.Size = New System.Drawing.Size(150, 21)
        PanelLSMenuView.TabIndex = 127
        '
        'PanelReplaceChk
        '
        PanelReplaceChk.Controls.Add(ChkReplaceSymbol)
        PanelReplaceChk.Dock = System.Windows.Forms.DockStyle.Bottom
        PanelReplaceChk.Location = New System.Drawing.Point(0, 21)
        PanelReplaceChk.Name = "PanelReplaceChk"
        PanelReplaceChk.Size = New System.Drawing.Size(150, 25)
        PanelReplaceChk.TabIndex = 128
        '
        'ChkReplaceSymbol
        '
        ChkReplaceSymbol.AccessibleName = "ChkReplaceSymbol"
        ChkReplaceSymbol.Enabled = False
        ChkReplaceSymbol.FlatStyle = System.Windows.Forms.FlatStyle.System
        ChkReplaceSymbol.Location = New System.Drawing.Point(8, 0)
        ChkReplaceSymbol.Name = "ChkReplaceSymbol"
        ChkReplaceSymbol.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        ChkReplaceSymbol.Size = New System.Drawing.Size(150, 25)
        ChkReplaceSymbol.TabIndex = 38
        ChkReplaceSymbol.Text = "Replace symbol"
        ChkReplaceSymbol.UseVisualStyleBackColor = True
        '
        'lblResultStatus
        '
        lblResultStatus.AccessibleName = "lblResultStatus"
        lblResultStatus.Anchor = System.Windows.Forms.AnchorStyles.None
        lblResultStatus.BackColor = System.Drawing.SystemColors.Window
        lblResultStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CByte(0))
        lblResultStatus.ForeColor = System.Drawing.SystemColors.Highlight
        lblResultStatus.Location = New System.Drawing.Point(1878, 3151)
        lblResultStatus.Name = "lblResultStatus"
        lblResultStatus.Size = New System.Drawing.Size(263, 29)
        lblResultStatus.TabIndex = 126
        lblResultStatus.Text = "There is no symbol to display."
        lblResultStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        lblResultStatus.Visible = False
        '
        'PanelLibraryManage
        '
        PanelLibraryManage.AccessibleName = "PanelLibraryManage"
        PanelLibraryManage.AutoSize = True
        PanelLibraryManage.BackColor = System.Drawing.Color.AliceBlue
        PanelLibraryManage.Controls.Add(Panel11)
        PanelLibraryManage.Controls.Add(PanelManufaturerDropDown)
        PanelLibraryManage.Controls.Add(Panel30)
        PanelLibraryManage.Dock = System.Windows.Forms.DockStyle.Top
        PanelLibraryManage.Location = New System.Drawing.Point(0, 0)
        PanelLibraryManage.Name = "PanelLibraryManage"
        PanelLibraryManage.Size = New System.Drawing.Size(342, 108)
        PanelLibraryManage.TabIndex = 10
        '
        'Panel11
        '
        Panel11.Controls.Add(LblSerachColapse)
        Panel11.Dock = System.Windows.Forms.DockStyle.Top
        Panel11.Location = New System.Drawing.Point(0, 74)
        Panel11.Name = "Panel11"
        Panel11.Size = New System.Drawing.Size(342, 34)
        Panel11.TabIndex = 174
        '
        'LblSerachColapse
        '
        LblSerachColapse.AccessibleName = "LblSerachColapse"
        LblSerachColapse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        LblSerachColapse.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CByte(0))
        LblSerachColapse.Image = CType(resources.GetObject("LblSerachColapse.Image"), System.Drawing.Image)
        LblSerachColapse.Location = New System.Drawing.Point(297, 6)
        LblSerachColapse.Name = "LblSerachColapse"
        LblSerachColapse.Size = New System.Drawing.Size(36, 23)
        LblSerachColapse.TabIndex = 170
        LblSerachColapse.TextAlign = System.Drawing.ContentAlignment.TopCenter
        ToolTip1.SetToolTip(LblSerachColapse, "More search options")
        LblSerachColapse.UseVisualStyleBackColor = True
        '
        'PanelManufaturerDropDown
        '
        PanelManufaturerDropDown.AutoSize = True
        PanelManufaturerDropDown.Controls.Add(Label4)
        PanelManufaturerDropDown.Controls.Add(ComLibrary)
        PanelManufaturerDropDown.Dock = System.Windows.Forms.DockStyle.Top
        PanelManufaturerDropDown.Location = New System.Drawing.Point(0, 23)
        PanelManufaturerDropDown.Name = "PanelManufaturerDropDown"
        PanelManufaturerDropDown.Size = New System.Drawing.Size(342, 51)
        PanelManufaturerDropDown.TabIndex = 173
        '
        'Label4
        '
        Label4.AccessibleName = "Label4"
        Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Label4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Label4.Location = New System.Drawing.Point(7, 5)
        Label4.Margin = New System.Windows.Forms.Padding(0)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(76, 18)
        Label4.TabIndex = 21
        Label4.Text = "Manufacturer"
        '
        'ComLibrary
        '
        ComLibrary.AccessibleName = "ComLibrary"
        ComLibrary.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ComLibrary.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        ComLibrary.FormattingEnabled = True
        ComLibrary.Location = New System.Drawing.Point(6, 25)
        ComLibrary.Name = "ComLibrary"
        ComLibrary.Size = New System.Drawing.Size(326, 23)
        ComLibrary.TabIndex = 20
        '
        'Panel30
        '
        Panel30.AccessibleName = "Panel30"
        Panel30.Controls.Add(RbtMC)
        Panel30.Controls.Add(RbtLocalDB)
        Panel30.Dock = System.Windows.Forms.DockStyle.Top
        Panel30.Location = New System.Drawing.Point(0, 0)
        Panel30.Name = "Panel30"
        Panel30.Size = New System.Drawing.Size(342, 23)
        Panel30.TabIndex = 20
        '
        'RbtMC
        '
        RbtMC.AccessibleName = "RbtMC"
        RbtMC.AutoSize = True
        RbtMC.Location = New System.Drawing.Point(143, 3)
        RbtMC.Name = "RbtMC"
        RbtMC.Size = New System.Drawing.Size(146, 19)
        RbtMC.TabIndex = 27
        RbtMC.Text = "Manufacturer Supplied"
        RbtMC.UseVisualStyleBackColor = True
        RbtMC.Visible = False
        '
        'RbtLocalDB
        '
        RbtLocalDB.AccessibleName = "RbtLocalDB"
        RbtLocalDB.AutoSize = True
        RbtLocalDB.Checked = True
        RbtLocalDB.Location = New System.Drawing.Point(10, 3)
        RbtLocalDB.Name = "RbtLocalDB"
        RbtLocalDB.Size = New System.Drawing.Size(124, 19)
        RbtLocalDB.TabIndex = 26
        RbtLocalDB.TabStop = True
        RbtLocalDB.Text = "My Local Database"
        RbtLocalDB.UseVisualStyleBackColor = True
        '
        'PanelSearchResult
        '
        PanelSearchResult.AccessibleName = "PanelSearchResult"
        PanelSearchResult.Controls.Add(SplitContainerSearch)
        PanelSearchResult.Controls.Add(PanelSearchClose)
        PanelSearchResult.Controls.Add(PanelEditControlsInSearch)
        PanelSearchResult.Dock = System.Windows.Forms.DockStyle.Fill
        PanelSearchResult.Location = New System.Drawing.Point(0, 0)
        PanelSearchResult.Name = "PanelSearchResult"
        PanelSearchResult.Size = New System.Drawing.Size(342, 481)
        PanelSearchResult.TabIndex = 16
        '
        'SplitContainerSearch
        '
        SplitContainerSearch.AccessibleName = "SplitContainerSearch"
        SplitContainerSearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        SplitContainerSearch.Dock = System.Windows.Forms.DockStyle.Fill
        SplitContainerSearch.IsSplitterFixed = True
        SplitContainerSearch.Location = New System.Drawing.Point(0, 84)
        SplitContainerSearch.Name = "SplitContainerSearch"
        SplitContainerSearch.Orientation = System.Windows.Forms.Orientation.Vertical
        '
        'SplitContainerSearch.Panel1
        '
        SplitContainerSearch.Panel1.Controls.Add(DGVBaseModels)
        SplitContainerSearch.Panel1.Controls.Add(SerchresultMsg)
        '
        'SplitContainerSearch.Panel2
        '
        SplitContainerSearch.Panel2.Controls.Add(SplitContainerLinkedSymbol)
        SplitContainerSearch.Panel2.Controls.Add(PanelAvlSymbols)
        SplitContainerSearch.Size = New System.Drawing.Size(342, 397)
        SplitContainerSearch.SplitterDistance = 183
        SplitContainerSearch.TabIndex = 20
        '
        'DGVBaseModels
        '
        DGVBaseModels.AccessibleName = "DGVBaseModels"
        DGVBaseModels.AllowUserToAddRows = False
        DGVBaseModels.AllowUserToDeleteRows = False
        DGVBaseModels.AllowUserToResizeRows = False
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.Beige
        DGVBaseModels.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle3
        DGVBaseModels.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.ColumnHeader
        DGVBaseModels.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        DGVBaseModels.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CByte(0))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        DGVBaseModels.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        DGVBaseModels.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DGVBaseModels.Dock = System.Windows.Forms.DockStyle.Fill
        DGVBaseModels.Location = New System.Drawing.Point(0, 0)
        DGVBaseModels.MultiSelect = False
        DGVBaseModels.Name = "DGVBaseModels"
        DGVBaseModels.ReadOnly = True
        DGVBaseModels.RowHeadersVisible = False
        DGVBaseModels.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        DGVBaseModels.Size = New System.Drawing.Size(340, 181)
        DGVBaseModels.TabIndex = 162
        '
        'SerchresultMsg
        '
        SerchresultMsg.AccessibleName = "SerchresultMsg"
        SerchresultMsg.BackColor = System.Drawing.SystemColors.Window
        SerchresultMsg.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CByte(0))
        SerchresultMsg.ForeColor = System.Drawing.SystemColors.Highlight
        SerchresultMsg.Location = New System.Drawing.Point(65, 45)
        SerchresultMsg.Name = "SerchresultMsg"
        SerchresultMsg.Size = New System.Drawing.Size(228, 23)
        SerchresultMsg.TabIndex = 163
        SerchresultMsg.Text = "There is no data to display."
        SerchresultMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        SerchresultMsg.Visible = False
        '
        'SplitContainerLinkedSymbol
        '
        SplitContainerLinkedSymbol.AccessibleName = "SplitContainerLinkedSymbol"
        SplitContainerLinkedSymbol.Dock = System.Windows.Forms.DockStyle.Fill
        SplitContainerLinkedSymbol.IsSplitterFixed = True
        SplitContainerLinkedSymbol.Location = New System.Drawing.Point(0, 24)
        SplitContainerLinkedSymbol.Name = "SplitContainerLinkedSymbol"
        SplitContainerLinkedSymbol.Orientation = System.Windows.Forms.Orientation.Vertical
        '
        'SplitContainerLinkedSymbol.Panel1
        '
        SplitContainerLinkedSymbol.Panel1.Controls.Add(Panel1)
        SplitContainerLinkedSymbol.Panel1.Controls.Add(PanelReplaceSymbolBottm)
        '
        'SplitContainerLinkedSymbol.Panel2
        '
        SplitContainerLinkedSymbol.Panel2.Controls.Add(DGVLinkedSymbol)
        SplitContainerLinkedSymbol.Panel2.Controls.Add(PanelAvailableLinkedSymbol)
        SplitContainerLinkedSymbol.Panel2Collapsed = True
        SplitContainerLinkedSymbol.Size = New System.Drawing.Size(340, 184)
        SplitContainerLinkedSymbol.SplitterDistance = 25
        SplitContainerLinkedSymbol.TabIndex = 126
        '
        'Panel1
        '
        Panel1.Controls.Add(LblNoSymbol)
        Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Panel1.Location = New System.Drawing.Point(0, 0)
        Panel1.Name = "Panel1"
        Panel1.Size = New System.Drawing.Size(340, 159)
        Panel1.TabIndex = 128
        '
        'LblNoSymbol
        '
        LblNoSymbol.AccessibleName = "LblNoSymbol"
        LblNoSymbol.Dock = System.Windows.Forms.DockStyle.Fill
        LblNoSymbol.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CByte(0))
        LblNoSymbol.Location = New System.Drawing.Point(0, 0)
        LblNoSymbol.Name = "LblNoSymbol"
        LblNoSymbol.Size = New System.Drawing.Size(340, 159)
        LblNoSymbol.TabIndex = 37
        LblNoSymbol.Text = "Label5"
        LblNoSymbol.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        LblNoSymbol.Visible = False
        '
        'PanelReplaceSymbolBottm
        '
        PanelReplaceSymbolBottm.AccessibleName = "PanelReplaceSymbolBottm"
        PanelReplaceSymbolBottm.Controls.Add(chkReplaceByModel)
        PanelReplaceSymbolBottm.Dock = System.Windows.Forms.DockStyle.Bottom
        PanelReplaceSymbolBottm.Location = New System.Drawing.Point(0, 159)
        PanelReplaceSymbolBottm.Name = "PanelReplaceSymbolBottm"
        PanelReplaceSymbolBottm.Size = New System.Drawing.Size(340, 25)
        PanelReplaceSymbolBottm.TabIndex = 127
        '
        'chkReplaceByModel
        '
        chkReplaceByModel.AccessibleName = "chkReplaceByModel"
        chkReplaceByModel.Dock = System.Windows.Forms.DockStyle.Fill
        chkReplaceByModel.Enabled = False
        chkReplaceByModel.Location = New System.Drawing.Point(0, 0)
        chkReplaceByModel.Name = "chkReplaceByModel"
        chkReplaceByModel.Padding = New System.Windows.Forms.Padding(8, 2, 0, 0)
        chkReplaceByModel.Size = New System.Drawing.Size(340, 25)
        chkReplaceByModel.TabIndex = 32
        chkReplaceByModel.Text = "Replace symbol"
        chkReplaceByModel.UseVisualStyleBackColor = True
        '
        'DGVLinkedSymbol
        '
        DGVLinkedSymbol.AccessibleName = "DGVLinkedSymbol"
        DGVLinkedSymbol.AllowUserToAddRows = False
        DGVLinkedSymbol.AllowUserToDeleteRows = False
        DGVLinkedSymbol.AllowUserToResizeRows = False
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.Beige
        DGVLinkedSymbol.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle5
        DGVLinkedSymbol.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.ColumnHeader
        DGVLinkedSymbol.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        DGVLinkedSymbol.BorderStyle = System.Windows.Forms.BorderStyle.None
    End Sub

End Class
