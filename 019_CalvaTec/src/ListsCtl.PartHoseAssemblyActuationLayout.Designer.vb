Partial Class ListsCtl
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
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
        Me.DataGridViewTextBoxColumn22.FillWeight = 99.49239!
        Me.DataGridViewTextBoxColumn22.HeaderText = "Property Name"
        Me.DataGridViewTextBoxColumn22.MinimumWidth = 85
        Me.DataGridViewTextBoxColumn22.Name = "DataGridViewTextBoxColumn22"
        Me.DataGridViewTextBoxColumn22.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn23
        '
        Me.DataGridViewTextBoxColumn23.HeaderText = "Alignment"
        Me.DataGridViewTextBoxColumn23.MinimumWidth = 40
        Me.DataGridViewTextBoxColumn23.Name = "DataGridViewTextBoxColumn23"
        '
        'DataGridViewTextBoxColumn24
        '
        Me.DataGridViewTextBoxColumn24.FillWeight = 101.5228!
        Me.DataGridViewTextBoxColumn24.HeaderText = "Width"
        Me.DataGridViewTextBoxColumn24.MinimumWidth = 40
        Me.DataGridViewTextBoxColumn24.Name = "DataGridViewTextBoxColumn24"
        Me.DataGridViewTextBoxColumn24.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Panel7
        '
        Me.Panel7.AccessibleName = "Panel7"
        Me.Panel7.Controls.Add(Me.DesignNoteMoveUpBtn)
        Me.Panel7.Controls.Add(Me.DesignNoteMoveDownBtn)
        Me.Panel7.Location = New System.Drawing.Point(427, 19)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(32, 178)
        Me.Panel7.TabIndex = 24
        '
        'DesignNoteMoveUpBtn
        '
        Me.DesignNoteMoveUpBtn.AccessibleName = "DesignNoteMoveUpBtn"
        Me.DesignNoteMoveUpBtn.Image = Global.CalvaTec.My.Resources.Resources.Up_15_10
        Me.DesignNoteMoveUpBtn.Location = New System.Drawing.Point(4, 61)
        Me.DesignNoteMoveUpBtn.Name = "DesignNoteMoveUpBtn"
        Me.DesignNoteMoveUpBtn.Size = New System.Drawing.Size(25, 25)
        Me.DesignNoteMoveUpBtn.TabIndex = 1
        Me.DesignNoteMoveUpBtn.UseVisualStyleBackColor = True
        '
        'DesignNoteMoveDownBtn
        '
        Me.DesignNoteMoveDownBtn.AccessibleName = "DesignNoteMoveDownBtn"
        Me.DesignNoteMoveDownBtn.Image = Global.CalvaTec.My.Resources.Resources.Down_15_10
        Me.DesignNoteMoveDownBtn.Location = New System.Drawing.Point(4, 91)
        Me.DesignNoteMoveDownBtn.Name = "DesignNoteMoveDownBtn"
        Me.DesignNoteMoveDownBtn.Size = New System.Drawing.Size(25, 25)
        Me.DesignNoteMoveDownBtn.TabIndex = 2
        Me.DesignNoteMoveDownBtn.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.DesignNoteMoveDownBtn.UseVisualStyleBackColor = True
        '
        'HoseAssemblyListGroup
        '
        Me.HoseAssemblyListGroup.AccessibleName = "HoseAssemblyListGroup"
        Me.HoseAssemblyListGroup.Controls.Add(Me.GroupLine28)
        Me.HoseAssemblyListGroup.Controls.Add(Me.Panel15)
        Me.HoseAssemblyListGroup.Controls.Add(Me.HeadingCtlHose)
        Me.HoseAssemblyListGroup.Controls.Add(Me.Panel9)
        Me.HoseAssemblyListGroup.Controls.Add(Me.rBtnHoseAssemblyListPropertyUnit)
        Me.HoseAssemblyListGroup.Controls.Add(Me.rBtnHoseAssemblyListHeaderUnit)
        Me.HoseAssemblyListGroup.Controls.Add(Me.HoseAssemblyListChkUpperCase)
        Me.HoseAssemblyListGroup.Controls.Add(Me.GroupLine29)
        Me.HoseAssemblyListGroup.Controls.Add(Me.HoseAssemblyListTextSize)
        Me.HoseAssemblyListGroup.Controls.Add(Me.Label16)
        Me.HoseAssemblyListGroup.Controls.Add(Me.LblUnit3)
        Me.HoseAssemblyListGroup.Controls.Add(Me.GroupLine30)
        Me.HoseAssemblyListGroup.Controls.Add(Me.HoseAssemblyListDataGridView)
        Me.HoseAssemblyListGroup.Controls.Add(Me.Panel5)
        Me.HoseAssemblyListGroup.Location = New System.Drawing.Point(582, 586)
        Me.HoseAssemblyListGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.HoseAssemblyListGroup.Name = "HoseAssemblyListGroup"
        Me.HoseAssemblyListGroup.Padding = New System.Windows.Forms.Padding(0)
        Me.HoseAssemblyListGroup.Size = New System.Drawing.Size(470, 440)
        Me.HoseAssemblyListGroup.TabIndex = 143
        Me.HoseAssemblyListGroup.TabStop = False
        Me.HoseAssemblyListGroup.Text = "Hose Assembly List"
        Me.HoseAssemblyListGroup.Visible = False
        '
        'GroupLine28
        '
        Me.GroupLine28.AccessibleName = "GroupLine28"
        Me.GroupLine28.Caption = "Heading"
        Me.GroupLine28.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine28.Location = New System.Drawing.Point(253, 222)
        Me.GroupLine28.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine28.Name = "GroupLine28"
        Me.GroupLine28.Size = New System.Drawing.Size(202, 19)
        Me.GroupLine28.TabIndex = 129
        Me.GroupLine28.TabStop = False
        Me.GroupLine28.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Panel15
        '
        Me.Panel15.AccessibleName = "Panel2"
        Me.Panel15.Controls.Add(Me.HoseAssembly_RbtnNoHeader)
        Me.Panel15.Controls.Add(Me.HoseAssembly_RbtnHeaderDown)
        Me.Panel15.Controls.Add(Me.HoseAssembly_RbtnHeaderUp)
        Me.Panel15.Location = New System.Drawing.Point(250, 237)
        Me.Panel15.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel15.Name = "Panel15"
        Me.Panel15.Size = New System.Drawing.Size(160, 60)
        Me.Panel15.TabIndex = 144
        '
        'HoseAssembly_RbtnNoHeader
        '
        Me.HoseAssembly_RbtnNoHeader.AccessibleName = "HoseAssembly_RbtnNoHeader"
        Me.HoseAssembly_RbtnNoHeader.Appearance = System.Windows.Forms.Appearance.Button
        Me.HoseAssembly_RbtnNoHeader.BackgroundImage = Global.CalvaTec.My.Resources.Resources.NoHeader
        Me.HoseAssembly_RbtnNoHeader.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HoseAssembly_RbtnNoHeader.FlatAppearance.BorderSize = 0
        Me.HoseAssembly_RbtnNoHeader.Location = New System.Drawing.Point(79, 4)
        Me.HoseAssembly_RbtnNoHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.HoseAssembly_RbtnNoHeader.Name = "HoseAssembly_RbtnNoHeader"
        Me.HoseAssembly_RbtnNoHeader.Size = New System.Drawing.Size(32, 32)
        Me.HoseAssembly_RbtnNoHeader.TabIndex = 5
        Me.HoseAssembly_RbtnNoHeader.TabStop = True
        Me.HoseAssembly_RbtnNoHeader.UseVisualStyleBackColor = True
        '
        'HoseAssembly_RbtnHeaderDown
        '
        Me.HoseAssembly_RbtnHeaderDown.AccessibleName = "HoseAssembly_RbtnHeaderDown"
        Me.HoseAssembly_RbtnHeaderDown.Appearance = System.Windows.Forms.Appearance.Button
        Me.HoseAssembly_RbtnHeaderDown.BackgroundImage = Global.CalvaTec.My.Resources.Resources.HeaderDown
        Me.HoseAssembly_RbtnHeaderDown.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HoseAssembly_RbtnHeaderDown.FlatAppearance.BorderSize = 0
        Me.HoseAssembly_RbtnHeaderDown.Location = New System.Drawing.Point(42, 4)
        Me.HoseAssembly_RbtnHeaderDown.Margin = New System.Windows.Forms.Padding(0)
        Me.HoseAssembly_RbtnHeaderDown.Name = "HoseAssembly_RbtnHeaderDown"
        Me.HoseAssembly_RbtnHeaderDown.Size = New System.Drawing.Size(32, 32)
        Me.HoseAssembly_RbtnHeaderDown.TabIndex = 4
        Me.HoseAssembly_RbtnHeaderDown.TabStop = True
        Me.HoseAssembly_RbtnHeaderDown.UseVisualStyleBackColor = True
        '
        'HoseAssembly_RbtnHeaderUp
        '
        Me.HoseAssembly_RbtnHeaderUp.AccessibleName = "HoseAssembly_RbtnHeaderUp"
        Me.HoseAssembly_RbtnHeaderUp.Appearance = System.Windows.Forms.Appearance.Button
        Me.HoseAssembly_RbtnHeaderUp.BackgroundImage = Global.CalvaTec.My.Resources.Resources.HeaderUp
        Me.HoseAssembly_RbtnHeaderUp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HoseAssembly_RbtnHeaderUp.FlatAppearance.BorderSize = 0
        Me.HoseAssembly_RbtnHeaderUp.Location = New System.Drawing.Point(5, 4)
        Me.HoseAssembly_RbtnHeaderUp.Margin = New System.Windows.Forms.Padding(0)
        Me.HoseAssembly_RbtnHeaderUp.Name = "HoseAssembly_RbtnHeaderUp"
        Me.HoseAssembly_RbtnHeaderUp.Size = New System.Drawing.Size(32, 32)
        Me.HoseAssembly_RbtnHeaderUp.TabIndex = 3
        Me.HoseAssembly_RbtnHeaderUp.TabStop = True
        Me.HoseAssembly_RbtnHeaderUp.UseVisualStyleBackColor = True
        '
        'HeadingCtlHose
        '
        Me.HeadingCtlHose.AccessibleName = "HeadingCtlHose"
        Me.HeadingCtlHose.AutoSize = True
        Me.HeadingCtlHose.BackColor = System.Drawing.Color.Transparent
        Me.HeadingCtlHose.Location = New System.Drawing.Point(193, 245)
        Me.HeadingCtlHose.Margin = New System.Windows.Forms.Padding(4)
        Me.HeadingCtlHose.MaximumSize = New System.Drawing.Size(54, 183)
        Me.HeadingCtlHose.MinimumSize = New System.Drawing.Size(54, 48)
        Me.HeadingCtlHose.Name = "HeadingCtlHose"
        Me.HeadingCtlHose.Size = New System.Drawing.Size(54, 48)
        Me.HeadingCtlHose.TabIndex = 148
        Me.HeadingCtlHose.Visible = False
        '
        'Panel9
        '
        Me.Panel9.AccessibleName = "Panel9"
        Me.Panel9.Controls.Add(Me.rBtnHoseAssemblyListAscending)
        Me.Panel9.Controls.Add(Me.rBtnHoseAssemblyListDescending)
        Me.Panel9.Controls.Add(Me.GroupLine4)
        Me.Panel9.Location = New System.Drawing.Point(249, 306)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(209, 71)
        Me.Panel9.TabIndex = 147
        '
        'rBtnHoseAssemblyListAscending
        '
        Me.rBtnHoseAssemblyListAscending.AccessibleName = "rBtnHoseAssemblyListAscending"
        Me.rBtnHoseAssemblyListAscending.Appearance = System.Windows.Forms.Appearance.Button
        Me.rBtnHoseAssemblyListAscending.Image = Global.CalvaTec.My.Resources.Resources.Direction1
        Me.rBtnHoseAssemblyListAscending.Location = New System.Drawing.Point(6, 24)
        Me.rBtnHoseAssemblyListAscending.Name = "rBtnHoseAssemblyListAscending"
        Me.rBtnHoseAssemblyListAscending.Size = New System.Drawing.Size(32, 32)
        Me.rBtnHoseAssemblyListAscending.TabIndex = 149
        Me.rBtnHoseAssemblyListAscending.UseVisualStyleBackColor = True
        '
        'rBtnHoseAssemblyListDescending
        '
        Me.rBtnHoseAssemblyListDescending.AccessibleName = "rBtnHoseAssemblyListDescending"
        Me.rBtnHoseAssemblyListDescending.Appearance = System.Windows.Forms.Appearance.Button
        Me.rBtnHoseAssemblyListDescending.Image = Global.CalvaTec.My.Resources.Resources.Direction2
        Me.rBtnHoseAssemblyListDescending.Location = New System.Drawing.Point(43, 24)
        Me.rBtnHoseAssemblyListDescending.Name = "rBtnHoseAssemblyListDescending"
        Me.rBtnHoseAssemblyListDescending.Size = New System.Drawing.Size(32, 32)
        Me.rBtnHoseAssemblyListDescending.TabIndex = 148
        Me.rBtnHoseAssemblyListDescending.UseVisualStyleBackColor = True
        '
        'GroupLine4
        '
        Me.GroupLine4.AccessibleName = "GroupLine4"
        Me.GroupLine4.Caption = "Direction"
        Me.GroupLine4.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine4.Location = New System.Drawing.Point(4, 3)
        Me.GroupLine4.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine4.Name = "GroupLine4"
        Me.GroupLine4.Size = New System.Drawing.Size(202, 19)
        Me.GroupLine4.TabIndex = 143
        Me.GroupLine4.TabStop = False
        Me.GroupLine4.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'rBtnHoseAssemblyListPropertyUnit
        '
        Me.rBtnHoseAssemblyListPropertyUnit.AccessibleName = "rBtnHoseAssemblyListPropertyUnit"
        Me.rBtnHoseAssemblyListPropertyUnit.AutoSize = True
        Me.rBtnHoseAssemblyListPropertyUnit.Location = New System.Drawing.Point(10, 259)
        Me.rBtnHoseAssemblyListPropertyUnit.Name = "rBtnHoseAssemblyListPropertyUnit"
        Me.rBtnHoseAssemblyListPropertyUnit.Size = New System.Drawing.Size(151, 17)
        Me.rBtnHoseAssemblyListPropertyUnit.TabIndex = 146
        Me.rBtnHoseAssemblyListPropertyUnit.Text = "Display with property value"
        Me.rBtnHoseAssemblyListPropertyUnit.UseVisualStyleBackColor = True
        '
        'rBtnHoseAssemblyListHeaderUnit
        '
        Me.rBtnHoseAssemblyListHeaderUnit.AccessibleName = "rBtnHoseAssemblyListHeaderUnit"
        Me.rBtnHoseAssemblyListHeaderUnit.AutoSize = True
        Me.rBtnHoseAssemblyListHeaderUnit.Location = New System.Drawing.Point(10, 239)
        Me.rBtnHoseAssemblyListHeaderUnit.Name = "rBtnHoseAssemblyListHeaderUnit"
        Me.rBtnHoseAssemblyListHeaderUnit.Size = New System.Drawing.Size(154, 17)
        Me.rBtnHoseAssemblyListHeaderUnit.TabIndex = 145
        Me.rBtnHoseAssemblyListHeaderUnit.Text = "Display with column header"
        Me.rBtnHoseAssemblyListHeaderUnit.UseVisualStyleBackColor = True
        '
        'HoseAssemblyListChkUpperCase
        '
        Me.HoseAssemblyListChkUpperCase.AccessibleName = "HoseAssemblyListChkUpperCase"
        Me.HoseAssemblyListChkUpperCase.AutoSize = True
        Me.HoseAssemblyListChkUpperCase.Location = New System.Drawing.Point(10, 329)
        Me.HoseAssemblyListChkUpperCase.Name = "HoseAssemblyListChkUpperCase"
        Me.HoseAssemblyListChkUpperCase.Size = New System.Drawing.Size(130, 17)
        Me.HoseAssemblyListChkUpperCase.TabIndex = 128
        Me.HoseAssemblyListChkUpperCase.Text = "Display in Upper Case"
        Me.HoseAssemblyListChkUpperCase.UseVisualStyleBackColor = True
        '
        'GroupLine29
        '
        Me.GroupLine29.AccessibleName = "GroupLine29"
        Me.GroupLine29.Caption = "Text"
        Me.GroupLine29.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine29.Location = New System.Drawing.Point(8, 309)
        Me.GroupLine29.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine29.Name = "GroupLine29"
        Me.GroupLine29.Size = New System.Drawing.Size(211, 19)
        Me.GroupLine29.TabIndex = 127
        Me.GroupLine29.TabStop = False
        Me.GroupLine29.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'HoseAssemblyListTextSize
        '
        Me.HoseAssemblyListTextSize.AccessibleName = "HoseAssemblyListTextSize"
        Me.HoseAssemblyListTextSize.DecimalPlaces = 2
        Me.HoseAssemblyListTextSize.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.HoseAssemblyListTextSize.InterceptArrowKeys = False
        Me.HoseAssemblyListTextSize.Location = New System.Drawing.Point(70, 354)
        Me.HoseAssemblyListTextSize.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.HoseAssemblyListTextSize.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.HoseAssemblyListTextSize.Name = "HoseAssemblyListTextSize"
        Me.HoseAssemblyListTextSize.Size = New System.Drawing.Size(64, 20)
        Me.HoseAssemblyListTextSize.TabIndex = 124
        Me.HoseAssemblyListTextSize.Value = New Decimal(New Integer() {13, 0, 0, 131072})
        '
        'Label16
        '
        Me.Label16.AccessibleName = "Label16"
        Me.Label16.AutoSize = True
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label16.Location = New System.Drawing.Point(7, 356)
        Me.Label16.Name = "Label16"
        Me.Label16.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label16.Size = New System.Drawing.Size(27, 13)
        Me.Label16.TabIndex = 125
        Me.Label16.Text = "Size"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblUnit3
        '
        Me.LblUnit3.AccessibleName = "LblUnit3"
        Me.LblUnit3.AutoSize = True
        Me.LblUnit3.BackColor = System.Drawing.Color.Transparent
        Me.LblUnit3.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblUnit3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblUnit3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblUnit3.Location = New System.Drawing.Point(136, 357)
        Me.LblUnit3.Name = "LblUnit3"
        Me.LblUnit3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblUnit3.Size = New System.Drawing.Size(27, 13)
        Me.LblUnit3.TabIndex = 126
        Me.LblUnit3.Text = "inch"
        '
        'GroupLine30
        '
        Me.GroupLine30.AccessibleName = "GroupLine30"
        Me.GroupLine30.Caption = "Unit"
        Me.GroupLine30.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine30.Location = New System.Drawing.Point(7, 222)
        Me.GroupLine30.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine30.Name = "GroupLine30"
        Me.GroupLine30.Size = New System.Drawing.Size(212, 19)
        Me.GroupLine30.TabIndex = 45
        Me.GroupLine30.TabStop = False
        Me.GroupLine30.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'HoseAssemblyListDataGridView
        '
        Me.HoseAssemblyListDataGridView.AccessibleName = "HoseAssemblyListDataGridView"
        Me.HoseAssemblyListDataGridView.AllowUserToAddRows = False
        Me.HoseAssemblyListDataGridView.AllowUserToDeleteRows = False
        Me.HoseAssemblyListDataGridView.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.HoseAssemblyListDataGridView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.HoseAssemblyListDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.HoseAssemblyListDataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.HoseAssemblyListDataGridView.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.HoseAssemblyListDataGridView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.HoseAssemblyListDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.HoseAssemblyListDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn14, Me.DataGridViewTextBoxColumn15, Me.DataGridViewTextBoxColumn16, Me.DataGridViewTextBoxColumn17})
        Me.HoseAssemblyListDataGridView.Cursor = System.Windows.Forms.Cursors.Default
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.HoseAssemblyListDataGridView.DefaultCellStyle = DataGridViewCellStyle3
        Me.HoseAssemblyListDataGridView.Location = New System.Drawing.Point(10, 19)
        Me.HoseAssemblyListDataGridView.Name = "HoseAssemblyListDataGridView"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.HoseAssemblyListDataGridView.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.HoseAssemblyListDataGridView.RowHeadersVisible = False
        Me.HoseAssemblyListDataGridView.RowHeadersWidth = 20
        Me.HoseAssemblyListDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.HoseAssemblyListDataGridView.Size = New System.Drawing.Size(415, 178)
        Me.HoseAssemblyListDataGridView.TabIndex = 25
        Me.HoseAssemblyListDataGridView.TabStop = False
        '
        'DataGridViewTextBoxColumn14
        '
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.ControlLight
        Me.DataGridViewTextBoxColumn14.DefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridViewTextBoxColumn14.FillWeight = 99.49239!
        Me.DataGridViewTextBoxColumn14.HeaderText = "Property Name"
        Me.DataGridViewTextBoxColumn14.MinimumWidth = 85
        Me.DataGridViewTextBoxColumn14.Name = "DataGridViewTextBoxColumn14"
        Me.DataGridViewTextBoxColumn14.ReadOnly = True
        Me.DataGridViewTextBoxColumn14.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn14.Visible = False
        '
        'DataGridViewTextBoxColumn15
        '
        Me.DataGridViewTextBoxColumn15.FillWeight = 99.49239!
        Me.DataGridViewTextBoxColumn15.HeaderText = "Property Name"
        Me.DataGridViewTextBoxColumn15.MinimumWidth = 85
        Me.DataGridViewTextBoxColumn15.Name = "DataGridViewTextBoxColumn15"
        Me.DataGridViewTextBoxColumn15.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn16
        '
        Me.DataGridViewTextBoxColumn16.HeaderText = "Alignment"
        Me.DataGridViewTextBoxColumn16.MinimumWidth = 40
        Me.DataGridViewTextBoxColumn16.Name = "DataGridViewTextBoxColumn16"
        '
        'DataGridViewTextBoxColumn17
        '
        Me.DataGridViewTextBoxColumn17.FillWeight = 101.5228!
        Me.DataGridViewTextBoxColumn17.HeaderText = "Width"
        Me.DataGridViewTextBoxColumn17.MinimumWidth = 40
        Me.DataGridViewTextBoxColumn17.Name = "DataGridViewTextBoxColumn17"
        Me.DataGridViewTextBoxColumn17.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Panel5
        '
        Me.Panel5.AccessibleName = "Panel5"
        Me.Panel5.Controls.Add(Me.HoseAssemblyListMoveUpBtn)
        Me.Panel5.Controls.Add(Me.HoseAssemblyListMoveDownBtn)
        Me.Panel5.Controls.Add(Me.HoseAssemblyListAddNewBtn)
        Me.Panel5.Controls.Add(Me.HoseAssemblyListDeleteColumnBtn)
        Me.Panel5.Location = New System.Drawing.Point(427, 19)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(32, 178)
        Me.Panel5.TabIndex = 24
        '
        'HoseAssemblyListMoveUpBtn
        '
        Me.HoseAssemblyListMoveUpBtn.AccessibleName = "HoseAssemblyListMoveUpBtn"
        Me.HoseAssemblyListMoveUpBtn.Image = Global.CalvaTec.My.Resources.Resources.Up_15_10
        Me.HoseAssemblyListMoveUpBtn.Location = New System.Drawing.Point(4, 91)
        Me.HoseAssemblyListMoveUpBtn.Name = "HoseAssemblyListMoveUpBtn"
        Me.HoseAssemblyListMoveUpBtn.Size = New System.Drawing.Size(25, 25)
        Me.HoseAssemblyListMoveUpBtn.TabIndex = 1
        Me.HoseAssemblyListMoveUpBtn.UseVisualStyleBackColor = True
        '
        'HoseAssemblyListMoveDownBtn
        '
        Me.HoseAssemblyListMoveDownBtn.AccessibleName = "HoseAssemblyListMoveDownBtn"
        Me.HoseAssemblyListMoveDownBtn.Image = Global.CalvaTec.My.Resources.Resources.Down_15_10
        Me.HoseAssemblyListMoveDownBtn.Location = New System.Drawing.Point(4, 121)
        Me.HoseAssemblyListMoveDownBtn.Name = "HoseAssemblyListMoveDownBtn"
        Me.HoseAssemblyListMoveDownBtn.Size = New System.Drawing.Size(25, 25)
        Me.HoseAssemblyListMoveDownBtn.TabIndex = 2
        Me.HoseAssemblyListMoveDownBtn.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.HoseAssemblyListMoveDownBtn.UseVisualStyleBackColor = True
        '
        'HoseAssemblyListAddNewBtn
        '
        Me.HoseAssemblyListAddNewBtn.AccessibleName = "HoseAssemblyListAddNewBtn"
        Me.HoseAssemblyListAddNewBtn.BackColor = System.Drawing.Color.Transparent
        Me.HoseAssemblyListAddNewBtn.Image = Global.CalvaTec.My.Resources.Resources.New_copy
        Me.HoseAssemblyListAddNewBtn.Location = New System.Drawing.Point(4, 31)
        Me.HoseAssemblyListAddNewBtn.Name = "HoseAssemblyListAddNewBtn"
        Me.HoseAssemblyListAddNewBtn.Size = New System.Drawing.Size(25, 25)
        Me.HoseAssemblyListAddNewBtn.TabIndex = 0
        Me.HoseAssemblyListAddNewBtn.UseVisualStyleBackColor = False
        '
        'HoseAssemblyListDeleteColumnBtn
        '
        Me.HoseAssemblyListDeleteColumnBtn.AccessibleName = "HoseAssemblyListDeleteColumnBtn"
        Me.HoseAssemblyListDeleteColumnBtn.BackColor = System.Drawing.Color.Transparent
        Me.HoseAssemblyListDeleteColumnBtn.Image = Global.CalvaTec.My.Resources.Resources.DeleteSmall
        Me.HoseAssemblyListDeleteColumnBtn.Location = New System.Drawing.Point(4, 61)
        Me.HoseAssemblyListDeleteColumnBtn.Name = "HoseAssemblyListDeleteColumnBtn"
        Me.HoseAssemblyListDeleteColumnBtn.Size = New System.Drawing.Size(25, 25)
        Me.HoseAssemblyListDeleteColumnBtn.TabIndex = 0
        Me.HoseAssemblyListDeleteColumnBtn.UseVisualStyleBackColor = False
        '
        'ActuationListGroup
        '
        Me.ActuationListGroup.AccessibleName = "ActuationListGroup"
        Me.ActuationListGroup.Controls.Add(Me.GroupLine5)
        Me.ActuationListGroup.Controls.Add(Me.Panel17)
        Me.ActuationListGroup.Controls.Add(Me.HeadingCtlActuation)
        Me.ActuationListGroup.Controls.Add(Me.ActuationDataGridView)
        Me.ActuationListGroup.Controls.Add(Me.rBtnActuationListAscending)
        Me.ActuationListGroup.Controls.Add(Me.rBtnActuationListDescending)
        Me.ActuationListGroup.Controls.Add(Me.GroupLine3)
        Me.ActuationListGroup.Controls.Add(Me.ActuationListChkUpperCase)
        Me.ActuationListGroup.Controls.Add(Me.GroupLine6)
        Me.ActuationListGroup.Controls.Add(Me.ActuationListTextSize)
        Me.ActuationListGroup.Controls.Add(Me.Label1)
        Me.ActuationListGroup.Controls.Add(Me.LblUnit5)
        Me.ActuationListGroup.Controls.Add(Me.Panel2)
        Me.ActuationListGroup.Location = New System.Drawing.Point(686, 492)
        Me.ActuationListGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.ActuationListGroup.Name = "ActuationListGroup"
        Me.ActuationListGroup.Padding = New System.Windows.Forms.Padding(0)
        Me.ActuationListGroup.Size = New System.Drawing.Size(470, 440)
        Me.ActuationListGroup.TabIndex = 154
        Me.ActuationListGroup.TabStop = False
        Me.ActuationListGroup.Text = "Actuation Chart"
        Me.ActuationListGroup.Visible = False
        '
        'GroupLine5
        '
        Me.GroupLine5.AccessibleName = "GroupLine5"
        Me.GroupLine5.Caption = "Heading"
        Me.GroupLine5.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine5.Location = New System.Drawing.Point(253, 222)
        Me.GroupLine5.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine5.Name = "GroupLine5"
        Me.GroupLine5.Size = New System.Drawing.Size(202, 19)
        Me.GroupLine5.TabIndex = 129
        Me.GroupLine5.TabStop = False
        Me.GroupLine5.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Panel17
        '
        Me.Panel17.AccessibleName = "Panel2"
        Me.Panel17.Controls.Add(Me.Actuation_RbtnNoHeader)
        Me.Panel17.Controls.Add(Me.Actuation_RbtnHeaderDown)
        Me.Panel17.Controls.Add(Me.Actuation_RbtnHeaderUp)
        Me.Panel17.Location = New System.Drawing.Point(250, 237)
        Me.Panel17.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel17.Name = "Panel17"
        Me.Panel17.Size = New System.Drawing.Size(160, 60)
        Me.Panel17.TabIndex = 152
        '
        'Actuation_RbtnNoHeader
        '
        Me.Actuation_RbtnNoHeader.AccessibleName = "Actuation_RbtnNoHeader"
        Me.Actuation_RbtnNoHeader.Appearance = System.Windows.Forms.Appearance.Button
        Me.Actuation_RbtnNoHeader.BackgroundImage = Global.CalvaTec.My.Resources.Resources.NoHeader
        Me.Actuation_RbtnNoHeader.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Actuation_RbtnNoHeader.FlatAppearance.BorderSize = 0
        Me.Actuation_RbtnNoHeader.Location = New System.Drawing.Point(79, 4)
        Me.Actuation_RbtnNoHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.Actuation_RbtnNoHeader.Name = "Actuation_RbtnNoHeader"
        Me.Actuation_RbtnNoHeader.Size = New System.Drawing.Size(32, 32)
        Me.Actuation_RbtnNoHeader.TabIndex = 5
        Me.Actuation_RbtnNoHeader.TabStop = True
        Me.Actuation_RbtnNoHeader.UseVisualStyleBackColor = True
        '
        'Actuation_RbtnHeaderDown
        '
        Me.Actuation_RbtnHeaderDown.AccessibleName = "Actuation_RbtnHeaderDown"
        Me.Actuation_RbtnHeaderDown.Appearance = System.Windows.Forms.Appearance.Button
        Me.Actuation_RbtnHeaderDown.BackgroundImage = Global.CalvaTec.My.Resources.Resources.HeaderDown
        Me.Actuation_RbtnHeaderDown.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Actuation_RbtnHeaderDown.FlatAppearance.BorderSize = 0
        Me.Actuation_RbtnHeaderDown.Location = New System.Drawing.Point(42, 4)
        Me.Actuation_RbtnHeaderDown.Margin = New System.Windows.Forms.Padding(0)
        Me.Actuation_RbtnHeaderDown.Name = "Actuation_RbtnHeaderDown"
        Me.Actuation_RbtnHeaderDown.Size = New System.Drawing.Size(32, 32)
        Me.Actuation_RbtnHeaderDown.TabIndex = 4
        Me.Actuation_RbtnHeaderDown.TabStop = True
        Me.Actuation_RbtnHeaderDown.UseVisualStyleBackColor = True
        '
        'Actuation_RbtnHeaderUp
        '
        Me.Actuation_RbtnHeaderUp.AccessibleName = "Actuation_RbtnHeaderUp"
        Me.Actuation_RbtnHeaderUp.Appearance = System.Windows.Forms.Appearance.Button
        Me.Actuation_RbtnHeaderUp.BackgroundImage = Global.CalvaTec.My.Resources.Resources.HeaderUp
        Me.Actuation_RbtnHeaderUp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Actuation_RbtnHeaderUp.FlatAppearance.BorderSize = 0
        Me.Actuation_RbtnHeaderUp.Location = New System.Drawing.Point(5, 4)
        Me.Actuation_RbtnHeaderUp.Margin = New System.Windows.Forms.Padding(0)
        Me.Actuation_RbtnHeaderUp.Name = "Actuation_RbtnHeaderUp"
        Me.Actuation_RbtnHeaderUp.Size = New System.Drawing.Size(32, 32)
        Me.Actuation_RbtnHeaderUp.TabIndex = 3
        Me.Actuation_RbtnHeaderUp.TabStop = True
        Me.Actuation_RbtnHeaderUp.UseVisualStyleBackColor = True
        '
        'HeadingCtlActuation
        '
        Me.HeadingCtlActuation.AccessibleName = "HeadingCtlActuation"
        Me.HeadingCtlActuation.AutoSize = True
        Me.HeadingCtlActuation.BackColor = System.Drawing.Color.Transparent
        Me.HeadingCtlActuation.Location = New System.Drawing.Point(200, 245)
        Me.HeadingCtlActuation.Margin = New System.Windows.Forms.Padding(4)
        Me.HeadingCtlActuation.MaximumSize = New System.Drawing.Size(54, 183)
        Me.HeadingCtlActuation.MinimumSize = New System.Drawing.Size(54, 48)
        Me.HeadingCtlActuation.Name = "HeadingCtlActuation"
        Me.HeadingCtlActuation.Size = New System.Drawing.Size(54, 48)
        Me.HeadingCtlActuation.TabIndex = 151
        Me.HeadingCtlActuation.Visible = False
        '
        'ActuationDataGridView
        '
        Me.ActuationDataGridView.AccessibleName = "ActuationDataGridView"
        Me.ActuationDataGridView.AllowUserToAddRows = False
        Me.ActuationDataGridView.AllowUserToDeleteRows = False
        Me.ActuationDataGridView.AllowUserToResizeRows = False
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ActuationDataGridView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle6
        Me.ActuationDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ActuationDataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.ActuationDataGridView.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ActuationDataGridView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.ActuationDataGridView.ColumnHeadersHeight = 21
        Me.ActuationDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ActuationDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn4, Me.DataGridViewTextBoxColumn5})
        Me.ActuationDataGridView.Cursor = System.Windows.Forms.Cursors.Default
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ActuationDataGridView.DefaultCellStyle = DataGridViewCellStyle8
        Me.ActuationDataGridView.Location = New System.Drawing.Point(10, 19)
        Me.ActuationDataGridView.Name = "ActuationDataGridView"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ActuationDataGridView.RowHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.ActuationDataGridView.RowHeadersVisible = False
        Me.ActuationDataGridView.RowHeadersWidth = 20
        Me.ActuationDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ActuationDataGridView.Size = New System.Drawing.Size(415, 178)
        Me.ActuationDataGridView.TabIndex = 25
        Me.ActuationDataGridView.TabStop = False
        '
        'DataGridViewTextBoxColumn1
        '
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.ControlLight
        Me.DataGridViewTextBoxColumn1.DefaultCellStyle = DataGridViewCellStyle10
        Me.DataGridViewTextBoxColumn1.FillWeight = 99.49239!
        Me.DataGridViewTextBoxColumn1.HeaderText = "Property Name"
        Me.DataGridViewTextBoxColumn1.MinimumWidth = 85
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn1.Visible = False
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.FillWeight = 99.49239!
        Me.DataGridViewTextBoxColumn2.HeaderText = "Property Name"
        Me.DataGridViewTextBoxColumn2.MinimumWidth = 85
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "Alignment"
        Me.DataGridViewTextBoxColumn4.MinimumWidth = 40
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.FillWeight = 101.5228!
        Me.DataGridViewTextBoxColumn5.HeaderText = "Width"
        Me.DataGridViewTextBoxColumn5.MinimumWidth = 40
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'rBtnActuationListAscending
        '
        Me.rBtnActuationListAscending.AccessibleName = "rBtnActuationListAscending"
        Me.rBtnActuationListAscending.Appearance = System.Windows.Forms.Appearance.Button
        Me.rBtnActuationListAscending.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.rBtnActuationListAscending.Image = Global.CalvaTec.My.Resources.Resources.Direction1
        Me.rBtnActuationListAscending.Location = New System.Drawing.Point(255, 330)
        Me.rBtnActuationListAscending.Name = "rBtnActuationListAscending"
        Me.rBtnActuationListAscending.Size = New System.Drawing.Size(32, 32)
        Me.rBtnActuationListAscending.TabIndex = 133
        Me.rBtnActuationListAscending.UseVisualStyleBackColor = True
        '
        'rBtnActuationListDescending
        '
        Me.rBtnActuationListDescending.AccessibleName = "rBtnActuationListDescending"
        Me.rBtnActuationListDescending.Appearance = System.Windows.Forms.Appearance.Button
        Me.rBtnActuationListDescending.Image = Global.CalvaTec.My.Resources.Resources.Direction2
        Me.rBtnActuationListDescending.Location = New System.Drawing.Point(292, 330)
        Me.rBtnActuationListDescending.Name = "rBtnActuationListDescending"
        Me.rBtnActuationListDescending.Size = New System.Drawing.Size(32, 32)
        Me.rBtnActuationListDescending.TabIndex = 133
        Me.rBtnActuationListDescending.UseVisualStyleBackColor = True
        '
        'GroupLine3
        '
        Me.GroupLine3.AccessibleName = "GroupLine3"
        Me.GroupLine3.Caption = "Direction"
        Me.GroupLine3.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine3.Location = New System.Drawing.Point(253, 309)
        Me.GroupLine3.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine3.Name = "GroupLine3"
        Me.GroupLine3.Size = New System.Drawing.Size(202, 19)
        Me.GroupLine3.TabIndex = 130
        Me.GroupLine3.TabStop = False
        Me.GroupLine3.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'ActuationListChkUpperCase
        '
        Me.ActuationListChkUpperCase.AccessibleName = "ActuationListChkUpperCase"
        Me.ActuationListChkUpperCase.AutoSize = True
        Me.ActuationListChkUpperCase.Location = New System.Drawing.Point(10, 242)
        Me.ActuationListChkUpperCase.Name = "ActuationListChkUpperCase"
        Me.ActuationListChkUpperCase.Size = New System.Drawing.Size(130, 17)
        Me.ActuationListChkUpperCase.TabIndex = 128
        Me.ActuationListChkUpperCase.Text = "Display in Upper Case"
        Me.ActuationListChkUpperCase.UseVisualStyleBackColor = True
        '
        'GroupLine6
        '
        Me.GroupLine6.AccessibleName = "GroupLine6"
        Me.GroupLine6.Caption = "Text"
        Me.GroupLine6.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine6.Location = New System.Drawing.Point(8, 222)
        Me.GroupLine6.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine6.Name = "GroupLine6"
        Me.GroupLine6.Size = New System.Drawing.Size(211, 19)
        Me.GroupLine6.TabIndex = 127
        Me.GroupLine6.TabStop = False
        Me.GroupLine6.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'ActuationListTextSize
        '
        Me.ActuationListTextSize.AccessibleName = "ActuationListTextSize"
        Me.ActuationListTextSize.DecimalPlaces = 2
        Me.ActuationListTextSize.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.ActuationListTextSize.InterceptArrowKeys = False
        Me.ActuationListTextSize.Location = New System.Drawing.Point(70, 267)
        Me.ActuationListTextSize.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.ActuationListTextSize.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.ActuationListTextSize.Name = "ActuationListTextSize"
        Me.ActuationListTextSize.Size = New System.Drawing.Size(64, 20)
        Me.ActuationListTextSize.TabIndex = 124
        Me.ActuationListTextSize.Value = New Decimal(New Integer() {13, 0, 0, 131072})
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(7, 269)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(27, 13)
        Me.Label1.TabIndex = 125
        Me.Label1.Text = "Size"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblUnit5
        '
        Me.LblUnit5.AccessibleName = "LblUnit5"
        Me.LblUnit5.AutoSize = True
        Me.LblUnit5.BackColor = System.Drawing.Color.Transparent
        Me.LblUnit5.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblUnit5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblUnit5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblUnit5.Location = New System.Drawing.Point(136, 270)
        Me.LblUnit5.Name = "LblUnit5"
        Me.LblUnit5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblUnit5.Size = New System.Drawing.Size(27, 13)
        Me.LblUnit5.TabIndex = 126
        Me.LblUnit5.Text = "inch"
        '
        'Panel2
        '
        Me.Panel2.AccessibleName = "Panel2"
        Me.Panel2.Controls.Add(Me.ActuationListMoveUpBtn)
        Me.Panel2.Controls.Add(Me.ActuationListMoveDownBtn)
        Me.Panel2.Location = New System.Drawing.Point(427, 19)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(32, 178)
        Me.Panel2.TabIndex = 24
        '
        'ActuationListMoveUpBtn
        '
        Me.ActuationListMoveUpBtn.AccessibleName = "ActuationListMoveUpBtn"
        Me.ActuationListMoveUpBtn.Image = Global.CalvaTec.My.Resources.Resources.Up_15_10
        Me.ActuationListMoveUpBtn.Location = New System.Drawing.Point(4, 61)
        Me.ActuationListMoveUpBtn.Name = "ActuationListMoveUpBtn"
        Me.ActuationListMoveUpBtn.Size = New System.Drawing.Size(25, 25)
        Me.ActuationListMoveUpBtn.TabIndex = 1
        Me.ActuationListMoveUpBtn.UseVisualStyleBackColor = True
        '
        'ActuationListMoveDownBtn
        '
        Me.ActuationListMoveDownBtn.AccessibleName = "ActuationListMoveDownBtn"
        Me.ActuationListMoveDownBtn.Image = Global.CalvaTec.My.Resources.Resources.Down_15_10
        Me.ActuationListMoveDownBtn.Location = New System.Drawing.Point(4, 91)
        Me.ActuationListMoveDownBtn.Name = "ActuationListMoveDownBtn"
        Me.ActuationListMoveDownBtn.Size = New System.Drawing.Size(25, 25)
        Me.ActuationListMoveDownBtn.TabIndex = 2
        Me.ActuationListMoveDownBtn.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ActuationListMoveDownBtn.UseVisualStyleBackColor = True
        '
        'PartListGroup
        '
        Me.PartListGroup.AccessibleName = "PartListGroup"
        Me.PartListGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.PartListGroup.Controls.Add(Me.GroupLine16)
        Me.PartListGroup.Controls.Add(Me.Panel11)
        Me.PartListGroup.Controls.Add(Me.BtnDeletePath)
        Me.PartListGroup.Controls.Add(Me.HeadingCtlPart)
        Me.PartListGroup.Controls.Add(Me.Panel1)
        Me.PartListGroup.Controls.Add(Me.rBtnPartListPropertyUnit)
        Me.PartListGroup.Controls.Add(Me.rBtnPartListHeaderUnit)
        Me.PartListGroup.Controls.Add(Me.PartListDataGridColumnView)
        Me.PartListGroup.Controls.Add(Me.PartListChkUpperCase)
        Me.PartListGroup.Controls.Add(Me.GroupLine15)
        Me.PartListGroup.Controls.Add(Me.PartListTextSize)
        Me.PartListGroup.Controls.Add(Me.LblMiscListItems)
        Me.PartListGroup.Controls.Add(Me.LblUnit1)
        Me.PartListGroup.Controls.Add(Me.GroupLine13)
        Me.PartListGroup.Controls.Add(Me.PartListStartColTxt)
        Me.PartListGroup.Controls.Add(Me.PartListStartRowTxt)
        Me.PartListGroup.Controls.Add(Me.PartListExcelPathTxt)
        Me.PartListGroup.Controls.Add(Me.GroupLine11)
        Me.PartListGroup.Controls.Add(Me.Label12)
        Me.PartListGroup.Controls.Add(Me.Label13)
        Me.PartListGroup.Controls.Add(Me.PartListBrowseBtn)
        Me.PartListGroup.Controls.Add(Me.Panel3)
        Me.PartListGroup.Location = New System.Drawing.Point(72, 25)
        Me.PartListGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.PartListGroup.Name = "PartListGroup"
        Me.PartListGroup.Padding = New System.Windows.Forms.Padding(0)
        Me.PartListGroup.Size = New System.Drawing.Size(458, 503)
        Me.PartListGroup.TabIndex = 152
        Me.PartListGroup.TabStop = False
        Me.PartListGroup.Text = "Parts List"
        '
        'GroupLine16
        '
        Me.GroupLine16.AccessibleName = "GroupLine16"
        Me.GroupLine16.Caption = "Heading"
        Me.GroupLine16.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine16.Location = New System.Drawing.Point(253, 222)
        Me.GroupLine16.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine16.Name = "GroupLine16"
        Me.GroupLine16.Size = New System.Drawing.Size(202, 19)
        Me.GroupLine16.TabIndex = 135
        Me.GroupLine16.TabStop = False
        Me.GroupLine16.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Panel11
        '
        Me.Panel11.AccessibleName = "Panel2"
        Me.Panel11.Controls.Add(Me.Part_RbtnNoHeader)
        Me.Panel11.Controls.Add(Me.Part_RbtnHeaderDown)
        Me.Panel11.Controls.Add(Me.Part_RbtnHeaderUp)
        Me.Panel11.Location = New System.Drawing.Point(250, 237)
        Me.Panel11.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(160, 60)
        Me.Panel11.TabIndex = 143
        '
        'Part_RbtnNoHeader
        '
        Me.Part_RbtnNoHeader.AccessibleName = "Part_RbtnNoHeader"
        Me.Part_RbtnNoHeader.Appearance = System.Windows.Forms.Appearance.Button
        Me.Part_RbtnNoHeader.BackgroundImage = Global.CalvaTec.My.Resources.Resources.NoHeader
        Me.Part_RbtnNoHeader.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Part_RbtnNoHeader.FlatAppearance.BorderSize = 0
        Me.Part_RbtnNoHeader.Location = New System.Drawing.Point(79, 4)
        Me.Part_RbtnNoHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.Part_RbtnNoHeader.Name = "Part_RbtnNoHeader"
        Me.Part_RbtnNoHeader.Size = New System.Drawing.Size(32, 32)
        Me.Part_RbtnNoHeader.TabIndex = 5
        Me.Part_RbtnNoHeader.TabStop = True
        Me.Part_RbtnNoHeader.UseVisualStyleBackColor = True
        '
        'Part_RbtnHeaderDown
        '
        Me.Part_RbtnHeaderDown.AccessibleName = "Part_RbtnHeaderDown"
        Me.Part_RbtnHeaderDown.Appearance = System.Windows.Forms.Appearance.Button
        Me.Part_RbtnHeaderDown.BackgroundImage = Global.CalvaTec.My.Resources.Resources.HeaderDown
        Me.Part_RbtnHeaderDown.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Part_RbtnHeaderDown.FlatAppearance.BorderSize = 0
        Me.Part_RbtnHeaderDown.Location = New System.Drawing.Point(42, 4)
        Me.Part_RbtnHeaderDown.Margin = New System.Windows.Forms.Padding(0)
        Me.Part_RbtnHeaderDown.Name = "Part_RbtnHeaderDown"
        Me.Part_RbtnHeaderDown.Size = New System.Drawing.Size(32, 32)
        Me.Part_RbtnHeaderDown.TabIndex = 4
        Me.Part_RbtnHeaderDown.TabStop = True
        Me.Part_RbtnHeaderDown.UseVisualStyleBackColor = True
        '
        'Part_RbtnHeaderUp
        '
        Me.Part_RbtnHeaderUp.AccessibleName = "Part_RbtnHeaderUp"
        Me.Part_RbtnHeaderUp.Appearance = System.Windows.Forms.Appearance.Button
        Me.Part_RbtnHeaderUp.BackgroundImage = Global.CalvaTec.My.Resources.Resources.HeaderUp
        Me.Part_RbtnHeaderUp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Part_RbtnHeaderUp.FlatAppearance.BorderSize = 0
        Me.Part_RbtnHeaderUp.Location = New System.Drawing.Point(5, 4)
        Me.Part_RbtnHeaderUp.Margin = New System.Windows.Forms.Padding(0)
        Me.Part_RbtnHeaderUp.Name = "Part_RbtnHeaderUp"
        Me.Part_RbtnHeaderUp.Size = New System.Drawing.Size(32, 32)
        Me.Part_RbtnHeaderUp.TabIndex = 3
        Me.Part_RbtnHeaderUp.TabStop = True
        Me.Part_RbtnHeaderUp.UseVisualStyleBackColor = True
        '
        'BtnDeletePath
        '
        Me.BtnDeletePath.AccessibleName = "BtnDeletePath"
        Me.BtnDeletePath.Enabled = False
        Me.BtnDeletePath.Image = Global.CalvaTec.My.Resources.Resources.DeleteSmall
        Me.BtnDeletePath.Location = New System.Drawing.Point(431, 420)
        Me.BtnDeletePath.Name = "BtnDeletePath"
        Me.BtnDeletePath.Size = New System.Drawing.Size(25, 25)
        Me.BtnDeletePath.TabIndex = 10
        Me.ToolTipSettings.SetToolTip(Me.BtnDeletePath, "Clear template path.")
        Me.BtnDeletePath.UseVisualStyleBackColor = True
        '
        'HeadingCtlPart
        '
        Me.HeadingCtlPart.AccessibleName = "HeadingCtlPart"
        Me.HeadingCtlPart.AutoSize = True
        Me.HeadingCtlPart.BackColor = System.Drawing.Color.Transparent
        Me.HeadingCtlPart.Location = New System.Drawing.Point(165, 255)
        Me.HeadingCtlPart.Margin = New System.Windows.Forms.Padding(4)
        Me.HeadingCtlPart.MaximumSize = New System.Drawing.Size(54, 183)
        Me.HeadingCtlPart.MinimumSize = New System.Drawing.Size(54, 48)
        Me.HeadingCtlPart.Name = "HeadingCtlPart"
        Me.HeadingCtlPart.Size = New System.Drawing.Size(54, 48)
        Me.HeadingCtlPart.TabIndex = 142
        Me.HeadingCtlPart.Visible = False
        '
        'Panel1
        '
        Me.Panel1.AccessibleName = "Panel1"
        Me.Panel1.Controls.Add(Me.rBtnPartListAscending)
        Me.Panel1.Controls.Add(Me.rbtnPartListDescending)
        Me.Panel1.Controls.Add(Me.GroupLine18)
        Me.Panel1.Location = New System.Drawing.Point(249, 306)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(209, 71)
        Me.Panel1.TabIndex = 141
        '
        'rBtnPartListAscending
        '
        Me.rBtnPartListAscending.AccessibleName = "rBtnPartListAscending"
        Me.rBtnPartListAscending.Appearance = System.Windows.Forms.Appearance.Button
        Me.rBtnPartListAscending.Image = Global.CalvaTec.My.Resources.Resources.Direction1
        Me.rBtnPartListAscending.Location = New System.Drawing.Point(6, 24)
        Me.rBtnPartListAscending.Name = "rBtnPartListAscending"
        Me.rBtnPartListAscending.Size = New System.Drawing.Size(32, 32)
        Me.rBtnPartListAscending.TabIndex = 145
        Me.rBtnPartListAscending.UseVisualStyleBackColor = True
        '
        'rbtnPartListDescending
        '
        Me.rbtnPartListDescending.AccessibleName = "rbtnPartListDescending"
        Me.rbtnPartListDescending.Appearance = System.Windows.Forms.Appearance.Button
        Me.rbtnPartListDescending.Image = Global.CalvaTec.My.Resources.Resources.Direction2
        Me.rbtnPartListDescending.Location = New System.Drawing.Point(43, 24)
        Me.rbtnPartListDescending.Name = "rbtnPartListDescending"
        Me.rbtnPartListDescending.Size = New System.Drawing.Size(32, 32)
        Me.rbtnPartListDescending.TabIndex = 144
        Me.rbtnPartListDescending.UseVisualStyleBackColor = True
        '
        'GroupLine18
        '
        Me.GroupLine18.AccessibleName = "GroupLine18"
        Me.GroupLine18.Caption = "Direction"
        Me.GroupLine18.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine18.Location = New System.Drawing.Point(4, 3)
        Me.GroupLine18.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine18.Name = "GroupLine18"
        Me.GroupLine18.Size = New System.Drawing.Size(202, 19)
        Me.GroupLine18.TabIndex = 143
        Me.GroupLine18.TabStop = False
        Me.GroupLine18.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'rBtnPartListPropertyUnit
        '
        Me.rBtnPartListPropertyUnit.AccessibleName = "rBtnPartListPropertyUnit"
        Me.rBtnPartListPropertyUnit.AutoSize = True
        Me.rBtnPartListPropertyUnit.Location = New System.Drawing.Point(10, 259)
        Me.rBtnPartListPropertyUnit.Name = "rBtnPartListPropertyUnit"
        Me.rBtnPartListPropertyUnit.Size = New System.Drawing.Size(151, 17)
        Me.rBtnPartListPropertyUnit.TabIndex = 140
        Me.rBtnPartListPropertyUnit.Text = "Display with property value"
        Me.rBtnPartListPropertyUnit.UseVisualStyleBackColor = True
        '
        'rBtnPartListHeaderUnit
        '
        Me.rBtnPartListHeaderUnit.AccessibleName = "rBtnPartListHeaderUnit"
        Me.rBtnPartListHeaderUnit.AutoSize = True
        Me.rBtnPartListHeaderUnit.Location = New System.Drawing.Point(10, 239)
        Me.rBtnPartListHeaderUnit.Name = "rBtnPartListHeaderUnit"
        Me.rBtnPartListHeaderUnit.Size = New System.Drawing.Size(154, 17)
        Me.rBtnPartListHeaderUnit.TabIndex = 139
        Me.rBtnPartListHeaderUnit.Text = "Display with column header"
        Me.rBtnPartListHeaderUnit.UseVisualStyleBackColor = True
        '
        'PartListDataGridColumnView
        '
        Me.PartListDataGridColumnView.AccessibleName = "PartListDataGridColumnView"
        Me.PartListDataGridColumnView.AllowUserToAddRows = False
        Me.PartListDataGridColumnView.AllowUserToDeleteRows = False
        Me.PartListDataGridColumnView.AllowUserToResizeRows = False
        DataGridViewCellStyle11.BackColor = System.Drawing.Color.WhiteSmoke
        Me.PartListDataGridColumnView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle11
        Me.PartListDataGridColumnView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.PartListDataGridColumnView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.PartListDataGridColumnView.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.PartListDataGridColumnView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle12
    End Sub
End Class
