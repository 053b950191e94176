<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddSymbol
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
        Me.ChkInsertionPoint = New System.Windows.Forms.CheckBox()
        Me.ComboCompType = New System.Windows.Forms.ComboBox()
        Me.ComboSymbolType = New System.Windows.Forms.ComboBox()
        Me.chkSelectAll = New System.Windows.Forms.CheckBox()
        Me.LabelCompType = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.LblAppType = New System.Windows.Forms.Label()
        Me.ChkConvert = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'ChkInsertionPoint
        '
        Me.ChkInsertionPoint.AccessibleName = "ChkInsertionPoint"
        Me.ChkInsertionPoint.AutoSize = True
        Me.ChkInsertionPoint.Location = New System.Drawing.Point(117, 100)
        Me.ChkInsertionPoint.Name = "ChkInsertionPoint"
        Me.ChkInsertionPoint.Size = New System.Drawing.Size(131, 17)
        Me.ChkInsertionPoint.TabIndex = 29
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
        Me.ComboCompType.Location = New System.Drawing.Point(12, 70)
        Me.ComboCompType.Name = "ComboCompType"
        Me.ComboCompType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboCompType.Size = New System.Drawing.Size(385, 21)
        Me.ComboCompType.TabIndex = 22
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
        Me.ComboSymbolType.Location = New System.Drawing.Point(12, 27)
        Me.ComboSymbolType.Name = "ComboSymbolType"
        Me.ComboSymbolType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboSymbolType.Size = New System.Drawing.Size(385, 21)
        Me.ComboSymbolType.TabIndex = 21
        '
        'chkSelectAll
        '
        Me.chkSelectAll.AccessibleName = "chkSelectAll"
        Me.chkSelectAll.AutoSize = True
        Me.chkSelectAll.BackColor = System.Drawing.SystemColors.Control
        Me.chkSelectAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSelectAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSelectAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelectAll.Location = New System.Drawing.Point(12, 100)
        Me.chkSelectAll.Name = "chkSelectAll"
        Me.chkSelectAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelectAll.Size = New System.Drawing.Size(70, 17)
        Me.chkSelectAll.TabIndex = 20
        Me.chkSelectAll.Text = "Select All"
        Me.chkSelectAll.UseVisualStyleBackColor = False
        '
        'LabelCompType
        '
        Me.LabelCompType.AccessibleName = "LabelCompType"
        Me.LabelCompType.AutoSize = True
        Me.LabelCompType.BackColor = System.Drawing.SystemColors.Control
        Me.LabelCompType.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelCompType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelCompType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelCompType.Location = New System.Drawing.Point(12, 53)
        Me.LabelCompType.Name = "LabelCompType"
        Me.LabelCompType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelCompType.Size = New System.Drawing.Size(84, 13)
        Me.LabelCompType.TabIndex = 25
        Me.LabelCompType.Text = "Component type"
        Me.LabelCompType.TextAlign = System.Drawing.ContentAlignment.TopRight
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
        Me.cmdCancel.Location = New System.Drawing.Point(208, 123)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.cmdCancel.TabIndex = 27
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AccessibleName = "Label2"
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(-61, 62)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(59, 13)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "Application"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdOk
        '
        Me.cmdOk.AccessibleName = "cmdOk"
        Me.cmdOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(126, 123)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(75, 25)
        Me.cmdOk.TabIndex = 26
        Me.cmdOk.Text = "OK"
        Me.cmdOk.UseMnemonic = False
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'LblAppType
        '
        Me.LblAppType.AccessibleName = "LblAppType"
        Me.LblAppType.AutoSize = True
        Me.LblAppType.BackColor = System.Drawing.SystemColors.Control
        Me.LblAppType.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblAppType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblAppType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblAppType.Location = New System.Drawing.Point(12, 9)
        Me.LblAppType.Name = "LblAppType"
        Me.LblAppType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblAppType.Size = New System.Drawing.Size(82, 13)
        Me.LblAppType.TabIndex = 30
        Me.LblAppType.Text = "Application type"
        Me.LblAppType.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ChkConvert
        '
        Me.ChkConvert.AccessibleName = "ChkConvert"
        Me.ChkConvert.AutoSize = True
        Me.ChkConvert.Location = New System.Drawing.Point(285, 100)
        Me.ChkConvert.Name = "ChkConvert"
        Me.ChkConvert.Size = New System.Drawing.Size(112, 17)
        Me.ChkConvert.TabIndex = 31
        Me.ChkConvert.Text = "Convert to Symbol"
        Me.ChkConvert.UseVisualStyleBackColor = True
        '
        'AddSymbol
        '
        Me.AccessibleName = "AddSymbol"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(409, 158)
        Me.Controls.Add(Me.ChkConvert)
        Me.Controls.Add(Me.LblAppType)
        Me.Controls.Add(Me.ChkInsertionPoint)
        Me.Controls.Add(Me.ComboCompType)
        Me.Controls.Add(Me.ComboSymbolType)
        Me.Controls.Add(Me.chkSelectAll)
        Me.Controls.Add(Me.LabelCompType)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "AddSymbol"
        Me.ShowInTaskbar = False
        Me.Text = "Add Symbol"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ChkInsertionPoint As System.Windows.Forms.CheckBox
    Public WithEvents ComboCompType As System.Windows.Forms.ComboBox
    Public WithEvents ComboSymbolType As System.Windows.Forms.ComboBox
    Public WithEvents chkSelectAll As System.Windows.Forms.CheckBox
    Public WithEvents LabelCompType As System.Windows.Forms.Label
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents LblAppType As System.Windows.Forms.Label
    Friend WithEvents ChkConvert As System.Windows.Forms.CheckBox
End Class
