Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    'REQUIRED BY THE WINDOWS FORM DESIGNER
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LibraryExplorer))
        Dim DataGridViewCellStyle4 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As DataGridViewCellStyle = New DataGridViewCellStyle()
        PanelSubSystemSearch.AccessibleName = "PanelSubSystemSearch"
        PanelSubSystemSearch.AutoScroll = True
        PanelSubSystemSearch.Controls.Add(PanelSubSysModelCode)
        PanelSubSystemSearch.Dock = DockStyle.Fill
        PanelSubSystemSearch.Location = New Point(0, 70)
        PanelSubSystemSearch.Name = "PanelSubSystemSearch"
        PanelSubSystemSearch.Size = New Size(150, 0)
        PanelSubSystemSearch.TabIndex = 162
        '
        'PanelSubSysModelCode
        '
        PanelSubSysModelCode.AccessibleName = "PanelSubSysModelCode"
        PanelSubSysModelCode.BorderStyle = BorderStyle.FixedSingle
        PanelSubSysModelCode.Controls.Add(PanelSubSysSrchBtm)
        PanelSubSysModelCode.Controls.Add(PanelSubsystemSearchCriteria)
        PanelSubSysModelCode.Controls.Add(PanelSubsystemTop)
        PanelSubSysModelCode.Dock = DockStyle.Fill
        PanelSubSysModelCode.Location = New Point(0, 0)
        PanelSubSysModelCode.Name = "PanelSubSysModelCode"
        PanelSubSysModelCode.Size = New Size(150, 0)
        PanelSubSysModelCode.TabIndex = 173
        '
        'PanelSubSysSrchBtm
        '
        PanelSubSysSrchBtm.AccessibleName = "PanelSubSysSrchBtm"
        PanelSubSysSrchBtm.Controls.Add(Panel3)
        PanelSubSysSrchBtm.Controls.Add(BtnResetSubSystem)
        PanelSubSysSrchBtm.Dock = DockStyle.Top
        PanelSubSysSrchBtm.Location = New Point(0, 183)
        PanelSubSysSrchBtm.Name = "PanelSubSysSrchBtm"
        PanelSubSysSrchBtm.Size = New Size(148, 25)
        PanelSubSysSrchBtm.TabIndex = 161
        '
        'Panel3
        '
        Panel3.Controls.Add(BtnSearchSubSystem)
        Panel3.Dock = DockStyle.Right
        Panel3.Location = New Point(59, 0)
        Panel3.Name = "Panel3"
        Panel3.Size = New Size(89, 25)
        Panel3.TabIndex = 146
        '
        'BtnSearchSubSystem
        '
        BtnSearchSubSystem.AccessibleName = "BtnSearchSubSystem"
        BtnSearchSubSystem.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        BtnSearchSubSystem.Enabled = False
        BtnSearchSubSystem.Location = New Point(0, 0)
        BtnSearchSubSystem.Name = "BtnSearchSubSystem"
        BtnSearchSubSystem.Size = New Size(75, 25)
        BtnSearchSubSystem.TabIndex = 0
        BtnSearchSubSystem.Text = "Search"
        BtnSearchSubSystem.UseVisualStyleBackColor = True
        '
        'BtnResetSubSystem
        '
        BtnResetSubSystem.AccessibleName = "BtnResetSubSystem"
        BtnResetSubSystem.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        BtnResetSubSystem.Location = New Point(-22, 0)
        BtnResetSubSystem.Name = "BtnResetSubSystem"
        BtnResetSubSystem.Size = New Size(75, 25)
        BtnResetSubSystem.TabIndex = 145
        BtnResetSubSystem.Text = "Reset"
        BtnResetSubSystem.UseVisualStyleBackColor = True
        '
        'PanelSubsystemSearchCriteria
        '
        PanelSubsystemSearchCriteria.AccessibleName = "PanelSubsystemSearchCriteria"
        PanelSubsystemSearchCriteria.AutoSize = True
        PanelSubsystemSearchCriteria.Controls.Add(ComboBox1)
        PanelSubsystemSearchCriteria.Controls.Add(LblStackParameterTest)
        PanelSubsystemSearchCriteria.Dock = DockStyle.Top
        PanelSubsystemSearchCriteria.Location = New Point(0, 153)
        PanelSubsystemSearchCriteria.Name = "PanelSubsystemSearchCriteria"
        PanelSubsystemSearchCriteria.Size = New Size(148, 30)
        PanelSubsystemSearchCriteria.TabIndex = 179
        '
        'ComboBox1
        '
        ComboBox1.AccessibleName = "ComboBox1"
        ComboBox1.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        ComboBox1.FormattingEnabled = True
        ComboBox1.Location = New Point(194, 4)
        ComboBox1.Name = "ComboBox1"
        ComboBox1.Size = New Size(0, 23)
        ComboBox1.TabIndex = 1
        ComboBox1.Visible = False
        '
        'LblStackParameterTest
        '
        LblStackParameterTest.AccessibleName = "LblStackParameterTest"
        LblStackParameterTest.AutoSize = True
        LblStackParameterTest.Location = New Point(5, 7)
        LblStackParameterTest.Name = "LblStackParameterTest"
        LblStackParameterTest.Size = New Size(36, 15)
        LblStackParameterTest.TabIndex = 0
        LblStackParameterTest.Text = "None"
        LblStackParameterTest.Visible = False
        '
        'PanelSubsystemTop
        '
        PanelSubsystemTop.AccessibleName = "PanelSubsystemTop"
        PanelSubsystemTop.Controls.Add(Label13)
        PanelSubsystemTop.Controls.Add(LblSubsysType)
        PanelSubsystemTop.Controls.Add(CombStackManufacturer)
        PanelSubsystemTop.Controls.Add(Label17)
        PanelSubsystemTop.Controls.Add(TxtSubSystemModelCode)
        PanelSubsystemTop.Controls.Add(CombStackCategory)
        PanelSubsystemTop.Dock = DockStyle.Top
        PanelSubsystemTop.Location = New Point(0, 0)
        PanelSubsystemTop.Name = "PanelSubsystemTop"
        PanelSubsystemTop.Size = New Size(148, 153)
        PanelSubsystemTop.TabIndex = 178
        '
        'Label13
        '
        Label13.AccessibleName = "Label13"
        Label13.AutoSize = True
        Label13.BackColor = SystemColors.Window
        Label13.FlatStyle = FlatStyle.System
        Label13.Location = New Point(8, 8)
        Label13.Name = "Label13"
        Label13.Size = New Size(72, 15)
        Label13.TabIndex = 169
        Label13.Text = "Model Code"
        '
        'LblSubsysType
        '
        LblSubsysType.AccessibleName = "LblSubsysType"
        LblSubsysType.AutoSize = True
        LblSubsysType.BackColor = SystemColors.Window
        LblSubsysType.FlatStyle = FlatStyle.System
        LblSubsysType.Location = New Point(8, 105)
        LblSubsysType.Name = "LblSubsysType"
        LblSubsysType.Size = New Size(98, 15)
        LblSubsysType.TabIndex = 174
        LblSubsysType.Text = "Sub-System Type"
        '
        'CombStackManufacturer
        '
        CombStackManufacturer.AccessibleName = "CombStackManufacturer"
        CombStackManufacturer.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        CombStackManufacturer.CheckOnClick = True
        CombStackManufacturer.DrawMode = DrawMode.OwnerDrawVariable
        CombStackManufacturer.DropDownHeight = 1
        CombStackManufacturer.FormattingEnabled = True
        CombStackManufacturer.IntegralHeight = False
        CombStackManufacturer.Location = New Point(8, 76)
        CombStackManufacturer.Name = "CombStackManufacturer"
        CombStackManufacturer.Size = New Size(125, 24)
        CombStackManufacturer.TabIndex = 1
        CombStackManufacturer.ValueSeparator = ";"
        '
        'Label17
        '
        Label17.AccessibleName = "Label17"
        Label17.AutoSize = True
        Label17.BackColor = SystemColors.Window
        Label17.FlatStyle = FlatStyle.System
        Label17.Location = New Point(8, 56)
        Label17.Name = "Label17"
        Label17.Size = New Size(79, 15)
        Label17.TabIndex = 175
        Label17.Text = "Manufacturer"
        '
        'TxtSubSystemModelCode
        '
        TxtSubSystemModelCode.AccessibleName = "TxtSubSystemModelCode"
        TxtSubSystemModelCode.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        TxtSubSystemModelCode.Location = New Point(8, 28)
        TxtSubSystemModelCode.Name = "TxtSubSystemModelCode"
        TxtSubSystemModelCode.Size = New Size(125, 23)
        TxtSubSystemModelCode.TabIndex = 0
        '
        'CombStackCategory
        '
        CombStackCategory.AccessibleName = "CombStackCategory"
        CombStackCategory.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        CombStackCategory.BackColor = SystemColors.Window
        CombStackCategory.DropDownStyle = ComboBoxStyle.DropDownList
        CombStackCategory.FormattingEnabled = True
        CombStackCategory.Location = New Point(8, 125)
        CombStackCategory.Name = "CombStackCategory"
        CombStackCategory.Size = New Size(125, 23)
        CombStackCategory.TabIndex = 2
        '
        'PanelAdvControlSubSystem
        '
        PanelAdvControlSubSystem.AccessibleName = "PanelAdvControlSubSystem"
        PanelAdvControlSubSystem.AutoSize = True
        PanelAdvControlSubSystem.Controls.Add(PanelAdvSearchSubsystem)
        PanelAdvControlSubSystem.Controls.Add(PanelEditControlSubsystem)
        PanelAdvControlSubSystem.Dock = DockStyle.Top
        PanelAdvControlSubSystem.Location = New Point(0, 0)
        PanelAdvControlSubSystem.Name = "PanelAdvControlSubSystem"
        PanelAdvControlSubSystem.Size = New Size(150, 70)
        PanelAdvControlSubSystem.TabIndex = 180
        '
        'PanelAdvSearchSubsystem
        '
        PanelAdvSearchSubsystem.AccessibleName = "PanelAdvSearchSubsystem"
        PanelAdvSearchSubsystem.BackColor = Color.AliceBlue
        PanelAdvSearchSubsystem.Controls.Add(PictureBoxCloseSubsystem)
        PanelAdvSearchSubsystem.Controls.Add(Label6)
        PanelAdvSearchSubsystem.Dock = DockStyle.Top
        PanelAdvSearchSubsystem.Location = New Point(0, 46)
        PanelAdvSearchSubsystem.Name = "PanelAdvSearchSubsystem"
        PanelAdvSearchSubsystem.Size = New Size(150, 24)
        PanelAdvSearchSubsystem.TabIndex = 227
        '
        'PictureBoxCloseSubsystem
        '
        PictureBoxCloseSubsystem.AccessibleName = "PictureBoxCloseSubsystem"
        PictureBoxCloseSubsystem.BackColor = Color.AliceBlue
        PictureBoxCloseSubsystem.Dock = DockStyle.Right
        PictureBoxCloseSubsystem.Image = CType(resources.GetObject("PictureBoxCloseSubsystem.Image"), Image)
        PictureBoxCloseSubsystem.Location = New Point(127, 0)
        PictureBoxCloseSubsystem.Name = "PictureBoxCloseSubsystem"
        PictureBoxCloseSubsystem.Size = New Size(23, 24)
        PictureBoxCloseSubsystem.SizeMode = PictureBoxSizeMode.CenterImage
        PictureBoxCloseSubsystem.TabIndex = 2
        PictureBoxCloseSubsystem.TabStop = False
        ToolTip1.SetToolTip(PictureBoxCloseSubsystem, "Close Advanced Search")
        '
        'Label6
        '
        Label6.AccessibleName = "BlbAdvSearch"
        Label6.AutoSize = True
        Label6.Dock = DockStyle.Left
        Label6.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label6.Location = New Point(0, 0)
        Label6.Margin = New Padding(6, 0, 3, 0)
        Label6.Name = "Label6"
        Label6.Padding = New Padding(0, 4, 0, 0)
        Label6.Size = New Size(106, 17)
        Label6.TabIndex = 0
        Label6.Text = "Advanced search"
        '
        'PanelEditControlSubsystem
        '
        PanelEditControlSubsystem.AccessibleName = "PanelEditControlSubsystem"
        PanelEditControlSubsystem.Controls.Add(Panel18)
        PanelEditControlSubsystem.Controls.Add(ToolStripSubSystem)
        PanelEditControlSubsystem.Dock = DockStyle.Top
        PanelEditControlSubsystem.Location = New Point(0, 0)
        PanelEditControlSubsystem.Name = "PanelEditControlSubsystem"
        PanelEditControlSubsystem.Size = New Size(150, 46)
        PanelEditControlSubsystem.TabIndex = 18
        '
        'Panel18
        '
        Panel18.BackColor = SystemColors.InactiveBorder
        Panel18.Controls.Add(Btn_CloseEditorSub)
        Panel18.Dock = DockStyle.Right
        Panel18.Location = New Point(127, 0)
        Panel18.Name = "Panel18"
        Panel18.Size = New Size(23, 46)
        Panel18.TabIndex = 18
        '
        'Btn_CloseEditorSub
        '
        Btn_CloseEditorSub.AccessibleName = "Btn_CloseEditorSub"
        Btn_CloseEditorSub.BackColor = Color.FromArgb(CByte(205), CByte(205), CByte(205))
        Btn_CloseEditorSub.Dock = DockStyle.Top
        Btn_CloseEditorSub.Image = CType(resources.GetObject("Btn_CloseEditorSub.Image"), Image)
        Btn_CloseEditorSub.Location = New Point(0, 0)
        Btn_CloseEditorSub.Name = "Btn_CloseEditorSub"
        Btn_CloseEditorSub.Size = New Size(23, 24)
        Btn_CloseEditorSub.SizeMode = PictureBoxSizeMode.CenterImage
        Btn_CloseEditorSub.TabIndex = 3
        Btn_CloseEditorSub.TabStop = False
        ToolTip1.SetToolTip(Btn_CloseEditorSub, "Close Library Editor")
        '
        'ToolStripSubSystem
        '
        ToolStripSubSystem.AccessibleName = "ToolStripSubSystem"
        ToolStripSubSystem.BackColor = SystemColors.InactiveBorder
        ToolStripSubSystem.Dock = DockStyle.Fill
        ToolStripSubSystem.GripStyle = ToolStripGripStyle.Hidden
        ToolStripSubSystem.ImageScalingSize = New Size(20, 20)
        ToolStripSubSystem.Items.AddRange(New ToolStripItem() {Btn_AddNewFolder_SubSystem, Btn_RenameFolder_SubSystem, Btn_DeleteFolder_SubSystem, tsbFolderSeperatorSubSystem, tsbMoveUpFolderSubsystem, tsbMoveDownFolderSubsystem, Btn_EditSymbol_SubSymbol, Btn_DeleteSymbol_SubSystem, tsbsubsystemseperator, Btn_BuildnewSymbol_SubSystem, Btn_AddSubSymbol_SubSystem, AddNewFolderDrpDownSubSys, AddNewSubSysDrpDown})
        ToolStripSubSystem.LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow
        ToolStripSubSystem.Location = New Point(0, 0)
        ToolStripSubSystem.Name = "ToolStripSubSystem"
        ToolStripSubSystem.RenderMode = ToolStripRenderMode.System
        ToolStripSubSystem.Size = New Size(150, 46)
        ToolStripSubSystem.TabIndex = 17
        ToolStripSubSystem.Text = "ToolStrip1"
        '
        'Btn_AddNewFolder_SubSystem
        '
        Btn_AddNewFolder_SubSystem.AccessibleName = "Btn_AddNewFolder_SubSystem"
        Btn_AddNewFolder_SubSystem.Font = New Font("Segoe UI", 8.25F)
        Btn_AddNewFolder_SubSystem.Image = CType(resources.GetObject("Btn_AddNewFolder_SubSystem.Image"), Image)
        Btn_AddNewFolder_SubSystem.ImageScaling = ToolStripItemImageScaling.None
        Btn_AddNewFolder_SubSystem.ImageTransparentColor = Color.Magenta
        Btn_AddNewFolder_SubSystem.Name = "Btn_AddNewFolder_SubSystem"
        Btn_AddNewFolder_SubSystem.Padding = New Padding(1)
        Btn_AddNewFolder_SubSystem.Size = New Size(36, 43)
        Btn_AddNewFolder_SubSystem.Text = "New"
        Btn_AddNewFolder_SubSystem.TextAlign = ContentAlignment.BottomCenter
        Btn_AddNewFolder_SubSystem.TextImageRelation = TextImageRelation.ImageAboveText
        Btn_AddNewFolder_SubSystem.ToolTipText = "Add a folder."
        '
        'Btn_RenameFolder_SubSystem
        '
        Btn_RenameFolder_SubSystem.AccessibleName = "Btn_RenameFolder_SubSystem"
        Btn_RenameFolder_SubSystem.Font = New Font("Segoe UI", 8.25F)
        Btn_RenameFolder_SubSystem.Image = CType(resources.GetObject("Btn_RenameFolder_SubSystem.Image"), Image)
        Btn_RenameFolder_SubSystem.ImageScaling = ToolStripItemImageScaling.None
        Btn_RenameFolder_SubSystem.ImageTransparentColor = Color.Magenta
        Btn_RenameFolder_SubSystem.Name = "Btn_RenameFolder_SubSystem"
        Btn_RenameFolder_SubSystem.Padding = New Padding(1)
        Btn_RenameFolder_SubSystem.Size = New Size(54, 43)
        Btn_RenameFolder_SubSystem.Text = "Rename"
        Btn_RenameFolder_SubSystem.TextAlign = ContentAlignment.BottomCenter
        Btn_RenameFolder_SubSystem.TextImageRelation = TextImageRelation.ImageAboveText
        Btn_RenameFolder_SubSystem.ToolTipText = "Rename the selected folder."
        '
        'Btn_DeleteFolder_SubSystem
        '
        Btn_DeleteFolder_SubSystem.AccessibleName = "Btn_DeleteFolder_SubSystem"
        Btn_DeleteFolder_SubSystem.Font = New Font("Segoe UI", 8.25F)
        Btn_DeleteFolder_SubSystem.Image = CType(resources.GetObject("Btn_DeleteFolder_SubSystem.Image"), Image)
        Btn_DeleteFolder_SubSystem.ImageScaling = ToolStripItemImageScaling.None
        Btn_DeleteFolder_SubSystem.ImageTransparentColor = Color.Magenta
        Btn_DeleteFolder_SubSystem.Name = "Btn_DeleteFolder_SubSystem"
        Btn_DeleteFolder_SubSystem.Padding = New Padding(1)
        Btn_DeleteFolder_SubSystem.Size = New Size(46, 43)
        Btn_DeleteFolder_SubSystem.Text = "Delete"
        Btn_DeleteFolder_SubSystem.TextAlign = ContentAlignment.BottomCenter
        Btn_DeleteFolder_SubSystem.TextImageRelation = TextImageRelation.ImageAboveText
        Btn_DeleteFolder_SubSystem.ToolTipText = "Delete the selected folder."
        '
        'tsbFolderSeperatorSubSystem
        '
        tsbFolderSeperatorSubSystem.AccessibleName = "tsbFolderSeperatorSubSystem"
        tsbFolderSeperatorSubSystem.Name = "tsbFolderSeperatorSubSystem"
        tsbFolderSeperatorSubSystem.Size = New Size(6, 46)
        '
        'tsbMoveUpFolderSubsystem
        '
        tsbMoveUpFolderSubsystem.AccessibleName = "tsbMoveUpFolderSubsystem"
        tsbMoveUpFolderSubsystem.Font = New Font("Segoe UI", 8.5F)
        tsbMoveUpFolderSubsystem.Image = CType(resources.GetObject("tsbMoveUpFolderSubsystem.Image"), Image)
        tsbMoveUpFolderSubsystem.ImageScaling = ToolStripItemImageScaling.None
        tsbMoveUpFolderSubsystem.ImageTransparentColor = Color.Magenta
        tsbMoveUpFolderSubsystem.Name = "tsbMoveUpFolderSubsystem"
        tsbMoveUpFolderSubsystem.Size = New Size(28, 43)
        tsbMoveUpFolderSubsystem.Text = "Up"
        tsbMoveUpFolderSubsystem.TextAlign = ContentAlignment.BottomCenter
        tsbMoveUpFolderSubsystem.TextImageRelation = TextImageRelation.ImageAboveText
        tsbMoveUpFolderSubsystem.ToolTipText = "Move the selected folder up"
        '
        'tsbMoveDownFolderSubsystem
        '
        tsbMoveDownFolderSubsystem.AccessibleName = "tsbMoveDownFolderSubsystem"
        tsbMoveDownFolderSubsystem.Font = New Font("Segoe UI", 8.25F)
        tsbMoveDownFolderSubsystem.Image = CType(resources.GetObject("tsbMoveDownFolderSubsystem.Image"), Image)
        tsbMoveDownFolderSubsystem.ImageAlign = ContentAlignment.BottomCenter
        tsbMoveDownFolderSubsystem.ImageScaling = ToolStripItemImageScaling.None
        tsbMoveDownFolderSubsystem.ImageTransparentColor = Color.Magenta
        tsbMoveDownFolderSubsystem.Name = "tsbMoveDownFolderSubsystem"
        tsbMoveDownFolderSubsystem.Size = New Size(42, 41)
        tsbMoveDownFolderSubsystem.Text = "Down"
        tsbMoveDownFolderSubsystem.TextImageRelation = TextImageRelation.ImageAboveText
        tsbMoveDownFolderSubsystem.ToolTipText = "Move the selected folder down"
        '
        'Btn_EditSymbol_SubSymbol
        '
        Btn_EditSymbol_SubSymbol.AccessibleName = "Btn_EditSymbol_SubSymbol"
        Btn_EditSymbol_SubSymbol.Font = New Font("Segoe UI", 8.25F)
        Btn_EditSymbol_SubSymbol.Image = CType(resources.GetObject("Btn_EditSymbol_SubSymbol.Image"), Image)
        Btn_EditSymbol_SubSymbol.ImageAlign = ContentAlignment.BottomCenter
        Btn_EditSymbol_SubSymbol.ImageScaling = ToolStripItemImageScaling.None
        Btn_EditSymbol_SubSymbol.ImageTransparentColor = Color.Magenta
        Btn_EditSymbol_SubSymbol.Name = "Btn_EditSymbol_SubSymbol"
        Btn_EditSymbol_SubSymbol.Padding = New Padding(1)
        Btn_EditSymbol_SubSymbol.Size = New Size(33, 43)
        Btn_EditSymbol_SubSymbol.Text = "Edit"
        Btn_EditSymbol_SubSymbol.TextImageRelation = TextImageRelation.ImageAboveText
        Btn_EditSymbol_SubSymbol.ToolTipText = "Edit the selected subsystem"
        Btn_EditSymbol_SubSymbol.Visible = False
        '
        'Btn_DeleteSymbol_SubSystem
        '
        Btn_DeleteSymbol_SubSystem.AccessibleName = "Btn_DeleteSymbol_SubSystem"
        Btn_DeleteSymbol_SubSystem.Font = New Font("Segoe UI", 8.25F)
        Btn_DeleteSymbol_SubSystem.Image = CType(resources.GetObject("Btn_DeleteSymbol_SubSystem.Image"), Image)
        Btn_DeleteSymbol_SubSystem.ImageAlign = ContentAlignment.BottomCenter
        Btn_DeleteSymbol_SubSystem.ImageScaling = ToolStripItemImageScaling.None
        Btn_DeleteSymbol_SubSystem.ImageTransparentColor = Color.Magenta
        Btn_DeleteSymbol_SubSystem.Name = "Btn_DeleteSymbol_SubSystem"
        Btn_DeleteSymbol_SubSystem.Padding = New Padding(1)
        Btn_DeleteSymbol_SubSystem.Size = New Size(46, 43)
        Btn_DeleteSymbol_SubSystem.Text = "Delete"
        Btn_DeleteSymbol_SubSystem.TextImageRelation = TextImageRelation.ImageAboveText
        Btn_DeleteSymbol_SubSystem.ToolTipText = "Permanently delete the selected subsystem"
        Btn_DeleteSymbol_SubSystem.Visible = False
        '
        'tsbsubsystemseperator
        '
        tsbsubsystemseperator.Name = "tsbsubsystemseperator"
        tsbsubsystemseperator.Size = New Size(6, 46)
        '
        'Btn_BuildnewSymbol_SubSystem
        '
        Btn_BuildnewSymbol_SubSystem.AccessibleName = "Btn_BuildnewSymbol_SubSystem"
        Btn_BuildnewSymbol_SubSystem.Font = New Font("Segoe UI", 8.25F)
        Btn_BuildnewSymbol_SubSystem.Image = CType(resources.GetObject("Btn_BuildnewSymbol_SubSystem.Image"), Image)
        Btn_BuildnewSymbol_SubSystem.ImageAlign = ContentAlignment.BottomCenter
        Btn_BuildnewSymbol_SubSystem.ImageScaling = ToolStripItemImageScaling.None
        Btn_BuildnewSymbol_SubSystem.ImageTransparentColor = Color.Magenta
        Btn_BuildnewSymbol_SubSystem.Name = "Btn_BuildnewSymbol_SubSystem"
        Btn_BuildnewSymbol_SubSystem.Padding = New Padding(1)
        Btn_BuildnewSymbol_SubSystem.Size = New Size(40, 43)
        Btn_BuildnewSymbol_SubSystem.Text = "Build"
        Btn_BuildnewSymbol_SubSystem.TextImageRelation = TextImageRelation.ImageAboveText
        Btn_BuildnewSymbol_SubSystem.ToolTipText = "Build a new subsystem and " & vbCrLf & "add it into the library."
        Btn_BuildnewSymbol_SubSystem.Visible = False
        '
        'Btn_AddSubSymbol_SubSystem
        '
        Btn_AddSubSymbol_SubSystem.AccessibleName = "Btn_AddSubSymbol_SubSystem"
        Btn_AddSubSymbol_SubSystem.Font = New Font("Segoe UI", 8.25F)
        Btn_AddSubSymbol_SubSystem.Image = CType(resources.GetObject("Btn_AddSubSymbol_SubSystem.Image"), Image)
        Btn_AddSubSymbol_SubSystem.ImageAlign = ContentAlignment.BottomCenter
        Btn_AddSubSymbol_SubSystem.ImageScaling = ToolStripItemImageScaling.None
        Btn_AddSubSymbol_SubSystem.ImageTransparentColor = Color.Magenta
        Btn_AddSubSymbol_SubSystem.Name = "Btn_AddSubSymbol_SubSystem"
        Btn_AddSubSymbol_SubSystem.Padding = New Padding(1)
        Btn_AddSubSymbol_SubSystem.Size = New Size(37, 43)
        Btn_AddSubSymbol_SubSystem.Text = "Add "
        Btn_AddSubSymbol_SubSystem.TextImageRelation = TextImageRelation.ImageAboveText
        Btn_AddSubSymbol_SubSystem.ToolTipText = "Add a subsystem from drawing " & vbCrLf & "into the Library."
        Btn_AddSubSymbol_SubSystem.Visible = False
        '
        'AddNewFolderDrpDownSubSys
        '
        AddNewFolderDrpDownSubSys.AccessibleName = "AddNewFolderDrpDownSubSys"
        AddNewFolderDrpDownSubSys.DisplayStyle = ToolStripItemDisplayStyle.Text
        AddNewFolderDrpDownSubSys.DropDownItems.AddRange(New ToolStripItem() {tsbAddNewFolderSubSys, tsbRenameFolderSubSys, tsbDeleteFolderButSubSys})
        AddNewFolderDrpDownSubSys.Image = CType(resources.GetObject("AddNewFolderDrpDownSubSys.Image"), Image)
        AddNewFolderDrpDownSubSys.ImageTransparentColor = Color.Magenta
        AddNewFolderDrpDownSubSys.Name = "AddNewFolderDrpDownSubSys"
        AddNewFolderDrpDownSubSys.Size = New Size(99, 19)
        AddNewFolderDrpDownSubSys.Text = "Manage Folder"
        AddNewFolderDrpDownSubSys.Visible = False
        '
        'tsbAddNewFolderSubSys
        '
        tsbAddNewFolderSubSys.AccessibleName = "tsbAddNewFolderSubSys"
        tsbAddNewFolderSubSys.DisplayStyle = ToolStripItemDisplayStyle.Text
        tsbAddNewFolderSubSys.Image = CType(resources.GetObject("tsbAddNewFolderSubSys.Image"), Image)
        tsbAddNewFolderSubSys.Name = "tsbAddNewFolderSubSys"
        tsbAddNewFolderSubSys.Size = New Size(123, 22)
        tsbAddNewFolderSubSys.Text = "Add New"
        '
        'tsbRenameFolderSubSys
        '
        tsbRenameFolderSubSys.AccessibleName = "tsbRenameFolderSubSys"
        tsbRenameFolderSubSys.DisplayStyle = ToolStripItemDisplayStyle.Text
        tsbRenameFolderSubSys.Enabled = False
        tsbRenameFolderSubSys.Image = CType(resources.GetObject("tsbRenameFolderSubSys.Image"), Image)
        tsbRenameFolderSubSys.Name = "tsbRenameFolderSubSys"
        tsbRenameFolderSubSys.Size = New Size(123, 22)
        tsbRenameFolderSubSys.Text = "Rename"
        '
        'tsbDeleteFolderButSubSys
        '
        tsbDeleteFolderButSubSys.AccessibleName = "tsbDeleteFolderButSubSys"
        tsbDeleteFolderButSubSys.DisplayStyle = ToolStripItemDisplayStyle.Text
        tsbDeleteFolderButSubSys.Enabled = False
        tsbDeleteFolderButSubSys.Image = CType(resources.GetObject("tsbDeleteFolderButSubSys.Image"), Image)
        tsbDeleteFolderButSubSys.Name = "tsbDeleteFolderButSubSys"
        tsbDeleteFolderButSubSys.Size = New Size(123, 22)
        tsbDeleteFolderButSubSys.Text = "Delete"
        '
        'AddNewSubSysDrpDown
        '
        AddNewSubSysDrpDown.AccessibleName = "AddNewSubSysDrpDown"
        AddNewSubSysDrpDown.BackColor = SystemColors.InactiveBorder
        AddNewSubSysDrpDown.DisplayStyle = ToolStripItemDisplayStyle.Text
        AddNewSubSysDrpDown.DropDownItems.AddRange(New ToolStripItem() {tsbAddNewSubSys, tsbBuildNewSubSys, ToolStripSeparator1, tsbAddDWGSubSys, tsbEditSubSys, tsbDeleteSubSys})
        AddNewSubSysDrpDown.Image = CType(resources.GetObject("AddNewSubSysDrpDown.Image"), Image)
        AddNewSubSysDrpDown.ImageTransparentColor = Color.Magenta
        AddNewSubSysDrpDown.Name = "AddNewSubSysDrpDown"
        AddNewSubSysDrpDown.Size = New Size(106, 19)
        AddNewSubSysDrpDown.Text = "Manage Symbol"
        AddNewSubSysDrpDown.ToolTipText = "Manage symbol"
        AddNewSubSysDrpDown.Visible = False
        '
        'tsbAddNewSubSys
        '
        tsbAddNewSubSys.AccessibleName = "tsbAddNewSubSys"
        tsbAddNewSubSys.DisplayStyle = ToolStripItemDisplayStyle.Text
        tsbAddNewSubSys.Name = "tsbAddNewSubSys"
        tsbAddNewSubSys.Size = New Size(167, 22)
        tsbAddNewSubSys.Text = "Add New"
        '
        'tsbBuildNewSubSys
        '
        tsbBuildNewSubSys.AccessibleName = "tsbBuildNewSubSys"
        tsbBuildNewSubSys.DisplayStyle = ToolStripItemDisplayStyle.Text
        tsbBuildNewSubSys.Name = "tsbBuildNewSubSys"
        tsbBuildNewSubSys.Size = New Size(167, 22)
        tsbBuildNewSubSys.Text = "Build New"
        '
        'ToolStripSeparator1
        '
        ToolStripSeparator1.AccessibleName = "ToolStripSeparator1"
        ToolStripSeparator1.Name = "ToolStripSeparator1"
        ToolStripSeparator1.Size = New Size(164, 6)
        '
        'tsbAddDWGSubSys
        '
        tsbAddDWGSubSys.AccessibleName = "tsbAddDWGSubSys"
        tsbAddDWGSubSys.DisplayStyle = ToolStripItemDisplayStyle.Text
        tsbAddDWGSubSys.Name = "tsbAddDWGSubSys"
        tsbAddDWGSubSys.Size = New Size(167, 22)
        tsbAddDWGSubSys.Text = "Add DWG Version"
        tsbAddDWGSubSys.Visible = False
        '
        'tsbEditSubSys
        '
        tsbEditSubSys.AccessibleName = "tsbEditSubSys"
        tsbEditSubSys.Name = "tsbEditSubSys"
        tsbEditSubSys.Size = New Size(167, 22)
        tsbEditSubSys.Text = "Edit"
        '
        'tsbDeleteSubSys
        '
        tsbDeleteSubSys.AccessibleName = "tsbDeleteSubSys"
        tsbDeleteSubSys.DisplayStyle = ToolStripItemDisplayStyle.Text
        tsbDeleteSubSys.Name = "tsbDeleteSubSys"
        tsbDeleteSubSys.Size = New Size(167, 22)
        tsbDeleteSubSys.Text = "Delete"
        '
        'Panel19
        '
        Panel19.AccessibleName = "Panel19"
        Panel19.Controls.Add(PanelSubSystemLibrary)
        Panel19.Dock = DockStyle.Fill
        Panel19.Location = New Point(0, 0)
        Panel19.Name = "Panel19"
        Panel19.Size = New Size(344, 512)
        Panel19.TabIndex = 23
        '
        'PanelSubSystemLibrary
        '
        PanelSubSystemLibrary.AccessibleName = "PanelSubSystemLibrary"
        PanelSubSystemLibrary.BorderStyle = BorderStyle.FixedSingle
        PanelSubSystemLibrary.Controls.Add(SplitContainerSubsysMainBottom)
        PanelSubSystemLibrary.Dock = DockStyle.Fill
        PanelSubSystemLibrary.Location = New Point(0, 0)
        PanelSubSystemLibrary.Name = "PanelSubSystemLibrary"
        PanelSubSystemLibrary.Size = New Size(344, 512)
        PanelSubSystemLibrary.TabIndex = 2
        '
        'SplitContainerSubsysMainBottom
        '
        SplitContainerSubsysMainBottom.AccessibleName = "SplitContainerSubsysMainBottom"
        SplitContainerSubsysMainBottom.Dock = DockStyle.Fill
        SplitContainerSubsysMainBottom.Location = New Point(0, 0)
        SplitContainerSubsysMainBottom.Name = "SplitContainerSubsysMainBottom"
        SplitContainerSubsysMainBottom.Orientation = Orientation.Horizontal
        '
        'SplitContainerSubsysMainBottom.Panel1
        '
        SplitContainerSubsysMainBottom.Panel1.Controls.Add(SplitContainerSubSysLibrary)
        SplitContainerSubsysMainBottom.Panel1.Controls.Add(PanelSubSystemLibManager)
        SplitContainerSubsysMainBottom.Panel1.RightToLeft = RightToLeft.No
        '
        'SplitContainerSubsysMainBottom.Panel2
        '
        SplitContainerSubsysMainBottom.Panel2.Controls.Add(Panel23)
        SplitContainerSubsysMainBottom.Panel2.RightToLeft = RightToLeft.No
        SplitContainerSubsysMainBottom.Panel2Collapsed = True
        SplitContainerSubsysMainBottom.Size = New Size(342, 510)
        SplitContainerSubsysMainBottom.SplitterDistance = 255
        SplitContainerSubsysMainBottom.TabIndex = 10
        '
        'SplitContainerSubSysLibrary
        '
        SplitContainerSubSysLibrary.AccessibleName = "SplitContainerSubSysLibrary"
        SplitContainerSubSysLibrary.Dock = DockStyle.Fill
        SplitContainerSubSysLibrary.Location = New Point(0, 42)
        SplitContainerSubSysLibrary.Name = "SplitContainerSubSysLibrary"
        SplitContainerSubSysLibrary.Orientation = Orientation.Horizontal
        '
        'SplitContainerSubSysLibrary.Panel1
        '
        SplitContainerSubSysLibrary.Panel1.Controls.Add(TreeViewSubSystem)
        '
        'SplitContainerSubSysLibrary.Panel2
        '
        SplitContainerSubSysLibrary.Panel2.Controls.Add(Panel5)
        SplitContainerSubSysLibrary.Panel2Collapsed = True
        SplitContainerSubSysLibrary.Size = New Size(342, 468)
        SplitContainerSubSysLibrary.SplitterDistance = 28
        SplitContainerSubSysLibrary.TabIndex = 13
        '
        'TreeViewSubSystem
        '
        TreeViewSubSystem.AccessibleName = "TreeViewSubSystem"
        TreeViewSubSystem.Dock = DockStyle.Fill
        TreeViewSubSystem.DrawMode = TreeViewDrawMode.OwnerDrawAll
        TreeViewSubSystem.HideSelection = False
        TreeViewSubSystem.Location = New Point(0, 0)
        TreeViewSubSystem.Name = "TreeViewSubSystem"
        TreeViewSubSystem.ShowLines = False
        TreeViewSubSystem.ShowPlusMinus = False
        TreeViewSubSystem.Size = New Size(342, 468)
        TreeViewSubSystem.TabIndex = 15
        '
        'Panel5
        '
        Panel5.Controls.Add(ChkBxSubSysExplode)
        Panel5.Dock = DockStyle.Bottom
        Panel5.Location = New Point(0, 21)
        Panel5.Name = "Panel5"
        Panel5.Size = New Size(150, 25)
        Panel5.TabIndex = 39
        '
        'ChkBxSubSysExplode
        '
        ChkBxSubSysExplode.AccessibleName = "ChkBxSubSysExplode"
        ChkBxSubSysExplode.FlatStyle = FlatStyle.System
        ChkBxSubSysExplode.Location = New Point(7, 2)
        ChkBxSubSysExplode.Name = "ChkBxSubSysExplode"
        ChkBxSubSysExplode.Padding = New Padding(0, 2, 0, 0)
        ChkBxSubSysExplode.Size = New Size(208, 22)
        ChkBxSubSysExplode.TabIndex = 38
        ChkBxSubSysExplode.Text = "Explode Sub-System"
        ChkBxSubSysExplode.UseVisualStyleBackColor = True
        '
        'PanelSubSystemLibManager
        '
        PanelSubSystemLibManager.AccessibleName = "PanelSubSystemLibManager"
        PanelSubSystemLibManager.BackColor = Color.AliceBlue
        PanelSubSystemLibManager.Controls.Add(Panel13)
        PanelSubSystemLibManager.Controls.Add(Panel27)
        PanelSubSystemLibManager.Dock = DockStyle.Top
        PanelSubSystemLibManager.Location = New Point(0, 0)
        PanelSubSystemLibManager.Name = "PanelSubSystemLibManager"
        PanelSubSystemLibManager.Size = New Size(342, 42)
        PanelSubSystemLibManager.TabIndex = 10
        '
        'Panel13
        '
        Panel13.Controls.Add(LblSubSysSearchColapse)
        Panel13.Dock = DockStyle.Fill
        Panel13.Location = New Point(27, 0)
        Panel13.Name = "Panel13"
        Panel13.Size = New Size(315, 42)
        Panel13.TabIndex = 16
        '
        'LblSubSysSearchColapse
        '
        LblSubSysSearchColapse.AccessibleName = "LblSubSysSearchColapse"
        LblSubSysSearchColapse.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        LblSubSysSearchColapse.Image = CType(resources.GetObject("LblSubSysSearchColapse.Image"), Image)
        LblSubSysSearchColapse.Location = New Point(267, 8)
        LblSubSysSearchColapse.Name = "LblSubSysSearchColapse"
        LblSubSysSearchColapse.Size = New Size(36, 23)
        LblSubSysSearchColapse.TabIndex = 172
        LblSubSysSearchColapse.TextAlign = ContentAlignment.TopCenter
        LblSubSysSearchColapse.UseVisualStyleBackColor = True
        '
        'Panel27
        '
        Panel27.Dock = DockStyle.Left
        Panel27.Location = New Point(0, 0)
        Panel27.Name = "Panel27"
        Panel27.Size = New Size(27, 42)
        Panel27.TabIndex = 22
        '
        'Panel23
        '
        Panel23.AccessibleName = "Panel23"
        Panel23.Controls.Add(SplitContainerSubsysSearch)
        Panel23.Controls.Add(Panel26)
        Panel23.Controls.Add(PanelEditSubsysSearch)
        Panel23.Dock = DockStyle.Fill
        Panel23.Location = New Point(0, 0)
        Panel23.Name = "Panel23"
        Panel23.Size = New Size(150, 46)
        Panel23.TabIndex = 16
        '
        'SplitContainerSubsysSearch
        '
        SplitContainerSubsysSearch.AccessibleName = "SplitContainerSubsysSearch"
        SplitContainerSubsysSearch.BorderStyle = BorderStyle.FixedSingle
        SplitContainerSubsysSearch.Dock = DockStyle.Fill
        SplitContainerSubsysSearch.IsSplitterFixed = True
        SplitContainerSubsysSearch.Location = New Point(0, 82)
        SplitContainerSubsysSearch.Name = "SplitContainerSubsysSearch"
        SplitContainerSubsysSearch.Orientation = Orientation.Horizontal
        '
        'SplitContainerSubsysSearch.Panel1
        '
        SplitContainerSubsysSearch.Panel1.Controls.Add(LblSubsysNodata)
        SplitContainerSubsysSearch.Panel1.Controls.Add(DGVSubSystem)
        '
        'SplitContainerSubsysSearch.Panel2
        '
        SplitContainerSubsysSearch.Panel2.Controls.Add(Panel25)
        SplitContainerSubsysSearch.Panel2.Controls.Add(Label21)
        SplitContainerSubsysSearch.Panel2.Controls.Add(GroupLineSubsystem)
        SplitContainerSubsysSearch.Size = New Size(150, 0)
        SplitContainerSubsysSearch.SplitterDistance = 25
        SplitContainerSubsysSearch.TabIndex = 20
        '
        'LblSubsysNodata
        '
        LblSubsysNodata.AccessibleName = "LblSubsysNodata"
        LblSubsysNodata.BackColor = SystemColors.Window
        LblSubsysNodata.Font = New Font("Microsoft Sans Serif", 9.75F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        LblSubsysNodata.ForeColor = SystemColors.Highlight
        LblSubsysNodata.Location = New Point(106, 51)
        LblSubsysNodata.Name = "LblSubsysNodata"
        LblSubsysNodata.Size = New Size(211, 30)
        LblSubsysNodata.TabIndex = 171
        LblSubsysNodata.Text = "There is no data to display."
        LblSubsysNodata.TextAlign = ContentAlignment.MiddleCenter
        LblSubsysNodata.Visible = False
        '
        'DGVSubSystem
        '
        DGVSubSystem.AccessibleName = "DGVSubSystem"
        DGVSubSystem.AllowUserToAddRows = False
        DGVSubSystem.AllowUserToDeleteRows = False
        DGVSubSystem.AllowUserToResizeRows = False
        DataGridViewCellStyle4.BackColor = Color.Beige
        DGVSubSystem.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle4
        DGVSubSystem.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.ColumnHeader
        DGVSubSystem.BackgroundColor = SystemColors.ControlLightLight
        DGVSubSystem.BorderStyle = BorderStyle.None
        DataGridViewCellStyle5.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = SystemColors.Control
        DataGridViewCellStyle5.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        DataGridViewCellStyle5.ForeColor = SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = DataGridViewTriState.False
        DGVSubSystem.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        DGVSubSystem.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle6.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = SystemColors.Window
        DataGridViewCellStyle6.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        DataGridViewCellStyle6.ForeColor = SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = DataGridViewTriState.False
        DGVSubSystem.DefaultCellStyle = DataGridViewCellStyle6
        DGVSubSystem.Dock = DockStyle.Fill
        DGVSubSystem.Location = New Point(0, 0)
        DGVSubSystem.MultiSelect = False
        DGVSubSystem.Name = "DGVSubSystem"
        DGVSubSystem.ReadOnly = True
        DGVSubSystem.RowHeadersVisible = False
        DGVSubSystem.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        DGVSubSystem.Size = New Size(148, 23)
        DGVSubSystem.TabIndex = 170
        '
        'Panel25
        '
        Panel25.AccessibleName = "Panel25"
        Panel25.Controls.Add(ChkSubSystemSearchExploded)
        Panel25.Dock = DockStyle.Bottom
        Panel25.Location = New Point(0, -2)
        Panel25.Name = "Panel25"
        Panel25.Size = New Size(148, 25)
        Panel25.TabIndex = 125
        '
        'ChkSubSystemSearchExploded
        '
        ChkSubSystemSearchExploded.AccessibleName = "ChkSubSystemSearchExploded"
        ChkSubSystemSearchExploded.AutoSize = True
    End Sub
End Class
