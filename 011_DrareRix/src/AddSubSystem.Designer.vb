<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddSubSystem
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
        Me.ChkInsertionPoint = New System.Windows.Forms.CheckBox
        Me.ComboCompType = New System.Windows.Forms.ComboBox
        Me.ComboSymbolType = New System.Windows.Forms.ComboBox
        Me.chkSelectAll = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.LblApplicationType = New System.Windows.Forms.Label
        Me.ChkConvert = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'ChkInsertionPoint
        '
        Me.ChkInsertionPoint.AccessibleName = "ChkInsertionPoint"
        Me.ChkInsertionPoint.AutoSize = True
        Me.ChkInsertionPoint.Location = New System.Drawing.Point(111, 100)
        Me.ChkInsertionPoint.Name = "ChkInsertionPoint"
        Me.ChkInsertionPoint.Size = New System.Drawing.Size(131, 17)
        Me.ChkInsertionPoint.TabIndex = 38
        Me.ChkInsertionPoint.Text = "Specify Insertion Point"
        Me.ChkInsertionPoint.UseVisualStyleBackColor = True
        '
        'ComboCompType
        '
        Me.ComboCompType.AccessibleName = "ComboCompType"
        Me.ComboCompType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboCompType.BackColor = System.Drawing.SystemColors.Window
        Me.ComboCompType.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboCompType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboCompType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboCompType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboCompType.Location = New System.Drawing.Point(14, 70)
        Me.ComboCompType.Name = "ComboCompType"
        Me.ComboCompType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboCompType.Size = New System.Drawing.Size(408, 21)
        Me.ComboCompType.TabIndex = 32
        '
        'ComboSymbolType
        '
        Me.ComboSymbolType.AccessibleName = "ComboSymbolType"
        Me.ComboSymbolType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboSymbolType.BackColor = System.Drawing.SystemColors.Window
        Me.ComboSymbolType.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboSymbolType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSymbolType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboSymbolType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboSymbolType.Location = New System.Drawing.Point(14, 27)
        Me.ComboSymbolType.Name = "ComboSymbolType"
        Me.ComboSymbolType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboSymbolType.Size = New System.Drawing.Size(408, 21)
        Me.ComboSymbolType.TabIndex = 31
        '
        'chkSelectAll
        '
        Me.chkSelectAll.AccessibleName = "chkSelectAll"
        Me.chkSelectAll.AutoSize = True
        Me.chkSelectAll.BackColor = System.Drawing.SystemColors.Control
        Me.chkSelectAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSelectAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSelectAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelectAll.Location = New System.Drawing.Point(14, 100)
        Me.chkSelectAll.Name = "chkSelectAll"
        Me.chkSelectAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelectAll.Size = New System.Drawing.Size(70, 17)
        Me.chkSelectAll.TabIndex = 30
        Me.chkSelectAll.Text = "Select All"
        Me.chkSelectAll.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(11, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(84, 13)
        Me.Label1.TabIndex = 34
        Me.Label1.Text = "Component type"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdCancel
        '
        Me.cmdCancel.AccessibleName = "cmdCancel"
        Me.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(221, 123)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.cmdCancel.TabIndex = 36
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.AccessibleName = "cmdOk"
        Me.cmdOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(139, 123)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(75, 25)
        Me.cmdOk.TabIndex = 35
        Me.cmdOk.Text = "OK"
        Me.cmdOk.UseMnemonic = False
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'LblApplicationType
        '
        Me.LblApplicationType.AccessibleName = "LblApplicationType"
        Me.LblApplicationType.AutoSize = True
        Me.LblApplicationType.BackColor = System.Drawing.SystemColors.Control
        Me.LblApplicationType.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblApplicationType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblApplicationType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblApplicationType.Location = New System.Drawing.Point(12, 8)
        Me.LblApplicationType.Name = "LblApplicationType"
        Me.LblApplicationType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblApplicationType.Size = New System.Drawing.Size(86, 13)
        Me.LblApplicationType.TabIndex = 39
        Me.LblApplicationType.Text = "Application Type"
        Me.LblApplicationType.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ChkConvert
        '
        Me.ChkConvert.AccessibleName = "ChkConvert"
        Me.ChkConvert.AutoSize = True
        Me.ChkConvert.Location = New System.Drawing.Point(275, 100)
        Me.ChkConvert.Name = "ChkConvert"
        Me.ChkConvert.Size = New System.Drawing.Size(129, 17)
        Me.ChkConvert.TabIndex = 40
        Me.ChkConvert.Text = "Convert to Subsystem"
        Me.ChkConvert.UseVisualStyleBackColor = True
        '
        'AddSubSystem
        '
        Me.AccessibleName = "AddSubSystem"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(435, 159)
        Me.Controls.Add(Me.ChkConvert)
        Me.Controls.Add(Me.LblApplicationType)
        Me.Controls.Add(Me.ChkInsertionPoint)
        Me.Controls.Add(Me.ComboCompType)
        Me.Controls.Add(Me.ComboSymbolType)
        Me.Controls.Add(Me.chkSelectAll)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "AddSubSystem"
        Me.Text = "Add SubSystem"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ChkInsertionPoint As System.Windows.Forms.CheckBox
    Public WithEvents ComboCompType As System.Windows.Forms.ComboBox
    Public WithEvents ComboSymbolType As System.Windows.Forms.ComboBox
    Public WithEvents chkSelectAll As System.Windows.Forms.CheckBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents LblApplicationType As System.Windows.Forms.Label
    Friend WithEvents ChkConvert As System.Windows.Forms.CheckBox
End Class
