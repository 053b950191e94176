<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditPortName
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.DataGridViewPorts = New System.Windows.Forms.DataGridView()
        Me.GroupLine5 = New HyDrawControls.GroupLine()
        Me.chkName = New System.Windows.Forms.CheckBox()
        Me.ChkOtherName = New System.Windows.Forms.CheckBox()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CurrName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NewName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ApplicationType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ConnectionType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.PortType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.delete = New System.Windows.Forms.DataGridViewButtonColumn()
        CType(Me.DataGridViewPorts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Cancel_Button
        '
        Me.Cancel_Button.AccessibleName = "Cancel_Button"
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(180, 231)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 25)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'OK_Button
        '
        Me.OK_Button.AccessibleName = "OK_Button"
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(100, 231)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 25)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'DataGridViewPorts
        '
        Me.DataGridViewPorts.AccessibleName = "DataGridViewPorts"
        Me.DataGridViewPorts.AllowUserToAddRows = False
        Me.DataGridViewPorts.AllowUserToDeleteRows = False
        Me.DataGridViewPorts.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DataGridViewPorts.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.DataGridViewPorts.BackgroundColor = System.Drawing.Color.White
        Me.DataGridViewPorts.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single
        Me.DataGridViewPorts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewPorts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ID, Me.CurrName, Me.NewName, Me.ApplicationType, Me.ConnectionType, Me.PortType, Me.delete})
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewPorts.DefaultCellStyle = DataGridViewCellStyle10
        Me.DataGridViewPorts.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridViewPorts.Location = New System.Drawing.Point(10, 10)
        Me.DataGridViewPorts.Name = "DataGridViewPorts"
        Me.DataGridViewPorts.RowHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.DataGridViewPorts.RowHeadersVisible = False
        Me.DataGridViewPorts.RowHeadersWidth = 102
        Me.DataGridViewPorts.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DataGridViewPorts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewPorts.Size = New System.Drawing.Size(244, 168)
        Me.DataGridViewPorts.TabIndex = 2
        '
        'GroupLine5
        '
        Me.GroupLine5.AccessibleName = "GroupLine5"
        Me.GroupLine5.Caption = "Display"
        Me.GroupLine5.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine5.Location = New System.Drawing.Point(7, 183)
        Me.GroupLine5.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine5.Name = "GroupLine5"
        Me.GroupLine5.Size = New System.Drawing.Size(247, 16)
        Me.GroupLine5.TabIndex = 27
        Me.GroupLine5.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'chkName
        '
        Me.chkName.AccessibleName = "chkName"
        Me.chkName.AutoSize = True
        Me.chkName.Checked = True
        Me.chkName.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkName.Location = New System.Drawing.Point(10, 203)
        Me.chkName.Name = "chkName"
        Me.chkName.Size = New System.Drawing.Size(54, 17)
        Me.chkName.TabIndex = 28
        Me.chkName.Text = "Name"
        Me.chkName.UseVisualStyleBackColor = True
        '
        'ChkOtherName
        '
        Me.ChkOtherName.AccessibleName = "ChkOtherName"
        Me.ChkOtherName.AutoSize = True
        Me.ChkOtherName.Location = New System.Drawing.Point(101, 203)
        Me.ChkOtherName.Name = "ChkOtherName"
        Me.ChkOtherName.Size = New System.Drawing.Size(83, 17)
        Me.ChkOtherName.TabIndex = 29
        Me.ChkOtherName.Text = "Other Name"
        Me.ChkOtherName.UseVisualStyleBackColor = True
        '
        'ID
        '
        Me.ID.HeaderText = "ID"
        Me.ID.Name = "ID"
        Me.ID.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ID.Visible = False
        Me.ID.Width = 24
        '
        'CurrName
        '
        Me.CurrName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.CurrName.HeaderText = "Name"
        Me.CurrName.Name = "CurrName"
        Me.CurrName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.CurrName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'NewName
        '
        Me.NewName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.NewName.HeaderText = "Other Name"
        Me.NewName.Name = "NewName"
        Me.NewName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.NewName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'ApplicationType
        '
        Me.ApplicationType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ApplicationType.DefaultCellStyle = DataGridViewCellStyle12
        Me.ApplicationType.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
        Me.ApplicationType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ApplicationType.HeaderText = "Application type"
        Me.ApplicationType.Name = "ApplicationType"
        Me.ApplicationType.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ApplicationType.Visible = False
        '
        'ConnectionType
        '
        Me.ConnectionType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ConnectionType.DefaultCellStyle = DataGridViewCellStyle13
        Me.ConnectionType.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
        Me.ConnectionType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ConnectionType.HeaderText = "Connection type"
        Me.ConnectionType.Name = "ConnectionType"
        Me.ConnectionType.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ConnectionType.Visible = False
        '
        'PortType
        '
        Me.PortType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PortType.DefaultCellStyle = DataGridViewCellStyle4
        Me.PortType.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
        Me.PortType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PortType.HeaderText = "Port type"
        Me.PortType.Name = "PortType"
        Me.PortType.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.PortType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.PortType.Visible = False
        '
        'delete
        '
        Me.delete.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.delete.DefaultCellStyle = DataGridViewCellStyle5
        Me.delete.HeaderText = ""
        Me.delete.MinimumWidth = 50
        Me.delete.Name = "delete"
        Me.delete.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.delete.ToolTipText = "Delete port"
        Me.delete.Width = 50
        '
        'frmEditPortName
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(264, 265)
        Me.Controls.Add(Me.GroupLine5)
        Me.Controls.Add(Me.chkName)
        Me.Controls.Add(Me.ChkOtherName)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.DataGridViewPorts)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(1, 58)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEditPortName"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Edit Port Name"
        CType(Me.DataGridViewPorts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents DataGridViewPorts As DataGridView
    Friend WithEvents GroupLine5 As HyDrawControls.GroupLine
    Friend WithEvents chkName As CheckBox
    Friend WithEvents ChkOtherName As CheckBox
    Friend WithEvents ID As DataGridViewTextBoxColumn
    Friend WithEvents CurrName As DataGridViewTextBoxColumn
    Friend WithEvents NewName As DataGridViewTextBoxColumn
    Friend WithEvents ApplicationType As DataGridViewComboBoxColumn
    Friend WithEvents ConnectionType As DataGridViewComboBoxColumn
    Friend WithEvents PortType As DataGridViewComboBoxColumn
    Friend WithEvents delete As DataGridViewButtonColumn
End Class
