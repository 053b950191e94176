Partial Class EditSolenoidInfo
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle42 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle43 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle44 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle45 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle46 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle47 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle48 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.BtnMoveDown = New System.Windows.Forms.Button()
        Me.BtnMoveUp = New System.Windows.Forms.Button()
        Me.BtnDelete = New System.Windows.Forms.Button()
        Me.ButtModifyFunc = New System.Windows.Forms.Button()
        Me.butAddSelected = New System.Windows.Forms.Button()
        Me.ButtAddFunc = New System.Windows.Forms.Button()
        Me.LblFunctionDisp = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.GroupLineFunction = New System.Windows.Forms.Label()
        Me.lblLinkedSolenoidStatus = New System.Windows.Forms.Label()
        Me.DGVFunctionalDesc = New System.Windows.Forms.DataGridView()
        Me.Description = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IsVisible = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DGVSolenoidName = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewCheckBoxColumn1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.SubSysInfo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.txtFunction = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LbFunctions = New System.Windows.Forms.ListBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel2.SuspendLayout()
        CType(Me.DGVFunctionalDesc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGVSolenoidName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnOK
        '
        Me.BtnOK.AccessibleName = "BtnOK"
        Me.BtnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnOK.Location = New System.Drawing.Point(583, 231)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(75, 25)
        Me.BtnOK.TabIndex = 0
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.AccessibleName = "BtnCancel"
        Me.BtnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnCancel.Location = New System.Drawing.Point(663, 231)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 25)
        Me.BtnCancel.TabIndex = 1
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'BtnMoveDown
        '
        Me.BtnMoveDown.AccessibleName = "BtnMoveDown"
        Me.BtnMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnMoveDown.Enabled = False
        Me.BtnMoveDown.Image = My.Resources.Resources.Down_15_10
        Me.BtnMoveDown.Location = New System.Drawing.Point(144, 192)
        Me.BtnMoveDown.Name = "BtnMoveDown"
        Me.BtnMoveDown.Size = New System.Drawing.Size(25, 25)
        Me.BtnMoveDown.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.BtnMoveDown, "Move Down")
        Me.BtnMoveDown.UseVisualStyleBackColor = True
        '
        'BtnMoveUp
        '
        Me.BtnMoveUp.AccessibleName = "BtnMoveUp"
        Me.BtnMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnMoveUp.Enabled = False
        Me.BtnMoveUp.Image = My.Resources.Resources.Up_15_10
        Me.BtnMoveUp.Location = New System.Drawing.Point(175, 192)
        Me.BtnMoveUp.Name = "BtnMoveUp"
        Me.BtnMoveUp.Size = New System.Drawing.Size(25, 25)
        Me.BtnMoveUp.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.BtnMoveUp, "Move Up")
        Me.BtnMoveUp.UseVisualStyleBackColor = True
        '
        'BtnDelete
        '
        Me.BtnDelete.AccessibleName = "BtnDelete"
        Me.BtnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnDelete.Enabled = False
        Me.BtnDelete.Image = My.Resources.Resources.DeleteSmall
        Me.BtnDelete.Location = New System.Drawing.Point(205, 192)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.Size = New System.Drawing.Size(25, 25)
        Me.BtnDelete.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.BtnDelete, "Delete")
        Me.BtnDelete.UseVisualStyleBackColor = True
        '
        'ButtModifyFunc
        '
        Me.ButtModifyFunc.AccessibleName = "ButtModifyFunc"
        Me.ButtModifyFunc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtModifyFunc.Enabled = False
        Me.ButtModifyFunc.Image = My.Resources.Resources.Update
        Me.ButtModifyFunc.Location = New System.Drawing.Point(201, 195)
        Me.ButtModifyFunc.Name = "ButtModifyFunc"
        Me.ButtModifyFunc.Size = New System.Drawing.Size(25, 25)
        Me.ButtModifyFunc.TabIndex = 133
        Me.ToolTip1.SetToolTip(Me.ButtModifyFunc, "Rename")
        Me.ButtModifyFunc.UseVisualStyleBackColor = True
        '
        'butAddSelected
        '
        Me.butAddSelected.AccessibleName = "butAddSelected"
        Me.butAddSelected.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butAddSelected.Enabled = False
        Me.butAddSelected.Location = New System.Drawing.Point(3, 63)
        Me.butAddSelected.Name = "butAddSelected"
        Me.butAddSelected.Size = New System.Drawing.Size(30, 25)
        Me.butAddSelected.TabIndex = 29
        Me.butAddSelected.Text = "<<"
        Me.ToolTip1.SetToolTip(Me.butAddSelected, "Add selected functions")
        Me.butAddSelected.UseVisualStyleBackColor = True
        '
        'ButtAddFunc
        '
        Me.ButtAddFunc.AccessibleName = "ButtAddFunc"
        Me.ButtAddFunc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtAddFunc.Enabled = False
        Me.ButtAddFunc.Image = My.Resources.Resources.New_copy
        Me.ButtAddFunc.Location = New System.Drawing.Point(171, 195)
        Me.ButtAddFunc.Name = "ButtAddFunc"
        Me.ButtAddFunc.Size = New System.Drawing.Size(25, 25)
        Me.ButtAddFunc.TabIndex = 134
        Me.ToolTip1.SetToolTip(Me.ButtAddFunc, "Add")
        Me.ButtAddFunc.UseVisualStyleBackColor = True
        '
        'LblFunctionDisp
        '
        Me.LblFunctionDisp.AccessibleName = "LblFunctionDisp"
        Me.LblFunctionDisp.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblFunctionDisp.BackColor = System.Drawing.SystemColors.Window
        Me.LblFunctionDisp.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblFunctionDisp.ForeColor = System.Drawing.SystemColors.Highlight
        Me.LblFunctionDisp.Location = New System.Drawing.Point(22, 78)
        Me.LblFunctionDisp.Name = "LblFunctionDisp"
        Me.LblFunctionDisp.Size = New System.Drawing.Size(186, 47)
        Me.LblFunctionDisp.TabIndex = 136
        Me.LblFunctionDisp.Text = "There is no function to display."
        Me.LblFunctionDisp.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LblFunctionDisp.Visible = False
        '
        'Panel2
        '
        Me.Panel2.AccessibleName = "Panel2"
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.GroupLineFunction)
        Me.Panel2.Controls.Add(Me.lblLinkedSolenoidStatus)
        Me.Panel2.Controls.Add(Me.BtnMoveDown)
        Me.Panel2.Controls.Add(Me.DGVFunctionalDesc)
        Me.Panel2.Controls.Add(Me.BtnMoveUp)
        Me.Panel2.Controls.Add(Me.BtnDelete)
        Me.Panel2.Location = New System.Drawing.Point(241, 1)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(230, 219)
        Me.Panel2.TabIndex = 135
        '
        'GroupLineFunction
        '
        Me.GroupLineFunction.AccessibleName = "GroupLineFunction"
        Me.GroupLineFunction.AutoSize = True
        Me.GroupLineFunction.Location = New System.Drawing.Point(1, 7)
        Me.GroupLineFunction.Name = "GroupLineFunction"
        Me.GroupLineFunction.Size = New System.Drawing.Size(39, 13)
        Me.GroupLineFunction.TabIndex = 126
        Me.GroupLineFunction.Text = "Label1"
        '
        'lblLinkedSolenoidStatus
        '
        Me.lblLinkedSolenoidStatus.AccessibleName = "lblLinkedSolenoidStatus"
        Me.lblLinkedSolenoidStatus.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLinkedSolenoidStatus.BackColor = System.Drawing.SystemColors.Window
        Me.lblLinkedSolenoidStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLinkedSolenoidStatus.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblLinkedSolenoidStatus.Location = New System.Drawing.Point(16, 79)
        Me.lblLinkedSolenoidStatus.Name = "lblLinkedSolenoidStatus"
        Me.lblLinkedSolenoidStatus.Size = New System.Drawing.Size(195, 39)
        Me.lblLinkedSolenoidStatus.TabIndex = 125
        Me.lblLinkedSolenoidStatus.Text = "There is no function to display."
        Me.lblLinkedSolenoidStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblLinkedSolenoidStatus.Visible = False
        '
        'DGVFunctionalDesc
        '
        Me.DGVFunctionalDesc.AccessibleName = "DGVFunctionalDesc"
        Me.DGVFunctionalDesc.AllowUserToAddRows = False
        Me.DGVFunctionalDesc.AllowUserToDeleteRows = False
        Me.DGVFunctionalDesc.AllowUserToResizeColumns = False
        Me.DGVFunctionalDesc.AllowUserToResizeRows = False
        DataGridViewCellStyle42.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DGVFunctionalDesc.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle42
        Me.DGVFunctionalDesc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DGVFunctionalDesc.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DGVFunctionalDesc.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DGVFunctionalDesc.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.DGVFunctionalDesc.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle43.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle43.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle43.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle43.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle43.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle43.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle43.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGVFunctionalDesc.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle43
        Me.DGVFunctionalDesc.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVFunctionalDesc.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Description, Me.IsVisible})
        Me.DGVFunctionalDesc.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DGVFunctionalDesc.GridColor = System.Drawing.SystemColors.Control
        Me.DGVFunctionalDesc.Location = New System.Drawing.Point(3, 26)
        Me.DGVFunctionalDesc.Name = "DGVFunctionalDesc"
        Me.DGVFunctionalDesc.RowHeadersVisible = False
        Me.DGVFunctionalDesc.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGVFunctionalDesc.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVFunctionalDesc.ShowCellErrors = False
        Me.DGVFunctionalDesc.ShowRowErrors = False
        Me.DGVFunctionalDesc.Size = New System.Drawing.Size(226, 159)
        Me.DGVFunctionalDesc.TabIndex = 22
        '
        'Description
        '
        Me.Description.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Description.FillWeight = 90.0!
        Me.Description.HeaderText = "Function"
        Me.Description.Name = "Description"
        Me.Description.ReadOnly = True
        Me.Description.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'IsVisible
        '
        Me.IsVisible.HeaderText = "Show"
        Me.IsVisible.MinimumWidth = 60
        Me.IsVisible.Name = "IsVisible"
        Me.IsVisible.Width = 60
        '
        'DGVSolenoidName
        '
        Me.DGVSolenoidName.AccessibleName = "DGVSolenoidName"
        Me.DGVSolenoidName.AllowUserToAddRows = False
        Me.DGVSolenoidName.AllowUserToDeleteRows = False
        Me.DGVSolenoidName.AllowUserToResizeColumns = False
        Me.DGVSolenoidName.AllowUserToResizeRows = False
        DataGridViewCellStyle44.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DGVSolenoidName.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle44
        Me.DGVSolenoidName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DGVSolenoidName.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DGVSolenoidName.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DGVSolenoidName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DGVSolenoidName.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.DGVSolenoidName.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVSolenoidName.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.ColID, Me.DataGridViewCheckBoxColumn1, Me.SubSysInfo})
        Me.DGVSolenoidName.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DGVSolenoidName.GridColor = System.Drawing.SystemColors.Control
        Me.DGVSolenoidName.Location = New System.Drawing.Point(10, 27)
        Me.DGVSolenoidName.MultiSelect = False
        Me.DGVSolenoidName.Name = "DGVSolenoidName"
        Me.DGVSolenoidName.RowHeadersVisible = False
        Me.DGVSolenoidName.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle45.SelectionBackColor = System.Drawing.SystemColors.Highlight
        Me.DGVSolenoidName.RowsDefaultCellStyle = DataGridViewCellStyle45
        Me.DGVSolenoidName.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DGVSolenoidName.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVSolenoidName.ShowCellErrors = False
        Me.DGVSolenoidName.Size = New System.Drawing.Size(224, 159)
        Me.DGVSolenoidName.TabIndex = 129
        '
        'DataGridViewTextBoxColumn1
        '
        DataGridViewCellStyle46.BackColor = System.Drawing.SystemColors.Control
        Me.DataGridViewTextBoxColumn1.DefaultCellStyle = DataGridViewCellStyle46
        Me.DataGridViewTextBoxColumn1.HeaderText = "Item ID"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn1.Visible = False
        Me.DataGridViewTextBoxColumn1.Width = 90
        '
        'ColID
        '
        Me.ColID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle47.SelectionBackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle47.SelectionForeColor = System.Drawing.SystemColors.WindowText
        Me.ColID.DefaultCellStyle = DataGridViewCellStyle47
        Me.ColID.HeaderText = "Solenoid ID"
        Me.ColID.Name = "ColID"
        Me.ColID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewCheckBoxColumn1
        '
        DataGridViewCellStyle48.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle48.NullValue = False
        DataGridViewCellStyle48.SelectionBackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle48.SelectionForeColor = System.Drawing.SystemColors.WindowText
        Me.DataGridViewCheckBoxColumn1.DefaultCellStyle = DataGridViewCellStyle48
        Me.DataGridViewCheckBoxColumn1.HeaderText = "Show"
        Me.DataGridViewCheckBoxColumn1.MinimumWidth = 40
        Me.DataGridViewCheckBoxColumn1.Name = "DataGridViewCheckBoxColumn1"
        Me.DataGridViewCheckBoxColumn1.Width = 40
        '
        'SubSysInfo
        '
        Me.SubSysInfo.HeaderText = "SubSysInfo"
        Me.SubSysInfo.Name = "SubSysInfo"
        Me.SubSysInfo.Visible = False
        '
        'txtFunction
        '
        Me.txtFunction.AccessibleName = "txtFunction"
        Me.txtFunction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFunction.Location = New System.Drawing.Point(0, 199)
        Me.txtFunction.Name = "txtFunction"
        Me.txtFunction.Size = New System.Drawing.Size(165, 20)
        Me.txtFunction.TabIndex = 130
        '
        'Panel1
        '
        Me.Panel1.AccessibleName = "Panel1"
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.butAddSelected)
        Me.Panel1.Location = New System.Drawing.Point(472, 29)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(37, 149)
        Me.Panel1.TabIndex = 132
        '
        'LbFunctions
        '
        Me.LbFunctions.AccessibleName = "LbFunctions"
        Me.LbFunctions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LbFunctions.FormattingEnabled = True
        Me.LbFunctions.HorizontalScrollbar = True
        Me.LbFunctions.Location = New System.Drawing.Point(0, 29)
        Me.LbFunctions.Name = "LbFunctions"
        Me.LbFunctions.Size = New System.Drawing.Size(225, 160)
        Me.LbFunctions.TabIndex = 131
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.Controls.Add(Me.LblFunctionDisp)
        Me.Panel3.Controls.Add(Me.txtFunction)
        Me.Panel3.Controls.Add(Me.ButtModifyFunc)
        Me.Panel3.Controls.Add(Me.LbFunctions)
        Me.Panel3.Controls.Add(Me.ButtAddFunc)
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Location = New System.Drawing.Point(512, -2)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(227, 223)
        Me.Panel3.TabIndex = 137
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(-2, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 13)
        Me.Label1.TabIndex = 137
        Me.Label1.Text = "Functions"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 13)
        Me.Label2.TabIndex = 138
        Me.Label2.Text = "Solenoids"
        '
        'EditSolenoidInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(747, 266)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.DGVSolenoidName)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Location = New System.Drawing.Point(1, 58)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(763, 302)
        Me.Name = "EditSolenoidInfo"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Edit Solenoid Information"
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.DGVFunctionalDesc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGVSolenoidName, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents LblFunctionDisp As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lblLinkedSolenoidStatus As System.Windows.Forms.Label
    Friend WithEvents BtnMoveDown As System.Windows.Forms.Button
    Friend WithEvents DGVFunctionalDesc As System.Windows.Forms.DataGridView
    Friend WithEvents BtnMoveUp As System.Windows.Forms.Button
    Friend WithEvents BtnDelete As System.Windows.Forms.Button
End Class
