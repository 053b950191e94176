Partial Class FShowNetList
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.cmdExport = New System.Windows.Forms.Button()
        Me.lblFreePorts = New System.Windows.Forms.Label()
        Me.txtFreePorts = New System.Windows.Forms.TextBox()
        Me.ListNet = New System.Windows.Forms.ListView()
        Me.cmdClearDots = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdRename = New System.Windows.Forms.Button()
        Me.txtNetName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PanelNetList = New System.Windows.Forms.Panel()
        Me.NetListDataGridView = New System.Windows.Forms.DataGridView()
        Me.NetName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NetList = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NetPressure = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Status = New System.Windows.Forms.DataGridViewImageColumn()
        Me.PanelBotton = New System.Windows.Forms.Panel()
        Me.ButtInsert = New System.Windows.Forms.Button()
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.BtnRecreate = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.PanelNetList.SuspendLayout()
        CType(Me.NetListDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelBotton.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdExport
        '
        Me.cmdExport.AccessibleName = "cmdExport"
        Me.cmdExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExport.Location = New System.Drawing.Point(200, 13)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(75, 25)
        Me.cmdExport.TabIndex = 2
        Me.cmdExport.Text = "Export"
        '
        'lblFreePorts
        '
        Me.lblFreePorts.AccessibleName = "lblFreePorts"
        Me.lblFreePorts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFreePorts.Location = New System.Drawing.Point(12, 306)
        Me.lblFreePorts.Name = "lblFreePorts"
        Me.lblFreePorts.Size = New System.Drawing.Size(152, 13)
        Me.lblFreePorts.TabIndex = 4
        Me.lblFreePorts.Text = "Free Ports Available"
        Me.lblFreePorts.Visible = False
        '
        'txtFreePorts
        '
        Me.txtFreePorts.AccessibleName = "txtFreePorts"
        Me.txtFreePorts.AllowDrop = True
        Me.txtFreePorts.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFreePorts.Location = New System.Drawing.Point(12, 325)
        Me.txtFreePorts.Multiline = True
        Me.txtFreePorts.Name = "txtFreePorts"
        Me.txtFreePorts.ReadOnly = True
        Me.txtFreePorts.Size = New System.Drawing.Size(312, 48)
        Me.txtFreePorts.TabIndex = 5
        Me.txtFreePorts.Visible = False
        '
        'ListNet
        '
        Me.ListNet.AccessibleName = "ListNet"
        Me.ListNet.FullRowSelect = True
        Me.ListNet.Location = New System.Drawing.Point(389, 12)
        Me.ListNet.MultiSelect = False
        Me.ListNet.Name = "ListNet"
        Me.ListNet.Size = New System.Drawing.Size(288, 224)
        Me.ListNet.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListNet.TabIndex = 6
        Me.ListNet.UseCompatibleStateImageBehavior = False
        Me.ListNet.View = System.Windows.Forms.View.Details
        Me.ListNet.Visible = False
        '
        'cmdClearDots
        '
        Me.cmdClearDots.AccessibleName = "cmdClearDots"
        Me.cmdClearDots.Location = New System.Drawing.Point(79, 13)
        Me.cmdClearDots.Name = "cmdClearDots"
        Me.cmdClearDots.Size = New System.Drawing.Size(75, 25)
        Me.cmdClearDots.TabIndex = 3
        Me.cmdClearDots.Text = "Clear Flags"
        '
        'cmdOK
        '
        Me.cmdOK.AccessibleName = "cmdOK"
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(360, 13)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 25)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        '
        'cmdRename
        '
        Me.cmdRename.AccessibleName = "cmdRename"
        Me.cmdRename.Location = New System.Drawing.Point(610, 248)
        Me.cmdRename.Name = "cmdRename"
        Me.cmdRename.Size = New System.Drawing.Size(64, 25)
        Me.cmdRename.TabIndex = 9
        Me.cmdRename.Text = "Rename"
        Me.cmdRename.Visible = False
        '
        'txtNetName
        '
        Me.txtNetName.AccessibleName = "txtNetName"
        Me.txtNetName.Location = New System.Drawing.Point(450, 250)
        Me.txtNetName.Name = "txtNetName"
        Me.txtNetName.Size = New System.Drawing.Size(152, 20)
        Me.txtNetName.TabIndex = 10
        Me.txtNetName.Visible = False
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        Me.Label1.Location = New System.Drawing.Point(386, 252)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 16)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Net Name"
        Me.Label1.Visible = False
        '
        'PanelNetList
        '
        Me.PanelNetList.AccessibleName = "PanelNetList"
        Me.PanelNetList.Controls.Add(Me.NetListDataGridView)
        Me.PanelNetList.Controls.Add(Me.PanelBotton)
        Me.PanelNetList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelNetList.Location = New System.Drawing.Point(0, 0)
        Me.PanelNetList.Name = "PanelNetList"
        Me.PanelNetList.Padding = New System.Windows.Forms.Padding(10, 10, 10, 7)
        Me.PanelNetList.Size = New System.Drawing.Size(534, 328)
        Me.PanelNetList.TabIndex = 13
        '
        'NetListDataGridView
        '
        Me.NetListDataGridView.AccessibleName = "NetListDataGridView"
        Me.NetListDataGridView.AllowUserToAddRows = False
        Me.NetListDataGridView.AllowUserToDeleteRows = False
        Me.NetListDataGridView.AllowUserToResizeRows = False
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.NetListDataGridView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle2
        Me.NetListDataGridView.BackgroundColor = System.Drawing.Color.White
        Me.NetListDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.NetListDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.NetName, Me.NetList, Me.NetPressure, Me.Status})
        Me.NetListDataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NetListDataGridView.Location = New System.Drawing.Point(10, 10)
        Me.NetListDataGridView.MultiSelect = False
        Me.NetListDataGridView.Name = "NetListDataGridView"
        Me.NetListDataGridView.RowHeadersVisible = False
        Me.NetListDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.NetListDataGridView.Size = New System.Drawing.Size(514, 271)
        Me.NetListDataGridView.TabIndex = 0
        '
        'NetName
        '
        Me.NetName.HeaderText = "Net Name"
        Me.NetName.MinimumWidth = 50
        Me.NetName.Name = "NetName"
        Me.NetName.Width = 80
        '
        'NetList
        '
        Me.NetList.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.NetList.HeaderText = "Net List"
        Me.NetList.MinimumWidth = 120
        Me.NetList.Name = "NetList"
        Me.NetList.ReadOnly = True
        Me.NetList.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'NetPressure
        '
        Me.NetPressure.FillWeight = 140.0!
        Me.NetPressure.HeaderText = "Net Pressure"
        Me.NetPressure.Name = "NetPressure"
        Me.NetPressure.Width = 140
        '
        'Status
        '
        Me.Status.HeaderText = "Status"
        Me.Status.MinimumWidth = 25
        Me.Status.Name = "Status"
        Me.Status.Width = 50
        '
        'PanelBotton
        '
        Me.PanelBotton.AccessibleName = "PanelBotton"
        Me.PanelBotton.Controls.Add(Me.ButtInsert)
        Me.PanelBotton.Controls.Add(Me.ButCancel)
        Me.PanelBotton.Controls.Add(Me.BtnRecreate)
        Me.PanelBotton.Controls.Add(Me.cmdExport)
        Me.PanelBotton.Controls.Add(Me.cmdClearDots)
        Me.PanelBotton.Controls.Add(Me.cmdOK)
        Me.PanelBotton.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBotton.Location = New System.Drawing.Point(10, 281)
        Me.PanelBotton.Name = "PanelBotton"
        Me.PanelBotton.Size = New System.Drawing.Size(514, 40)
        Me.PanelBotton.TabIndex = 13
        '
        'ButtInsert
        '
        Me.ButtInsert.AccessibleName = "ButtInsert"
        Me.ButtInsert.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtInsert.Location = New System.Drawing.Point(280, 13)
        Me.ButtInsert.Name = "ButtInsert"
        Me.ButtInsert.Size = New System.Drawing.Size(75, 25)
        Me.ButtInsert.TabIndex = 5
        Me.ButtInsert.Text = "Insert"
        Me.ButtInsert.UseVisualStyleBackColor = True
        '
        'ButCancel
        '
        Me.ButCancel.AccessibleName = "ButCancel"
        Me.ButCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButCancel.Location = New System.Drawing.Point(440, 13)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButCancel.TabIndex = 4
        Me.ButCancel.Text = "Cancel"
        Me.ButCancel.UseVisualStyleBackColor = True
        '
        'BtnRecreate
        '
        Me.BtnRecreate.AccessibleName = "BtnRecreate"
        Me.BtnRecreate.Location = New System.Drawing.Point(-1, 13)
        Me.BtnRecreate.Name = "BtnRecreate"
        Me.BtnRecreate.Size = New System.Drawing.Size(75, 25)
        Me.BtnRecreate.TabIndex = 1
        Me.BtnRecreate.Text = "Recreate"
        Me.BtnRecreate.UseVisualStyleBackColor = True
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'FShowNetList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(534, 328)
        Me.Controls.Add(Me.PanelNetList)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtNetName)
        Me.Controls.Add(Me.cmdRename)
        Me.Controls.Add(Me.ListNet)
        Me.Controls.Add(Me.lblFreePorts)
        Me.Controls.Add(Me.txtFreePorts)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(550, 326)
        Me.Name = "FShowNetList"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Create Net List"
        Me.PanelNetList.ResumeLayout(False)
        CType(Me.NetListDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBotton.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PanelNetList As System.Windows.Forms.Panel
    Friend WithEvents PanelBotton As System.Windows.Forms.Panel
    Friend WithEvents NetListDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents BtnRecreate As System.Windows.Forms.Button
    Friend WithEvents ButCancel As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ButtInsert As System.Windows.Forms.Button
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents NetName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NetList As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NetPressure As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Status As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents cmdExport As System.Windows.Forms.Button
    Friend WithEvents lblFreePorts As System.Windows.Forms.Label
    Friend WithEvents txtFreePorts As System.Windows.Forms.TextBox
    Friend WithEvents ListNet As System.Windows.Forms.ListView
    Friend WithEvents cmdClearDots As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdRename As System.Windows.Forms.Button
    Friend WithEvents txtNetName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
