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
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(HeadingControl))
        Me.lblDropDown = New System.Windows.Forms.Label()
        Me.BtnHeading = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.RbtnNoHeader = New System.Windows.Forms.RadioButton()
        Me.RbtnHeaderDown = New System.Windows.Forms.RadioButton()
        Me.RbtnHeaderUp = New System.Windows.Forms.RadioButton()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDropDown
        '
        Me.lblDropDown.AccessibleName = "lblDropDown"
        Me.lblDropDown.BackColor = System.Drawing.Color.Transparent
        Me.lblDropDown.Image = CType(resources.GetObject("lblDropDown.Image"), System.Drawing.Image)
        Me.lblDropDown.Location = New System.Drawing.Point(40, 21)
        Me.lblDropDown.Name = "lblDropDown"
        Me.lblDropDown.Size = New System.Drawing.Size(9, 4)
        Me.lblDropDown.TabIndex = 133
        '
        'BtnHeading
        '
        Me.BtnHeading.AccessibleName = "BtnHeading"
        Me.BtnHeading.AutoSize = True
        Me.BtnHeading.Dock = System.Windows.Forms.DockStyle.Top
        Me.BtnHeading.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.BtnHeading.FlatAppearance.BorderSize = 0
        Me.BtnHeading.Image = My.Resources.Resources.HeaderUp
        Me.BtnHeading.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnHeading.Location = New System.Drawing.Point(0, 0)
        Me.BtnHeading.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnHeading.Name = "BtnHeading"
        Me.BtnHeading.Padding = New System.Windows.Forms.Padding(3)
        Me.BtnHeading.Size = New System.Drawing.Size(54, 45)
        Me.BtnHeading.TabIndex = 134
        Me.BtnHeading.TabStop = False
        Me.BtnHeading.UseVisualStyleBackColor = False
        '
        'Panel2
        '
        Me.Panel2.AccessibleName = "Panel2"
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.RbtnNoHeader)
        Me.Panel2.Controls.Add(Me.RbtnHeaderDown)
        Me.Panel2.Controls.Add(Me.RbtnHeaderUp)
        Me.Panel2.Location = New System.Drawing.Point(1, 45)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(51, 129)
        Me.Panel2.TabIndex = 132
        Me.Panel2.Visible = False
        '
        'RbtnNoHeader
        '
        Me.RbtnNoHeader.AccessibleName = "RbtnNoHeader"
        Me.RbtnNoHeader.Appearance = System.Windows.Forms.Appearance.Button
        Me.RbtnNoHeader.BackgroundImage = My.Resources.Resources.NoHeader
        Me.RbtnNoHeader.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.RbtnNoHeader.FlatAppearance.BorderSize = 0
        Me.RbtnNoHeader.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RbtnNoHeader.Location = New System.Drawing.Point(5, 85)
        Me.RbtnNoHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.RbtnNoHeader.Name = "RbtnNoHeader"
        Me.RbtnNoHeader.Size = New System.Drawing.Size(39, 38)
        Me.RbtnNoHeader.TabIndex = 5
        Me.RbtnNoHeader.TabStop = True
        Me.RbtnNoHeader.UseVisualStyleBackColor = True
        '
        'RbtnHeaderDown
        '
        Me.RbtnHeaderDown.AccessibleName = "RbtnHeaderDown"
        Me.RbtnHeaderDown.Appearance = System.Windows.Forms.Appearance.Button
        Me.RbtnHeaderDown.BackgroundImage = My.Resources.Resources.HeaderDown
        Me.RbtnHeaderDown.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.RbtnHeaderDown.FlatAppearance.BorderSize = 0
        Me.RbtnHeaderDown.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RbtnHeaderDown.Location = New System.Drawing.Point(5, 44)
        Me.RbtnHeaderDown.Margin = New System.Windows.Forms.Padding(0)
        Me.RbtnHeaderDown.Name = "RbtnHeaderDown"
        Me.RbtnHeaderDown.Size = New System.Drawing.Size(39, 38)
        Me.RbtnHeaderDown.TabIndex = 4
        Me.RbtnHeaderDown.TabStop = True
        Me.RbtnHeaderDown.UseVisualStyleBackColor = True
        '
        'RbtnHeaderUp
        '
        Me.RbtnHeaderUp.AccessibleName = "RbtnHeaderUp"
        Me.RbtnHeaderUp.Appearance = System.Windows.Forms.Appearance.Button
        Me.RbtnHeaderUp.BackgroundImage = My.Resources.Resources.HeaderUp
        Me.RbtnHeaderUp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.RbtnHeaderUp.FlatAppearance.BorderSize = 0
        Me.RbtnHeaderUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RbtnHeaderUp.Location = New System.Drawing.Point(5, 3)
        Me.RbtnHeaderUp.Margin = New System.Windows.Forms.Padding(0)
        Me.RbtnHeaderUp.Name = "RbtnHeaderUp"
        Me.RbtnHeaderUp.Size = New System.Drawing.Size(39, 38)
        Me.RbtnHeaderUp.TabIndex = 3
        Me.RbtnHeaderUp.TabStop = True
        Me.RbtnHeaderUp.UseVisualStyleBackColor = True
        '
        'HeadingControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.lblDropDown)
        Me.Controls.Add(Me.BtnHeading)
        Me.Controls.Add(Me.Panel2)
        Me.MaximumSize = New System.Drawing.Size(54, 183)
        Me.MinimumSize = New System.Drawing.Size(54, 48)
        Me.Name = "HeadingControl"
        Me.Size = New System.Drawing.Size(54, 174)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

	Friend WithEvents lblDropDown As Windows.Forms.Label
	Friend WithEvents BtnHeading As Windows.Forms.Button
	Friend WithEvents Panel2 As Windows.Forms.Panel
	Protected Friend WithEvents RbtnNoHeader As Windows.Forms.RadioButton
	Protected Friend WithEvents RbtnHeaderDown As Windows.Forms.RadioButton
	Protected Friend WithEvents RbtnHeaderUp As Windows.Forms.RadioButton
End Class
