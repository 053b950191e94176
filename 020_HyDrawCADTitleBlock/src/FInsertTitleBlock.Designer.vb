<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FInsertTitleBlock
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PanelDwingUnit = New System.Windows.Forms.Panel()
        Me.RadMetric = New System.Windows.Forms.RadioButton()
        Me.RadImperial = New System.Windows.Forms.RadioButton()
        Me.GroupLine14 = New HyDrawControls.GroupLine()
        Me.CmdOk = New System.Windows.Forms.Button()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.cmbBlockSize = New System.Windows.Forms.ComboBox()
        Me.dgvSheetSizes = New System.Windows.Forms.DataGridView()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.PanelDwingUnit.SuspendLayout()
        CType(Me.dgvSheetSizes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelDwingUnit
        '
        Me.PanelDwingUnit.Controls.Add(Me.RadMetric)
        Me.PanelDwingUnit.Controls.Add(Me.RadImperial)
        Me.PanelDwingUnit.Location = New System.Drawing.Point(12, 222)
        Me.PanelDwingUnit.Name = "PanelDwingUnit"
        Me.PanelDwingUnit.Size = New System.Drawing.Size(92, 37)
        Me.PanelDwingUnit.TabIndex = 1
        Me.PanelDwingUnit.Visible = False
        '
        'RadMetric
        '
        Me.RadMetric.AccessibleName = "RadMetric"
        Me.RadMetric.AutoSize = True
        Me.RadMetric.Location = New System.Drawing.Point(7, 20)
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
        Me.RadImperial.Location = New System.Drawing.Point(7, 3)
        Me.RadImperial.Name = "RadImperial"
        Me.RadImperial.Size = New System.Drawing.Size(61, 17)
        Me.RadImperial.TabIndex = 0
        Me.RadImperial.Text = "Imperial"
        Me.RadImperial.UseVisualStyleBackColor = True
        '
        'GroupLine14
        '
        Me.GroupLine14.AccessibleName = "GroupLine14"
        Me.GroupLine14.Caption = "Drawing units"
        Me.GroupLine14.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine14.Location = New System.Drawing.Point(10, 200)
        Me.GroupLine14.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine14.Name = "GroupLine14"
        Me.GroupLine14.Size = New System.Drawing.Size(156, 19)
        Me.GroupLine14.TabIndex = 2
        Me.GroupLine14.TabStop = False
        Me.GroupLine14.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.GroupLine14.Visible = False
        '
        'CmdOk
        '
        Me.CmdOk.AccessibleName = "CmdOk"
        Me.CmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdOk.Location = New System.Drawing.Point(82, 170)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.Size = New System.Drawing.Size(75, 25)
        Me.CmdOk.TabIndex = 3
        Me.CmdOk.Text = "OK"
        Me.CmdOk.UseVisualStyleBackColor = True
        '
        'CmdCancel
        '
        Me.CmdCancel.AccessibleName = "CmdCancel"
        Me.CmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.Location = New System.Drawing.Point(163, 170)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.CmdCancel.TabIndex = 4
        Me.CmdCancel.Text = "Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.GroupLine1.Caption = "Sheet Size"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(8, 5)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(58, 19)
        Me.GroupLine1.TabIndex = 2
        Me.GroupLine1.TabStop = False
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'cmbBlockSize
        '
        Me.cmbBlockSize.AccessibleName = "cmbBlockSize"
        Me.cmbBlockSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBlockSize.FormattingEnabled = True
        Me.cmbBlockSize.Location = New System.Drawing.Point(110, 224)
        Me.cmbBlockSize.Name = "cmbBlockSize"
        Me.cmbBlockSize.Size = New System.Drawing.Size(73, 21)
        Me.cmbBlockSize.TabIndex = 5
        Me.cmbBlockSize.Visible = False
        '
        'dgvSheetSizes
        '
        Me.dgvSheetSizes.AllowUserToAddRows = False
        Me.dgvSheetSizes.AllowUserToDeleteRows = False
        Me.dgvSheetSizes.AllowUserToResizeRows = False
        Me.dgvSheetSizes.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvSheetSizes.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvSheetSizes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvSheetSizes.Location = New System.Drawing.Point(10, 24)
        Me.dgvSheetSizes.Name = "dgvSheetSizes"
        Me.dgvSheetSizes.RowHeadersVisible = False
        Me.dgvSheetSizes.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvSheetSizes.Size = New System.Drawing.Size(227, 133)
        Me.dgvSheetSizes.TabIndex = 6
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(192, 218)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(100, 20)
        Me.TextBox1.TabIndex = 7
        '
        'FInsertTitleBlock
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(247, 277)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.dgvSheetSizes)
        Me.Controls.Add(Me.cmbBlockSize)
        Me.Controls.Add(Me.CmdOk)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.PanelDwingUnit)
        Me.Controls.Add(Me.GroupLine1)
        Me.Controls.Add(Me.GroupLine14)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FInsertTitleBlock"
        Me.ShowIcon = False
        Me.Text = "Insert Title Block"
        Me.PanelDwingUnit.ResumeLayout(False)
        Me.PanelDwingUnit.PerformLayout()
        CType(Me.dgvSheetSizes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PanelDwingUnit As Panel
    Friend WithEvents RadMetric As RadioButton
    Friend WithEvents RadImperial As RadioButton
    Friend WithEvents GroupLine14 As HyDrawControls.GroupLine
    Friend WithEvents CmdOk As Button
    Friend WithEvents CmdCancel As Button
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents cmbBlockSize As ComboBox
    Friend WithEvents dgvSheetSizes As DataGridView
    Friend WithEvents TextBox1 As TextBox
End Class
