<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UnitsCtl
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
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.GroupLine14 = New HyDrawControls.GroupLine
        Me.RadMetric = New System.Windows.Forms.RadioButton
        Me.RadImperial = New System.Windows.Forms.RadioButton
        Me.ChkAdvancedUnit = New System.Windows.Forms.CheckBox
        Me.PanelUnit = New System.Windows.Forms.Panel
        Me.DataGridViewUnit = New System.Windows.Forms.DataGridView
        Me.oUnitCategory = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewComboBoxUnit = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.DataGridViewComboBoxAlternateUnit = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.GroupLine4 = New HyDrawControls.GroupLine
        Me.ChkDualUnit = New System.Windows.Forms.CheckBox
        Me.ButtonResetUnit = New System.Windows.Forms.Button
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.PanelUnit.SuspendLayout()
        CType(Me.DataGridViewUnit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupLine14
        '
        Me.GroupLine14.AccessibleName = "GroupLine14"
        Me.GroupLine14.Caption = "Drawing units"
        Me.GroupLine14.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine14.Location = New System.Drawing.Point(3, 0)
        Me.GroupLine14.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine14.Name = "GroupLine14"
        Me.GroupLine14.Size = New System.Drawing.Size(613, 16)
        Me.GroupLine14.TabIndex = 7
        Me.GroupLine14.TabStop = False
        Me.GroupLine14.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'RadMetric
        '
        Me.RadMetric.AccessibleName = "RadMetric"
        Me.RadMetric.AutoSize = True
        Me.RadMetric.Location = New System.Drawing.Point(6, 40)
        Me.RadMetric.Name = "RadMetric"
        Me.RadMetric.Size = New System.Drawing.Size(54, 17)
        Me.RadMetric.TabIndex = 1
        Me.RadMetric.Text = "Metric"
        Me.RadMetric.UseVisualStyleBackColor = True
        '
        'RadImperial
        '
        Me.RadImperial.AccessibleName = "RadImperial"
        Me.RadImperial.AutoSize = True
        Me.RadImperial.Location = New System.Drawing.Point(6, 20)
        Me.RadImperial.Name = "RadImperial"
        Me.RadImperial.Size = New System.Drawing.Size(61, 17)
        Me.RadImperial.TabIndex = 0
        Me.RadImperial.Text = "Imperial"
        Me.RadImperial.UseVisualStyleBackColor = True
        '
        'ChkAdvancedUnit
        '
        Me.ChkAdvancedUnit.AccessibleName = "ChkAdvancedUnit"
        Me.ChkAdvancedUnit.Appearance = System.Windows.Forms.Appearance.Button
        Me.ChkAdvancedUnit.Location = New System.Drawing.Point(512, 36)
        Me.ChkAdvancedUnit.Name = "ChkAdvancedUnit"
        Me.ChkAdvancedUnit.Size = New System.Drawing.Size(105, 25)
        Me.ChkAdvancedUnit.TabIndex = 9
        Me.ChkAdvancedUnit.Text = "Advanced Options"
        Me.ChkAdvancedUnit.UseVisualStyleBackColor = True
        '
        'PanelUnit
        '
        Me.PanelUnit.AccessibleName = "PanelUnit"
        Me.PanelUnit.Controls.Add(Me.DataGridViewUnit)
        Me.PanelUnit.Controls.Add(Me.GroupLine4)
        Me.PanelUnit.Controls.Add(Me.ChkDualUnit)
        Me.PanelUnit.Controls.Add(Me.ButtonResetUnit)
        Me.PanelUnit.Location = New System.Drawing.Point(0, 65)
        Me.PanelUnit.Name = "PanelUnit"
        Me.PanelUnit.Size = New System.Drawing.Size(625, 433)
        Me.PanelUnit.TabIndex = 10
        '
        'DataGridViewUnit
        '
        Me.DataGridViewUnit.AccessibleName = "DataGridViewUnit"
        Me.DataGridViewUnit.AllowUserToAddRows = False
        Me.DataGridViewUnit.AllowUserToDeleteRows = False
        Me.DataGridViewUnit.AllowUserToResizeRows = False
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridViewUnit.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridViewUnit.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridViewUnit.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.2!)
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewUnit.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridViewUnit.ColumnHeadersHeight = 30
        Me.DataGridViewUnit.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridViewUnit.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.oUnitCategory, Me.DataGridViewComboBoxUnit, Me.DataGridViewComboBoxAlternateUnit})
        Me.DataGridViewUnit.Cursor = System.Windows.Forms.Cursors.Default
        Me.DataGridViewUnit.Location = New System.Drawing.Point(6, 9)
        Me.DataGridViewUnit.Name = "DataGridViewUnit"
        Me.DataGridViewUnit.RowHeadersVisible = False
        Me.DataGridViewUnit.RowHeadersWidth = 20
        Me.DataGridViewUnit.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewUnit.ShowCellErrors = False
        Me.DataGridViewUnit.ShowRowErrors = False
        Me.DataGridViewUnit.Size = New System.Drawing.Size(610, 384)
        Me.DataGridViewUnit.TabIndex = 9
        Me.DataGridViewUnit.TabStop = False
        '
        'oUnitCategory
        '
        Me.oUnitCategory.HeaderText = "Unit Category"
        Me.oUnitCategory.Name = "oUnitCategory"
        Me.oUnitCategory.ReadOnly = True
        '
        'DataGridViewComboBoxUnit
        '
        Me.DataGridViewComboBoxUnit.FillWeight = 75.59898!
        Me.DataGridViewComboBoxUnit.HeaderText = "Primary Unit"
        Me.DataGridViewComboBoxUnit.Name = "DataGridViewComboBoxUnit"
        '
        'DataGridViewComboBoxAlternateUnit
        '
        Me.DataGridViewComboBoxAlternateUnit.FillWeight = 139.8645!
        Me.DataGridViewComboBoxAlternateUnit.HeaderText = "Alternate Unit"
        Me.DataGridViewComboBoxAlternateUnit.Name = "DataGridViewComboBoxAlternateUnit"
        '
        'GroupLine4
        '
        Me.GroupLine4.AccessibleName = "GroupLine4"
        Me.GroupLine4.Caption = "Modify units"
        Me.GroupLine4.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine4.Location = New System.Drawing.Point(3, 17)
        Me.GroupLine4.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine4.Name = "GroupLine4"
        Me.GroupLine4.Size = New System.Drawing.Size(607, 18)
        Me.GroupLine4.TabIndex = 7
        Me.GroupLine4.TabStop = False
        Me.GroupLine4.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'ChkDualUnit
        '
        Me.ChkDualUnit.AccessibleName = "ChkDualUnit"
        Me.ChkDualUnit.AutoSize = True
        Me.ChkDualUnit.Location = New System.Drawing.Point(6, 398)
        Me.ChkDualUnit.Name = "ChkDualUnit"
        Me.ChkDualUnit.Size = New System.Drawing.Size(124, 17)
        Me.ChkDualUnit.TabIndex = 6
        Me.ChkDualUnit.Text = "Display alternate unit"
        Me.ChkDualUnit.UseVisualStyleBackColor = True
        '
        'ButtonResetUnit
        '
        Me.ButtonResetUnit.AccessibleName = "ButtonResetUnit"
        Me.ButtonResetUnit.Location = New System.Drawing.Point(542, 399)
        Me.ButtonResetUnit.Name = "ButtonResetUnit"
        Me.ButtonResetUnit.Size = New System.Drawing.Size(75, 25)
        Me.ButtonResetUnit.TabIndex = 4
        Me.ButtonResetUnit.Text = "Reset"
        Me.ButtonResetUnit.UseVisualStyleBackColor = True
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Unit Category"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Width = 188
        '
        'UnitsCtl
        '
        Me.AccessibleName = "UnitsCtl"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Controls.Add(Me.RadImperial)
        Me.Controls.Add(Me.RadMetric)
        Me.Controls.Add(Me.PanelUnit)
        Me.Controls.Add(Me.GroupLine14)
        Me.Controls.Add(Me.ChkAdvancedUnit)
        Me.Name = "UnitsCtl"
        Me.Size = New System.Drawing.Size(625, 521)
        Me.PanelUnit.ResumeLayout(False)
        Me.PanelUnit.PerformLayout()
        CType(Me.DataGridViewUnit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupLine14 As HyDrawControls.GroupLine
    Friend WithEvents RadMetric As System.Windows.Forms.RadioButton
    Friend WithEvents RadImperial As System.Windows.Forms.RadioButton
    Friend WithEvents ChkAdvancedUnit As System.Windows.Forms.CheckBox
    Friend WithEvents PanelUnit As System.Windows.Forms.Panel
    Friend WithEvents DataGridViewUnit As System.Windows.Forms.DataGridView
    Friend WithEvents oUnitCategory As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewComboBoxUnit As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents DataGridViewComboBoxAlternateUnit As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents GroupLine4 As HyDrawControls.GroupLine
    Friend WithEvents ChkDualUnit As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonResetUnit As System.Windows.Forms.Button
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
