Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Resources

Partial Class ListsCtl
    Inherits System.Windows.Forms.UserControl
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart2()
        Dim DataGridViewCellStyle29 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle30 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle31 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle32 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle33 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle34 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle35 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle36 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        rBtnHoseConnectorAscending.Location = New System.Drawing.Point(6, 24)
        rBtnHoseConnectorAscending.Name = "rBtnHoseConnectorAscending"
        rBtnHoseConnectorAscending.Size = New System.Drawing.Size(32, 32)
        rBtnHoseConnectorAscending.TabIndex = 145
        rBtnHoseConnectorAscending.UseVisualStyleBackColor = True
        '
        'rbtnHoseConnectorDescending
        '
        rbtnHoseConnectorDescending.AccessibleName = "rbtnHoseConnectorDescending"
        rbtnHoseConnectorDescending.Appearance = System.Windows.Forms.Appearance.Button
        rbtnHoseConnectorDescending.Image = CType(My.Resources.Resources.Direction2, System.Drawing.Image)
        rbtnHoseConnectorDescending.Location = New System.Drawing.Point(43, 24)
        rbtnHoseConnectorDescending.Name = "rbtnHoseConnectorDescending"
        rbtnHoseConnectorDescending.Size = New System.Drawing.Size(32, 32)
        rbtnHoseConnectorDescending.TabIndex = 144
        rbtnHoseConnectorDescending.UseVisualStyleBackColor = True
        '
        'GrpLineHoseConnectorDirection
        '
        GrpLineHoseConnectorDirection.AccessibleName = "GrpLineHoseConnectorDirection"
        GrpLineHoseConnectorDirection.Caption = "Direction"
        GrpLineHoseConnectorDirection.LineColor = System.Drawing.Color.DarkGray
        GrpLineHoseConnectorDirection.Location = New System.Drawing.Point(4, 3)
        GrpLineHoseConnectorDirection.Margin = New System.Windows.Forms.Padding(0)
        GrpLineHoseConnectorDirection.Name = "GrpLineHoseConnectorDirection"
        GrpLineHoseConnectorDirection.Size = New System.Drawing.Size(202, 19)
        GrpLineHoseConnectorDirection.TabIndex = 143
        GrpLineHoseConnectorDirection.TabStop = False
        GrpLineHoseConnectorDirection.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'rBtnHoseConnectorPropertyUnit
        '
        rBtnHoseConnectorPropertyUnit.AccessibleName = "rBtnHoseConnectorPropertyUnit"
        rBtnHoseConnectorPropertyUnit.AutoSize = True
        rBtnHoseConnectorPropertyUnit.Location = New System.Drawing.Point(10, 259)
        rBtnHoseConnectorPropertyUnit.Name = "rBtnHoseConnectorPropertyUnit"
        rBtnHoseConnectorPropertyUnit.Size = New System.Drawing.Size(151, 17)
        rBtnHoseConnectorPropertyUnit.TabIndex = 140
        rBtnHoseConnectorPropertyUnit.Text = "Display with property value"
        rBtnHoseConnectorPropertyUnit.UseVisualStyleBackColor = True
        '
        'rBtnHoseConnectorHeaderUnit
        '
        rBtnHoseConnectorHeaderUnit.AccessibleName = "rBtnHoseConnectorHeaderUnit"
        rBtnHoseConnectorHeaderUnit.AutoSize = True
        rBtnHoseConnectorHeaderUnit.Location = New System.Drawing.Point(10, 239)
        rBtnHoseConnectorHeaderUnit.Name = "rBtnHoseConnectorHeaderUnit"
        rBtnHoseConnectorHeaderUnit.Size = New System.Drawing.Size(154, 17)
        rBtnHoseConnectorHeaderUnit.TabIndex = 139
        rBtnHoseConnectorHeaderUnit.Text = "Display with column header"
        rBtnHoseConnectorHeaderUnit.UseVisualStyleBackColor = True
        '
        'HoseConnectorDataGridColumnView
        '
        HoseConnectorDataGridColumnView.AccessibleName = "HoseConnectorDataGridColumnView"
        HoseConnectorDataGridColumnView.AllowUserToAddRows = False
        HoseConnectorDataGridColumnView.AllowUserToDeleteRows = False
        HoseConnectorDataGridColumnView.AllowUserToResizeRows = False
        DataGridViewCellStyle29.BackColor = System.Drawing.Color.WhiteSmoke
        HoseConnectorDataGridColumnView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle29
        HoseConnectorDataGridColumnView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        HoseConnectorDataGridColumnView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        HoseConnectorDataGridColumnView.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle30.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle30.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle30.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle30.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle30.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle30.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle30.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        HoseConnectorDataGridColumnView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle30
        HoseConnectorDataGridColumnView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        HoseConnectorDataGridColumnView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {DataGridViewTextBoxColumn25, DataGridViewTextBoxColumn26, DataGridViewTextBoxColumn27, DataGridViewTextBoxColumn28})
        HoseConnectorDataGridColumnView.Cursor = System.Windows.Forms.Cursors.Default
        DataGridViewCellStyle31.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle31.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle31.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle31.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle31.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle31.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle31.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        HoseConnectorDataGridColumnView.DefaultCellStyle = DataGridViewCellStyle31
        HoseConnectorDataGridColumnView.Location = New System.Drawing.Point(10, 19)
        HoseConnectorDataGridColumnView.Name = "HoseConnectorDataGridColumnView"
        DataGridViewCellStyle32.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle32.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle32.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle32.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle32.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle32.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle32.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        HoseConnectorDataGridColumnView.RowHeadersDefaultCellStyle = DataGridViewCellStyle32
        HoseConnectorDataGridColumnView.RowHeadersVisible = False
        HoseConnectorDataGridColumnView.RowHeadersWidth = 20
        HoseConnectorDataGridColumnView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        HoseConnectorDataGridColumnView.Size = New System.Drawing.Size(415, 178)
        HoseConnectorDataGridColumnView.TabIndex = 138
        HoseConnectorDataGridColumnView.TabStop = False
        '
        'DataGridViewTextBoxColumn25
        '
        DataGridViewCellStyle33.BackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewTextBoxColumn25.DefaultCellStyle = DataGridViewCellStyle33
        DataGridViewTextBoxColumn25.FillWeight = 99.49239!
        DataGridViewTextBoxColumn25.HeaderText = "Property Name"
        DataGridViewTextBoxColumn25.MinimumWidth = 85
        DataGridViewTextBoxColumn25.Name = "DataGridViewTextBoxColumn25"
        DataGridViewTextBoxColumn25.ReadOnly = True
        DataGridViewTextBoxColumn25.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        DataGridViewTextBoxColumn25.Visible = False
        '
        'DataGridViewTextBoxColumn26
        '
        DataGridViewTextBoxColumn26.FillWeight = 99.49239!
        DataGridViewTextBoxColumn26.HeaderText = "Property Name"
        DataGridViewTextBoxColumn26.MinimumWidth = 85
        DataGridViewTextBoxColumn26.Name = "DataGridViewTextBoxColumn26"
        DataGridViewTextBoxColumn26.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn27
        '
        DataGridViewTextBoxColumn27.FillWeight = 99.49239!
        DataGridViewTextBoxColumn27.HeaderText = "Alignment"
        DataGridViewTextBoxColumn27.MinimumWidth = 40
        DataGridViewTextBoxColumn27.Name = "DataGridViewTextBoxColumn27"
        DataGridViewTextBoxColumn27.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        DataGridViewTextBoxColumn27.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn28
        '
        DataGridViewTextBoxColumn28.FillWeight = 101.5228!
        DataGridViewTextBoxColumn28.HeaderText = "Width"
        DataGridViewTextBoxColumn28.MinimumWidth = 40
        DataGridViewTextBoxColumn28.Name = "DataGridViewTextBoxColumn28"
        DataGridViewTextBoxColumn28.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'HoseConnectorChkUpperCase
        '
        HoseConnectorChkUpperCase.AccessibleName = "HoseConnectorChkUpperCase"
        HoseConnectorChkUpperCase.AutoSize = True
        HoseConnectorChkUpperCase.Location = New System.Drawing.Point(10, 329)
        HoseConnectorChkUpperCase.Name = "HoseConnectorChkUpperCase"
        HoseConnectorChkUpperCase.Size = New System.Drawing.Size(130, 17)
        HoseConnectorChkUpperCase.TabIndex = 128
        HoseConnectorChkUpperCase.Text = "Display in Upper Case"
        HoseConnectorChkUpperCase.UseVisualStyleBackColor = True
        '
        'GrpLineHoseConnectorText
        '
        GrpLineHoseConnectorText.AccessibleName = "GrpLineHoseConnectorText"
        GrpLineHoseConnectorText.Caption = "Text"
        GrpLineHoseConnectorText.LineColor = System.Drawing.Color.DarkGray
        GrpLineHoseConnectorText.Location = New System.Drawing.Point(8, 309)
        GrpLineHoseConnectorText.Margin = New System.Windows.Forms.Padding(0)
        GrpLineHoseConnectorText.Name = "GrpLineHoseConnectorText"
        GrpLineHoseConnectorText.Size = New System.Drawing.Size(211, 19)
        GrpLineHoseConnectorText.TabIndex = 127
        GrpLineHoseConnectorText.TabStop = False
        GrpLineHoseConnectorText.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'HoseConnectorTextSize
        '
        HoseConnectorTextSize.AccessibleName = "HoseConnectorTextSize"
        HoseConnectorTextSize.DecimalPlaces = 2
        HoseConnectorTextSize.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        HoseConnectorTextSize.InterceptArrowKeys = False
        HoseConnectorTextSize.Location = New System.Drawing.Point(70, 354)
        HoseConnectorTextSize.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        HoseConnectorTextSize.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        HoseConnectorTextSize.Name = "HoseConnectorTextSize"
        HoseConnectorTextSize.Size = New System.Drawing.Size(64, 20)
        HoseConnectorTextSize.TabIndex = 124
        HoseConnectorTextSize.Value = New Decimal(New Integer() {13, 0, 0, 131072})
        '
        'LblHoseConnectorSize
        '
        LblHoseConnectorSize.AccessibleName = "LblHoseConnectorSize"
        LblHoseConnectorSize.AutoSize = True
        LblHoseConnectorSize.BackColor = System.Drawing.Color.Transparent
        LblHoseConnectorSize.Cursor = System.Windows.Forms.Cursors.Default
        LblHoseConnectorSize.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        LblHoseConnectorSize.ForeColor = System.Drawing.SystemColors.ControlText
        LblHoseConnectorSize.Location = New System.Drawing.Point(7, 356)
        LblHoseConnectorSize.Name = "LblHoseConnectorSize"
        LblHoseConnectorSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        LblHoseConnectorSize.Size = New System.Drawing.Size(27, 13)
        LblHoseConnectorSize.TabIndex = 125
        LblHoseConnectorSize.Text = "Size"
        LblHoseConnectorSize.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblHoseConnectorUnit
        '
        LblHoseConnectorUnit.AccessibleName = "LblHoseConnectorInch"
        LblHoseConnectorUnit.AutoSize = True
        LblHoseConnectorUnit.BackColor = System.Drawing.Color.Transparent
        LblHoseConnectorUnit.Cursor = System.Windows.Forms.Cursors.Default
        LblHoseConnectorUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        LblHoseConnectorUnit.ForeColor = System.Drawing.SystemColors.ControlText
        LblHoseConnectorUnit.Location = New System.Drawing.Point(136, 357)
        LblHoseConnectorUnit.Name = "LblHoseConnectorUnit"
        LblHoseConnectorUnit.RightToLeft = System.Windows.Forms.RightToLeft.No
        LblHoseConnectorUnit.Size = New System.Drawing.Size(27, 13)
        LblHoseConnectorUnit.TabIndex = 126
        LblHoseConnectorUnit.Text = "inch"
        '
        'GrpLineHoseConnectorUnits
        '
        GrpLineHoseConnectorUnits.AccessibleName = "GrpLineHoseConnectorUnits"
        GrpLineHoseConnectorUnits.Caption = "Unit"
        GrpLineHoseConnectorUnits.LineColor = System.Drawing.Color.DarkGray
        GrpLineHoseConnectorUnits.Location = New System.Drawing.Point(7, 222)
        GrpLineHoseConnectorUnits.Margin = New System.Windows.Forms.Padding(0)
        GrpLineHoseConnectorUnits.Name = "GrpLineHoseConnectorUnits"
        GrpLineHoseConnectorUnits.Size = New System.Drawing.Size(212, 19)
        GrpLineHoseConnectorUnits.TabIndex = 45
        GrpLineHoseConnectorUnits.TabStop = False
        GrpLineHoseConnectorUnits.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'HoseConnectorPanel
        '
        HoseConnectorPanel.AccessibleName = "HoseConnectorPanel"
        HoseConnectorPanel.Controls.Add(HoseConnectorMoveUpBtn)
        HoseConnectorPanel.Controls.Add(HoseConnectorMoveDownBtn)
        HoseConnectorPanel.Controls.Add(HoseConnectorAddNewBtn)
        HoseConnectorPanel.Controls.Add(HoseConnectorDeleteColumnBtn)
        HoseConnectorPanel.Location = New System.Drawing.Point(427, 19)
        HoseConnectorPanel.Name = "HoseConnectorPanel"
        HoseConnectorPanel.Size = New System.Drawing.Size(32, 177)
        HoseConnectorPanel.TabIndex = 24
        '
        'HoseConnectorMoveUpBtn
        '
        HoseConnectorMoveUpBtn.AccessibleName = "HoseConnectorMoveUpBtn"
        HoseConnectorMoveUpBtn.Image = CType(My.Resources.Resources.Up_15_10, System.Drawing.Image)
        HoseConnectorMoveUpBtn.Location = New System.Drawing.Point(4, 91)
        HoseConnectorMoveUpBtn.Name = "HoseConnectorMoveUpBtn"
        HoseConnectorMoveUpBtn.Size = New System.Drawing.Size(25, 25)
        HoseConnectorMoveUpBtn.TabIndex = 1
        HoseConnectorMoveUpBtn.UseVisualStyleBackColor = True
        '
        'HoseConnectorMoveDownBtn
        '
        HoseConnectorMoveDownBtn.AccessibleName = "HoseConnectorMoveDownBtn"
        HoseConnectorMoveDownBtn.Image = CType(My.Resources.Resources.Down_15_10, System.Drawing.Image)
        HoseConnectorMoveDownBtn.Location = New System.Drawing.Point(4, 121)
        HoseConnectorMoveDownBtn.Name = "HoseConnectorMoveDownBtn"
        HoseConnectorMoveDownBtn.Size = New System.Drawing.Size(25, 25)
        HoseConnectorMoveDownBtn.TabIndex = 2
        HoseConnectorMoveDownBtn.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        HoseConnectorMoveDownBtn.UseVisualStyleBackColor = True
        '
        'HoseConnectorAddNewBtn
        '
        HoseConnectorAddNewBtn.AccessibleName = "HoseConnectorAddNewBtn"
        HoseConnectorAddNewBtn.BackColor = System.Drawing.Color.Transparent
        HoseConnectorAddNewBtn.Image = CType(My.Resources.Resources.New_copy, System.Drawing.Image)
        HoseConnectorAddNewBtn.Location = New System.Drawing.Point(4, 31)
        HoseConnectorAddNewBtn.Name = "HoseConnectorAddNewBtn"
        HoseConnectorAddNewBtn.Size = New System.Drawing.Size(25, 25)
        HoseConnectorAddNewBtn.TabIndex = 0
        HoseConnectorAddNewBtn.UseVisualStyleBackColor = False
        '
        'HoseConnectorDeleteColumnBtn
        '
        HoseConnectorDeleteColumnBtn.AccessibleName = "HoseConnectorDeleteColumnBtn"
        HoseConnectorDeleteColumnBtn.BackColor = System.Drawing.Color.Transparent
        HoseConnectorDeleteColumnBtn.Image = CType(My.Resources.Resources.DeleteSmall, System.Drawing.Image)
        HoseConnectorDeleteColumnBtn.Location = New System.Drawing.Point(4, 61)
        HoseConnectorDeleteColumnBtn.Name = "HoseConnectorDeleteColumnBtn"
        HoseConnectorDeleteColumnBtn.Size = New System.Drawing.Size(25, 25)
        HoseConnectorDeleteColumnBtn.TabIndex = 0
        HoseConnectorDeleteColumnBtn.UseVisualStyleBackColor = False
        '
        'Pipe_TubeListGroup
        '
        Pipe_TubeListGroup.AccessibleName = "Pipe_TubeListGroup"
        Pipe_TubeListGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Pipe_TubeListGroup.Controls.Add(GrpLinePipe_TubeHeading)
        Pipe_TubeListGroup.Controls.Add(Panel13)
        Pipe_TubeListGroup.Controls.Add(Pipe_TubePanel1)
        Pipe_TubeListGroup.Controls.Add(HeadingCtlPipe_Tube)
        Pipe_TubeListGroup.Controls.Add(rBtnPipe_TubePropertyUnit)
        Pipe_TubeListGroup.Controls.Add(rBtnPipe_TubeHeaderUnit)
        Pipe_TubeListGroup.Controls.Add(Pipe_TubeDataGridColumnView)
        Pipe_TubeListGroup.Controls.Add(Pipe_TubeChkUpperCase)
        Pipe_TubeListGroup.Controls.Add(GrpLinePipe_TubeText)
        Pipe_TubeListGroup.Controls.Add(Pipe_TubeTextSize)
        Pipe_TubeListGroup.Controls.Add(LblPipe_TubeSize)
        Pipe_TubeListGroup.Controls.Add(LblPipe_TubeUnit)
        Pipe_TubeListGroup.Controls.Add(GrpLinePipe_TubeUnit)
        Pipe_TubeListGroup.Controls.Add(Pipe_TubePanel)
        Pipe_TubeListGroup.Location = New System.Drawing.Point(45, 618)
        Pipe_TubeListGroup.Margin = New System.Windows.Forms.Padding(0)
        Pipe_TubeListGroup.Name = "Pipe_TubeListGroup"
        Pipe_TubeListGroup.Padding = New System.Windows.Forms.Padding(0)
        Pipe_TubeListGroup.Size = New System.Drawing.Size(458, 455)
        Pipe_TubeListGroup.TabIndex = 153
        Pipe_TubeListGroup.TabStop = False
        Pipe_TubeListGroup.Text = "Pipe && Tube"
        '
        'GrpLinePipe_TubeHeading
        '
        GrpLinePipe_TubeHeading.AccessibleName = "GrpLinePipe_TubeHeading"
        GrpLinePipe_TubeHeading.Caption = "Heading"
        GrpLinePipe_TubeHeading.LineColor = System.Drawing.Color.DarkGray
        GrpLinePipe_TubeHeading.Location = New System.Drawing.Point(253, 222)
        GrpLinePipe_TubeHeading.Margin = New System.Windows.Forms.Padding(0)
        GrpLinePipe_TubeHeading.Name = "GrpLinePipe_TubeHeading"
        GrpLinePipe_TubeHeading.Size = New System.Drawing.Size(202, 19)
        GrpLinePipe_TubeHeading.TabIndex = 135
        GrpLinePipe_TubeHeading.TabStop = False
        GrpLinePipe_TubeHeading.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Panel13
        '
        Panel13.AccessibleName = "Panel2"
        Panel13.Controls.Add(Pipe_RbtnNoHeader)
        Panel13.Controls.Add(Pipe_RbtnHeaderDown)
        Panel13.Controls.Add(Pipe_RbtnHeaderUp)
        Panel13.Location = New System.Drawing.Point(250, 237)
        Panel13.Margin = New System.Windows.Forms.Padding(0)
        Panel13.Name = "Panel13"
        Panel13.Size = New System.Drawing.Size(160, 60)
        Panel13.TabIndex = 144
        '
        'Pipe_RbtnNoHeader
        '
        Pipe_RbtnNoHeader.AccessibleName = "Pipe_RbtnNoHeader"
        Pipe_RbtnNoHeader.Appearance = System.Windows.Forms.Appearance.Button
        Pipe_RbtnNoHeader.BackgroundImage = CType(My.Resources.Resources.NoHeader, System.Drawing.Image)
        Pipe_RbtnNoHeader.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Pipe_RbtnNoHeader.FlatAppearance.BorderSize = 0
        Pipe_RbtnNoHeader.Location = New System.Drawing.Point(79, 4)
        Pipe_RbtnNoHeader.Margin = New System.Windows.Forms.Padding(0)
        Pipe_RbtnNoHeader.Name = "Pipe_RbtnNoHeader"
        Pipe_RbtnNoHeader.Size = New System.Drawing.Size(32, 32)
        Pipe_RbtnNoHeader.TabIndex = 5
        Pipe_RbtnNoHeader.TabStop = True
        Pipe_RbtnNoHeader.UseVisualStyleBackColor = True
        '
        'Pipe_RbtnHeaderDown
        '
        Pipe_RbtnHeaderDown.AccessibleName = "Pipe_RbtnHeaderDown"
        Pipe_RbtnHeaderDown.Appearance = System.Windows.Forms.Appearance.Button
        Pipe_RbtnHeaderDown.BackgroundImage = CType(My.Resources.Resources.HeaderDown, System.Drawing.Image)
        Pipe_RbtnHeaderDown.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Pipe_RbtnHeaderDown.FlatAppearance.BorderSize = 0
        Pipe_RbtnHeaderDown.Location = New System.Drawing.Point(42, 4)
        Pipe_RbtnHeaderDown.Margin = New System.Windows.Forms.Padding(0)
        Pipe_RbtnHeaderDown.Name = "Pipe_RbtnHeaderDown"
        Pipe_RbtnHeaderDown.Size = New System.Drawing.Size(32, 32)
        Pipe_RbtnHeaderDown.TabIndex = 4
        Pipe_RbtnHeaderDown.TabStop = True
        Pipe_RbtnHeaderDown.UseVisualStyleBackColor = True
        '
        'Pipe_RbtnHeaderUp
        '
        Pipe_RbtnHeaderUp.AccessibleName = "Pipe_RbtnHeaderUp"
        Pipe_RbtnHeaderUp.Appearance = System.Windows.Forms.Appearance.Button
        Pipe_RbtnHeaderUp.BackgroundImage = CType(My.Resources.Resources.HeaderUp, System.Drawing.Image)
        Pipe_RbtnHeaderUp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Pipe_RbtnHeaderUp.FlatAppearance.BorderSize = 0
        Pipe_RbtnHeaderUp.Location = New System.Drawing.Point(5, 4)
        Pipe_RbtnHeaderUp.Margin = New System.Windows.Forms.Padding(0)
        Pipe_RbtnHeaderUp.Name = "Pipe_RbtnHeaderUp"
        Pipe_RbtnHeaderUp.Size = New System.Drawing.Size(32, 32)
        Pipe_RbtnHeaderUp.TabIndex = 3
        Pipe_RbtnHeaderUp.TabStop = True
        Pipe_RbtnHeaderUp.UseVisualStyleBackColor = True
        '
        'Pipe_TubePanel1
        '
        Pipe_TubePanel1.AccessibleName = "Pipe_TubePanel1"
        Pipe_TubePanel1.Controls.Add(rBtnPipe_TubeAscending)
        Pipe_TubePanel1.Controls.Add(rbtnPipe_TubeDescending)
        Pipe_TubePanel1.Controls.Add(GrpLinePipe_TubeDirection)
        Pipe_TubePanel1.Location = New System.Drawing.Point(249, 306)
        Pipe_TubePanel1.Name = "Pipe_TubePanel1"
        Pipe_TubePanel1.Size = New System.Drawing.Size(209, 71)
        Pipe_TubePanel1.TabIndex = 141
        '
        'rBtnPipe_TubeAscending
        '
        rBtnPipe_TubeAscending.AccessibleName = "rBtnPipe_TubeAscending"
        rBtnPipe_TubeAscending.Appearance = System.Windows.Forms.Appearance.Button
        rBtnPipe_TubeAscending.Image = CType(My.Resources.Resources.Direction1, System.Drawing.Image)
        rBtnPipe_TubeAscending.Location = New System.Drawing.Point(6, 24)
        rBtnPipe_TubeAscending.Name = "rBtnPipe_TubeAscending"
        rBtnPipe_TubeAscending.Size = New System.Drawing.Size(32, 32)
        rBtnPipe_TubeAscending.TabIndex = 145
        rBtnPipe_TubeAscending.UseVisualStyleBackColor = True
        '
        'rbtnPipe_TubeDescending
        '
        rbtnPipe_TubeDescending.AccessibleName = "rbtnPipe_TubeDescending"
        rbtnPipe_TubeDescending.Appearance = System.Windows.Forms.Appearance.Button
        rbtnPipe_TubeDescending.Image = CType(My.Resources.Resources.Direction2, System.Drawing.Image)
        rbtnPipe_TubeDescending.Location = New System.Drawing.Point(43, 24)
        rbtnPipe_TubeDescending.Name = "rbtnPipe_TubeDescending"
        rbtnPipe_TubeDescending.Size = New System.Drawing.Size(32, 32)
        rbtnPipe_TubeDescending.TabIndex = 144
        rbtnPipe_TubeDescending.UseVisualStyleBackColor = True
        '
        'GrpLinePipe_TubeDirection
        '
        GrpLinePipe_TubeDirection.AccessibleName = "GrpLinePipe_TubeDirection"
        GrpLinePipe_TubeDirection.Caption = "Direction"
        GrpLinePipe_TubeDirection.LineColor = System.Drawing.Color.DarkGray
        GrpLinePipe_TubeDirection.Location = New System.Drawing.Point(4, 3)
        GrpLinePipe_TubeDirection.Margin = New System.Windows.Forms.Padding(0)
        GrpLinePipe_TubeDirection.Name = "GrpLinePipe_TubeDirection"
        GrpLinePipe_TubeDirection.Size = New System.Drawing.Size(202, 19)
        GrpLinePipe_TubeDirection.TabIndex = 143
        GrpLinePipe_TubeDirection.TabStop = False
        GrpLinePipe_TubeDirection.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'HeadingCtlPipe_Tube
        '
        HeadingCtlPipe_Tube.AccessibleName = "HeadingCtlPipe_Tube"
        HeadingCtlPipe_Tube.AutoSize = True
        HeadingCtlPipe_Tube.BackColor = System.Drawing.Color.Transparent
        HeadingCtlPipe_Tube.Location = New System.Drawing.Point(193, 258)
        HeadingCtlPipe_Tube.Margin = New System.Windows.Forms.Padding(4)
        HeadingCtlPipe_Tube.MaximumSize = New System.Drawing.Size(54, 183)
        HeadingCtlPipe_Tube.MinimumSize = New System.Drawing.Size(54, 48)
        HeadingCtlPipe_Tube.Name = "HeadingCtlPipe_Tube"
        HeadingCtlPipe_Tube.Size = New System.Drawing.Size(54, 48)
        HeadingCtlPipe_Tube.TabIndex = 142
        HeadingCtlPipe_Tube.Visible = False
        '
        'rBtnPipe_TubePropertyUnit
        '
        rBtnPipe_TubePropertyUnit.AccessibleName = "rBtnPipe_TubePropertyUnit"
        rBtnPipe_TubePropertyUnit.AutoSize = True
        rBtnPipe_TubePropertyUnit.Location = New System.Drawing.Point(10, 259)
        rBtnPipe_TubePropertyUnit.Name = "rBtnPipe_TubePropertyUnit"
        rBtnPipe_TubePropertyUnit.Size = New System.Drawing.Size(151, 17)
        rBtnPipe_TubePropertyUnit.TabIndex = 140
        rBtnPipe_TubePropertyUnit.Text = "Display with property value"
        rBtnPipe_TubePropertyUnit.UseVisualStyleBackColor = True
        '
        'rBtnPipe_TubeHeaderUnit
        '
        rBtnPipe_TubeHeaderUnit.AccessibleName = "rBtnPipe_TubeHeaderUnit"
        rBtnPipe_TubeHeaderUnit.AutoSize = True
        rBtnPipe_TubeHeaderUnit.Location = New System.Drawing.Point(10, 239)
        rBtnPipe_TubeHeaderUnit.Name = "rBtnPipe_TubeHeaderUnit"
        rBtnPipe_TubeHeaderUnit.Size = New System.Drawing.Size(154, 17)
        rBtnPipe_TubeHeaderUnit.TabIndex = 139
        rBtnPipe_TubeHeaderUnit.Text = "Display with column header"
        rBtnPipe_TubeHeaderUnit.UseVisualStyleBackColor = True
        '
        'Pipe_TubeDataGridColumnView
        '
        Pipe_TubeDataGridColumnView.AccessibleName = "Pipe_TubeDataGridColumnView"
        Pipe_TubeDataGridColumnView.AllowUserToAddRows = False
        Pipe_TubeDataGridColumnView.AllowUserToDeleteRows = False
        Pipe_TubeDataGridColumnView.AllowUserToResizeRows = False
        DataGridViewCellStyle34.BackColor = System.Drawing.Color.WhiteSmoke
        Pipe_TubeDataGridColumnView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle34
        Pipe_TubeDataGridColumnView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Pipe_TubeDataGridColumnView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Pipe_TubeDataGridColumnView.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle35.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle35.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle35.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle35.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle35.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle35.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle35.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Pipe_TubeDataGridColumnView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle35
        Pipe_TubeDataGridColumnView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Pipe_TubeDataGridColumnView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {DataGridViewTextBoxColumn3, DataGridViewTextBoxColumn7, DataGridViewTextBoxColumn8, DataGridViewTextBoxColumn9})
        Pipe_TubeDataGridColumnView.Cursor = System.Windows.Forms.Cursors.Default
        DataGridViewCellStyle36.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle36.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle36.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle36.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle36.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle36.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle36.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Pipe_TubeDataGridColumnView.DefaultCellStyle = DataGridViewCellStyle36
        Pipe_TubeDataGridColumnView.Location = New System.Drawing.Point(10, 19)
        Pipe_TubeDataGridColumnView.Name = "Pipe_TubeDataGridColumnView"
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Pipe_TubeDataGridColumnView.RowHeadersDefaultCellStyle = DataGridViewCellStyle13
        Pipe_TubeDataGridColumnView.RowHeadersVisible = False
        Pipe_TubeDataGridColumnView.RowHeadersWidth = 20
        Pipe_TubeDataGridColumnView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Pipe_TubeDataGridColumnView.Size = New System.Drawing.Size(415, 178)
        Pipe_TubeDataGridColumnView.TabIndex = 138
        Pipe_TubeDataGridColumnView.TabStop = False
        '
        'DataGridViewTextBoxColumn3
        '
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewTextBoxColumn3.DefaultCellStyle = DataGridViewCellStyle14
        DataGridViewTextBoxColumn3.FillWeight = 99.49239!
        DataGridViewTextBoxColumn3.HeaderText = "Property Name"
        DataGridViewTextBoxColumn3.MinimumWidth = 85
        DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        DataGridViewTextBoxColumn3.ReadOnly = True
        DataGridViewTextBoxColumn3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        DataGridViewTextBoxColumn3.Visible = False
        '
        'DataGridViewTextBoxColumn7
        '
        DataGridViewTextBoxColumn7.FillWeight = 99.49239!
        DataGridViewTextBoxColumn7.HeaderText = "Property Name"
        DataGridViewTextBoxColumn7.MinimumWidth = 85
        DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        DataGridViewTextBoxColumn7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn8
        '
        DataGridViewTextBoxColumn8.FillWeight = 99.49239!
        DataGridViewTextBoxColumn8.HeaderText = "Alignment"
        DataGridViewTextBoxColumn8.MinimumWidth = 40
        DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        DataGridViewTextBoxColumn8.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        DataGridViewTextBoxColumn8.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn9
        '
        DataGridViewTextBoxColumn9.FillWeight = 101.5228!
        DataGridViewTextBoxColumn9.HeaderText = "Width"
        DataGridViewTextBoxColumn9.MinimumWidth = 40
        DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        DataGridViewTextBoxColumn9.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Pipe_TubeChkUpperCase
        '
        Pipe_TubeChkUpperCase.AccessibleName = "Pipe_TubeChkUpperCase"
        Pipe_TubeChkUpperCase.AutoSize = True
        Pipe_TubeChkUpperCase.Location = New System.Drawing.Point(10, 329)
        Pipe_TubeChkUpperCase.Name = "Pipe_TubeChkUpperCase"
        Pipe_TubeChkUpperCase.Size = New System.Drawing.Size(130, 17)
        Pipe_TubeChkUpperCase.TabIndex = 128
        Pipe_TubeChkUpperCase.Text = "Display in Upper Case"
        Pipe_TubeChkUpperCase.UseVisualStyleBackColor = True
        '
        'GrpLinePipe_TubeText
        '
        GrpLinePipe_TubeText.AccessibleName = "GrpLinePipe_TubeText"
        GrpLinePipe_TubeText.Caption = "Text"
        GrpLinePipe_TubeText.LineColor = System.Drawing.Color.DarkGray
        GrpLinePipe_TubeText.Location = New System.Drawing.Point(8, 309)
        GrpLinePipe_TubeText.Margin = New System.Windows.Forms.Padding(0)
        GrpLinePipe_TubeText.Name = "GrpLinePipe_TubeText"
        GrpLinePipe_TubeText.Size = New System.Drawing.Size(211, 19)
        GrpLinePipe_TubeText.TabIndex = 127
        GrpLinePipe_TubeText.TabStop = False
        GrpLinePipe_TubeText.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Pipe_TubeTextSize
        '
        Pipe_TubeTextSize.AccessibleName = "Pipe_TubeTextSize"
        Pipe_TubeTextSize.DecimalPlaces = 2
        Pipe_TubeTextSize.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Pipe_TubeTextSize.InterceptArrowKeys = False
        Pipe_TubeTextSize.Location = New System.Drawing.Point(70, 354)
        Pipe_TubeTextSize.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Pipe_TubeTextSize.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Pipe_TubeTextSize.Name = "Pipe_TubeTextSize"
        Pipe_TubeTextSize.Size = New System.Drawing.Size(64, 20)
        Pipe_TubeTextSize.TabIndex = 124
        Pipe_TubeTextSize.Value = New Decimal(New Integer() {13, 0, 0, 131072})
        '
        'LblPipe_TubeSize
        '
        LblPipe_TubeSize.AccessibleName = "LblPipe_TubeSize"
        LblPipe_TubeSize.AutoSize = True
        LblPipe_TubeSize.BackColor = System.Drawing.Color.Transparent
        LblPipe_TubeSize.Cursor = System.Windows.Forms.Cursors.Default
        LblPipe_TubeSize.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        LblPipe_TubeSize.ForeColor = System.Drawing.SystemColors.ControlText
        LblPipe_TubeSize.Location = New System.Drawing.Point(7, 356)
        LblPipe_TubeSize.Name = "LblPipe_TubeSize"
        LblPipe_TubeSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        LblPipe_TubeSize.Size = New System.Drawing.Size(27, 13)
        LblPipe_TubeSize.TabIndex = 125
        LblPipe_TubeSize.Text = "Size"
        LblPipe_TubeSize.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblPipe_TubeUnit
        '
        LblPipe_TubeUnit.AccessibleName = "LblPipe_TubeUnit"
        LblPipe_TubeUnit.AutoSize = True
        LblPipe_TubeUnit.BackColor = System.Drawing.Color.Transparent
        LblPipe_TubeUnit.Cursor = System.Windows.Forms.Cursors.Default
        LblPipe_TubeUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        LblPipe_TubeUnit.ForeColor = System.Drawing.SystemColors.ControlText
        LblPipe_TubeUnit.Location = New System.Drawing.Point(136, 357)
        LblPipe_TubeUnit.Name = "LblPipe_TubeUnit"
        LblPipe_TubeUnit.RightToLeft = System.Windows.Forms.RightToLeft.No
        LblPipe_TubeUnit.Size = New System.Drawing.Size(27, 13)
        LblPipe_TubeUnit.TabIndex = 126
        LblPipe_TubeUnit.Text = "inch"
        '
        'GrpLinePipe_TubeUnit
        '
        GrpLinePipe_TubeUnit.AccessibleName = "GrpLinePipe_TubeUnit"
        GrpLinePipe_TubeUnit.Caption = "Unit"
        GrpLinePipe_TubeUnit.LineColor = System.Drawing.Color.DarkGray
        GrpLinePipe_TubeUnit.Location = New System.Drawing.Point(7, 222)
        GrpLinePipe_TubeUnit.Margin = New System.Windows.Forms.Padding(0)
        GrpLinePipe_TubeUnit.Name = "GrpLinePipe_TubeUnit"
        GrpLinePipe_TubeUnit.Size = New System.Drawing.Size(212, 19)
        GrpLinePipe_TubeUnit.TabIndex = 45
        GrpLinePipe_TubeUnit.TabStop = False
        GrpLinePipe_TubeUnit.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Pipe_TubePanel
        '
        Pipe_TubePanel.AccessibleName = "Pipe_TubePanel"
        Pipe_TubePanel.Controls.Add(Pipe_TubeMoveUpBtn)
        Pipe_TubePanel.Controls.Add(Pipe_TubeMoveDownBtn)
        Pipe_TubePanel.Controls.Add(Pipe_TubeAddNewBtn)
        Pipe_TubePanel.Controls.Add(Pipe_TubeDeleteColumnBtn)
        Pipe_TubePanel.Location = New System.Drawing.Point(427, 19)
        Pipe_TubePanel.Name = "Pipe_TubePanel"
        Pipe_TubePanel.Size = New System.Drawing.Size(32, 177)
        Pipe_TubePanel.TabIndex = 24
        '
        'Pipe_TubeMoveUpBtn
        '
        Pipe_TubeMoveUpBtn.AccessibleName = "Pipe_TubeMoveUpBtn"
        Pipe_TubeMoveUpBtn.Image = CType(My.Resources.Resources.Up_15_10, System.Drawing.Image)
        Pipe_TubeMoveUpBtn.Location = New System.Drawing.Point(4, 91)
        Pipe_TubeMoveUpBtn.Name = "Pipe_TubeMoveUpBtn"
        Pipe_TubeMoveUpBtn.Size = New System.Drawing.Size(25, 25)
        Pipe_TubeMoveUpBtn.TabIndex = 1
        Pipe_TubeMoveUpBtn.UseVisualStyleBackColor = True
        '
        'Pipe_TubeMoveDownBtn
        '
        Pipe_TubeMoveDownBtn.AccessibleName = "Pipe_TubeMoveDownBtn"
        Pipe_TubeMoveDownBtn.Image = CType(My.Resources.Resources.Down_15_10, System.Drawing.Image)
        Pipe_TubeMoveDownBtn.Location = New System.Drawing.Point(4, 121)
        Pipe_TubeMoveDownBtn.Name = "Pipe_TubeMoveDownBtn"
        Pipe_TubeMoveDownBtn.Size = New System.Drawing.Size(25, 25)
        Pipe_TubeMoveDownBtn.TabIndex = 2
        Pipe_TubeMoveDownBtn.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Pipe_TubeMoveDownBtn.UseVisualStyleBackColor = True
        '
        'Pipe_TubeAddNewBtn
        '
        Pipe_TubeAddNewBtn.AccessibleName = "Pipe_TubeAddNewBtn"
        Pipe_TubeAddNewBtn.BackColor = System.Drawing.Color.Transparent
        Pipe_TubeAddNewBtn.Image = CType(My.Resources.Resources.New_copy, System.Drawing.Image)
        Pipe_TubeAddNewBtn.Location = New System.Drawing.Point(4, 31)
        Pipe_TubeAddNewBtn.Name = "Pipe_TubeAddNewBtn"
        Pipe_TubeAddNewBtn.Size = New System.Drawing.Size(25, 25)
        Pipe_TubeAddNewBtn.TabIndex = 0
        Pipe_TubeAddNewBtn.UseVisualStyleBackColor = False
        '
        'Pipe_TubeDeleteColumnBtn
        '
        Pipe_TubeDeleteColumnBtn.AccessibleName = "Pipe_TubeDeleteColumnBtn"
        Pipe_TubeDeleteColumnBtn.BackColor = System.Drawing.Color.Transparent
        Pipe_TubeDeleteColumnBtn.Image = CType(My.Resources.Resources.DeleteSmall, System.Drawing.Image)
        Pipe_TubeDeleteColumnBtn.Location = New System.Drawing.Point(4, 61)
        Pipe_TubeDeleteColumnBtn.Name = "Pipe_TubeDeleteColumnBtn"
        Pipe_TubeDeleteColumnBtn.Size = New System.Drawing.Size(25, 25)
        Pipe_TubeDeleteColumnBtn.TabIndex = 0
        Pipe_TubeDeleteColumnBtn.UseVisualStyleBackColor = False
        '
        'DesignListGroup
        '
        DesignListGroup.AccessibleName = "DesignListGroup"
        DesignListGroup.Controls.Add(GroupLine37)
        DesignListGroup.Controls.Add(Panel18)
        DesignListGroup.Controls.Add(HeadingCtlDesign)
        DesignListGroup.Controls.Add(Panel10)
        DesignListGroup.Controls.Add(DesignNoteChkUpperCase)
        DesignListGroup.Controls.Add(GroupLine38)
        DesignListGroup.Controls.Add(DesignNoteTextSize)
        DesignListGroup.Controls.Add(Label18)
        DesignListGroup.Controls.Add(LblUnit2)
        DesignListGroup.Controls.Add(DesignListDataGridView)
        DesignListGroup.Controls.Add(Panel7)
        DesignListGroup.Location = New System.Drawing.Point(619, 520)
        DesignListGroup.Margin = New System.Windows.Forms.Padding(0)
        DesignListGroup.Name = "DesignListGroup"
        DesignListGroup.Padding = New System.Windows.Forms.Padding(0)
        DesignListGroup.Size = New System.Drawing.Size(470, 440)
        DesignListGroup.TabIndex = 156
        DesignListGroup.TabStop = False
        DesignListGroup.Text = "Design Note"
        DesignListGroup.Visible = False
        '
        'GroupLine37
        '
        GroupLine37.AccessibleName = "GroupLine37"
        GroupLine37.Caption = "Heading"
        GroupLine37.LineColor = System.Drawing.Color.DarkGray
        GroupLine37.Location = New System.Drawing.Point(253, 222)
        GroupLine37.Margin = New System.Windows.Forms.Padding(0)
        GroupLine37.Name = "GroupLine37"
        GroupLine37.Size = New System.Drawing.Size(202, 19)
        GroupLine37.TabIndex = 129
        GroupLine37.TabStop = False
        GroupLine37.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Panel18
        '
        Panel18.AccessibleName = "Panel2"
        Panel18.Controls.Add(Design_RbtnNoHeader)
        Panel18.Controls.Add(Design_RbtnHeaderDown)
        Panel18.Controls.Add(Design_RbtnHeaderUp)
        Panel18.Location = New System.Drawing.Point(250, 237)
        Panel18.Margin = New System.Windows.Forms.Padding(0)
        Panel18.Name = "Panel18"
        Panel18.Size = New System.Drawing.Size(160, 60)
        Panel18.TabIndex = 144
        '
        'Design_RbtnNoHeader
        '
        Design_RbtnNoHeader.AccessibleName = "Design_RbtnNoHeader"
        Design_RbtnNoHeader.Appearance = System.Windows.Forms.Appearance.Button
        Design_RbtnNoHeader.BackgroundImage = CType(My.Resources.Resources.NoHeader, System.Drawing.Image)
        Design_RbtnNoHeader.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Design_RbtnNoHeader.FlatAppearance.BorderSize = 0
        Design_RbtnNoHeader.Location = New System.Drawing.Point(79, 4)
        Design_RbtnNoHeader.Margin = New System.Windows.Forms.Padding(0)
        Design_RbtnNoHeader.Name = "Design_RbtnNoHeader"
        Design_RbtnNoHeader.Size = New System.Drawing.Size(32, 32)
        Design_RbtnNoHeader.TabIndex = 5
        Design_RbtnNoHeader.TabStop = True
        Design_RbtnNoHeader.UseVisualStyleBackColor = True
        '
        'Design_RbtnHeaderDown
        '
        Design_RbtnHeaderDown.AccessibleName = "Design_RbtnHeaderDown"
        Design_RbtnHeaderDown.Appearance = System.Windows.Forms.Appearance.Button
        Design_RbtnHeaderDown.BackgroundImage = CType(My.Resources.Resources.HeaderDown, System.Drawing.Image)
        Design_RbtnHeaderDown.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Design_RbtnHeaderDown.FlatAppearance.BorderSize = 0
        Design_RbtnHeaderDown.Location = New System.Drawing.Point(42, 4)
        Design_RbtnHeaderDown.Margin = New System.Windows.Forms.Padding(0)
        Design_RbtnHeaderDown.Name = "Design_RbtnHeaderDown"
        Design_RbtnHeaderDown.Size = New System.Drawing.Size(32, 32)
        Design_RbtnHeaderDown.TabIndex = 4
        Design_RbtnHeaderDown.TabStop = True
        Design_RbtnHeaderDown.UseVisualStyleBackColor = True
        '
        'Design_RbtnHeaderUp
        '
        Design_RbtnHeaderUp.AccessibleName = "Design_RbtnHeaderUp"
        Design_RbtnHeaderUp.Appearance = System.Windows.Forms.Appearance.Button
        Design_RbtnHeaderUp.BackgroundImage = CType(My.Resources.Resources.HeaderUp, System.Drawing.Image)
        Design_RbtnHeaderUp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Design_RbtnHeaderUp.FlatAppearance.BorderSize = 0
        Design_RbtnHeaderUp.Location = New System.Drawing.Point(5, 4)
        Design_RbtnHeaderUp.Margin = New System.Windows.Forms.Padding(0)
        Design_RbtnHeaderUp.Name = "Design_RbtnHeaderUp"
        Design_RbtnHeaderUp.Size = New System.Drawing.Size(32, 32)
        Design_RbtnHeaderUp.TabIndex = 3
        Design_RbtnHeaderUp.TabStop = True
        Design_RbtnHeaderUp.UseVisualStyleBackColor = True
        '
        'HeadingCtlDesign
        '
        HeadingCtlDesign.AccessibleName = "HeadingCtlDesign"
        HeadingCtlDesign.AutoSize = True
        HeadingCtlDesign.BackColor = System.Drawing.Color.Transparent
        HeadingCtlDesign.Location = New System.Drawing.Point(195, 244)
        HeadingCtlDesign.Margin = New System.Windows.Forms.Padding(4)
        HeadingCtlDesign.MaximumSize = New System.Drawing.Size(54, 183)
        HeadingCtlDesign.MinimumSize = New System.Drawing.Size(54, 48)
        HeadingCtlDesign.Name = "HeadingCtlDesign"
        HeadingCtlDesign.Size = New System.Drawing.Size(54, 48)
        HeadingCtlDesign.TabIndex = 150
        HeadingCtlDesign.Visible = False
        '
        'Panel10
        '
        Panel10.AccessibleName = "Panel10"
        Panel10.Controls.Add(rBtnDesignNoteAscending)
        Panel10.Controls.Add(rBtnDesignNoteDescending)
        Panel10.Controls.Add(GroupLine36)
        Panel10.Location = New System.Drawing.Point(249, 306)
        Panel10.Name = "Panel10"
        Panel10.Size = New System.Drawing.Size(209, 71)
        Panel10.TabIndex = 145
        '
        'rBtnDesignNoteAscending
        '
        rBtnDesignNoteAscending.AccessibleName = "rBtnDesignNoteAscending"
        rBtnDesignNoteAscending.Appearance = System.Windows.Forms.Appearance.Button
        rBtnDesignNoteAscending.Image = CType(My.Resources.Resources.Direction1, System.Drawing.Image)
        rBtnDesignNoteAscending.Location = New System.Drawing.Point(6, 24)
        rBtnDesignNoteAscending.Name = "rBtnDesignNoteAscending"
        rBtnDesignNoteAscending.Size = New System.Drawing.Size(32, 32)
        rBtnDesignNoteAscending.TabIndex = 135
        rBtnDesignNoteAscending.UseVisualStyleBackColor = True
        '
        'rBtnDesignNoteDescending
        '
        rBtnDesignNoteDescending.AccessibleName = "rBtnDesignNoteDescending"
        rBtnDesignNoteDescending.Appearance = System.Windows.Forms.Appearance.Button
        rBtnDesignNoteDescending.Image = CType(My.Resources.Resources.Direction2, System.Drawing.Image)
        rBtnDesignNoteDescending.Location = New System.Drawing.Point(43, 24)
        rBtnDesignNoteDescending.Name = "rBtnDesignNoteDescending"
        rBtnDesignNoteDescending.Size = New System.Drawing.Size(32, 32)
        rBtnDesignNoteDescending.TabIndex = 136
        rBtnDesignNoteDescending.UseVisualStyleBackColor = True
        '
        'GroupLine36
        '
        GroupLine36.AccessibleName = "GroupLine36"
        GroupLine36.Caption = "Direction"
        GroupLine36.LineColor = System.Drawing.Color.DarkGray
        GroupLine36.Location = New System.Drawing.Point(4, 3)
        GroupLine36.Margin = New System.Windows.Forms.Padding(0)
        GroupLine36.Name = "GroupLine36"
        GroupLine36.Size = New System.Drawing.Size(202, 19)
        GroupLine36.TabIndex = 134
        GroupLine36.TabStop = False
        GroupLine36.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'DesignNoteChkUpperCase
        '
        DesignNoteChkUpperCase.AccessibleName = "DesignNoteChkUpperCase"
        DesignNoteChkUpperCase.AutoSize = True
        DesignNoteChkUpperCase.Location = New System.Drawing.Point(10, 242)
        DesignNoteChkUpperCase.Name = "DesignNoteChkUpperCase"
        DesignNoteChkUpperCase.Size = New System.Drawing.Size(130, 17)
        DesignNoteChkUpperCase.TabIndex = 128
        DesignNoteChkUpperCase.Text = "Display in Upper Case"
        DesignNoteChkUpperCase.UseVisualStyleBackColor = True
        '
        'GroupLine38
        '
        GroupLine38.AccessibleName = "GroupLine38"
        GroupLine38.Caption = "Text"
        GroupLine38.LineColor = System.Drawing.Color.DarkGray
        GroupLine38.Location = New System.Drawing.Point(8, 222)
        GroupLine38.Margin = New System.Windows.Forms.Padding(0)
        GroupLine38.Name = "GroupLine38"
        GroupLine38.Size = New System.Drawing.Size(211, 19)
        GroupLine38.TabIndex = 127
        GroupLine38.TabStop = False
        GroupLine38.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'DesignNoteTextSize
        '
        DesignNoteTextSize.AccessibleName = "DesignNoteTextSize"
        DesignNoteTextSize.DecimalPlaces = 2
        DesignNoteTextSize.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        DesignNoteTextSize.InterceptArrowKeys = False
        DesignNoteTextSize.Location = New System.Drawing.Point(70, 267)
        DesignNoteTextSize.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        DesignNoteTextSize.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        DesignNoteTextSize.Name = "DesignNoteTextSize"
        DesignNoteTextSize.Size = New System.Drawing.Size(64, 20)
        DesignNoteTextSize.TabIndex = 124
        DesignNoteTextSize.Value = New Decimal(New Integer() {13, 0, 0, 131072})
        '
        'Label18
        '
        Label18.AccessibleName = "Label18"
        Label18.AutoSize = True
        Label18.BackColor = System.Drawing.Color.Transparent
        Label18.Cursor = System.Windows.Forms.Cursors.Default
        Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label18.ForeColor = System.Drawing.SystemColors.ControlText
        Label18.Location = New System.Drawing.Point(7, 269)
        Label18.Name = "Label18"
        Label18.RightToLeft = System.Windows.Forms.RightToLeft.No
        Label18.Size = New System.Drawing.Size(27, 13)
        Label18.TabIndex = 125
        Label18.Text = "Size"
        Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblUnit2
        '
        LblUnit2.AccessibleName = "LblUnit2"
        LblUnit2.AutoSize = True
        LblUnit2.BackColor = System.Drawing.Color.Transparent
        LblUnit2.Cursor = System.Windows.Forms.Cursors.Default
        LblUnit2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        LblUnit2.ForeColor = System.Drawing.SystemColors.ControlText
        LblUnit2.Location = New System.Drawing.Point(136, 270)
        LblUnit2.Name = "LblUnit2"
        LblUnit2.RightToLeft = System.Windows.Forms.RightToLeft.No
        LblUnit2.Size = New System.Drawing.Size(27, 13)
        LblUnit2.TabIndex = 126
        LblUnit2.Text = "inch"
        '
        'DesignListDataGridView
        '
        DesignListDataGridView.AccessibleName = "DesignListDataGridView"
        DesignListDataGridView.AllowUserToAddRows = False
        DesignListDataGridView.AllowUserToDeleteRows = False
        DesignListDataGridView.AllowUserToResizeRows = False
        DataGridViewCellStyle15.BackColor = System.Drawing.Color.WhiteSmoke
        DesignListDataGridView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle15
        DesignListDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DesignListDataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        DesignListDataGridView.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle16.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle16.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle16.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle16.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        DesignListDataGridView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle16
        DesignListDataGridView.ColumnHeadersHeight = 21
        DesignListDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DesignListDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {DataGridViewTextBoxColumn21, DataGridViewTextBoxColumn22, DataGridViewTextBoxColumn23, DataGridViewTextBoxColumn24})
        DesignListDataGridView.Cursor = System.Windows.Forms.Cursors.Default
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle17.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle17.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle17.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle17.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle17.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        DesignListDataGridView.DefaultCellStyle = DataGridViewCellStyle17
        DesignListDataGridView.Location = New System.Drawing.Point(10, 19)
        DesignListDataGridView.Name = "DesignListDataGridView"
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle18.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle18.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle18.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle18.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle18.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        DesignListDataGridView.RowHeadersDefaultCellStyle = DataGridViewCellStyle18
        DesignListDataGridView.RowHeadersVisible = False
        DesignListDataGridView.RowHeadersWidth = 20
        DesignListDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        DesignListDataGridView.Size = New System.Drawing.Size(415, 178)
        DesignListDataGridView.TabIndex = 25
        DesignListDataGridView.TabStop = False
        '
        'DataGridViewTextBoxColumn21
        '
        DataGridViewCellStyle19.BackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewTextBoxColumn21.DefaultCellStyle = DataGridViewCellStyle19
        DataGridViewTextBoxColumn21.FillWeight = 99.49239!
        DataGridViewTextBoxColumn21.HeaderText = "Property Name"
        DataGridViewTextBoxColumn21.MinimumWidth = 85
        DataGridViewTextBoxColumn21.Name = "DataGridViewTextBoxColumn21"
        DataGridViewTextBoxColumn21.ReadOnly = True
        DataGridViewTextBoxColumn21.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        DataGridViewTextBoxColumn21.Visible = False
    End Sub

End Class
