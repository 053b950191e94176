Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FConnectorsList
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.RbtnHose = New System.Windows.Forms.RadioButton()
        Me.RbtnPipeTube = New System.Windows.Forms.RadioButton()
        Me.cmbFormats = New System.Windows.Forms.ComboBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.ButtTopCancel = New System.Windows.Forms.Button()
        Me.ButtNext = New System.Windows.Forms.Button()
        Me.PanelMain = New System.Windows.Forms.Panel()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.DataGridConnectorList = New System.Windows.Forms.DataGridView()
        Me.PanelControls = New System.Windows.Forms.Panel()
        Me.ButtReverse = New System.Windows.Forms.Button()
        Me.ButtDown = New System.Windows.Forms.Button()
        Me.ButtUp = New System.Windows.Forms.Button()
        Me.ButtDelete = New System.Windows.Forms.Button()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.LblMsg = New System.Windows.Forms.Label()
        Me.ButtBack = New System.Windows.Forms.Button()
        Me.BtnUpdate = New System.Windows.Forms.Button()
        Me.ButtInsert = New System.Windows.Forms.Button()
        Me.ButtExporttoExcel = New System.Windows.Forms.Button()
        Me.ButtCancel = New System.Windows.Forms.Button()
        Me.PanelInsert = New System.Windows.Forms.Panel()
        Me.lblPropmpt = New System.Windows.Forms.Label()
        Me.buttCancelCreate = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.PanelTop.SuspendLayout()
        Me.PanelMain.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        CType(Me.DataGridConnectorList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControls.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.PanelInsert.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.AccessibleName = "PanelTop"
        Me.PanelTop.Controls.Add(Me.Label1)
        Me.PanelTop.Controls.Add(Me.GroupLine1)
        Me.PanelTop.Controls.Add(Me.RbtnHose)
        Me.PanelTop.Controls.Add(Me.RbtnPipeTube)
        Me.PanelTop.Controls.Add(Me.cmbFormats)
        Me.PanelTop.Controls.Add(Me.lblStatus)
        Me.PanelTop.Controls.Add(Me.ButtTopCancel)
        Me.PanelTop.Controls.Add(Me.ButtNext)
        Me.PanelTop.Location = New System.Drawing.Point(12, 29)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(431, 116)
        Me.PanelTop.TabIndex = 10
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(250, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Format"
        '
        'GroupLine1
        '
        Me.GroupLine1.Caption = "Connector Type"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(8, 5)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(184, 19)
        Me.GroupLine1.TabIndex = 13
        Me.GroupLine1.TextColor = System.Drawing.Color.Black
        '
        'RbtnHose
        '
        Me.RbtnHose.AccessibleName = "RbtnHose"
        Me.RbtnHose.AutoSize = True
        Me.RbtnHose.Location = New System.Drawing.Point(10, 45)
        Me.RbtnHose.Name = "RbtnHose"
        Me.RbtnHose.Size = New System.Drawing.Size(50, 17)
        Me.RbtnHose.TabIndex = 12
        Me.RbtnHose.Text = "Hose"
        Me.RbtnHose.UseVisualStyleBackColor = True
        '
        'RbtnPipeTube
        '
        Me.RbtnPipeTube.AccessibleName = "RbtnPipeTube"
        Me.RbtnPipeTube.AutoSize = True
        Me.RbtnPipeTube.Checked = True
        Me.RbtnPipeTube.Location = New System.Drawing.Point(10, 25)
        Me.RbtnPipeTube.Name = "RbtnPipeTube"
        Me.RbtnPipeTube.Size = New System.Drawing.Size(83, 17)
        Me.RbtnPipeTube.TabIndex = 11
        Me.RbtnPipeTube.TabStop = True
        Me.RbtnPipeTube.Text = "Pipe && Tube"
        Me.RbtnPipeTube.UseVisualStyleBackColor = True
        '
        'cmbFormats
        '
        Me.cmbFormats.AccessibleName = "cmbFormats"
        Me.cmbFormats.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbFormats.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFormats.FormattingEnabled = True
        Me.cmbFormats.Location = New System.Drawing.Point(264, 27)
        Me.cmbFormats.Name = "cmbFormats"
        Me.cmbFormats.Size = New System.Drawing.Size(158, 21)
        Me.cmbFormats.TabIndex = 10
        '
        'lblStatus
        '
        Me.lblStatus.AccessibleName = "lblStatus"
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(7, 75)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(174, 13)
        Me.lblStatus.TabIndex = 8
        Me.lblStatus.Text = "Status : Preparing connectors list...."
        Me.lblStatus.Visible = False
        '
        'ButtTopCancel
        '
        Me.ButtTopCancel.AccessibleName = "ButtTopCancel"
        Me.ButtTopCancel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ButtTopCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtTopCancel.Location = New System.Drawing.Point(347, 73)
        Me.ButtTopCancel.Name = "ButtTopCancel"
        Me.ButtTopCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButtTopCancel.TabIndex = 0
        Me.ButtTopCancel.Text = "Cancel"
        Me.ButtTopCancel.UseVisualStyleBackColor = True
        '
        'ButtNext
        '
        Me.ButtNext.AccessibleName = "ButtNext"
        Me.ButtNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtNext.Location = New System.Drawing.Point(267, 73)
        Me.ButtNext.Name = "ButtNext"
        Me.ButtNext.Size = New System.Drawing.Size(75, 25)
        Me.ButtNext.TabIndex = 1
        Me.ButtNext.Text = "Next"
        Me.ButtNext.UseVisualStyleBackColor = True
        '
        'PanelMain
        '
        Me.PanelMain.AccessibleName = "PanelMain"
        Me.PanelMain.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PanelMain.Controls.Add(Me.PanelBottom)
        Me.PanelMain.Controls.Add(Me.PanelButtons)
        Me.PanelMain.Location = New System.Drawing.Point(12, 151)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Padding = New System.Windows.Forms.Padding(10, 10, 7, 6)
        Me.PanelMain.Size = New System.Drawing.Size(569, 370)
        Me.PanelMain.TabIndex = 12
        '
        'PanelBottom
        '
        Me.PanelBottom.AccessibleName = "PanelBottom"
        Me.PanelBottom.Controls.Add(Me.DataGridConnectorList)
        Me.PanelBottom.Controls.Add(Me.PanelControls)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBottom.Location = New System.Drawing.Point(10, 10)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(552, 304)
        Me.PanelBottom.TabIndex = 3
        '
        'DataGridConnectorList
        '
        Me.DataGridConnectorList.AccessibleName = "DataGridConnectorList"
        Me.DataGridConnectorList.AllowUserToAddRows = False
        Me.DataGridConnectorList.AllowUserToDeleteRows = False
        Me.DataGridConnectorList.AllowUserToResizeRows = False
        DataGridViewCellStyle10.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridConnectorList.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle10
        Me.DataGridConnectorList.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridConnectorList.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.DataGridConnectorList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridConnectorList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridConnectorList.Location = New System.Drawing.Point(0, 0)
        Me.DataGridConnectorList.MultiSelect = False
        Me.DataGridConnectorList.Name = "DataGridConnectorList"
        Me.DataGridConnectorList.RowHeadersVisible = False
        Me.DataGridConnectorList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridConnectorList.Size = New System.Drawing.Size(516, 304)
        Me.DataGridConnectorList.TabIndex = 6
        Me.DataGridConnectorList.TabStop = False
        '
        'PanelControls
        '
        Me.PanelControls.AccessibleName = "PanelControls"
        Me.PanelControls.Controls.Add(Me.ButtReverse)
        Me.PanelControls.Controls.Add(Me.ButtDown)
        Me.PanelControls.Controls.Add(Me.ButtUp)
        Me.PanelControls.Controls.Add(Me.ButtDelete)
        Me.PanelControls.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelControls.Location = New System.Drawing.Point(516, 0)
        Me.PanelControls.Name = "PanelControls"
        Me.PanelControls.Size = New System.Drawing.Size(36, 304)
        Me.PanelControls.TabIndex = 8
        '
        'ButtReverse
        '
        Me.ButtReverse.AccessibleName = "ButtReverse"
        Me.ButtReverse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtReverse.Enabled = False
        Me.ButtReverse.Image = My.Resources.Resources.imageedit_2_7785541890
        Me.ButtReverse.Location = New System.Drawing.Point(9, 76)
        Me.ButtReverse.Name = "ButtReverse"
        Me.ButtReverse.Size = New System.Drawing.Size(25, 25)
        Me.ButtReverse.TabIndex = 6
        Me.ButtReverse.UseVisualStyleBackColor = True
        '
        'ButtDown
        '
        Me.ButtDown.AccessibleName = "ButtDown"
        Me.ButtDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtDown.Enabled = False
        Me.ButtDown.Image = My.Resources.Resources.Down_15_10
        Me.ButtDown.Location = New System.Drawing.Point(9, 166)
        Me.ButtDown.Name = "ButtDown"
        Me.ButtDown.Size = New System.Drawing.Size(25, 25)
        Me.ButtDown.TabIndex = 3
        Me.ButtDown.UseVisualStyleBackColor = True
        '
        'ButtUp
        '
        Me.ButtUp.AccessibleName = "ButtUp"
        Me.ButtUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtUp.Enabled = False
        Me.ButtUp.Image = My.Resources.Resources.Up_15_10
        Me.ButtUp.Location = New System.Drawing.Point(9, 136)
        Me.ButtUp.Name = "ButtUp"
        Me.ButtUp.Size = New System.Drawing.Size(25, 25)
        Me.ButtUp.TabIndex = 4
        Me.ButtUp.UseVisualStyleBackColor = True
        '
        'ButtDelete
        '
        Me.ButtDelete.AccessibleName = "ButtDelete"
        Me.ButtDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtDelete.Enabled = False
        Me.ButtDelete.Image = My.Resources.Resources.Delete_copy
        Me.ButtDelete.Location = New System.Drawing.Point(9, 106)
        Me.ButtDelete.Name = "ButtDelete"
        Me.ButtDelete.Size = New System.Drawing.Size(25, 25)
        Me.ButtDelete.TabIndex = 5
        Me.ButtDelete.UseVisualStyleBackColor = True
        '
        'PanelButtons
        '
        Me.PanelButtons.AccessibleName = "PanelButtons"
        Me.PanelButtons.Controls.Add(Me.LblMsg)
        Me.PanelButtons.Controls.Add(Me.ButtBack)
        Me.PanelButtons.Controls.Add(Me.BtnUpdate)
        Me.PanelButtons.Controls.Add(Me.ButtInsert)
        Me.PanelButtons.Controls.Add(Me.ButtExporttoExcel)
        Me.PanelButtons.Controls.Add(Me.ButtCancel)
        Me.PanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelButtons.Location = New System.Drawing.Point(10, 314)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(552, 50)
        Me.PanelButtons.TabIndex = 4
        '
        'LblMsg
        '
        Me.LblMsg.AccessibleName = "LblMsg"
        Me.LblMsg.AutoSize = True
        Me.LblMsg.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblMsg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblMsg.Location = New System.Drawing.Point(0, 0)
        Me.LblMsg.Name = "LblMsg"
        Me.LblMsg.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.LblMsg.Size = New System.Drawing.Size(178, 15)
        Me.LblMsg.TabIndex = 15
        Me.LblMsg.Text = "** Double click the blank cell to edit."
        Me.LblMsg.Visible = False
        '
        'ButtBack
        '
        Me.ButtBack.AccessibleName = "ButtBack"
        Me.ButtBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtBack.Location = New System.Drawing.Point(-1, 22)
        Me.ButtBack.Name = "ButtBack"
        Me.ButtBack.Size = New System.Drawing.Size(75, 25)
        Me.ButtBack.TabIndex = 2
        Me.ButtBack.Text = "Back"
        Me.ButtBack.UseVisualStyleBackColor = True
        '
        'BtnUpdate
        '
        Me.BtnUpdate.AccessibleName = "BtnUpdate"
        Me.BtnUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnUpdate.Enabled = False
        Me.BtnUpdate.Location = New System.Drawing.Point(159, 22)
        Me.BtnUpdate.Name = "BtnUpdate"
        Me.BtnUpdate.Size = New System.Drawing.Size(75, 25)
        Me.BtnUpdate.TabIndex = 12
        Me.BtnUpdate.Text = "Update"
        Me.BtnUpdate.UseVisualStyleBackColor = True
        '
        'ButtInsert
        '
        Me.ButtInsert.AccessibleName = "ButtInsert"
        Me.ButtInsert.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtInsert.Location = New System.Drawing.Point(395, 22)
        Me.ButtInsert.Name = "ButtInsert"
        Me.ButtInsert.Size = New System.Drawing.Size(75, 25)
        Me.ButtInsert.TabIndex = 1
        Me.ButtInsert.Text = "Insert"
        Me.ButtInsert.UseVisualStyleBackColor = True
        '
        'ButtExporttoExcel
        '
        Me.ButtExporttoExcel.AccessibleName = "ButtExporttoExcel"
        Me.ButtExporttoExcel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtExporttoExcel.Location = New System.Drawing.Point(79, 22)
        Me.ButtExporttoExcel.Name = "ButtExporttoExcel"
        Me.ButtExporttoExcel.Size = New System.Drawing.Size(75, 25)
        Me.ButtExporttoExcel.TabIndex = 9
        Me.ButtExporttoExcel.Text = "Export"
        Me.ButtExporttoExcel.UseVisualStyleBackColor = True
        '
        'ButtCancel
        '
        Me.ButtCancel.AccessibleName = "ButtCancel"
        Me.ButtCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtCancel.Location = New System.Drawing.Point(475, 22)
        Me.ButtCancel.Name = "ButtCancel"
        Me.ButtCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButtCancel.TabIndex = 0
        Me.ButtCancel.Text = "Cancel"
        Me.ButtCancel.UseVisualStyleBackColor = True
        '
        'PanelInsert
        '
        Me.PanelInsert.AccessibleName = "PanelInsert"
        Me.PanelInsert.Controls.Add(Me.lblPropmpt)
        Me.PanelInsert.Controls.Add(Me.buttCancelCreate)
        Me.PanelInsert.Location = New System.Drawing.Point(456, 29)
        Me.PanelInsert.Name = "PanelInsert"
        Me.PanelInsert.Size = New System.Drawing.Size(229, 100)
        Me.PanelInsert.TabIndex = 13
        Me.PanelInsert.Visible = False
        '
        'lblPropmpt
        '
        Me.lblPropmpt.AccessibleName = "lblPropmpt"
        Me.lblPropmpt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPropmpt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPropmpt.Location = New System.Drawing.Point(10, 8)
        Me.lblPropmpt.Name = "lblPropmpt"
        Me.lblPropmpt.Size = New System.Drawing.Size(260, 44)
        Me.lblPropmpt.TabIndex = 1
        Me.lblPropmpt.Text = "Select area to insert connectors list."
        Me.lblPropmpt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'buttCancelCreate
        '
        Me.buttCancelCreate.AccessibleName = "buttCancelCreate"
        Me.buttCancelCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttCancelCreate.Location = New System.Drawing.Point(146, 66)
        Me.buttCancelCreate.Name = "buttCancelCreate"
        Me.buttCancelCreate.Size = New System.Drawing.Size(75, 25)
        Me.buttCancelCreate.TabIndex = 0
        Me.buttCancelCreate.Text = "Cancel"
        Me.buttCancelCreate.UseVisualStyleBackColor = True
        '
        'FConnectorsList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(728, 546)
        Me.Controls.Add(Me.PanelInsert)
        Me.Controls.Add(Me.PanelMain)
        Me.Controls.Add(Me.PanelTop)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FConnectorsList"
        Me.Text = "Connectors List"
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        Me.PanelMain.ResumeLayout(False)
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.DataGridConnectorList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControls.ResumeLayout(False)
        Me.PanelButtons.ResumeLayout(False)
        Me.PanelButtons.PerformLayout()
        Me.PanelInsert.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents RbtnHose As System.Windows.Forms.RadioButton
    Friend WithEvents RbtnPipeTube As System.Windows.Forms.RadioButton
    Friend WithEvents cmbFormats As System.Windows.Forms.ComboBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents ButtTopCancel As System.Windows.Forms.Button
    Friend WithEvents ButtNext As System.Windows.Forms.Button
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents DataGridConnectorList As System.Windows.Forms.DataGridView
    Friend WithEvents PanelControls As System.Windows.Forms.Panel
    Friend WithEvents ButtReverse As System.Windows.Forms.Button
    Friend WithEvents ButtDown As System.Windows.Forms.Button
    Friend WithEvents ButtUp As System.Windows.Forms.Button
    Friend WithEvents ButtDelete As System.Windows.Forms.Button
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents LblMsg As System.Windows.Forms.Label
    Friend WithEvents ButtBack As System.Windows.Forms.Button
    Friend WithEvents BtnUpdate As System.Windows.Forms.Button
    Friend WithEvents ButtInsert As System.Windows.Forms.Button
    Friend WithEvents ButtExporttoExcel As System.Windows.Forms.Button
    Friend WithEvents ButtCancel As System.Windows.Forms.Button
    Friend WithEvents PanelInsert As System.Windows.Forms.Panel
    Friend WithEvents lblPropmpt As System.Windows.Forms.Label
    Friend WithEvents buttCancelCreate As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents Label1 As Label
End Class
