<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LibraryEditPort
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Me.DGVPorts = New DataGridView()
        Me.ID = New DataGridViewTextBoxColumn()
        Me.NewName = New DataGridViewTextBoxColumn()
        Me.OtherName = New DataGridViewTextBoxColumn()
        Me.ApplicationType = New DataGridViewComboBoxColumn()
        Me.ConnectionType = New DataGridViewComboBoxColumn()
        Me.PortType = New DataGridViewComboBoxColumn()
        Me.Delete = New DataGridViewButtonColumn()
        Me.GroupLine5 = New HyDrawControls.GroupLine()
        Me.chkName = New CheckBox()
        Me.ChkOtherName = New CheckBox()
        Me.cmdSave = New Button()
        Me.cmdCancel = New Button()
        CType(Me.DGVPorts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        ' 
        ' DGVPorts
        ' 
        Me.DGVPorts.AccessibleName = "DataGridViewPorts"
        Me.DGVPorts.AllowUserToAddRows = False
        Me.DGVPorts.AllowUserToDeleteRows = False
        Me.DGVPorts.BackgroundColor = Color.White
        Me.DGVPorts.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = SystemColors.Control
        DataGridViewCellStyle1.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        DataGridViewCellStyle1.ForeColor = SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = DataGridViewTriState.[True]
        Me.DGVPorts.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DGVPorts.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVPorts.Columns.AddRange(New DataGridViewColumn() {Me.ID, Me.NewName, Me.OtherName, Me.ApplicationType, Me.ConnectionType, Me.PortType, Me.Delete})
        DataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = SystemColors.Window
        DataGridViewCellStyle2.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        DataGridViewCellStyle2.ForeColor = SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = DataGridViewTriState.[False]
        Me.DGVPorts.DefaultCellStyle = DataGridViewCellStyle2
        Me.DGVPorts.EditMode = DataGridViewEditMode.EditOnEnter
        Me.DGVPorts.Location = New Point(10, 10)
        Me.DGVPorts.Name = "DGVPorts"
        Me.DGVPorts.RowHeadersVisible = False
        Me.DGVPorts.ScrollBars = ScrollBars.Vertical
        Me.DGVPorts.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.DGVPorts.Size = New Size(249, 138)
        Me.DGVPorts.TabIndex = 26
        ' 
        ' ID
        ' 
        Me.ID.HeaderText = "ID"
        Me.ID.Name = "ID"
        Me.ID.Resizable = DataGridViewTriState.[False]
        Me.ID.Visible = False
        Me.ID.Width = 15
        ' 
        ' NewName
        ' 
        Me.NewName.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Me.NewName.FillWeight = 64.84334F
        Me.NewName.HeaderText = "Name"
        Me.NewName.Name = "NewName"
        Me.NewName.Resizable = DataGridViewTriState.[False]
        Me.NewName.SortMode = DataGridViewColumnSortMode.Programmatic
        ' 
        ' OtherName
        ' 
        Me.OtherName.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Me.OtherName.FillWeight = 70F
        Me.OtherName.HeaderText = "Other Name"
        Me.OtherName.Name = "OtherName"
        Me.OtherName.Resizable = DataGridViewTriState.[False]
        ' 
        ' ApplicationType
        ' 
        Me.ApplicationType.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle3.Alignment = DataGridViewContentAlignment.MiddleLeft
        Me.ApplicationType.DefaultCellStyle = DataGridViewCellStyle3
        Me.ApplicationType.DisplayStyle = DataGridViewComboBoxDisplayStyle.[Nothing]
        Me.ApplicationType.FillWeight = 64.84334F
        Me.ApplicationType.FlatStyle = FlatStyle.Flat
        Me.ApplicationType.HeaderText = "Application type"
        Me.ApplicationType.Name = "ApplicationType"
        Me.ApplicationType.Resizable = DataGridViewTriState.[False]
        Me.ApplicationType.Visible = False
        ' 
        ' ConnectionType
        ' 
        Me.ConnectionType.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle4.Alignment = DataGridViewContentAlignment.MiddleLeft
        Me.ConnectionType.DefaultCellStyle = DataGridViewCellStyle4
        Me.ConnectionType.DisplayStyle = DataGridViewComboBoxDisplayStyle.[Nothing]
        Me.ConnectionType.FillWeight = 64.84334F
        Me.ConnectionType.FlatStyle = FlatStyle.Flat
        Me.ConnectionType.HeaderText = "Connection type"
        Me.ConnectionType.Name = "ConnectionType"
        Me.ConnectionType.Resizable = DataGridViewTriState.[False]
        Me.ConnectionType.Visible = False
        ' 
        ' PortType
        ' 
        Me.PortType.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle5.Alignment = DataGridViewContentAlignment.MiddleLeft
        Me.PortType.DefaultCellStyle = DataGridViewCellStyle5
        Me.PortType.DisplayStyle = DataGridViewComboBoxDisplayStyle.[Nothing]
        Me.PortType.FillWeight = 64.84334F
        Me.PortType.FlatStyle = FlatStyle.Flat
        Me.PortType.HeaderText = "Port type"
        Me.PortType.Name = "PortType"
        Me.PortType.Resizable = DataGridViewTriState.[False]
        Me.PortType.Visible = False
        ' 
        ' Delete
        ' 
        Me.Delete.HeaderText = ""
        Me.Delete.Name = "Delete"
        Me.Delete.Resizable = DataGridViewTriState.[False]
        Me.Delete.Width = 30
        ' 
        ' GroupLine5
        ' 
        Me.GroupLine5.AccessibleName = "GroupLine5"
        Me.GroupLine5.Caption = "Display"
        Me.GroupLine5.LineColor = Color.DarkGray
        Me.GroupLine5.Location = New Point(7, 153)
        Me.GroupLine5.Margin = New Padding(0)
        Me.GroupLine5.Name = "GroupLine5"
        Me.GroupLine5.Size = New Size(252, 17)
        Me.GroupLine5.TabIndex = 27
        Me.GroupLine5.TextColor = SystemColors.ActiveCaptionText
        ' 
        ' chkName
        ' 
        Me.chkName.AccessibleName = "chkName"
        Me.chkName.AutoSize = True
        Me.chkName.Checked = True
        Me.chkName.CheckState = CheckState.Checked
        Me.chkName.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.chkName.Location = New Point(10, 173)
        Me.chkName.Name = "chkName"
        Me.chkName.Size = New Size(54, 17)
        Me.chkName.TabIndex = 29
        Me.chkName.Text = "Name"
        Me.chkName.UseVisualStyleBackColor = True
        ' 
        ' ChkOtherName
        ' 
        Me.ChkOtherName.AccessibleName = "ChkOtherName"
        Me.ChkOtherName.AutoSize = True
        Me.ChkOtherName.Location = New Point(115, 173)
        Me.ChkOtherName.Name = "ChkOtherName"
        Me.ChkOtherName.Size = New Size(83, 17)
        Me.ChkOtherName.TabIndex = 30
        Me.ChkOtherName.Text = "Other Name"
        Me.ChkOtherName.UseVisualStyleBackColor = True
        ' 
        ' cmdSave
        ' 
        Me.cmdSave.AccessibleName = "cmdSave"
        Me.cmdSave.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Me.cmdSave.BackColor = SystemColors.Control
        Me.cmdSave.Cursor = Cursors.Default
        Me.cmdSave.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.cmdSave.ForeColor = SystemColors.ControlText
        Me.cmdSave.Location = New Point(105, 201)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.RightToLeft = RightToLeft.No
        Me.cmdSave.Size = New Size(75, 24)
        Me.cmdSave.TabIndex = 31
        Me.cmdSave.Text = "OK"
        Me.cmdSave.UseVisualStyleBackColor = True
        ' 
        ' cmdCancel
        ' 
        Me.cmdCancel.AccessibleName = "cmdCancel"
        Me.cmdCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Me.cmdCancel.BackColor = SystemColors.Control
        Me.cmdCancel.Cursor = Cursors.Default
        Me.cmdCancel.DialogResult = DialogResult.Cancel
        Me.cmdCancel.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.cmdCancel.ForeColor = SystemColors.ControlText
        Me.cmdCancel.Location = New Point(185, 201)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = RightToLeft.No
        Me.cmdCancel.Size = New Size(75, 24)
        Me.cmdCancel.TabIndex = 32
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        ' 
        ' LibraryEditPort
        ' 
        Me.AccessibleName = "LibraryEditPort"
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        ClientSize = New Size(269, 234)
        Controls.Add(Me.cmdSave)
        Controls.Add(Me.cmdCancel)
        Controls.Add(Me.DGVPorts)
        Controls.Add(Me.GroupLine5)
        Controls.Add(Me.chkName)
        Controls.Add(Me.ChkOtherName)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "LibraryEditPort"
        Text = "Edit Symbol Port"
        CType(Me.DGVPorts, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents DGVPorts As DataGridView
    Friend WithEvents ID As DataGridViewTextBoxColumn
    Friend WithEvents NewName As DataGridViewTextBoxColumn
    Friend WithEvents OtherName As DataGridViewTextBoxColumn
    Friend WithEvents ApplicationType As DataGridViewComboBoxColumn
    Friend WithEvents ConnectionType As DataGridViewComboBoxColumn
    Friend WithEvents PortType As DataGridViewComboBoxColumn
    Friend WithEvents Delete As DataGridViewButtonColumn
    Friend WithEvents GroupLine5 As HyDrawControls.GroupLine
    Friend WithEvents chkName As CheckBox
    Friend WithEvents ChkOtherName As CheckBox
    Public WithEvents cmdSave As Button
    Public WithEvents cmdCancel As Button
End Class
