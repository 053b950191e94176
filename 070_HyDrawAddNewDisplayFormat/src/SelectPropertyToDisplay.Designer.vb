<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectPropertyToDisplay
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents rbModelProp As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lbProperties As System.Windows.Forms.ListBox
    Friend WithEvents rbDesignProp As System.Windows.Forms.RadioButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.rbModelProp = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lbProperties = New System.Windows.Forms.ListBox()
        Me.rbDesignProp = New System.Windows.Forms.RadioButton()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(97, 323)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 25)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.AccessibleName = "btnCancel"
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(177, 323)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'rbModelProp
        '
        Me.rbModelProp.AccessibleName = "rbModelProp"
        Me.rbModelProp.AutoSize = True
        Me.rbModelProp.Checked = True
        Me.rbModelProp.Location = New System.Drawing.Point(10, 361)
        Me.rbModelProp.Name = "rbModelProp"
        Me.rbModelProp.Size = New System.Drawing.Size(95, 17)
        Me.rbModelProp.TabIndex = 3
        Me.rbModelProp.TabStop = True
        Me.rbModelProp.Text = "Model property"
        Me.rbModelProp.UseVisualStyleBackColor = True
        Me.rbModelProp.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.AccessibleName = "GroupBox1"
        Me.GroupBox1.Controls.Add(Me.lbProperties)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(10, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(241, 303)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Available properties"
        '
        'lbProperties
        '
        Me.lbProperties.AccessibleName = "lbProperties"
        Me.lbProperties.FormattingEnabled = True
        Me.lbProperties.Location = New System.Drawing.Point(9, 19)
        Me.lbProperties.Name = "lbProperties"
        Me.lbProperties.Size = New System.Drawing.Size(226, 277)
        Me.lbProperties.TabIndex = 0
        '
        'rbDesignProp
        '
        Me.rbDesignProp.AccessibleName = "rbDesignProp"
        Me.rbDesignProp.AutoSize = True
        Me.rbDesignProp.Location = New System.Drawing.Point(17, 376)
        Me.rbDesignProp.Name = "rbDesignProp"
        Me.rbDesignProp.Size = New System.Drawing.Size(99, 17)
        Me.rbDesignProp.TabIndex = 3
        Me.rbDesignProp.Text = "Design property"
        Me.rbDesignProp.UseVisualStyleBackColor = True
        Me.rbDesignProp.Visible = False
        '
        'SelectPropertyToDisplay
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(261, 357)
        Me.Controls.Add(Me.rbDesignProp)
        Me.Controls.Add(Me.rbModelProp)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelectPropertyToDisplay"
        Me.Padding = New System.Windows.Forms.Padding(10, 8, 10, 0)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Property"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
