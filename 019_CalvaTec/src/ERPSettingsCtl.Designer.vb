<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ERPSettingsCtl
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ERPSettingsCtl))
        Me.BtnBrowse = New System.Windows.Forms.Button()
        Me.TxtLocalERPPath = New System.Windows.Forms.TextBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.SplitContainerUp = New System.Windows.Forms.SplitContainer()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.BtnSelection = New System.Windows.Forms.Button()
        Me.ChkListBoxSelectColumn = New System.Windows.Forms.CheckedListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CmbExcelSheet = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.BtnBack = New System.Windows.Forms.Button()
        Me.BtnMapProperty = New System.Windows.Forms.Button()
        Me.DataGridViewMapProp = New System.Windows.Forms.DataGridView()
        Me.ExcelColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HyDrawColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LblMapProps = New System.Windows.Forms.Label()
        Me.LblUpdateMsg = New System.Windows.Forms.Label()
        Me.ILStatus = New System.Windows.Forms.ImageList(Me.components)
        Me.PbUpdateMsg = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TTLabelPath = New System.Windows.Forms.ToolTip(Me.components)
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.SplitContainerUp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerUp.Panel1.SuspendLayout()
        Me.SplitContainerUp.Panel2.SuspendLayout()
        Me.SplitContainerUp.SuspendLayout()
        CType(Me.DataGridViewMapProp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PbUpdateMsg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnBrowse
        '
        Me.BtnBrowse.AccessibleName = "BtnBrowse"
        Me.BtnBrowse.Location = New System.Drawing.Point(541, 19)
        Me.BtnBrowse.Name = "BtnBrowse"
        Me.BtnBrowse.Size = New System.Drawing.Size(75, 25)
        Me.BtnBrowse.TabIndex = 42
        Me.BtnBrowse.Text = "Browse ..."
        Me.BtnBrowse.UseVisualStyleBackColor = True
        '
        'TxtLocalERPPath
        '
        Me.TxtLocalERPPath.AccessibleName = "TxtLocalERPPath"
        Me.TxtLocalERPPath.BackColor = System.Drawing.SystemColors.Window
        Me.TxtLocalERPPath.Location = New System.Drawing.Point(6, 22)
        Me.TxtLocalERPPath.Name = "TxtLocalERPPath"
        Me.TxtLocalERPPath.ReadOnly = True
        Me.TxtLocalERPPath.Size = New System.Drawing.Size(530, 20)
        Me.TxtLocalERPPath.TabIndex = 41
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine19"
        Me.GroupLine1.AutoSize = True
        Me.GroupLine1.BackColor = System.Drawing.Color.Transparent
        Me.GroupLine1.Caption = "Excel Path"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(3, 0)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(59, 19)
        Me.GroupLine1.TabIndex = 45
        Me.GroupLine1.TabStop = False
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'SplitContainerUp
        '
        Me.SplitContainerUp.AccessibleName = "SplitContainerUp"
        Me.SplitContainerUp.Location = New System.Drawing.Point(0, 46)
        Me.SplitContainerUp.Name = "SplitContainerUp"
        '
        'SplitContainerUp.Panel1
        '
        Me.SplitContainerUp.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.SplitContainerUp.Panel1.Controls.Add(Me.Button1)
        Me.SplitContainerUp.Panel1.Controls.Add(Me.BtnSelection)
        Me.SplitContainerUp.Panel1.Controls.Add(Me.ChkListBoxSelectColumn)
        Me.SplitContainerUp.Panel1.Controls.Add(Me.Label1)
        Me.SplitContainerUp.Panel1.Controls.Add(Me.CmbExcelSheet)
        Me.SplitContainerUp.Panel1.Controls.Add(Me.Label2)
        '
        'SplitContainerUp.Panel2
        '
        Me.SplitContainerUp.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.SplitContainerUp.Panel2.Controls.Add(Me.BtnOK)
        Me.SplitContainerUp.Panel2.Controls.Add(Me.BtnBack)
        Me.SplitContainerUp.Panel2.Controls.Add(Me.BtnMapProperty)
        Me.SplitContainerUp.Panel2.Controls.Add(Me.DataGridViewMapProp)
        Me.SplitContainerUp.Panel2.Controls.Add(Me.LblMapProps)
        Me.SplitContainerUp.Size = New System.Drawing.Size(1268, 311)
        Me.SplitContainerUp.SplitterDistance = 634
        Me.SplitContainerUp.TabIndex = 46
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(541, 277)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 25)
        Me.Button1.TabIndex = 51
        Me.Button1.Text = "Next"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'BtnSelection
        '
        Me.BtnSelection.AccessibleName = "BtnSelection"
        Me.BtnSelection.Enabled = False
        Me.BtnSelection.Location = New System.Drawing.Point(8, 277)
        Me.BtnSelection.Name = "BtnSelection"
        Me.BtnSelection.Size = New System.Drawing.Size(75, 25)
        Me.BtnSelection.TabIndex = 50
        Me.BtnSelection.Text = "None"
        Me.BtnSelection.UseVisualStyleBackColor = True
        '
        'ChkListBoxSelectColumn
        '
        Me.ChkListBoxSelectColumn.AccessibleName = "ChkListBoxSelectColumn"
        Me.ChkListBoxSelectColumn.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.ChkListBoxSelectColumn.CheckOnClick = True
        Me.ChkListBoxSelectColumn.FormattingEnabled = True
        Me.ChkListBoxSelectColumn.Location = New System.Drawing.Point(8, 72)
        Me.ChkListBoxSelectColumn.Name = "ChkListBoxSelectColumn"
        Me.ChkListBoxSelectColumn.Size = New System.Drawing.Size(609, 199)
        Me.ChkListBoxSelectColumn.TabIndex = 49
        '
        'Label1
        '
        Me.Label1.AccessibleName = "LblSlctCol"
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 13)
        Me.Label1.TabIndex = 48
        Me.Label1.Text = "Select Columns"
        '
        'CmbExcelSheet
        '
        Me.CmbExcelSheet.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.CmbExcelSheet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbExcelSheet.FormattingEnabled = True
        Me.CmbExcelSheet.Location = New System.Drawing.Point(7, 25)
        Me.CmbExcelSheet.Name = "CmbExcelSheet"
        Me.CmbExcelSheet.Size = New System.Drawing.Size(169, 21)
        Me.CmbExcelSheet.TabIndex = 47
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(5, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 46
        Me.Label2.Text = "Select Sheet"
        '
        'BtnOK
        '
        Me.BtnOK.AccessibleName = "BtnOK"
        Me.BtnOK.Location = New System.Drawing.Point(541, 279)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(75, 25)
        Me.BtnOK.TabIndex = 3
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'BtnBack
        '
        Me.BtnBack.AccessibleName = "BtnBack"
        Me.BtnBack.Location = New System.Drawing.Point(462, 279)
        Me.BtnBack.Name = "BtnBack"
        Me.BtnBack.Size = New System.Drawing.Size(75, 25)
        Me.BtnBack.TabIndex = 3
        Me.BtnBack.Text = "Back"
        Me.BtnBack.UseVisualStyleBackColor = True
        '
        'BtnMapProperty
        '
        Me.BtnMapProperty.AccessibleName = "BtnMapProperty"
        Me.BtnMapProperty.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnMapProperty.Location = New System.Drawing.Point(6, 279)
        Me.BtnMapProperty.Name = "BtnMapProperty"
        Me.BtnMapProperty.Size = New System.Drawing.Size(100, 25)
        Me.BtnMapProperty.TabIndex = 2
        Me.BtnMapProperty.Text = "Map Property"
        Me.BtnMapProperty.UseVisualStyleBackColor = True
        '
        'DataGridViewMapProp
        '
        Me.DataGridViewMapProp.AccessibleName = "DataGridViewMapProp"
        Me.DataGridViewMapProp.AllowDrop = True
        Me.DataGridViewMapProp.AllowUserToAddRows = False
        Me.DataGridViewMapProp.AllowUserToDeleteRows = False
        Me.DataGridViewMapProp.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridViewMapProp.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridViewMapProp.BackgroundColor = System.Drawing.SystemColors.ButtonHighlight
        Me.DataGridViewMapProp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DataGridViewMapProp.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.DataGridViewMapProp.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewMapProp.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ExcelColumn, Me.HyDrawColumn})
        Me.DataGridViewMapProp.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGridViewMapProp.Location = New System.Drawing.Point(6, 25)
        Me.DataGridViewMapProp.Name = "DataGridViewMapProp"
        Me.DataGridViewMapProp.ReadOnly = True
        Me.DataGridViewMapProp.RowHeadersVisible = False
        Me.DataGridViewMapProp.ShowCellErrors = False
        Me.DataGridViewMapProp.ShowEditingIcon = False
        Me.DataGridViewMapProp.ShowRowErrors = False
        Me.DataGridViewMapProp.Size = New System.Drawing.Size(609, 249)
        Me.DataGridViewMapProp.TabIndex = 1
        '
        'ExcelColumn
        '
        Me.ExcelColumn.HeaderText = "Column Name"
        Me.ExcelColumn.Name = "ExcelColumn"
        Me.ExcelColumn.ReadOnly = True
        Me.ExcelColumn.Width = 237
        '
        'HyDrawColumn
        '
        Me.HyDrawColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.HyDrawColumn.HeaderText = "Equivalent HyDraw Property"
        Me.HyDrawColumn.Name = "HyDrawColumn"
        Me.HyDrawColumn.ReadOnly = True
        '
        'LblMapProps
        '
        Me.LblMapProps.AccessibleName = "LblMapProps"
        Me.LblMapProps.AutoSize = True
        Me.LblMapProps.BackColor = System.Drawing.Color.Transparent
        Me.LblMapProps.Location = New System.Drawing.Point(4, 9)
        Me.LblMapProps.Name = "LblMapProps"
        Me.LblMapProps.Size = New System.Drawing.Size(78, 13)
        Me.LblMapProps.TabIndex = 0
        Me.LblMapProps.Text = "Map Properties"
        '
        'LblUpdateMsg
        '
        Me.LblUpdateMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblUpdateMsg.AutoEllipsis = True
        Me.LblUpdateMsg.Location = New System.Drawing.Point(35, 5)
        Me.LblUpdateMsg.Name = "LblUpdateMsg"
        Me.LblUpdateMsg.Size = New System.Drawing.Size(577, 13)
        Me.LblUpdateMsg.TabIndex = 47
        Me.LblUpdateMsg.Text = "Show Update"
        Me.LblUpdateMsg.Visible = False
        '
        'ILStatus
        '
        Me.ILStatus.ImageStream = CType(resources.GetObject("ILStatus.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ILStatus.TransparentColor = System.Drawing.Color.Transparent
        Me.ILStatus.Images.SetKeyName(0, "greentick.gif")
        Me.ILStatus.Images.SetKeyName(1, "neterr.gif")
        '
        'PbUpdateMsg
        '
        Me.PbUpdateMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PbUpdateMsg.Location = New System.Drawing.Point(8, 1)
        Me.PbUpdateMsg.Name = "PbUpdateMsg"
        Me.PbUpdateMsg.Size = New System.Drawing.Size(22, 22)
        Me.PbUpdateMsg.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PbUpdateMsg.TabIndex = 48
        Me.PbUpdateMsg.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.PbUpdateMsg)
        Me.Panel1.Controls.Add(Me.LblUpdateMsg)
        Me.Panel1.Location = New System.Drawing.Point(0, 361)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(634, 24)
        Me.Panel1.TabIndex = 47
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Column Name"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Width = 237
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn2.HeaderText = "Equivalent HyDraw Property"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'ERPSettingsCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.SplitContainerUp)
        Me.Controls.Add(Me.GroupLine1)
        Me.Controls.Add(Me.TxtLocalERPPath)
        Me.Controls.Add(Me.BtnBrowse)
        Me.Name = "ERPSettingsCtl"
        Me.Size = New System.Drawing.Size(1271, 393)
        Me.SplitContainerUp.Panel1.ResumeLayout(False)
        Me.SplitContainerUp.Panel1.PerformLayout()
        Me.SplitContainerUp.Panel2.ResumeLayout(False)
        Me.SplitContainerUp.Panel2.PerformLayout()
        CType(Me.SplitContainerUp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerUp.ResumeLayout(False)
        CType(Me.DataGridViewMapProp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PbUpdateMsg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnBrowse As System.Windows.Forms.Button
    Friend WithEvents TxtLocalERPPath As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents SplitContainerUp As System.Windows.Forms.SplitContainer
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents BtnSelection As System.Windows.Forms.Button
    Friend WithEvents ChkListBoxSelectColumn As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CmbExcelSheet As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnBack As System.Windows.Forms.Button
    Friend WithEvents BtnMapProperty As System.Windows.Forms.Button
    Friend WithEvents DataGridViewMapProp As System.Windows.Forms.DataGridView
    Friend WithEvents LblMapProps As System.Windows.Forms.Label
    Friend WithEvents ExcelColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HyDrawColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LblUpdateMsg As System.Windows.Forms.Label
    Friend WithEvents ILStatus As System.Windows.Forms.ImageList
    Friend WithEvents PbUpdateMsg As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TTLabelPath As System.Windows.Forms.ToolTip
End Class
