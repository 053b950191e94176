<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAlignSymbols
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.OK = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.radHCenterAlign = New System.Windows.Forms.RadioButton()
        Me.radLeft = New System.Windows.Forms.RadioButton()
        Me.radBottom = New System.Windows.Forms.RadioButton()
        Me.radVCenterAlign = New System.Windows.Forms.RadioButton()
        Me.radTop = New System.Windows.Forms.RadioButton()
        Me.radRight = New System.Windows.Forms.RadioButton()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'OK
        '
        Me.OK.Enabled = False
        Me.OK.Location = New System.Drawing.Point(18, 127)
        Me.OK.Name = "OK"
        Me.OK.Size = New System.Drawing.Size(75, 25)
        Me.OK.TabIndex = 0
        Me.OK.Text = "OK"
        Me.OK.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(99, 127)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 25)
        Me.Cancel.TabIndex = 1
        Me.Cancel.Text = "Cancel"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'radHCenterAlign
        '
        Me.radHCenterAlign.Appearance = System.Windows.Forms.Appearance.Button
        Me.radHCenterAlign.Image = My.Resources.Resources.HorizontalMiddleAlign
        Me.radHCenterAlign.Location = New System.Drawing.Point(73, 9)
        Me.radHCenterAlign.Name = "radHCenterAlign"
        Me.radHCenterAlign.Size = New System.Drawing.Size(46, 44)
        Me.radHCenterAlign.TabIndex = 8
        Me.radHCenterAlign.TabStop = True
        Me.ToolTip1.SetToolTip(Me.radHCenterAlign, "Vertical center align")
        Me.radHCenterAlign.UseVisualStyleBackColor = True
        '
        'radLeft
        '
        Me.radLeft.Appearance = System.Windows.Forms.Appearance.Button
        Me.radLeft.Image = My.Resources.Resources.HorizontalLeftAlign
        Me.radLeft.Location = New System.Drawing.Point(9, 9)
        Me.radLeft.Name = "radLeft"
        Me.radLeft.Size = New System.Drawing.Size(46, 44)
        Me.radLeft.TabIndex = 8
        Me.radLeft.TabStop = True
        Me.ToolTip1.SetToolTip(Me.radLeft, "Align left")
        Me.radLeft.UseVisualStyleBackColor = True
        '
        'radBottom
        '
        Me.radBottom.Appearance = System.Windows.Forms.Appearance.Button
        Me.radBottom.Image = My.Resources.Resources.VerticalBottoAlign
        Me.radBottom.Location = New System.Drawing.Point(134, 68)
        Me.radBottom.Name = "radBottom"
        Me.radBottom.Size = New System.Drawing.Size(46, 44)
        Me.radBottom.TabIndex = 8
        Me.radBottom.TabStop = True
        Me.ToolTip1.SetToolTip(Me.radBottom, "Bottom align")
        Me.radBottom.UseVisualStyleBackColor = True
        '
        'radVCenterAlign
        '
        Me.radVCenterAlign.Appearance = System.Windows.Forms.Appearance.Button
        Me.radVCenterAlign.Image = My.Resources.Resources.VerticalMiddleAlign
        Me.radVCenterAlign.Location = New System.Drawing.Point(73, 68)
        Me.radVCenterAlign.Name = "radVCenterAlign"
        Me.radVCenterAlign.Size = New System.Drawing.Size(46, 44)
        Me.radVCenterAlign.TabIndex = 8
        Me.radVCenterAlign.TabStop = True
        Me.ToolTip1.SetToolTip(Me.radVCenterAlign, "Horizontal center align")
        Me.radVCenterAlign.UseVisualStyleBackColor = True
        '
        'radTop
        '
        Me.radTop.Appearance = System.Windows.Forms.Appearance.Button
        Me.radTop.Image = My.Resources.Resources.VerticalTopAlign
        Me.radTop.Location = New System.Drawing.Point(9, 68)
        Me.radTop.Name = "radTop"
        Me.radTop.Size = New System.Drawing.Size(46, 44)
        Me.radTop.TabIndex = 8
        Me.radTop.TabStop = True
        Me.ToolTip1.SetToolTip(Me.radTop, "Top align")
        Me.radTop.UseVisualStyleBackColor = True
        '
        'radRight
        '
        Me.radRight.Appearance = System.Windows.Forms.Appearance.Button
        Me.radRight.Image = My.Resources.Resources.HorizontalRightAlign
        Me.radRight.Location = New System.Drawing.Point(134, 9)
        Me.radRight.Name = "radRight"
        Me.radRight.Size = New System.Drawing.Size(46, 44)
        Me.radRight.TabIndex = 8
        Me.radRight.TabStop = True
        Me.ToolTip1.SetToolTip(Me.radRight, "Align right")
        Me.radRight.UseVisualStyleBackColor = True
        '
        'frmAlignSymbols
        '
        Me.AcceptButton = Me.OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(193, 161)
        Me.Controls.Add(Me.radHCenterAlign)
        Me.Controls.Add(Me.radLeft)
        Me.Controls.Add(Me.radBottom)
        Me.Controls.Add(Me.radVCenterAlign)
        Me.Controls.Add(Me.radTop)
        Me.Controls.Add(Me.radRight)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.OK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(1, 58)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAlignSymbols"
        Me.ShowIcon = False
        Me.Text = "Align Symbols"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OK As Button
    Friend WithEvents Cancel As Button
    Friend WithEvents radRight As RadioButton
    Friend WithEvents radLeft As RadioButton
    Friend WithEvents radHCenterAlign As RadioButton
    Friend WithEvents radTop As RadioButton
    Friend WithEvents radBottom As RadioButton
    Friend WithEvents radVCenterAlign As RadioButton
    Friend WithEvents ToolTip1 As ToolTip
End Class
