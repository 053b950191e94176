<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HeadingControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HeadingControl))
        Me.lblDropDown = New System.Windows.Forms.Label()
        Me.BtnHeading = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.RbtnNone = New System.Windows.Forms.RadioButton()
        Me.RbtnRoundedRectangle = New System.Windows.Forms.RadioButton()
        Me.RbtnHexagon = New System.Windows.Forms.RadioButton()
        Me.RbtnRectangle = New System.Windows.Forms.RadioButton()
        Me.RbtnOval = New System.Windows.Forms.RadioButton()
        Me.RbtnCircle = New System.Windows.Forms.RadioButton()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDropDown
        '
        Me.lblDropDown.AccessibleName = "lblDropDown"
        Me.lblDropDown.BackColor = System.Drawing.Color.Transparent
        Me.lblDropDown.Image = CType(resources.GetObject("lblDropDown.Image"), System.Drawing.Image)
        Me.lblDropDown.Location = New System.Drawing.Point(20, 37)
        Me.lblDropDown.Name = "lblDropDown"
        Me.lblDropDown.Size = New System.Drawing.Size(9, 4)
        Me.lblDropDown.TabIndex = 133
        '
        'BtnHeading
        '
        Me.BtnHeading.AccessibleName = "BtnHeading"
        Me.BtnHeading.AutoSize = True
        Me.BtnHeading.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.BtnHeading.FlatAppearance.BorderSize = 0
        Me.BtnHeading.Image = My.Resources.Resources.Roundopen_modify
        Me.BtnHeading.Location = New System.Drawing.Point(0, 0)
        Me.BtnHeading.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnHeading.Name = "BtnHeading"
        Me.BtnHeading.Padding = New System.Windows.Forms.Padding(3)
        Me.BtnHeading.Size = New System.Drawing.Size(50, 45)
        Me.BtnHeading.TabIndex = 134
        Me.BtnHeading.TabStop = False
        Me.BtnHeading.UseVisualStyleBackColor = False
        '
        'Panel2
        '
        Me.Panel2.AccessibleName = "Panel2"
        Me.Panel2.BackColor = System.Drawing.Color.Beige
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.RbtnNone)
        Me.Panel2.Controls.Add(Me.RbtnRoundedRectangle)
        Me.Panel2.Controls.Add(Me.RbtnHexagon)
        Me.Panel2.Controls.Add(Me.RbtnRectangle)
        Me.Panel2.Controls.Add(Me.RbtnOval)
        Me.Panel2.Controls.Add(Me.RbtnCircle)
        Me.Panel2.Location = New System.Drawing.Point(0, 45)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(138, 73)
        Me.Panel2.TabIndex = 132
        Me.Panel2.Visible = False
        '
        'RbtnNone
        '
        Me.RbtnNone.AccessibleName = "RbtnNone"
        Me.RbtnNone.Appearance = System.Windows.Forms.Appearance.Button
        Me.RbtnNone.BackColor = System.Drawing.Color.Transparent
        Me.RbtnNone.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.RbtnNone.FlatAppearance.BorderSize = 0
        Me.RbtnNone.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RbtnNone.Location = New System.Drawing.Point(94, 35)
        Me.RbtnNone.Margin = New System.Windows.Forms.Padding(0)
        Me.RbtnNone.Name = "RbtnNone"
        Me.RbtnNone.Size = New System.Drawing.Size(42, 30)
        Me.RbtnNone.TabIndex = 8
        Me.RbtnNone.TabStop = True
        Me.RbtnNone.Text = "None"
        Me.RbtnNone.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RbtnNone.UseVisualStyleBackColor = False
        '
        'RbtnRoundedRectangle
        '
        Me.RbtnRoundedRectangle.AccessibleName = "RbtnRoundedRectangle"
        Me.RbtnRoundedRectangle.Appearance = System.Windows.Forms.Appearance.Button
        Me.RbtnRoundedRectangle.BackColor = System.Drawing.Color.Transparent
        Me.RbtnRoundedRectangle.BackgroundImage = My.Resources.Resources.RoundedRactangle_copy
        Me.RbtnRoundedRectangle.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.RbtnRoundedRectangle.FlatAppearance.BorderSize = 0
        Me.RbtnRoundedRectangle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RbtnRoundedRectangle.Location = New System.Drawing.Point(46, 35)
        Me.RbtnRoundedRectangle.Margin = New System.Windows.Forms.Padding(0)
        Me.RbtnRoundedRectangle.Name = "RbtnRoundedRectangle"
        Me.RbtnRoundedRectangle.Size = New System.Drawing.Size(42, 30)
        Me.RbtnRoundedRectangle.TabIndex = 7
        Me.RbtnRoundedRectangle.TabStop = True
        Me.RbtnRoundedRectangle.UseVisualStyleBackColor = False
        '
        'RbtnHexagon
        '
        Me.RbtnHexagon.AccessibleName = "RbtnHexagon"
        Me.RbtnHexagon.Appearance = System.Windows.Forms.Appearance.Button
        Me.RbtnHexagon.BackColor = System.Drawing.Color.Transparent
        Me.RbtnHexagon.BackgroundImage = My.Resources.Resources.HexBalloon
        Me.RbtnHexagon.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.RbtnHexagon.FlatAppearance.BorderSize = 0
        Me.RbtnHexagon.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RbtnHexagon.Location = New System.Drawing.Point(0, 35)
        Me.RbtnHexagon.Margin = New System.Windows.Forms.Padding(0)
        Me.RbtnHexagon.Name = "RbtnHexagon"
        Me.RbtnHexagon.Size = New System.Drawing.Size(42, 30)
        Me.RbtnHexagon.TabIndex = 6
        Me.RbtnHexagon.TabStop = True
        Me.RbtnHexagon.UseVisualStyleBackColor = False
        '
        'RbtnRectangle
        '
        Me.RbtnRectangle.AccessibleName = "RbtnRectangle"
        Me.RbtnRectangle.Appearance = System.Windows.Forms.Appearance.Button
        Me.RbtnRectangle.BackColor = System.Drawing.Color.Transparent
        Me.RbtnRectangle.BackgroundImage = My.Resources.Resources.Rectangle_modify
        Me.RbtnRectangle.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.RbtnRectangle.FlatAppearance.BorderSize = 0
        Me.RbtnRectangle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RbtnRectangle.Location = New System.Drawing.Point(94, 0)
        Me.RbtnRectangle.Margin = New System.Windows.Forms.Padding(0)
        Me.RbtnRectangle.Name = "RbtnRectangle"
        Me.RbtnRectangle.Size = New System.Drawing.Size(42, 30)
        Me.RbtnRectangle.TabIndex = 5
        Me.RbtnRectangle.TabStop = True
        Me.RbtnRectangle.UseVisualStyleBackColor = False
        '
        'RbtnOval
        '
        Me.RbtnOval.AccessibleName = "RbtnOval"
        Me.RbtnOval.Appearance = System.Windows.Forms.Appearance.Button
        Me.RbtnOval.BackColor = System.Drawing.Color.Transparent
        Me.RbtnOval.BackgroundImage = My.Resources.Resources.Oval_modify
        Me.RbtnOval.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.RbtnOval.FlatAppearance.BorderSize = 0
        Me.RbtnOval.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RbtnOval.Location = New System.Drawing.Point(46, 0)
        Me.RbtnOval.Margin = New System.Windows.Forms.Padding(0)
        Me.RbtnOval.Name = "RbtnOval"
        Me.RbtnOval.Size = New System.Drawing.Size(42, 30)
        Me.RbtnOval.TabIndex = 4
        Me.RbtnOval.TabStop = True
        Me.RbtnOval.UseVisualStyleBackColor = False
        '
        'RbtnCircle
        '
        Me.RbtnCircle.AccessibleName = "RbtnCircle"
        Me.RbtnCircle.Appearance = System.Windows.Forms.Appearance.Button
        Me.RbtnCircle.BackColor = System.Drawing.Color.Transparent
        Me.RbtnCircle.BackgroundImage = My.Resources.Resources.Roundopen_modify
        Me.RbtnCircle.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.RbtnCircle.FlatAppearance.BorderSize = 0
        Me.RbtnCircle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RbtnCircle.Location = New System.Drawing.Point(0, 0)
        Me.RbtnCircle.Margin = New System.Windows.Forms.Padding(0)
        Me.RbtnCircle.Name = "RbtnCircle"
        Me.RbtnCircle.Size = New System.Drawing.Size(42, 30)
        Me.RbtnCircle.TabIndex = 3
        Me.RbtnCircle.TabStop = True
        Me.RbtnCircle.UseVisualStyleBackColor = False
        '
        'HeadingControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.lblDropDown)
        Me.Controls.Add(Me.BtnHeading)
        Me.Controls.Add(Me.Panel2)
        Me.MaximumSize = New System.Drawing.Size(150, 125)
        Me.MinimumSize = New System.Drawing.Size(50, 45)
        Me.Name = "HeadingControl"
        Me.Size = New System.Drawing.Size(150, 125)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDropDown As Label
    Friend WithEvents BtnHeading As Button
    Friend WithEvents Panel2 As Panel
    Protected Friend WithEvents RbtnRectangle As RadioButton
    Protected Friend WithEvents RbtnOval As RadioButton
    Protected Friend WithEvents RbtnCircle As RadioButton
    Protected Friend WithEvents RbtnNone As RadioButton
    Protected Friend WithEvents RbtnRoundedRectangle As RadioButton
    Protected Friend WithEvents RbtnHexagon As RadioButton
End Class
