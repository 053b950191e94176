Partial Class ListsCtl
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle25 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle26 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle27 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle28 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle29 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.PartListDataGridColumnView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.PartListDataGridColumnView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.PropertyName, Me.DisplayName, Me.Alignment, Me.oWidth})
        Me.PartListDataGridColumnView.Cursor = System.Windows.Forms.Cursors.Default
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PartListDataGridColumnView.DefaultCellStyle = DataGridViewCellStyle11
        Me.PartListDataGridColumnView.Location = New System.Drawing.Point(10, 19)
        Me.PartListDataGridColumnView.Name = "PartListDataGridColumnView"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PartListDataGridColumnView.RowHeadersDefaultCellStyle = DataGridViewCellStyle12
        Me.PartListDataGridColumnView.RowHeadersVisible = False
        Me.PartListDataGridColumnView.RowHeadersWidth = 20
        Me.PartListDataGridColumnView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.PartListDataGridColumnView.Size = New System.Drawing.Size(415, 178)
        Me.PartListDataGridColumnView.TabIndex = 138
        Me.PartListDataGridColumnView.TabStop = False
        '
        'PropertyName
        '
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.ControlLight
        Me.PropertyName.DefaultCellStyle = DataGridViewCellStyle13
        Me.PropertyName.FillWeight = 99.49239!
        Me.PropertyName.HeaderText = "Property Name"
        Me.PropertyName.MinimumWidth = 85
        Me.PropertyName.Name = "PropertyName"
        Me.PropertyName.ReadOnly = True
        Me.PropertyName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.PropertyName.Visible = False
        '
        'DisplayName
        '
        Me.DisplayName.FillWeight = 99.49239!
        Me.DisplayName.HeaderText = "Property Name"
        Me.DisplayName.MinimumWidth = 85
        Me.DisplayName.Name = "DisplayName"
        Me.DisplayName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Alignment
        '
        Me.Alignment.FillWeight = 99.49239!
        Me.Alignment.HeaderText = "Alignment"
        Me.Alignment.MinimumWidth = 40
        Me.Alignment.Name = "Alignment"
        Me.Alignment.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Alignment.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'oWidth
        '
        Me.oWidth.FillWeight = 101.5228!
        Me.oWidth.HeaderText = "Width"
        Me.oWidth.MinimumWidth = 40
        Me.oWidth.Name = "oWidth"
        Me.oWidth.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'PartListChkUpperCase
        '
        Me.PartListChkUpperCase.AccessibleName = "PartListChkUpperCase"
        Me.PartListChkUpperCase.AutoSize = True
        Me.PartListChkUpperCase.Location = New System.Drawing.Point(10, 329)
        Me.PartListChkUpperCase.Name = "PartListChkUpperCase"
        Me.PartListChkUpperCase.Size = New System.Drawing.Size(130, 17)
        Me.PartListChkUpperCase.TabIndex = 128
        Me.PartListChkUpperCase.Text = "Display in Upper Case"
        Me.PartListChkUpperCase.UseVisualStyleBackColor = True
        '
        'GroupLine15
        '
        Me.GroupLine15.AccessibleName = "GroupLine15"
        Me.GroupLine15.Caption = "Text"
        Me.GroupLine15.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine15.Location = New System.Drawing.Point(8, 309)
        Me.GroupLine15.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine15.Name = "GroupLine15"
        Me.GroupLine15.Size = New System.Drawing.Size(211, 19)
        Me.GroupLine15.TabIndex = 127
        Me.GroupLine15.TabStop = False
        Me.GroupLine15.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'PartListTextSize
        '
        Me.PartListTextSize.AccessibleName = "PartListTextSize"
        Me.PartListTextSize.DecimalPlaces = 2
        Me.PartListTextSize.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.PartListTextSize.InterceptArrowKeys = False
        Me.PartListTextSize.Location = New System.Drawing.Point(70, 354)
        Me.PartListTextSize.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.PartListTextSize.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.PartListTextSize.Name = "PartListTextSize"
        Me.PartListTextSize.Size = New System.Drawing.Size(64, 20)
        Me.PartListTextSize.TabIndex = 124
        Me.PartListTextSize.Value = New Decimal(New Integer() {13, 0, 0, 131072})
        '
        'LblMiscListItems
        '
        Me.LblMiscListItems.AccessibleName = "LblMiscListItems"
        Me.LblMiscListItems.AutoSize = True
        Me.LblMiscListItems.BackColor = System.Drawing.Color.Transparent
        Me.LblMiscListItems.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblMiscListItems.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMiscListItems.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblMiscListItems.Location = New System.Drawing.Point(7, 356)
        Me.LblMiscListItems.Name = "LblMiscListItems"
        Me.LblMiscListItems.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblMiscListItems.Size = New System.Drawing.Size(27, 13)
        Me.LblMiscListItems.TabIndex = 125
        Me.LblMiscListItems.Text = "Size"
        Me.LblMiscListItems.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblUnit1
        '
        Me.LblUnit1.AccessibleName = "LblUnit1"
        Me.LblUnit1.AutoSize = True
        Me.LblUnit1.BackColor = System.Drawing.Color.Transparent
        Me.LblUnit1.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblUnit1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblUnit1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblUnit1.Location = New System.Drawing.Point(136, 357)
        Me.LblUnit1.Name = "LblUnit1"
        Me.LblUnit1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblUnit1.Size = New System.Drawing.Size(27, 13)
        Me.LblUnit1.TabIndex = 126
        Me.LblUnit1.Text = "inch"
        '
        'GroupLine13
        '
        Me.GroupLine13.AccessibleName = "GroupLine13"
        Me.GroupLine13.Caption = "Unit"
        Me.GroupLine13.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine13.Location = New System.Drawing.Point(7, 222)
        Me.GroupLine13.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine13.Name = "GroupLine13"
        Me.GroupLine13.Size = New System.Drawing.Size(212, 19)
        Me.GroupLine13.TabIndex = 45
        Me.GroupLine13.TabStop = False
        Me.GroupLine13.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'PartListStartColTxt
        '
        Me.PartListStartColTxt.AccessibleName = "PartListStartColTxt"
        Me.PartListStartColTxt.Location = New System.Drawing.Point(90, 451)
        Me.PartListStartColTxt.MaxLength = 10
        Me.PartListStartColTxt.Name = "PartListStartColTxt"
        Me.PartListStartColTxt.Size = New System.Drawing.Size(62, 20)
        Me.PartListStartColTxt.TabIndex = 41
        '
        'PartListStartRowTxt
        '
        Me.PartListStartRowTxt.AccessibleName = "PartListStartRowTxt"
        Me.PartListStartRowTxt.Location = New System.Drawing.Point(235, 451)
        Me.PartListStartRowTxt.MaxLength = 10
        Me.PartListStartRowTxt.Name = "PartListStartRowTxt"
        Me.PartListStartRowTxt.Size = New System.Drawing.Size(62, 20)
        Me.PartListStartRowTxt.TabIndex = 42
        '
        'PartListExcelPathTxt
        '
        Me.PartListExcelPathTxt.AccessibleName = "PartListExcelPathTxt"
        Me.PartListExcelPathTxt.BackColor = System.Drawing.SystemColors.HighlightText
        Me.PartListExcelPathTxt.Location = New System.Drawing.Point(10, 424)
        Me.PartListExcelPathTxt.Name = "PartListExcelPathTxt"
        Me.PartListExcelPathTxt.ReadOnly = True
        Me.PartListExcelPathTxt.Size = New System.Drawing.Size(382, 20)
        Me.PartListExcelPathTxt.TabIndex = 39
        '
        'GroupLine11
        '
        Me.GroupLine11.AccessibleName = "GroupLine11"
        Me.GroupLine11.Caption = "Excel template"
        Me.GroupLine11.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine11.Location = New System.Drawing.Point(7, 402)
        Me.GroupLine11.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine11.Name = "GroupLine11"
        Me.GroupLine11.Size = New System.Drawing.Size(448, 18)
        Me.GroupLine11.TabIndex = 38
        Me.GroupLine11.TabStop = False
        Me.GroupLine11.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Label12
        '
        Me.Label12.AccessibleName = "Label12"
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(169, 454)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(54, 13)
        Me.Label12.TabIndex = 44
        Me.Label12.Text = "Start Row"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label13
        '
        Me.Label13.AccessibleName = "Label13"
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(5, 454)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(67, 13)
        Me.Label13.TabIndex = 43
        Me.Label13.Text = "Start Column"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PartListBrowseBtn
        '
        Me.PartListBrowseBtn.AccessibleName = "PartListBrowseBtn"
        Me.PartListBrowseBtn.Location = New System.Drawing.Point(401, 420)
        Me.PartListBrowseBtn.Name = "PartListBrowseBtn"
        Me.PartListBrowseBtn.Size = New System.Drawing.Size(25, 25)
        Me.PartListBrowseBtn.TabIndex = 40
        Me.PartListBrowseBtn.Text = "..."
        Me.PartListBrowseBtn.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.AccessibleName = "Panel3"
        Me.Panel3.Controls.Add(Me.PartListMoveUpBtn)
        Me.Panel3.Controls.Add(Me.PartListMoveDownBtn)
        Me.Panel3.Controls.Add(Me.PartListAddNewBtn)
        Me.Panel3.Controls.Add(Me.PartListDeleteColumnBtn)
        Me.Panel3.Location = New System.Drawing.Point(427, 19)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(32, 177)
        Me.Panel3.TabIndex = 24
        '
        'PartListMoveUpBtn
        '
        Me.PartListMoveUpBtn.AccessibleName = "PartListMoveUpBtn"
        Me.PartListMoveUpBtn.Image = My.Resources.Resources.Up_15_10
        Me.PartListMoveUpBtn.Location = New System.Drawing.Point(4, 91)
        Me.PartListMoveUpBtn.Name = "PartListMoveUpBtn"
        Me.PartListMoveUpBtn.Size = New System.Drawing.Size(25, 25)
        Me.PartListMoveUpBtn.TabIndex = 1
        Me.PartListMoveUpBtn.UseVisualStyleBackColor = True
        '
        'PartListMoveDownBtn
        '
        Me.PartListMoveDownBtn.AccessibleName = "PartListMoveDownBtn"
        Me.PartListMoveDownBtn.Image = My.Resources.Resources.Down_15_10
        Me.PartListMoveDownBtn.Location = New System.Drawing.Point(4, 121)
        Me.PartListMoveDownBtn.Name = "PartListMoveDownBtn"
        Me.PartListMoveDownBtn.Size = New System.Drawing.Size(25, 25)
        Me.PartListMoveDownBtn.TabIndex = 2
        Me.PartListMoveDownBtn.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.PartListMoveDownBtn.UseVisualStyleBackColor = True
        '
        'PartListAddNewBtn
        '
        Me.PartListAddNewBtn.AccessibleName = "PartListAddNewBtn"
        Me.PartListAddNewBtn.BackColor = System.Drawing.Color.Transparent
        Me.PartListAddNewBtn.Image = My.Resources.Resources.New_copy
        Me.PartListAddNewBtn.Location = New System.Drawing.Point(4, 31)
        Me.PartListAddNewBtn.Name = "PartListAddNewBtn"
        Me.PartListAddNewBtn.Size = New System.Drawing.Size(25, 25)
        Me.PartListAddNewBtn.TabIndex = 0
        Me.PartListAddNewBtn.UseVisualStyleBackColor = False
        '
        'PartListDeleteColumnBtn
        '
        Me.PartListDeleteColumnBtn.AccessibleName = "PartListDeleteColumnBtn"
        Me.PartListDeleteColumnBtn.BackColor = System.Drawing.Color.Transparent
        Me.PartListDeleteColumnBtn.Image = My.Resources.Resources.DeleteSmall
        Me.PartListDeleteColumnBtn.Location = New System.Drawing.Point(4, 61)
        Me.PartListDeleteColumnBtn.Name = "PartListDeleteColumnBtn"
        Me.PartListDeleteColumnBtn.Size = New System.Drawing.Size(25, 25)
        Me.PartListDeleteColumnBtn.TabIndex = 0
        Me.PartListDeleteColumnBtn.UseVisualStyleBackColor = False
        '
        'NetListGroup
        '
        Me.NetListGroup.AccessibleName = "NetListGroup"
        Me.NetListGroup.Controls.Add(Me.GroupLine33)
        Me.NetListGroup.Controls.Add(Me.Panel16)
        Me.NetListGroup.Controls.Add(Me.HeadingCtlNet)
        Me.NetListGroup.Controls.Add(Me.rBtnNetListAscending)
        Me.NetListGroup.Controls.Add(Me.rBtnNetListDescending)
        Me.NetListGroup.Controls.Add(Me.GroupLine32)
        Me.NetListGroup.Controls.Add(Me.NetListChkUpperCase)
        Me.NetListGroup.Controls.Add(Me.GroupLine34)
        Me.NetListGroup.Controls.Add(Me.NetListTextSize)
        Me.NetListGroup.Controls.Add(Me.Label3)
        Me.NetListGroup.Controls.Add(Me.LblUnit6)
        Me.NetListGroup.Controls.Add(Me.NetListDataGridView)
        Me.NetListGroup.Controls.Add(Me.Panel6)
        Me.NetListGroup.Location = New System.Drawing.Point(785, 471)
        Me.NetListGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.NetListGroup.Name = "NetListGroup"
        Me.NetListGroup.Padding = New System.Windows.Forms.Padding(0)
        Me.NetListGroup.Size = New System.Drawing.Size(470, 440)
        Me.NetListGroup.TabIndex = 155
        Me.NetListGroup.TabStop = False
        Me.NetListGroup.Text = "Net List"
        Me.NetListGroup.Visible = False
        '
        'GroupLine33
        '
        Me.GroupLine33.AccessibleName = "GroupLine33"
        Me.GroupLine33.Caption = "Heading"
        Me.GroupLine33.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine33.Location = New System.Drawing.Point(253, 222)
        Me.GroupLine33.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine33.Name = "GroupLine33"
        Me.GroupLine33.Size = New System.Drawing.Size(202, 19)
        Me.GroupLine33.TabIndex = 129
        Me.GroupLine33.TabStop = False
        Me.GroupLine33.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'Panel16
        '
        Me.Panel16.AccessibleName = "Panel2"
        Me.Panel16.Controls.Add(Me.Net_RbtnNoHeader)
        Me.Panel16.Controls.Add(Me.Net_RbtnHeaderDown)
        Me.Panel16.Controls.Add(Me.Net_RbtnHeaderUp)
        Me.Panel16.Location = New System.Drawing.Point(250, 237)
        Me.Panel16.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel16.Name = "Panel16"
        Me.Panel16.Size = New System.Drawing.Size(160, 60)
        Me.Panel16.TabIndex = 150
        '
        'Net_RbtnNoHeader
        '
        Me.Net_RbtnNoHeader.AccessibleName = "Net_RbtnNoHeader"
        Me.Net_RbtnNoHeader.Appearance = System.Windows.Forms.Appearance.Button
        Me.Net_RbtnNoHeader.BackgroundImage = My.Resources.Resources.NoHeader
        Me.Net_RbtnNoHeader.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Net_RbtnNoHeader.FlatAppearance.BorderSize = 0
        Me.Net_RbtnNoHeader.Location = New System.Drawing.Point(79, 4)
        Me.Net_RbtnNoHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.Net_RbtnNoHeader.Name = "Net_RbtnNoHeader"
        Me.Net_RbtnNoHeader.Size = New System.Drawing.Size(32, 32)
        Me.Net_RbtnNoHeader.TabIndex = 5
        Me.Net_RbtnNoHeader.TabStop = True
        Me.Net_RbtnNoHeader.UseVisualStyleBackColor = True
        '
        'Net_RbtnHeaderDown
        '
        Me.Net_RbtnHeaderDown.AccessibleName = "Net_RbtnHeaderDown"
        Me.Net_RbtnHeaderDown.Appearance = System.Windows.Forms.Appearance.Button
        Me.Net_RbtnHeaderDown.BackgroundImage = My.Resources.Resources.HeaderDown
        Me.Net_RbtnHeaderDown.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Net_RbtnHeaderDown.FlatAppearance.BorderSize = 0
        Me.Net_RbtnHeaderDown.Location = New System.Drawing.Point(42, 4)
        Me.Net_RbtnHeaderDown.Margin = New System.Windows.Forms.Padding(0)
        Me.Net_RbtnHeaderDown.Name = "Net_RbtnHeaderDown"
        Me.Net_RbtnHeaderDown.Size = New System.Drawing.Size(32, 32)
        Me.Net_RbtnHeaderDown.TabIndex = 4
        Me.Net_RbtnHeaderDown.TabStop = True
        Me.Net_RbtnHeaderDown.UseVisualStyleBackColor = True
        '
        'Net_RbtnHeaderUp
        '
        Me.Net_RbtnHeaderUp.AccessibleName = "Net_RbtnHeaderUp"
        Me.Net_RbtnHeaderUp.Appearance = System.Windows.Forms.Appearance.Button
        Me.Net_RbtnHeaderUp.BackgroundImage = My.Resources.Resources.HeaderUp
        Me.Net_RbtnHeaderUp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Net_RbtnHeaderUp.FlatAppearance.BorderSize = 0
        Me.Net_RbtnHeaderUp.Location = New System.Drawing.Point(5, 4)
        Me.Net_RbtnHeaderUp.Margin = New System.Windows.Forms.Padding(0)
        Me.Net_RbtnHeaderUp.Name = "Net_RbtnHeaderUp"
        Me.Net_RbtnHeaderUp.Size = New System.Drawing.Size(32, 32)
        Me.Net_RbtnHeaderUp.TabIndex = 3
        Me.Net_RbtnHeaderUp.TabStop = True
        Me.Net_RbtnHeaderUp.UseVisualStyleBackColor = True
        '
        'HeadingCtlNet
        '
        Me.HeadingCtlNet.AccessibleName = "HeadingCtlNet"
        Me.HeadingCtlNet.AutoSize = True
        Me.HeadingCtlNet.BackColor = System.Drawing.Color.Transparent
        Me.HeadingCtlNet.Location = New System.Drawing.Point(195, 247)
        Me.HeadingCtlNet.Margin = New System.Windows.Forms.Padding(4)
        Me.HeadingCtlNet.MaximumSize = New System.Drawing.Size(54, 183)
        Me.HeadingCtlNet.MinimumSize = New System.Drawing.Size(54, 48)
        Me.HeadingCtlNet.Name = "HeadingCtlNet"
        Me.HeadingCtlNet.Size = New System.Drawing.Size(54, 48)
        Me.HeadingCtlNet.TabIndex = 149
        Me.HeadingCtlNet.Visible = False
        '
        'rBtnNetListAscending
        '
        Me.rBtnNetListAscending.AccessibleName = "rBtnNetListAscending"
        Me.rBtnNetListAscending.Appearance = System.Windows.Forms.Appearance.Button
        Me.rBtnNetListAscending.Image = My.Resources.Resources.Direction1
        Me.rBtnNetListAscending.Location = New System.Drawing.Point(255, 330)
        Me.rBtnNetListAscending.Name = "rBtnNetListAscending"
        Me.rBtnNetListAscending.Size = New System.Drawing.Size(32, 32)
        Me.rBtnNetListAscending.TabIndex = 133
        Me.rBtnNetListAscending.UseVisualStyleBackColor = True
        '
        'rBtnNetListDescending
        '
        Me.rBtnNetListDescending.AccessibleName = "rBtnNetListDescending"
        Me.rBtnNetListDescending.Appearance = System.Windows.Forms.Appearance.Button
        Me.rBtnNetListDescending.Image = My.Resources.Resources.Direction2
        Me.rBtnNetListDescending.Location = New System.Drawing.Point(292, 330)
        Me.rBtnNetListDescending.Name = "rBtnNetListDescending"
        Me.rBtnNetListDescending.Size = New System.Drawing.Size(32, 32)
        Me.rBtnNetListDescending.TabIndex = 133
        Me.rBtnNetListDescending.UseVisualStyleBackColor = True
        '
        'GroupLine32
        '
        Me.GroupLine32.AccessibleName = "GroupLine32"
        Me.GroupLine32.Caption = "Direction"
        Me.GroupLine32.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine32.Location = New System.Drawing.Point(253, 309)
        Me.GroupLine32.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine32.Name = "GroupLine32"
        Me.GroupLine32.Size = New System.Drawing.Size(202, 19)
        Me.GroupLine32.TabIndex = 130
        Me.GroupLine32.TabStop = False
        Me.GroupLine32.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'NetListChkUpperCase
        '
        Me.NetListChkUpperCase.AccessibleName = "NetListChkUpperCase"
        Me.NetListChkUpperCase.AutoSize = True
        Me.NetListChkUpperCase.Location = New System.Drawing.Point(10, 242)
        Me.NetListChkUpperCase.Name = "NetListChkUpperCase"
        Me.NetListChkUpperCase.Size = New System.Drawing.Size(130, 17)
        Me.NetListChkUpperCase.TabIndex = 128
        Me.NetListChkUpperCase.Text = "Display in Upper Case"
        Me.NetListChkUpperCase.UseVisualStyleBackColor = True
        '
        'GroupLine34
        '
        Me.GroupLine34.AccessibleName = "GroupLine34"
        Me.GroupLine34.Caption = "Text"
        Me.GroupLine34.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine34.Location = New System.Drawing.Point(8, 222)
        Me.GroupLine34.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine34.Name = "GroupLine34"
        Me.GroupLine34.Size = New System.Drawing.Size(211, 19)
        Me.GroupLine34.TabIndex = 127
        Me.GroupLine34.TabStop = False
        Me.GroupLine34.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'NetListTextSize
        '
        Me.NetListTextSize.AccessibleName = "NetListTextSize"
        Me.NetListTextSize.DecimalPlaces = 2
        Me.NetListTextSize.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NetListTextSize.InterceptArrowKeys = False
        Me.NetListTextSize.Location = New System.Drawing.Point(70, 267)
        Me.NetListTextSize.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NetListTextSize.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NetListTextSize.Name = "NetListTextSize"
        Me.NetListTextSize.Size = New System.Drawing.Size(64, 20)
        Me.NetListTextSize.TabIndex = 124
        Me.NetListTextSize.Value = New Decimal(New Integer() {13, 0, 0, 131072})
        '
        'Label3
        '
        Me.Label3.AccessibleName = "Label3"
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(7, 269)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(27, 13)
        Me.Label3.TabIndex = 125
        Me.Label3.Text = "Size"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblUnit6
        '
        Me.LblUnit6.AccessibleName = "LblUnit6"
        Me.LblUnit6.AutoSize = True
        Me.LblUnit6.BackColor = System.Drawing.Color.Transparent
        Me.LblUnit6.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblUnit6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblUnit6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblUnit6.Location = New System.Drawing.Point(136, 270)
        Me.LblUnit6.Name = "LblUnit6"
        Me.LblUnit6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblUnit6.Size = New System.Drawing.Size(27, 13)
        Me.LblUnit6.TabIndex = 126
        Me.LblUnit6.Text = "inch"
        '
        'NetListDataGridView
        '
        Me.NetListDataGridView.AccessibleName = "NetListDataGridView"
        Me.NetListDataGridView.AllowUserToAddRows = False
        Me.NetListDataGridView.AllowUserToDeleteRows = False
        Me.NetListDataGridView.AllowUserToResizeRows = False
        DataGridViewCellStyle25.BackColor = System.Drawing.Color.WhiteSmoke
        Me.NetListDataGridView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle25
        Me.NetListDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.NetListDataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.NetListDataGridView.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle26.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle26.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle26.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle26.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle26.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle26.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle26.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.NetListDataGridView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle26
        Me.NetListDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.NetListDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn6, Me.DataGridViewTextBoxColumn18, Me.DataGridViewTextBoxColumn19, Me.DataGridViewTextBoxColumn20})
        Me.NetListDataGridView.Cursor = System.Windows.Forms.Cursors.Default
        DataGridViewCellStyle27.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle27.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle27.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle27.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle27.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle27.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle27.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.NetListDataGridView.DefaultCellStyle = DataGridViewCellStyle27
        Me.NetListDataGridView.Location = New System.Drawing.Point(10, 19)
        Me.NetListDataGridView.Name = "NetListDataGridView"
        DataGridViewCellStyle28.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle28.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle28.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle28.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle28.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle28.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle28.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.NetListDataGridView.RowHeadersDefaultCellStyle = DataGridViewCellStyle28
        Me.NetListDataGridView.RowHeadersVisible = False
        Me.NetListDataGridView.RowHeadersWidth = 20
        Me.NetListDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.NetListDataGridView.Size = New System.Drawing.Size(415, 178)
        Me.NetListDataGridView.TabIndex = 25
        Me.NetListDataGridView.TabStop = False
        '
        'DataGridViewTextBoxColumn6
        '
        DataGridViewCellStyle29.BackColor = System.Drawing.SystemColors.ControlLight
        Me.DataGridViewTextBoxColumn6.DefaultCellStyle = DataGridViewCellStyle29
        Me.DataGridViewTextBoxColumn6.FillWeight = 99.49239!
        Me.DataGridViewTextBoxColumn6.HeaderText = "Property Name"
        Me.DataGridViewTextBoxColumn6.MinimumWidth = 85
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.ReadOnly = True
        Me.DataGridViewTextBoxColumn6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn6.Visible = False
        '
        'DataGridViewTextBoxColumn18
        '
        Me.DataGridViewTextBoxColumn18.FillWeight = 99.49239!
        Me.DataGridViewTextBoxColumn18.HeaderText = "Property Name"
        Me.DataGridViewTextBoxColumn18.MinimumWidth = 85
        Me.DataGridViewTextBoxColumn18.Name = "DataGridViewTextBoxColumn18"
        Me.DataGridViewTextBoxColumn18.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn19
        '
        Me.DataGridViewTextBoxColumn19.HeaderText = "Alignment"
        Me.DataGridViewTextBoxColumn19.MinimumWidth = 40
        Me.DataGridViewTextBoxColumn19.Name = "DataGridViewTextBoxColumn19"
        '
        'DataGridViewTextBoxColumn20
        '
        Me.DataGridViewTextBoxColumn20.FillWeight = 101.5228!
        Me.DataGridViewTextBoxColumn20.HeaderText = "Width"
        Me.DataGridViewTextBoxColumn20.MinimumWidth = 40
        Me.DataGridViewTextBoxColumn20.Name = "DataGridViewTextBoxColumn20"
        Me.DataGridViewTextBoxColumn20.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Panel6
        '
        Me.Panel6.AccessibleName = "Panel6"
        Me.Panel6.Controls.Add(Me.NetListMoveUpBtn)
        Me.Panel6.Controls.Add(Me.NetListMoveDownBtn)
        Me.Panel6.Location = New System.Drawing.Point(427, 19)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(32, 178)
        Me.Panel6.TabIndex = 24
        '
        'NetListMoveUpBtn
        '
        Me.NetListMoveUpBtn.AccessibleName = "NetListMoveUpBtn"
        Me.NetListMoveUpBtn.Image = My.Resources.Resources.Up_15_10
        Me.NetListMoveUpBtn.Location = New System.Drawing.Point(4, 61)
        Me.NetListMoveUpBtn.Name = "NetListMoveUpBtn"
        Me.NetListMoveUpBtn.Size = New System.Drawing.Size(25, 25)
        Me.NetListMoveUpBtn.TabIndex = 1
        Me.NetListMoveUpBtn.UseVisualStyleBackColor = True
        '
        'NetListMoveDownBtn
        '
        Me.NetListMoveDownBtn.AccessibleName = "NetListMoveDownBtn"
        Me.NetListMoveDownBtn.Image = My.Resources.Resources.Down_15_10
        Me.NetListMoveDownBtn.Location = New System.Drawing.Point(4, 91)
        Me.NetListMoveDownBtn.Name = "NetListMoveDownBtn"
        Me.NetListMoveDownBtn.Size = New System.Drawing.Size(25, 25)
        Me.NetListMoveDownBtn.TabIndex = 2
        Me.NetListMoveDownBtn.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.NetListMoveDownBtn.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'ContextMenuFolder
        '
        Me.ContextMenuFolder.AccessibleName = "ContextMenuFolder"
        Me.ContextMenuFolder.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuFolder.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmAddNewFolder, Me.tsmRenameFolder, Me.tsmDeleteFolder})
        Me.ContextMenuFolder.Name = "ContextMenuFolder"
        Me.ContextMenuFolder.Size = New System.Drawing.Size(124, 70)
        '
        'tsmAddNewFolder
        '
        Me.tsmAddNewFolder.AccessibleName = "tsmAddNewFolder"
        Me.tsmAddNewFolder.Name = "tsmAddNewFolder"
        Me.tsmAddNewFolder.Size = New System.Drawing.Size(123, 22)
        Me.tsmAddNewFolder.Text = "Add New"
        '
        'tsmRenameFolder
        '
        Me.tsmRenameFolder.AccessibleName = "tsmRenameFolder"
        Me.tsmRenameFolder.Name = "tsmRenameFolder"
        Me.tsmRenameFolder.Size = New System.Drawing.Size(123, 22)
        Me.tsmRenameFolder.Text = "Rename"
        '
        'tsmDeleteFolder
        '
        Me.tsmDeleteFolder.AccessibleName = "tsmDeleteFolder"
        Me.tsmDeleteFolder.Name = "tsmDeleteFolder"
        Me.tsmDeleteFolder.Size = New System.Drawing.Size(123, 22)
        Me.tsmDeleteFolder.Text = "Delete"
        '
        'ListsCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.SplitContainer1)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "ListsCtl"
        Me.Padding = New System.Windows.Forms.Padding(6, 0, 0, 0)
        Me.Size = New System.Drawing.Size(1298, 921)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.PanelLeft.ResumeLayout(False)
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelBottom.PerformLayout()
        Me.PortListGroup.ResumeLayout(False)
        Me.PortListGroup.PerformLayout()
        Me.Panel12.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        CType(Me.PortListTextSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PortListDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.HoseConnectorListGroup.ResumeLayout(False)
        Me.HoseConnectorListGroup.PerformLayout()
        Me.Panel14.ResumeLayout(False)
        Me.HoseConnectorPanel1.ResumeLayout(False)
        CType(Me.HoseConnectorDataGridColumnView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HoseConnectorTextSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HoseConnectorPanel.ResumeLayout(False)
        Me.Pipe_TubeListGroup.ResumeLayout(False)
        Me.Pipe_TubeListGroup.PerformLayout()
        Me.Panel13.ResumeLayout(False)
        Me.Pipe_TubePanel1.ResumeLayout(False)
        CType(Me.Pipe_TubeDataGridColumnView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pipe_TubeTextSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Pipe_TubePanel.ResumeLayout(False)
        Me.DesignListGroup.ResumeLayout(False)
        Me.DesignListGroup.PerformLayout()
        Me.Panel18.ResumeLayout(False)
        Me.Panel10.ResumeLayout(False)
        CType(Me.DesignNoteTextSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DesignListDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel7.ResumeLayout(False)
        Me.HoseAssemblyListGroup.ResumeLayout(False)
        Me.HoseAssemblyListGroup.PerformLayout()
        Me.Panel15.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        CType(Me.HoseAssemblyListTextSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HoseAssemblyListDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel5.ResumeLayout(False)
        Me.ActuationListGroup.ResumeLayout(False)
        Me.ActuationListGroup.PerformLayout()
        Me.Panel17.ResumeLayout(False)
        CType(Me.ActuationDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ActuationListTextSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.PartListGroup.ResumeLayout(False)
        Me.PartListGroup.PerformLayout()
        Me.Panel11.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.PartListDataGridColumnView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PartListTextSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.NetListGroup.ResumeLayout(False)
        Me.NetListGroup.PerformLayout()
        Me.Panel16.ResumeLayout(False)
        CType(Me.NetListTextSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NetListDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel6.ResumeLayout(False)
        Me.ContextMenuFolder.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub


End Class
