<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AvailableOrifice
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.ButSave = New System.Windows.Forms.Button()
        Me.TOPPanel = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.rbAllModels = New System.Windows.Forms.RadioButton()
        Me.rbLinkedModels = New System.Windows.Forms.RadioButton()
        Me.GroupLine3 = New HyDrawControls.GroupLine()
        Me.GroupLine2 = New HyDrawControls.GroupLine()
        Me.BOTTOMPanel = New System.Windows.Forms.Panel()
        Me.DataPanel = New System.Windows.Forms.Panel()
        Me.lblResultStatus = New System.Windows.Forms.Label()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.LVComp = New System.Windows.Forms.DataGridView()
        Me.TOPPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.BOTTOMPanel.SuspendLayout()
        Me.DataPanel.SuspendLayout()
        CType(Me.LVComp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButCancel
        '
        Me.ButCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButCancel.Location = New System.Drawing.Point(478, 8)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButCancel.TabIndex = 13
        Me.ButCancel.Text = "Cancel"
        Me.ButCancel.UseVisualStyleBackColor = True
        '
        'ButSave
        '
        Me.ButSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButSave.Location = New System.Drawing.Point(397, 8)
        Me.ButSave.Name = "ButSave"
        Me.ButSave.Size = New System.Drawing.Size(75, 25)
        Me.ButSave.TabIndex = 14
        Me.ButSave.Text = "OK"
        Me.ButSave.UseVisualStyleBackColor = True
        '
        'TOPPanel
        '
        Me.TOPPanel.Controls.Add(Me.Panel1)
        Me.TOPPanel.Controls.Add(Me.Panel2)
        Me.TOPPanel.Controls.Add(Me.GroupLine3)
        Me.TOPPanel.Controls.Add(Me.GroupLine2)
        Me.TOPPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TOPPanel.Location = New System.Drawing.Point(0, 0)
        Me.TOPPanel.Name = "TOPPanel"
        Me.TOPPanel.Size = New System.Drawing.Size(565, 113)
        Me.TOPPanel.TabIndex = 15
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.RadioButton3)
        Me.Panel1.Controls.Add(Me.RadioButton1)
        Me.Panel1.Controls.Add(Me.RadioButton2)
        Me.Panel1.Location = New System.Drawing.Point(261, 22)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(298, 85)
        Me.Panel1.TabIndex = 133
        '
        'RadioButton3
        '
        Me.RadioButton3.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton3.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.RadioButton3.Image = My.Resources.Resources.PortOrificeDisc3
        Me.RadioButton3.Location = New System.Drawing.Point(19, 7)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(64, 64)
        Me.RadioButton3.TabIndex = 12
        Me.RadioButton3.UseVisualStyleBackColor = False
        '
        'RadioButton1
        '
        Me.RadioButton1.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton1.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.RadioButton1.Image = My.Resources.Resources.PortOrificeDisc1
        Me.RadioButton1.Location = New System.Drawing.Point(111, 8)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(64, 64)
        Me.RadioButton1.TabIndex = 10
        Me.RadioButton1.UseVisualStyleBackColor = False
        '
        'RadioButton2
        '
        Me.RadioButton2.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton2.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.RadioButton2.Image = My.Resources.Resources.PortOrificeDisc2
        Me.RadioButton2.Location = New System.Drawing.Point(203, 8)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(64, 64)
        Me.RadioButton2.TabIndex = 12
        Me.RadioButton2.UseVisualStyleBackColor = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.rbAllModels)
        Me.Panel2.Controls.Add(Me.rbLinkedModels)
        Me.Panel2.Location = New System.Drawing.Point(4, 22)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(241, 85)
        Me.Panel2.TabIndex = 132
        '
        'rbAllModels
        '
        Me.rbAllModels.AutoSize = True
        Me.rbAllModels.Location = New System.Drawing.Point(14, 44)
        Me.rbAllModels.Name = "rbAllModels"
        Me.rbAllModels.Size = New System.Drawing.Size(72, 17)
        Me.rbAllModels.TabIndex = 15
        Me.rbAllModels.Text = "All models"
        Me.rbAllModels.UseVisualStyleBackColor = True
        '
        'rbLinkedModels
        '
        Me.rbLinkedModels.AutoSize = True
        Me.rbLinkedModels.Checked = True
        Me.rbLinkedModels.Location = New System.Drawing.Point(14, 8)
        Me.rbLinkedModels.Name = "rbLinkedModels"
        Me.rbLinkedModels.Size = New System.Drawing.Size(137, 17)
        Me.rbLinkedModels.TabIndex = 14
        Me.rbLinkedModels.TabStop = True
        Me.rbLinkedModels.Text = "Models linked to symbol"
        Me.rbLinkedModels.UseVisualStyleBackColor = True
        '
        'GroupLine3
        '
        Me.GroupLine3.Caption = "Show"
        Me.GroupLine3.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine3.Location = New System.Drawing.Point(4, 2)
        Me.GroupLine3.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine3.Name = "GroupLine3"
        Me.GroupLine3.Size = New System.Drawing.Size(241, 17)
        Me.GroupLine3.TabIndex = 129
        Me.GroupLine3.TabStop = False
        Me.GroupLine3.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'GroupLine2
        '
        Me.GroupLine2.Caption = "Select orifice type"
        Me.GroupLine2.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine2.Location = New System.Drawing.Point(252, 2)
        Me.GroupLine2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine2.Name = "GroupLine2"
        Me.GroupLine2.Size = New System.Drawing.Size(307, 19)
        Me.GroupLine2.TabIndex = 9
        Me.GroupLine2.TabStop = False
        Me.GroupLine2.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'BOTTOMPanel
        '
        Me.BOTTOMPanel.Controls.Add(Me.ButSave)
        Me.BOTTOMPanel.Controls.Add(Me.ButCancel)
        Me.BOTTOMPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BOTTOMPanel.Location = New System.Drawing.Point(0, 315)
        Me.BOTTOMPanel.Name = "BOTTOMPanel"
        Me.BOTTOMPanel.Size = New System.Drawing.Size(565, 42)
        Me.BOTTOMPanel.TabIndex = 17
        '
        'DataPanel
        '
        Me.DataPanel.Controls.Add(Me.lblResultStatus)
        Me.DataPanel.Controls.Add(Me.GroupLine1)
        Me.DataPanel.Controls.Add(Me.LVComp)
        Me.DataPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataPanel.Location = New System.Drawing.Point(0, 113)
        Me.DataPanel.Name = "DataPanel"
        Me.DataPanel.Size = New System.Drawing.Size(565, 202)
        Me.DataPanel.TabIndex = 18
        '
        'lblResultStatus
        '
        Me.lblResultStatus.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblResultStatus.BackColor = System.Drawing.SystemColors.Window
        Me.lblResultStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResultStatus.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblResultStatus.Location = New System.Drawing.Point(157, 53)
        Me.lblResultStatus.Name = "lblResultStatus"
        Me.lblResultStatus.Size = New System.Drawing.Size(263, 110)
        Me.lblResultStatus.TabIndex = 129
        Me.lblResultStatus.Text = "There is no orifice to display."
        Me.lblResultStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblResultStatus.Visible = False
        '
        'GroupLine1
        '
        Me.GroupLine1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupLine1.Caption = "Available models"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(7, 3)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(546, 17)
        Me.GroupLine1.TabIndex = 128
        Me.GroupLine1.TabStop = False
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'LVComp
        '
        Me.LVComp.AllowUserToAddRows = False
        Me.LVComp.AllowUserToDeleteRows = False
        Me.LVComp.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.Beige
        Me.LVComp.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.LVComp.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LVComp.BackgroundColor = System.Drawing.Color.White
        Me.LVComp.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.LVComp.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.LVComp.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.LVComp.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.LVComp.Location = New System.Drawing.Point(7, 23)
        Me.LVComp.Name = "LVComp"
        Me.LVComp.RowHeadersVisible = False
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.LVComp.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.LVComp.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.LVComp.Size = New System.Drawing.Size(548, 173)
        Me.LVComp.TabIndex = 13
        Me.ButCancel.AccessibleName = "ButCancel"
        Me.ButSave.AccessibleName = "ButSave"
        Me.TOPPanel.AccessibleName = "TOPPanel"
        Me.Panel1.AccessibleName = "Panel1"
        Me.RadioButton3.AccessibleName = "RadioButton3"
        Me.RadioButton1.AccessibleName = "RadioButton1"
        Me.RadioButton2.AccessibleName = "RadioButton2"
        Me.Panel2.AccessibleName = "Panel2"
        Me.rbAllModels.AccessibleName = "rbAllModels"
        Me.rbLinkedModels.AccessibleName = "rbLinkedModels"
        Me.GroupLine3.AccessibleName = "GroupLine3"
        Me.GroupLine2.AccessibleName = "GroupLine2"
        Me.BOTTOMPanel.AccessibleName = "BOTTOMPanel"
        Me.DataPanel.AccessibleName = "DataPanel"
        Me.lblResultStatus.AccessibleName = "lblResultStatus"
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.LVComp.AccessibleName = "LVComp"
        '
        'AvailableOrifice
        '
        Me.AcceptButton = Me.ButSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButCancel
        Me.ClientSize = New System.Drawing.Size(565, 357)
        Me.Controls.Add(Me.DataPanel)
        Me.Controls.Add(Me.BOTTOMPanel)
        Me.Controls.Add(Me.TOPPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AvailableOrifice"
        Me.ShowIcon = False
        Me.Text = "Insert Orifice Disc"
        Me.TOPPanel.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.BOTTOMPanel.ResumeLayout(False)
        Me.DataPanel.ResumeLayout(False)
        CType(Me.LVComp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButCancel As System.Windows.Forms.Button
    Friend WithEvents ButSave As System.Windows.Forms.Button
    Friend WithEvents TOPPanel As System.Windows.Forms.Panel
    Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
    Friend WithEvents BOTTOMPanel As System.Windows.Forms.Panel
    Friend WithEvents DataPanel As System.Windows.Forms.Panel
    Friend WithEvents LVComp As System.Windows.Forms.DataGridView
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents rbAllModels As System.Windows.Forms.RadioButton
    Friend WithEvents rbLinkedModels As System.Windows.Forms.RadioButton
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine3 As HyDrawControls.GroupLine
    Friend WithEvents lblResultStatus As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
End Class
