<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FStack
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
        Me.components = New System.ComponentModel.Container
        Me.BtnOK = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.GroupLine1 = New HyDrawControls.GroupLine
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.optDown = New System.Windows.Forms.RadioButton
        Me.optUp = New System.Windows.Forms.RadioButton
        Me.optLeft = New System.Windows.Forms.RadioButton
        Me.optRight = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        'BtnOK
        '
        Me.BtnOK.AccessibleName = "BtnOK"
        Me.BtnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnOK.Enabled = False
        Me.BtnOK.Location = New System.Drawing.Point(217, 160)
        Me.BtnOK.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(131, 44)
        Me.BtnOK.TabIndex = 0
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.AccessibleName = "BtnCancel"
        Me.BtnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(355, 160)
        Me.BtnCancel.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(131, 44)
        Me.BtnCancel.TabIndex = 1
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.GroupLine1.Caption = "Stack direction"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(9, 21)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(471, 33)
        Me.GroupLine1.TabIndex = 13
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'ToolTip1
        '
        '
        'optDown
        '
        Me.optDown.AccessibleName = "optDown"
        Me.optDown.Appearance = System.Windows.Forms.Appearance.Button
        Me.optDown.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.optDown.FlatAppearance.BorderColor = System.Drawing.SystemColors.InactiveBorder
        Me.optDown.FlatAppearance.BorderSize = 2
        Me.optDown.Image = My.Resources.Resources.stacksymbolsVerticalDown
        Me.optDown.Location = New System.Drawing.Point(154, 63)
        Me.optDown.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.optDown.Name = "optDown"
        Me.optDown.Size = New System.Drawing.Size(87, 79)
        Me.optDown.TabIndex = 3
        Me.optDown.TabStop = True
        Me.ToolTip1.SetToolTip(Me.optDown, "Stack above the bottom symbol. ")
        Me.optDown.UseVisualStyleBackColor = True
        '
        'optUp
        '
        Me.optUp.AccessibleName = "optUp"
        Me.optUp.Appearance = System.Windows.Forms.Appearance.Button
        Me.optUp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.optUp.FlatAppearance.BorderColor = System.Drawing.SystemColors.InactiveBorder
        Me.optUp.FlatAppearance.BorderSize = 2
        Me.optUp.Image = My.Resources.Resources.stacksymbolsVerticalUp
        Me.optUp.Location = New System.Drawing.Point(32, 63)
        Me.optUp.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.optUp.Name = "optUp"
        Me.optUp.Size = New System.Drawing.Size(81, 79)
        Me.optUp.TabIndex = 2
        Me.optUp.TabStop = True
        Me.ToolTip1.SetToolTip(Me.optUp, "Stack below the top symbol. ")
        Me.optUp.UseVisualStyleBackColor = True
        '
        'optLeft
        '
        Me.optLeft.AccessibleName = "optLeft"
        Me.optLeft.Appearance = System.Windows.Forms.Appearance.Button
        Me.optLeft.Image = My.Resources.Resources.stacksymbolsHorLeft
        Me.optLeft.Location = New System.Drawing.Point(399, 63)
        Me.optLeft.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.optLeft.Name = "optLeft"
        Me.optLeft.Size = New System.Drawing.Size(87, 79)
        Me.optLeft.TabIndex = 5
        Me.optLeft.TabStop = True
        Me.ToolTip1.SetToolTip(Me.optLeft, "Stack to the right of the left symbol. ")
        Me.optLeft.UseVisualStyleBackColor = True
        '
        'optRight
        '
        Me.optRight.AccessibleName = "optRight"
        Me.optRight.Appearance = System.Windows.Forms.Appearance.Button
        Me.optRight.Image = My.Resources.Resources.stacksymbolsHorRight
        Me.optRight.Location = New System.Drawing.Point(276, 65)
        Me.optRight.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.optRight.Name = "optRight"
        Me.optRight.Size = New System.Drawing.Size(87, 79)
        Me.optRight.TabIndex = 4
        Me.optRight.TabStop = True
        Me.ToolTip1.SetToolTip(Me.optRight, "Stack to the left of the right symbol. ")
        Me.optRight.UseVisualStyleBackColor = True
        '
        'FStack
        '
        Me.AcceptButton = Me.BtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(168.0!, 168.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(506, 220)
        Me.Controls.Add(Me.GroupLine1)
        Me.Controls.Add(Me.optDown)
        Me.Controls.Add(Me.optUp)
        Me.Controls.Add(Me.optLeft)
        Me.Controls.Add(Me.optRight)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(1, 58)
        Me.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FStack"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Create Stack"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents optUp As System.Windows.Forms.RadioButton
    Friend WithEvents optRight As System.Windows.Forms.RadioButton
    Friend WithEvents optDown As System.Windows.Forms.RadioButton
    Friend WithEvents optLeft As System.Windows.Forms.RadioButton
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
