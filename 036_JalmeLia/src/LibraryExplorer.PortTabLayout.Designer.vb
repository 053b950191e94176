Partial Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LibraryExplorer))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGVLinkedSymbol.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DGVLinkedSymbol.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVLinkedSymbol.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGVLinkedSymbol.Location = New System.Drawing.Point(0, 24)
        Me.DGVLinkedSymbol.MultiSelect = False
        Me.DGVLinkedSymbol.Name = "DGVLinkedSymbol"
        Me.DGVLinkedSymbol.ReadOnly = True
        Me.DGVLinkedSymbol.RowHeadersVisible = False
        Me.DGVLinkedSymbol.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVLinkedSymbol.Size = New System.Drawing.Size(150, 22)
        Me.DGVLinkedSymbol.TabIndex = 169
        '
        'PanelAvailableLinkedSymbol
        '
        Me.PanelAvailableLinkedSymbol.AccessibleName = "PanelAvailableLinkedSymbol"
        Me.PanelAvailableLinkedSymbol.BackColor = System.Drawing.Color.AliceBlue
        Me.PanelAvailableLinkedSymbol.Controls.Add(Me.LblAvLinkedSymbolColapse)
        Me.PanelAvailableLinkedSymbol.Controls.Add(Me.LblAvLinkedData)
        Me.PanelAvailableLinkedSymbol.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelAvailableLinkedSymbol.Location = New System.Drawing.Point(0, 0)
        Me.PanelAvailableLinkedSymbol.Name = "PanelAvailableLinkedSymbol"
        Me.PanelAvailableLinkedSymbol.Size = New System.Drawing.Size(150, 24)
        Me.PanelAvailableLinkedSymbol.TabIndex = 170
        '
        'LblAvLinkedSymbolColapse
        '
        Me.LblAvLinkedSymbolColapse.AccessibleName = "LblAvLinkedSymbolColapse"
        Me.LblAvLinkedSymbolColapse.Dock = System.Windows.Forms.DockStyle.Right
        Me.LblAvLinkedSymbolColapse.ImageIndex = 0
        Me.LblAvLinkedSymbolColapse.ImageList = Me.ImageList3
        Me.LblAvLinkedSymbolColapse.Location = New System.Drawing.Point(132, 0)
        Me.LblAvLinkedSymbolColapse.Name = "LblAvLinkedSymbolColapse"
        Me.LblAvLinkedSymbolColapse.Size = New System.Drawing.Size(18, 24)
        Me.LblAvLinkedSymbolColapse.TabIndex = 168
        '
        'ImageList3
        '
        Me.ImageList3.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList3.ImageStream = CType(resources.GetObject("ImageList3.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList3.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList3.Images.SetKeyName(0, "ColapseN.ico")
        Me.ImageList3.Images.SetKeyName(1, "ExpandN.ico")
        '
        'LblAvLinkedData
        '
        Me.LblAvLinkedData.AccessibleName = "LblAvLinkedData"
        Me.LblAvLinkedData.AutoSize = True
        Me.LblAvLinkedData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblAvLinkedData.Location = New System.Drawing.Point(1, 4)
        Me.LblAvLinkedData.Name = "LblAvLinkedData"
        Me.LblAvLinkedData.Size = New System.Drawing.Size(75, 13)
        Me.LblAvLinkedData.TabIndex = 167
        Me.LblAvLinkedData.Text = "Linked models"
        '
        'PanelAvlSymbols
        '
        Me.PanelAvlSymbols.AccessibleName = "PanelAvlSymbols"
        Me.PanelAvlSymbols.BackColor = System.Drawing.Color.AliceBlue
        Me.PanelAvlSymbols.Controls.Add(Me.BtnShowLinkedModel)
        Me.PanelAvlSymbols.Controls.Add(Me.Label3)
        Me.PanelAvlSymbols.Controls.Add(Me.LblAvlSymbolColapse)
        Me.PanelAvlSymbols.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelAvlSymbols.Location = New System.Drawing.Point(0, 0)
        Me.PanelAvlSymbols.Name = "PanelAvlSymbols"
        Me.PanelAvlSymbols.Size = New System.Drawing.Size(340, 24)
        Me.PanelAvlSymbols.TabIndex = 169
        '
        'BtnShowLinkedModel
        '
        Me.BtnShowLinkedModel.AccessibleName = "BtnShowLinkedModel"
        Me.BtnShowLinkedModel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnShowLinkedModel.FlatAppearance.BorderSize = 0
        Me.BtnShowLinkedModel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnShowLinkedModel.Image = CType(resources.GetObject("BtnShowLinkedModel.Image"), System.Drawing.Image)
        Me.BtnShowLinkedModel.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnShowLinkedModel.Location = New System.Drawing.Point(300, 0)
        Me.BtnShowLinkedModel.Name = "BtnShowLinkedModel"
        Me.BtnShowLinkedModel.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.BtnShowLinkedModel.Size = New System.Drawing.Size(22, 24)
        Me.BtnShowLinkedModel.TabIndex = 174
        Me.ToolTip1.SetToolTip(Me.BtnShowLinkedModel, "Show Linked Models")
        Me.BtnShowLinkedModel.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AccessibleName = "Label3"
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(159, 24)
        Me.Label3.TabIndex = 167
        Me.Label3.Text = "Linked Symbols"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblAvlSymbolColapse
        '
        Me.LblAvlSymbolColapse.AccessibleName = "LblAvlSymbolColapse"
        Me.LblAvlSymbolColapse.Dock = System.Windows.Forms.DockStyle.Right
        Me.LblAvlSymbolColapse.ImageIndex = 0
        Me.LblAvlSymbolColapse.ImageList = Me.ImageList3
        Me.LblAvlSymbolColapse.Location = New System.Drawing.Point(322, 0)
        Me.LblAvlSymbolColapse.Name = "LblAvlSymbolColapse"
        Me.LblAvlSymbolColapse.Size = New System.Drawing.Size(18, 24)
        Me.LblAvlSymbolColapse.TabIndex = 168
        '
        'PanelSearchClose
        '
        Me.PanelSearchClose.AccessibleName = "PanelSearchClose"
        Me.PanelSearchClose.BackColor = System.Drawing.Color.AliceBlue
        Me.PanelSearchClose.Controls.Add(Me.PictureBoxClrSymbolSearch)
        Me.PanelSearchClose.Controls.Add(Me.LabelSearchResult)
        Me.PanelSearchClose.Controls.Add(Me.BtnBack)
        Me.PanelSearchClose.Controls.Add(Me.BtnSearchModelCode)
        Me.PanelSearchClose.Controls.Add(Me.BtnViewModelProp)
        Me.PanelSearchClose.Controls.Add(Me.BtnViewDatatSheet)
        Me.PanelSearchClose.Controls.Add(Me.LblSearchModel)
        Me.PanelSearchClose.Controls.Add(Me.PictureBoxClose)
        Me.PanelSearchClose.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelSearchClose.Location = New System.Drawing.Point(0, 60)
        Me.PanelSearchClose.Name = "PanelSearchClose"
        Me.PanelSearchClose.Size = New System.Drawing.Size(342, 24)
        Me.PanelSearchClose.TabIndex = 19
        '
        'PictureBoxClrSymbolSearch
        '
        Me.PictureBoxClrSymbolSearch.AccessibleName = "PictureBoxClrSymbolSearch"
        Me.PictureBoxClrSymbolSearch.BackColor = System.Drawing.Color.AliceBlue
        Me.PictureBoxClrSymbolSearch.Dock = System.Windows.Forms.DockStyle.Right
        Me.PictureBoxClrSymbolSearch.Enabled = False
        Me.PictureBoxClrSymbolSearch.Image = CType(resources.GetObject("PictureBoxClrSymbolSearch.Image"), System.Drawing.Image)
        Me.PictureBoxClrSymbolSearch.Location = New System.Drawing.Point(205, 0)
        Me.PictureBoxClrSymbolSearch.Name = "PictureBoxClrSymbolSearch"
        Me.PictureBoxClrSymbolSearch.Size = New System.Drawing.Size(25, 24)
        Me.PictureBoxClrSymbolSearch.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBoxClrSymbolSearch.TabIndex = 173
        Me.PictureBoxClrSymbolSearch.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBoxClrSymbolSearch, "Clear Selection")
        Me.PictureBoxClrSymbolSearch.Visible = False
        '
        'LabelSearchResult
        '
        Me.LabelSearchResult.AccessibleName = "LabelSearchResult"
        Me.LabelSearchResult.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelSearchResult.Location = New System.Drawing.Point(28, 0)
        Me.LabelSearchResult.Name = "LabelSearchResult"
        Me.LabelSearchResult.Size = New System.Drawing.Size(131, 24)
        Me.LabelSearchResult.TabIndex = 1
        Me.LabelSearchResult.Text = "Search result"
        Me.LabelSearchResult.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BtnBack
        '
        Me.BtnBack.AccessibleName = "BtnBack"
        Me.BtnBack.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnBack.FlatAppearance.BorderSize = 0
        Me.BtnBack.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnBack.Image = CType(resources.GetObject("BtnBack.Image"), System.Drawing.Image)
        Me.BtnBack.Location = New System.Drawing.Point(0, 0)
        Me.BtnBack.Name = "BtnBack"
        Me.BtnBack.Size = New System.Drawing.Size(28, 24)
        Me.BtnBack.TabIndex = 168
        Me.ToolTip1.SetToolTip(Me.BtnBack, "Back")
        Me.BtnBack.UseVisualStyleBackColor = True
        '
        'BtnSearchModelCode
        '
        Me.BtnSearchModelCode.AccessibleName = "BtnSearchModelCode"
        Me.BtnSearchModelCode.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSearchModelCode.FlatAppearance.BorderSize = 0
        Me.BtnSearchModelCode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSearchModelCode.Image = CType(resources.GetObject("BtnSearchModelCode.Image"), System.Drawing.Image)
        Me.BtnSearchModelCode.Location = New System.Drawing.Point(230, 0)
        Me.BtnSearchModelCode.Name = "BtnSearchModelCode"
        Me.BtnSearchModelCode.Size = New System.Drawing.Size(22, 24)
        Me.BtnSearchModelCode.TabIndex = 169
        Me.ToolTip1.SetToolTip(Me.BtnSearchModelCode, "Search for Model Code")
        Me.BtnSearchModelCode.UseVisualStyleBackColor = True
        Me.BtnSearchModelCode.Visible = False
        '
        'BtnViewModelProp
        '
        Me.BtnViewModelProp.AccessibleName = "BtnViewModelProp"
        Me.BtnViewModelProp.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnViewModelProp.FlatAppearance.BorderSize = 0
        Me.BtnViewModelProp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnViewModelProp.Image = CType(resources.GetObject("BtnViewModelProp.Image"), System.Drawing.Image)
        Me.BtnViewModelProp.Location = New System.Drawing.Point(252, 0)
        Me.BtnViewModelProp.Name = "BtnViewModelProp"
        Me.BtnViewModelProp.Size = New System.Drawing.Size(22, 24)
        Me.BtnViewModelProp.TabIndex = 170
        Me.ToolTip1.SetToolTip(Me.BtnViewModelProp, "View model properties")
        Me.BtnViewModelProp.UseVisualStyleBackColor = True
        Me.BtnViewModelProp.Visible = False
        '
        'BtnViewDatatSheet
        '
        Me.BtnViewDatatSheet.AccessibleName = "BtnViewDatatSheet"
        Me.BtnViewDatatSheet.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnViewDatatSheet.FlatAppearance.BorderSize = 0
        Me.BtnViewDatatSheet.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnViewDatatSheet.Image = CType(resources.GetObject("BtnViewDatatSheet.Image"), System.Drawing.Image)
        Me.BtnViewDatatSheet.Location = New System.Drawing.Point(274, 0)
        Me.BtnViewDatatSheet.Name = "BtnViewDatatSheet"
        Me.BtnViewDatatSheet.Size = New System.Drawing.Size(28, 24)
        Me.BtnViewDatatSheet.TabIndex = 171
        Me.ToolTip1.SetToolTip(Me.BtnViewDatatSheet, "View Data Sheet")
        Me.BtnViewDatatSheet.UseVisualStyleBackColor = True
        Me.BtnViewDatatSheet.Visible = False
        '
        'LblSearchModel
        '
        Me.LblSearchModel.AccessibleName = "LblSearchModel"
        Me.LblSearchModel.Dock = System.Windows.Forms.DockStyle.Right
        Me.LblSearchModel.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LblSearchModel.ImageIndex = 1
        Me.LblSearchModel.ImageList = Me.ImageList3
        Me.LblSearchModel.Location = New System.Drawing.Point(302, 0)
        Me.LblSearchModel.Name = "LblSearchModel"
        Me.LblSearchModel.Size = New System.Drawing.Size(17, 24)
        Me.LblSearchModel.TabIndex = 168
        Me.LblSearchModel.Visible = False
        '
        'PictureBoxClose
        '
        Me.PictureBoxClose.AccessibleName = "PictureBoxClose"
        Me.PictureBoxClose.BackColor = System.Drawing.Color.AliceBlue
        Me.PictureBoxClose.Dock = System.Windows.Forms.DockStyle.Right
        Me.PictureBoxClose.Image = CType(resources.GetObject("PictureBoxClose.Image"), System.Drawing.Image)
        Me.PictureBoxClose.InitialImage = CType(resources.GetObject("PictureBoxClose.InitialImage"), System.Drawing.Image)
        Me.PictureBoxClose.Location = New System.Drawing.Point(319, 0)
        Me.PictureBoxClose.Name = "PictureBoxClose"
        Me.PictureBoxClose.Size = New System.Drawing.Size(23, 24)
        Me.PictureBoxClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBoxClose.TabIndex = 0
        Me.PictureBoxClose.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBoxClose, "Close Advanced search")
        '
        'PanelEditControlsInSearch
        '
        Me.PanelEditControlsInSearch.AccessibleName = "PanelEditControlsInSearch"
        Me.PanelEditControlsInSearch.BorderColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.PanelEditControlsInSearch.Controls.Add(Me.ToolStripEditInSearch)
        Me.PanelEditControlsInSearch.Controls.Add(Me.Panel22)
        Me.PanelEditControlsInSearch.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelEditControlsInSearch.Location = New System.Drawing.Point(0, 0)
        Me.PanelEditControlsInSearch.Name = "PanelEditControlsInSearch"
        Me.PanelEditControlsInSearch.Size = New System.Drawing.Size(342, 60)
        Me.PanelEditControlsInSearch.TabIndex = 227
        Me.PanelEditControlsInSearch.Visible = False
        '
        'ToolStripEditInSearch
        '
        Me.ToolStripEditInSearch.AccessibleName = "tbSymols"
        Me.ToolStripEditInSearch.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.ToolStripEditInSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStripEditInSearch.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripEditInSearch.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStripEditInSearch.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnEditSymbolFromSearch, Me.BtnDeleteSymbolFromSearch, Me.ToolStripSeparator4, Me.ToolStripButton9})
        Me.ToolStripEditInSearch.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStripEditInSearch.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripEditInSearch.Margin = New System.Windows.Forms.Padding(1)
        Me.ToolStripEditInSearch.Name = "ToolStripEditInSearch"
        Me.ToolStripEditInSearch.Padding = New System.Windows.Forms.Padding(1)
        Me.ToolStripEditInSearch.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStripEditInSearch.Size = New System.Drawing.Size(319, 60)
        Me.ToolStripEditInSearch.TabIndex = 17
        Me.ToolStripEditInSearch.Text = "ToolStrip1"
        '
        'BtnEditSymbolFromSearch
        '
        Me.BtnEditSymbolFromSearch.AccessibleName = "BtnEditSymbolFromSearch"
        Me.BtnEditSymbolFromSearch.Enabled = False
        Me.BtnEditSymbolFromSearch.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.BtnEditSymbolFromSearch.Image = CType(resources.GetObject("BtnEditSymbolFromSearch.Image"), System.Drawing.Image)
        Me.BtnEditSymbolFromSearch.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnEditSymbolFromSearch.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnEditSymbolFromSearch.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnEditSymbolFromSearch.Margin = New System.Windows.Forms.Padding(1, 1, 0, 2)
        Me.BtnEditSymbolFromSearch.Name = "BtnEditSymbolFromSearch"
        Me.BtnEditSymbolFromSearch.Padding = New System.Windows.Forms.Padding(1)
        Me.BtnEditSymbolFromSearch.Size = New System.Drawing.Size(33, 55)
        Me.BtnEditSymbolFromSearch.Text = "Edit"
        Me.BtnEditSymbolFromSearch.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnEditSymbolFromSearch.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnEditSymbolFromSearch.ToolTipText = "Edit the selected symbol"
        '
        'BtnDeleteSymbolFromSearch
        '
        Me.BtnDeleteSymbolFromSearch.AccessibleName = "BtnDeleteSymbolFromSearch"
        Me.BtnDeleteSymbolFromSearch.Enabled = False
        Me.BtnDeleteSymbolFromSearch.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.BtnDeleteSymbolFromSearch.Image = CType(resources.GetObject("BtnDeleteSymbolFromSearch.Image"), System.Drawing.Image)
        Me.BtnDeleteSymbolFromSearch.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnDeleteSymbolFromSearch.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnDeleteSymbolFromSearch.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnDeleteSymbolFromSearch.Margin = New System.Windows.Forms.Padding(1, 1, 0, 2)
        Me.BtnDeleteSymbolFromSearch.Name = "BtnDeleteSymbolFromSearch"
        Me.BtnDeleteSymbolFromSearch.Padding = New System.Windows.Forms.Padding(1)
        Me.BtnDeleteSymbolFromSearch.Size = New System.Drawing.Size(46, 55)
        Me.BtnDeleteSymbolFromSearch.Text = "Delete"
        Me.BtnDeleteSymbolFromSearch.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnDeleteSymbolFromSearch.ToolTipText = "Permanently delete the selected symbol"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AccessibleName = "tsbSymbolSeperator"
        Me.ToolStripSeparator4.AutoSize = False
        Me.ToolStripSeparator4.ForeColor = System.Drawing.SystemColors.Control
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(4, 61)
        '
        'ToolStripButton9
        '
        Me.ToolStripButton9.AccessibleName = "Btn_AddSymbol"
        Me.ToolStripButton9.Enabled = False
        Me.ToolStripButton9.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.ToolStripButton9.Image = CType(resources.GetObject("ToolStripButton9.Image"), System.Drawing.Image)
        Me.ToolStripButton9.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolStripButton9.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton9.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton9.Margin = New System.Windows.Forms.Padding(1, 1, 0, 2)
        Me.ToolStripButton9.Name = "ToolStripButton9"
        Me.ToolStripButton9.Size = New System.Drawing.Size(32, 55)
        Me.ToolStripButton9.Text = "Add"
        Me.ToolStripButton9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolStripButton9.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ToolStripButton9.ToolTipText = "Add a symbol from drawing " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "into the Library."
        '
        'Panel22
        '
        Me.Panel22.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.Panel22.Controls.Add(Me.Btn_CloseEditModeInSearch)
        Me.Panel22.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel22.Location = New System.Drawing.Point(319, 0)
        Me.Panel22.Name = "Panel22"
        Me.Panel22.Size = New System.Drawing.Size(23, 60)
        Me.Panel22.TabIndex = 18
        '
        'Btn_CloseEditModeInSearch
        '
        Me.Btn_CloseEditModeInSearch.AccessibleName = "Btn_CloseEditModeInSearch"
        Me.Btn_CloseEditModeInSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.Btn_CloseEditModeInSearch.Dock = System.Windows.Forms.DockStyle.Top
        Me.Btn_CloseEditModeInSearch.Image = CType(resources.GetObject("Btn_CloseEditModeInSearch.Image"), System.Drawing.Image)
        Me.Btn_CloseEditModeInSearch.InitialImage = CType(resources.GetObject("Btn_CloseEditModeInSearch.InitialImage"), System.Drawing.Image)
        Me.Btn_CloseEditModeInSearch.Location = New System.Drawing.Point(0, 0)
        Me.Btn_CloseEditModeInSearch.Name = "Btn_CloseEditModeInSearch"
        Me.Btn_CloseEditModeInSearch.Size = New System.Drawing.Size(23, 24)
        Me.Btn_CloseEditModeInSearch.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.Btn_CloseEditModeInSearch.TabIndex = 3
        Me.Btn_CloseEditModeInSearch.TabStop = False
        Me.ToolTip1.SetToolTip(Me.Btn_CloseEditModeInSearch, "Close Library Editor")
        '
        'Panel4
        '
        Me.Panel4.AccessibleName = "Panel4"
        Me.Panel4.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.Panel4.Controls.Add(Me.TxtTreePath)
        Me.Panel4.Controls.Add(Me.PictureBox1)
        Me.Panel4.Location = New System.Drawing.Point(813, 496)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(49, 26)
        Me.Panel4.TabIndex = 0
        '
        'TxtTreePath
        '
        Me.TxtTreePath.AccessibleName = "TxtTreePath"
        Me.TxtTreePath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtTreePath.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.TxtTreePath.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TxtTreePath.Location = New System.Drawing.Point(33, 6)
        Me.TxtTreePath.Name = "TxtTreePath"
        Me.TxtTreePath.ReadOnly = True
        Me.TxtTreePath.Size = New System.Drawing.Size(13, 16)
        Me.TxtTreePath.TabIndex = 1
        Me.TxtTreePath.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.AccessibleName = "PictureBox1"
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(7, 2)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(20, 20)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'TabPort
        '
        Me.TabPort.AccessibleName = "TabPort"
        Me.TabPort.AutoScroll = True
        Me.TabPort.BackColor = System.Drawing.Color.Transparent
        Me.TabPort.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPort.Controls.Add(Me.PanelPort)
        Me.TabPort.Controls.Add(Me.PanelPortEdit)
        Me.TabPort.ImageIndex = 4
        Me.TabPort.Location = New System.Drawing.Point(4, 25)
        Me.TabPort.Name = "TabPort"
        Me.TabPort.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPort.Size = New System.Drawing.Size(348, 516)
        Me.TabPort.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.TabPort, "External Port Library")
        Me.TabPort.ToolTipText = "External Port Library"
        Me.TabPort.UseVisualStyleBackColor = True
        '
        'PanelPort
        '
        Me.PanelPort.AccessibleName = "PanelPort"
        Me.PanelPort.AutoScroll = True
        Me.PanelPort.Controls.Add(Me.SplitContainerPort)
        Me.PanelPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPort.Location = New System.Drawing.Point(3, 49)
        Me.PanelPort.Name = "PanelPort"
        Me.PanelPort.Size = New System.Drawing.Size(342, 464)
        Me.PanelPort.TabIndex = 0
        '
        'SplitContainerPort
        '
        Me.SplitContainerPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerPort.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerPort.Name = "SplitContainerPort"
        Me.SplitContainerPort.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainerPort.Panel1
        '
        Me.SplitContainerPort.Panel1.Controls.Add(Me.Panel2)
        '
        'SplitContainerPort.Panel2
        '
        Me.SplitContainerPort.Panel2.Controls.Add(Me.PanelConfigurePort)
        Me.SplitContainerPort.Size = New System.Drawing.Size(342, 464)
        Me.SplitContainerPort.SplitterDistance = 358
        Me.SplitContainerPort.TabIndex = 23
        '
        'Panel2
        '
        Me.Panel2.AccessibleName = "Panel2"
        Me.Panel2.Controls.Add(Me.GrpPreview)
        Me.Panel2.Controls.Add(Me.PanelConfigPort)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(342, 358)
        Me.Panel2.TabIndex = 17
        '
        'GrpPreview
        '
        Me.GrpPreview.AccessibleName = "GrpPreview"
        Me.GrpPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GrpPreview.Location = New System.Drawing.Point(0, 0)
        Me.GrpPreview.Name = "GrpPreview"
        Me.GrpPreview.Size = New System.Drawing.Size(342, 334)
        Me.GrpPreview.TabIndex = 11
        '
        'PanelConfigPort
        '
        Me.PanelConfigPort.AccessibleName = "Panel3"
        Me.PanelConfigPort.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.PanelConfigPort.Controls.Add(Me.Label7)
        Me.PanelConfigPort.Controls.Add(Me.PictureBoxCollapse)
        Me.PanelConfigPort.Controls.Add(Me.PictureBoxExpand)
        Me.PanelConfigPort.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelConfigPort.Location = New System.Drawing.Point(0, 334)
        Me.PanelConfigPort.Name = "PanelConfigPort"
        Me.PanelConfigPort.Size = New System.Drawing.Size(342, 24)
        Me.PanelConfigPort.TabIndex = 10
        '
        'Label7
        '
        Me.Label7.AccessibleName = "Label7"
        Me.Label7.AutoSize = True
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(4, 6)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(160, 13)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Configure External Port"
        '
        'PictureBoxCollapse
        '
        Me.PictureBoxCollapse.AccessibleName = "PictureBoxCollapse"
        Me.PictureBoxCollapse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBoxCollapse.Image = CType(resources.GetObject("PictureBoxCollapse.Image"), System.Drawing.Image)
        Me.PictureBoxCollapse.Location = New System.Drawing.Point(321, 6)
        Me.PictureBoxCollapse.Name = "PictureBoxCollapse"
        Me.PictureBoxCollapse.Size = New System.Drawing.Size(15, 14)
        Me.PictureBoxCollapse.TabIndex = 1
        Me.PictureBoxCollapse.TabStop = False
        '
        'PictureBoxExpand
        '
        Me.PictureBoxExpand.AccessibleName = "PictureBoxExpand"
        Me.PictureBoxExpand.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBoxExpand.Image = CType(resources.GetObject("PictureBoxExpand.Image"), System.Drawing.Image)
        Me.PictureBoxExpand.Location = New System.Drawing.Point(321, 5)
        Me.PictureBoxExpand.Name = "PictureBoxExpand"
        Me.PictureBoxExpand.Size = New System.Drawing.Size(16, 16)
        Me.PictureBoxExpand.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBoxExpand.TabIndex = 0
        Me.PictureBoxExpand.TabStop = False
        Me.PictureBoxExpand.Visible = False
        '
        'PanelConfigurePort
        '
        Me.PanelConfigurePort.AccessibleName = "PanelConfigurePort"
        Me.PanelConfigurePort.Controls.Add(Me.PanelClearData)
        Me.PanelConfigurePort.Controls.Add(Me.ComboPortSize)
        Me.PanelConfigurePort.Controls.Add(Me.ComboPortType)
        Me.PanelConfigurePort.Controls.Add(Me.DataGridPort)
        Me.PanelConfigurePort.Controls.Add(Me.Panel6)
        Me.PanelConfigurePort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelConfigurePort.Location = New System.Drawing.Point(0, 0)
        Me.PanelConfigurePort.Name = "PanelConfigurePort"
        Me.PanelConfigurePort.Size = New System.Drawing.Size(342, 102)
        Me.PanelConfigurePort.TabIndex = 18
        '
        'PanelClearData
        '
        Me.PanelClearData.AccessibleName = "Panel15"
        Me.PanelClearData.Controls.Add(Me.butPortDataclear)
        Me.PanelClearData.Controls.Add(Me.ChkClearData)
        Me.PanelClearData.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelClearData.Location = New System.Drawing.Point(0, 77)
        Me.PanelClearData.Name = "PanelClearData"
        Me.PanelClearData.Size = New System.Drawing.Size(342, 25)
        Me.PanelClearData.TabIndex = 22
        '
        'butPortDataclear
        '
        Me.butPortDataclear.AccessibleName = "butPortDataclear"
        Me.butPortDataclear.Dock = System.Windows.Forms.DockStyle.Right
        Me.butPortDataclear.Location = New System.Drawing.Point(267, 0)
        Me.butPortDataclear.Name = "butPortDataclear"
        Me.butPortDataclear.Size = New System.Drawing.Size(75, 25)
        Me.butPortDataclear.TabIndex = 21
        Me.butPortDataclear.Text = "Clear"
        Me.butPortDataclear.UseVisualStyleBackColor = True
        '
        'ChkClearData
        '
        Me.ChkClearData.AccessibleName = "ChkClearData"
        Me.ChkClearData.AutoSize = True
        Me.ChkClearData.Dock = System.Windows.Forms.DockStyle.Left
        Me.ChkClearData.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ChkClearData.Location = New System.Drawing.Point(0, 0)
        Me.ChkClearData.MaximumSize = New System.Drawing.Size(180, 0)
        Me.ChkClearData.Name = "ChkClearData"
        Me.ChkClearData.Size = New System.Drawing.Size(151, 25)
        Me.ChkClearData.TabIndex = 19
        Me.ChkClearData.Text = "Clear data on insertion"
        Me.ChkClearData.UseVisualStyleBackColor = True
        '
        'ComboPortSize
        '
        Me.ComboPortSize.AccessibleName = "ComboPortSize"
        Me.ComboPortSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPortSize.FormattingEnabled = True
        Me.ComboPortSize.Location = New System.Drawing.Point(181, 82)
        Me.ComboPortSize.Name = "ComboPortSize"
        Me.ComboPortSize.Size = New System.Drawing.Size(121, 23)
        Me.ComboPortSize.TabIndex = 9
        Me.ComboPortSize.Visible = False
        '
        'ComboPortType
        '
        Me.ComboPortType.AccessibleName = "ComboPortType"
        Me.ComboPortType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPortType.FormattingEnabled = True
        Me.ComboPortType.Location = New System.Drawing.Point(43, 82)
        Me.ComboPortType.Name = "ComboPortType"
        Me.ComboPortType.Size = New System.Drawing.Size(121, 23)
        Me.ComboPortType.TabIndex = 9
        Me.ComboPortType.Visible = False
        '
        'DataGridPort
        '
        Me.DataGridPort.AccessibleName = "DataGridPort"
        Me.DataGridPort.AllowUserToAddRows = False
        Me.DataGridPort.AllowUserToDeleteRows = False
        Me.DataGridPort.AllowUserToResizeRows = False
        Me.DataGridPort.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridPort.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridPort.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridPort.ColumnHeadersVisible = False
        Me.DataGridPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridPort.Location = New System.Drawing.Point(0, 27)
        Me.DataGridPort.MultiSelect = False
        Me.DataGridPort.Name = "DataGridPort"
        Me.DataGridPort.RowHeadersVisible = False
        Me.DataGridPort.RowHeadersWidth = 42
        Me.DataGridPort.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.DataGridPort.Size = New System.Drawing.Size(342, 75)
        Me.DataGridPort.TabIndex = 17
        Me.DataGridPort.TabStop = False
        '
        'Panel6
        '
        Me.Panel6.AccessibleName = "Panel6"
        Me.Panel6.Controls.Add(Me.RadReturnLine)
        Me.Panel6.Controls.Add(Me.RadPressureLine)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(0, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(342, 27)
        Me.Panel6.TabIndex = 11
        '
        'RadReturnLine
        '
        Me.RadReturnLine.AccessibleName = "RadReturnLine"
        Me.RadReturnLine.AutoSize = True
        Me.RadReturnLine.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RadReturnLine.Location = New System.Drawing.Point(165, 5)
        Me.RadReturnLine.Name = "RadReturnLine"
        Me.RadReturnLine.Size = New System.Drawing.Size(113, 20)
        Me.RadReturnLine.TabIndex = 2
        Me.RadReturnLine.Text = "Return line port"
        Me.RadReturnLine.UseVisualStyleBackColor = True
        '
        'RadPressureLine
        '
        Me.RadPressureLine.AccessibleName = "RadPressureLine"
        Me.RadPressureLine.AutoSize = True
        Me.RadPressureLine.Checked = True
        Me.RadPressureLine.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RadPressureLine.Location = New System.Drawing.Point(4, 5)
        Me.RadPressureLine.Name = "RadPressureLine"
        Me.RadPressureLine.Size = New System.Drawing.Size(122, 20)
        Me.RadPressureLine.TabIndex = 1
        Me.RadPressureLine.TabStop = True
        Me.RadPressureLine.Text = "Pressure line port"
        Me.RadPressureLine.UseVisualStyleBackColor = True
        '
        'PanelPortEdit
        '
        Me.PanelPortEdit.AccessibleName = "PanelPortEdit"
        Me.PanelPortEdit.BackColor = System.Drawing.Color.AliceBlue
        Me.PanelPortEdit.Controls.Add(Me.Panel20)
        Me.PanelPortEdit.Controls.Add(Me.ToolStripPort)
        Me.PanelPortEdit.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelPortEdit.Location = New System.Drawing.Point(3, 3)
        Me.PanelPortEdit.Name = "PanelPortEdit"
        Me.PanelPortEdit.Size = New System.Drawing.Size(342, 46)
        Me.PanelPortEdit.TabIndex = 16
        Me.PanelPortEdit.Visible = False
        '
        'Panel20
        '
        Me.Panel20.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.Panel20.Controls.Add(Me.Btn_CloseEditorPort)
        Me.Panel20.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel20.Location = New System.Drawing.Point(319, 0)
        Me.Panel20.Name = "Panel20"
        Me.Panel20.Size = New System.Drawing.Size(23, 46)
        Me.Panel20.TabIndex = 38
        '
        'Btn_CloseEditorPort
        '
        Me.Btn_CloseEditorPort.AccessibleName = "Btn_CloseEditorPort"
        Me.Btn_CloseEditorPort.BackColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.Btn_CloseEditorPort.Dock = System.Windows.Forms.DockStyle.Top
        Me.Btn_CloseEditorPort.Image = CType(resources.GetObject("Btn_CloseEditorPort.Image"), System.Drawing.Image)
        Me.Btn_CloseEditorPort.InitialImage = CType(resources.GetObject("Btn_CloseEditorPort.InitialImage"), System.Drawing.Image)
        Me.Btn_CloseEditorPort.Location = New System.Drawing.Point(0, 0)
        Me.Btn_CloseEditorPort.Name = "Btn_CloseEditorPort"
        Me.Btn_CloseEditorPort.Size = New System.Drawing.Size(23, 24)
        Me.Btn_CloseEditorPort.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.Btn_CloseEditorPort.TabIndex = 37
        Me.Btn_CloseEditorPort.TabStop = False
        Me.ToolTip1.SetToolTip(Me.Btn_CloseEditorPort, "Close Library Editor")
        '
        'ToolStripPort
        '
        Me.ToolStripPort.AccessibleName = "ToolStripPort"
        Me.ToolStripPort.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.ToolStripPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStripPort.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripPort.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStripPort.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Btn_EditPort, Me.Btn_DeletePort, Me.ToolStripSeparator2, Me.Btn_BuildNewPort, Me.Btn_AddPort})
        Me.ToolStripPort.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStripPort.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripPort.Name = "ToolStripPort"
        Me.ToolStripPort.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStripPort.Size = New System.Drawing.Size(342, 46)
        Me.ToolStripPort.TabIndex = 36
        Me.ToolStripPort.Text = "ToolStrip1"
        '
        'Btn_EditPort
        '
        Me.Btn_EditPort.AccessibleName = "Btn_EditPort"
        Me.Btn_EditPort.BackColor = System.Drawing.Color.Transparent
        Me.Btn_EditPort.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.Btn_EditPort.Image = CType(resources.GetObject("Btn_EditPort.Image"), System.Drawing.Image)
        Me.Btn_EditPort.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Btn_EditPort.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Btn_EditPort.Name = "Btn_EditPort"
        Me.Btn_EditPort.Padding = New System.Windows.Forms.Padding(1)
        Me.Btn_EditPort.Size = New System.Drawing.Size(33, 43)
        Me.Btn_EditPort.Text = "Edit"
        Me.Btn_EditPort.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.Btn_EditPort.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.Btn_EditPort.ToolTipText = "Edit the selected port"
        '
        'Btn_DeletePort
        '
        Me.Btn_DeletePort.AccessibleName = "Btn_DeletePort"
        Me.Btn_DeletePort.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.Btn_DeletePort.Image = CType(resources.GetObject("Btn_DeletePort.Image"), System.Drawing.Image)
        Me.Btn_DeletePort.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Btn_DeletePort.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Btn_DeletePort.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Btn_DeletePort.Name = "Btn_DeletePort"
        Me.Btn_DeletePort.Padding = New System.Windows.Forms.Padding(1)
        Me.Btn_DeletePort.Size = New System.Drawing.Size(46, 43)
        Me.Btn_DeletePort.Text = "Delete"
        Me.Btn_DeletePort.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.Btn_DeletePort.ToolTipText = "Permanently delete the selected port"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 46)
        '
        'Btn_BuildNewPort
        '
        Me.Btn_BuildNewPort.AccessibleName = "Btn_BuildNewPort"
        Me.Btn_BuildNewPort.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.Btn_BuildNewPort.Image = CType(resources.GetObject("Btn_BuildNewPort.Image"), System.Drawing.Image)
        Me.Btn_BuildNewPort.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Btn_BuildNewPort.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Btn_BuildNewPort.Name = "Btn_BuildNewPort"
        Me.Btn_BuildNewPort.Padding = New System.Windows.Forms.Padding(1)
        Me.Btn_BuildNewPort.Size = New System.Drawing.Size(40, 43)
        Me.Btn_BuildNewPort.Text = "Build"
        Me.Btn_BuildNewPort.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.Btn_BuildNewPort.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.Btn_BuildNewPort.ToolTipText = "Build a new port and " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "add it into the library."
        Me.Btn_BuildNewPort.Visible = False
        '
        'Btn_AddPort
        '
        Me.Btn_AddPort.AccessibleName = "Btn_AddPort"
        Me.Btn_AddPort.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.Btn_AddPort.Image = CType(resources.GetObject("Btn_AddPort.Image"), System.Drawing.Image)
        Me.Btn_AddPort.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Btn_AddPort.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Btn_AddPort.Name = "Btn_AddPort"
        Me.Btn_AddPort.Padding = New System.Windows.Forms.Padding(1)
        Me.Btn_AddPort.Size = New System.Drawing.Size(34, 43)
        Me.Btn_AddPort.Text = "Add"
        Me.Btn_AddPort.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.Btn_AddPort.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.Btn_AddPort.ToolTipText = "Add a port from drawing " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "into the Library."
        '
        'TabSubstem
        '
        Me.TabSubstem.AccessibleName = "TabSubstem"
        Me.TabSubstem.BackColor = System.Drawing.Color.Transparent
        Me.TabSubstem.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabSubstem.Controls.Add(Me.SplitContainerSubSystemMain)
        Me.TabSubstem.ImageIndex = 1
        Me.TabSubstem.Location = New System.Drawing.Point(4, 25)
        Me.TabSubstem.Margin = New System.Windows.Forms.Padding(2)
        Me.TabSubstem.Name = "TabSubstem"
        Me.TabSubstem.Padding = New System.Windows.Forms.Padding(2)
        Me.TabSubstem.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TabSubstem.Size = New System.Drawing.Size(348, 516)
        Me.TabSubstem.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.TabSubstem, "Subsytem library")
        Me.TabSubstem.ToolTipText = "Subsytem library"
        Me.TabSubstem.UseVisualStyleBackColor = True
        '
        'SplitContainerSubSystemMain
        '
        Me.SplitContainerSubSystemMain.AccessibleName = "SplitContainerSubSystemMain"
        Me.SplitContainerSubSystemMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerSubSystemMain.IsSplitterFixed = True
        Me.SplitContainerSubSystemMain.Location = New System.Drawing.Point(2, 2)
        Me.SplitContainerSubSystemMain.Name = "SplitContainerSubSystemMain"
        Me.SplitContainerSubSystemMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainerSubSystemMain.Panel1
        '
        Me.SplitContainerSubSystemMain.Panel1.Controls.Add(Me.Panel10)
        Me.SplitContainerSubSystemMain.Panel1Collapsed = True
        '
        'SplitContainerSubSystemMain.Panel2
        '
        Me.SplitContainerSubSystemMain.Panel2.Controls.Add(Me.Panel19)
        Me.SplitContainerSubSystemMain.Size = New System.Drawing.Size(344, 512)
        Me.SplitContainerSubSystemMain.SplitterDistance = 60
        Me.SplitContainerSubSystemMain.TabIndex = 24
        '
        'Panel10
        '
        Me.Panel10.AccessibleName = "Panel10"
        Me.Panel10.Controls.Add(Me.PanelSubSystemSearch)
        Me.Panel10.Controls.Add(Me.PanelAdvControlSubSystem)
        Me.Panel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel10.Location = New System.Drawing.Point(0, 0)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(150, 60)
        Me.Panel10.TabIndex = 22
    End Sub
End Class
