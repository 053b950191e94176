<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FActuationChart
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
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.PanelActuationChart = New System.Windows.Forms.Panel
        Me.ButtExporttoExcel = New System.Windows.Forms.Button
        Me.PanelInsert = New System.Windows.Forms.Panel
        Me.buttCancelCreate = New System.Windows.Forms.Button
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.DataGridSolenoidList = New System.Windows.Forms.DataGridView
        Me.ButtInsert = New System.Windows.Forms.Button
        Me.lblPropmpt = New System.Windows.Forms.Label
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.BtnUpdateFunction = New System.Windows.Forms.Button
        Me.ButnMoveUp = New System.Windows.Forms.Button
        Me.ButnMoveDown = New System.Windows.Forms.Button
        Me.ButnDelete = New System.Windows.Forms.Button
        Me.PanelActuationChart.SuspendLayout()
        Me.PanelInsert.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.DataGridSolenoidList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelActuationChart
        '
        Me.PanelActuationChart.AccessibleName = "PanelActuationChart"
        Me.PanelActuationChart.Controls.Add(Me.BtnCancel)
        Me.PanelActuationChart.Controls.Add(Me.ButtExporttoExcel)
        Me.PanelActuationChart.Controls.Add(Me.PanelInsert)
        Me.PanelActuationChart.Controls.Add(Me.Panel2)
        Me.PanelActuationChart.Controls.Add(Me.DataGridSolenoidList)
        Me.PanelActuationChart.Controls.Add(Me.ButtInsert)
        Me.PanelActuationChart.Location = New System.Drawing.Point(5, 2)
        Me.PanelActuationChart.Name = "PanelActuationChart"
        Me.PanelActuationChart.Size = New System.Drawing.Size(660, 346)
        Me.PanelActuationChart.TabIndex = 20
        Me.PanelActuationChart.Visible = False
        '
        'ButtExporttoExcel
        '
        Me.ButtExporttoExcel.AccessibleName = "ButtExporttoExcel"
        Me.ButtExporttoExcel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtExporttoExcel.AutoSize = True
        Me.ButtExporttoExcel.Location = New System.Drawing.Point(4, 301)
        Me.ButtExporttoExcel.MinimumSize = New System.Drawing.Size(75, 25)
        Me.ButtExporttoExcel.Name = "ButtExporttoExcel"
        Me.ButtExporttoExcel.Size = New System.Drawing.Size(75, 25)
        Me.ButtExporttoExcel.TabIndex = 8
        Me.ButtExporttoExcel.Text = "Export"
        Me.ButtExporttoExcel.UseVisualStyleBackColor = True
        '
        'PanelInsert
        '
        Me.PanelInsert.AccessibleName = "PanelInsert"
        Me.PanelInsert.Controls.Add(Me.buttCancelCreate)
        Me.PanelInsert.Location = New System.Drawing.Point(161, 352)
        Me.PanelInsert.Name = "PanelInsert"
        Me.PanelInsert.Size = New System.Drawing.Size(275, 45)
        Me.PanelInsert.TabIndex = 21
        Me.PanelInsert.Visible = False
        '
        'buttCancelCreate
        '
        Me.buttCancelCreate.AccessibleName = "buttCancelCreate"
        Me.buttCancelCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttCancelCreate.Location = New System.Drawing.Point(189, 9)
        Me.buttCancelCreate.Name = "buttCancelCreate"
        Me.buttCancelCreate.Size = New System.Drawing.Size(75, 25)
        Me.buttCancelCreate.TabIndex = 0
        Me.buttCancelCreate.Text = "Cancel"
        Me.buttCancelCreate.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.AccessibleName = "Panel2"
        Me.Panel2.Controls.Add(Me.BtnUpdateFunction)
        Me.Panel2.Controls.Add(Me.ButnMoveUp)
        Me.Panel2.Controls.Add(Me.ButnMoveDown)
        Me.Panel2.Controls.Add(Me.ButnDelete)
        Me.Panel2.Location = New System.Drawing.Point(601, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(31, 299)
        Me.Panel2.TabIndex = 5
        '
        'BtnCancel
        '
        Me.BtnCancel.AccessibleName = "BtnCancel"
        Me.BtnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnCancel.Location = New System.Drawing.Point(555, 301)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 25)
        Me.BtnCancel.TabIndex = 0
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'DataGridSolenoidList
        '
        Me.DataGridSolenoidList.AccessibleName = "DataGridSolenoidList"
        Me.DataGridSolenoidList.AllowUserToAddRows = False
        Me.DataGridSolenoidList.AllowUserToDeleteRows = False
        Me.DataGridSolenoidList.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridSolenoidList.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridSolenoidList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridSolenoidList.BackgroundColor = System.Drawing.Color.White
        Me.DataGridSolenoidList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridSolenoidList.Location = New System.Drawing.Point(5, 8)
        Me.DataGridSolenoidList.MultiSelect = False
        Me.DataGridSolenoidList.Name = "DataGridSolenoidList"
        Me.DataGridSolenoidList.RowHeadersVisible = False
        Me.DataGridSolenoidList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridSolenoidList.Size = New System.Drawing.Size(591, 280)
        Me.DataGridSolenoidList.TabIndex = 7
        Me.DataGridSolenoidList.TabStop = False
        '
        'ButtInsert
        '
        Me.ButtInsert.AccessibleName = "ButtInsert"
        Me.ButtInsert.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtInsert.AutoSize = True
        Me.ButtInsert.Location = New System.Drawing.Point(475, 301)
        Me.ButtInsert.MinimumSize = New System.Drawing.Size(75, 25)
        Me.ButtInsert.Name = "ButtInsert"
        Me.ButtInsert.Size = New System.Drawing.Size(75, 25)
        Me.ButtInsert.TabIndex = 1
        Me.ButtInsert.Text = "Insert"
        Me.ButtInsert.UseVisualStyleBackColor = True
        '
        'lblPropmpt
        '
        Me.lblPropmpt.AccessibleName = "lblPropmpt"
        Me.lblPropmpt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPropmpt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPropmpt.Location = New System.Drawing.Point(163, 363)
        Me.lblPropmpt.Name = "lblPropmpt"
        Me.lblPropmpt.Size = New System.Drawing.Size(254, 41)
        Me.lblPropmpt.TabIndex = 1
        Me.lblPropmpt.Text = "Select area to insert solenoid actuation chart."
        Me.lblPropmpt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BtnUpdateFunction
        '
        Me.BtnUpdateFunction.AccessibleName = "BtnUpdateFunction"
        Me.BtnUpdateFunction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnUpdateFunction.AutoSize = True
        Me.BtnUpdateFunction.Image = My.Resources.Resources.EditSolenoidInfo
        Me.BtnUpdateFunction.Location = New System.Drawing.Point(4, 77)
        Me.BtnUpdateFunction.Name = "BtnUpdateFunction"
        Me.BtnUpdateFunction.Size = New System.Drawing.Size(25, 25)
        Me.BtnUpdateFunction.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.BtnUpdateFunction, "Edit solenoid function")
        Me.BtnUpdateFunction.UseVisualStyleBackColor = True
        '
        'ButnMoveUp
        '
        Me.ButnMoveUp.AccessibleName = "ButnMoveUp"
        Me.ButnMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButnMoveUp.Enabled = False
        Me.ButnMoveUp.Image = My.Resources.Resources.Up_15_10
        Me.ButnMoveUp.Location = New System.Drawing.Point(4, 137)
        Me.ButnMoveUp.Name = "ButnMoveUp"
        Me.ButnMoveUp.Size = New System.Drawing.Size(25, 25)
        Me.ButnMoveUp.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.ButnMoveUp, "Move Up")
        Me.ButnMoveUp.UseVisualStyleBackColor = True
        '
        'ButnMoveDown
        '
        Me.ButnMoveDown.AccessibleName = "ButnMoveDown"
        Me.ButnMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButnMoveDown.Enabled = False
        Me.ButnMoveDown.Image = My.Resources.Resources.Down_15_10
        Me.ButnMoveDown.Location = New System.Drawing.Point(4, 167)
        Me.ButnMoveDown.Name = "ButnMoveDown"
        Me.ButnMoveDown.Size = New System.Drawing.Size(25, 25)
        Me.ButnMoveDown.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.ButnMoveDown, "Move Down")
        Me.ButnMoveDown.UseVisualStyleBackColor = True
        '
        'ButnDelete
        '
        Me.ButnDelete.AccessibleName = "ButnDelete"
        Me.ButnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButnDelete.Enabled = False
        Me.ButnDelete.Image = My.Resources.Resources.DeleteSmall
        Me.ButnDelete.Location = New System.Drawing.Point(4, 107)
        Me.ButnDelete.Name = "ButnDelete"
        Me.ButnDelete.Size = New System.Drawing.Size(25, 25)
        Me.ButnDelete.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.ButnDelete, "Delete function")
        Me.ButnDelete.UseVisualStyleBackColor = True
        '
        'FActuationChart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(679, 419)
        Me.Controls.Add(Me.lblPropmpt)
        Me.Controls.Add(Me.PanelActuationChart)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(1, 58)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FActuationChart"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Solenoid Actuation Chart"
        Me.PanelActuationChart.ResumeLayout(False)
        Me.PanelActuationChart.PerformLayout()
        Me.PanelInsert.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.DataGridSolenoidList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelActuationChart As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ButnMoveUp As System.Windows.Forms.Button
    Friend WithEvents ButnMoveDown As System.Windows.Forms.Button
    Friend WithEvents ButnDelete As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents DataGridSolenoidList As System.Windows.Forms.DataGridView
    Friend WithEvents ButtInsert As System.Windows.Forms.Button
    Friend WithEvents PanelInsert As System.Windows.Forms.Panel
    Friend WithEvents lblPropmpt As System.Windows.Forms.Label
    Friend WithEvents buttCancelCreate As System.Windows.Forms.Button
    Friend WithEvents ButtExporttoExcel As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents BtnUpdateFunction As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
