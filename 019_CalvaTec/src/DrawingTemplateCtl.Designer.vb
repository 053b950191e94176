<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DrawingTemplateCtl
	Inherits System.Windows.Forms.UserControl

	'UserControl overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.DGVTitleSize = New System.Windows.Forms.DataGridView()
        Me.oSize = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnFileName = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.TitleBlockBrowse = New System.Windows.Forms.Button()
        Me.TxtBoderName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtPath = New System.Windows.Forms.TextBox()
        Me.TxtTitleName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupLine2 = New HyDrawControls.GroupLine()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        CType(Me.DGVTitleSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DGVTitleSize
        '
        Me.DGVTitleSize.AccessibleName = "DGVTitleSize"
        Me.DGVTitleSize.AllowUserToAddRows = False
        Me.DGVTitleSize.AllowUserToDeleteRows = False
        Me.DGVTitleSize.AllowUserToOrderColumns = True
        Me.DGVTitleSize.AllowUserToResizeColumns = False
        Me.DGVTitleSize.AllowUserToResizeRows = False
        DataGridViewCellStyle7.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DGVTitleSize.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle7
        Me.DGVTitleSize.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.DGVTitleSize.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVTitleSize.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.oSize, Me.ColumnFileName})
        Me.DGVTitleSize.Location = New System.Drawing.Point(6, 133)
        Me.DGVTitleSize.Name = "DGVTitleSize"
        Me.DGVTitleSize.RowHeadersVisible = False
        Me.DGVTitleSize.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.DGVTitleSize.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVTitleSize.ShowCellErrors = False
        Me.DGVTitleSize.ShowRowErrors = False
        Me.DGVTitleSize.Size = New System.Drawing.Size(331, 130)
        Me.DGVTitleSize.TabIndex = 105
        '
        'oSize
        '
        Me.oSize.HeaderText = "Size"
        Me.oSize.Name = "oSize"
        '
        'ColumnFileName
        '
        Me.ColumnFileName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnFileName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ColumnFileName.HeaderText = "File Name"
        Me.ColumnFileName.Name = "ColumnFileName"
        '
        'TitleBlockBrowse
        '
        Me.TitleBlockBrowse.AccessibleName = "TitleBlockBrowse"
        Me.TitleBlockBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.TitleBlockBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.TitleBlockBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleBlockBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TitleBlockBrowse.Location = New System.Drawing.Point(542, 99)
        Me.TitleBlockBrowse.Name = "TitleBlockBrowse"
        Me.TitleBlockBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TitleBlockBrowse.Size = New System.Drawing.Size(75, 25)
        Me.TitleBlockBrowse.TabIndex = 114
        Me.TitleBlockBrowse.Text = "Browse..."
        Me.TitleBlockBrowse.UseVisualStyleBackColor = True
        '
        'TxtBoderName
        '
        Me.TxtBoderName.AccessibleName = "TxtBoderName"
        Me.TxtBoderName.Location = New System.Drawing.Point(175, 36)
        Me.TxtBoderName.Name = "TxtBoderName"
        Me.TxtBoderName.Size = New System.Drawing.Size(162, 20)
        Me.TxtBoderName.TabIndex = 111
        '
        'Label2
        '
        Me.Label2.AccessibleName = "Label2"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(172, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 108
        Me.Label2.Text = "Border"
        '
        'TxtPath
        '
        Me.TxtPath.AccessibleName = "TxtPath"
        Me.TxtPath.Location = New System.Drawing.Point(6, 103)
        Me.TxtPath.Name = "TxtPath"
        Me.TxtPath.ReadOnly = True
        Me.TxtPath.Size = New System.Drawing.Size(530, 20)
        Me.TxtPath.TabIndex = 112
        '
        'TxtTitleName
        '
        Me.TxtTitleName.AccessibleName = "TxtTitleName"
        Me.TxtTitleName.Location = New System.Drawing.Point(6, 36)
        Me.TxtTitleName.Name = "TxtTitleName"
        Me.TxtTitleName.Size = New System.Drawing.Size(162, 20)
        Me.TxtTitleName.TabIndex = 113
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 13)
        Me.Label1.TabIndex = 110
        Me.Label1.Text = "Title Block"
        '
        'GroupLine2
        '
        Me.GroupLine2.AccessibleName = "GroupLine2"
        Me.GroupLine2.Caption = "Template Folder Path Size"
        Me.GroupLine2.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine2.Location = New System.Drawing.Point(4, 81)
        Me.GroupLine2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine2.Name = "GroupLine2"
        Me.GroupLine2.Size = New System.Drawing.Size(612, 19)
        Me.GroupLine2.TabIndex = 106
        Me.GroupLine2.TabStop = False
        Me.GroupLine2.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.GroupLine1.Caption = "Block Name"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(3, 0)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(613, 19)
        Me.GroupLine1.TabIndex = 107
        Me.GroupLine1.TabStop = False
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'DrawingTemplateCtl
        '
        Me.AccessibleName = "DrawingTemplate"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Controls.Add(Me.DGVTitleSize)
        Me.Controls.Add(Me.TitleBlockBrowse)
        Me.Controls.Add(Me.TxtBoderName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtPath)
        Me.Controls.Add(Me.TxtTitleName)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupLine2)
        Me.Controls.Add(Me.GroupLine1)
        Me.Name = "DrawingTemplateCtl"
        Me.Size = New System.Drawing.Size(625, 449)
        CType(Me.DGVTitleSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DGVTitleSize As System.Windows.Forms.DataGridView
	Friend WithEvents oSize As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents ColumnFileName As System.Windows.Forms.DataGridViewComboBoxColumn
	Public WithEvents TitleBlockBrowse As System.Windows.Forms.Button
	Friend WithEvents TxtBoderName As System.Windows.Forms.TextBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents TxtPath As System.Windows.Forms.TextBox
	Friend WithEvents TxtTitleName As System.Windows.Forms.TextBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
	Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
	Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog

End Class
