<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FDisplayFormat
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TxtProp3Suffix = New System.Windows.Forms.TextBox()
        Me.TxtProp3Prefix = New System.Windows.Forms.TextBox()
        Me.TxtProp2Suffix = New System.Windows.Forms.TextBox()
        Me.TxtProp2Prefix = New System.Windows.Forms.TextBox()
        Me.TxtProp1Suffix = New System.Windows.Forms.TextBox()
        Me.TxtProp1Prefix = New System.Windows.Forms.TextBox()
        Me.TxtDisplayName = New System.Windows.Forms.TextBox()
        Me.GroupLine2 = New HyDrawControls.GroupLine()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.GroupLine9 = New HyDrawControls.GroupLine()
        Me.BtnSelProp3 = New System.Windows.Forms.Button()
        Me.BtnSelProp2 = New System.Windows.Forms.Button()
        Me.BtnSelProp1 = New System.Windows.Forms.Button()
        Me.Label0 = New System.Windows.Forms.Label()
        Me.lblP3suffix = New System.Windows.Forms.Label()
        Me.lblP2suffix = New System.Windows.Forms.Label()
        Me.lblP1suffix = New System.Windows.Forms.Label()
        Me.lblP3prefix = New System.Windows.Forms.Label()
        Me.lblP2prefix = New System.Windows.Forms.Label()
        Me.lblP1prefix = New System.Windows.Forms.Label()
        Me.TxtProp3 = New System.Windows.Forms.TextBox()
        Me.ChkProp3UnitDisplay = New System.Windows.Forms.CheckBox()
        Me.TxtProp2 = New System.Windows.Forms.TextBox()
        Me.ChkProp2UnitDisplay = New System.Windows.Forms.CheckBox()
        Me.TxtProp1 = New System.Windows.Forms.TextBox()
        Me.ChkProp1UnitDisplay = New System.Windows.Forms.CheckBox()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.BtnAdd = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TxtProp3Suffix)
        Me.Panel1.Controls.Add(Me.TxtProp3Prefix)
        Me.Panel1.Controls.Add(Me.TxtProp2Suffix)
        Me.Panel1.Controls.Add(Me.TxtProp2Prefix)
        Me.Panel1.Controls.Add(Me.TxtProp1Suffix)
        Me.Panel1.Controls.Add(Me.TxtProp1Prefix)
        Me.Panel1.Controls.Add(Me.TxtDisplayName)
        Me.Panel1.Controls.Add(Me.GroupLine2)
        Me.Panel1.Controls.Add(Me.GroupLine1)
        Me.Panel1.Controls.Add(Me.GroupLine9)
        Me.Panel1.Controls.Add(Me.BtnSelProp3)
        Me.Panel1.Controls.Add(Me.BtnSelProp2)
        Me.Panel1.Controls.Add(Me.BtnSelProp1)
        Me.Panel1.Controls.Add(Me.Label0)
        Me.Panel1.Controls.Add(Me.lblP3suffix)
        Me.Panel1.Controls.Add(Me.lblP2suffix)
        Me.Panel1.Controls.Add(Me.lblP1suffix)
        Me.Panel1.Controls.Add(Me.lblP3prefix)
        Me.Panel1.Controls.Add(Me.lblP2prefix)
        Me.Panel1.Controls.Add(Me.lblP1prefix)
        Me.Panel1.Controls.Add(Me.TxtProp3)
        Me.Panel1.Controls.Add(Me.ChkProp3UnitDisplay)
        Me.Panel1.Controls.Add(Me.TxtProp2)
        Me.Panel1.Controls.Add(Me.ChkProp2UnitDisplay)
        Me.Panel1.Controls.Add(Me.TxtProp1)
        Me.Panel1.Controls.Add(Me.ChkProp1UnitDisplay)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(315, 317)
        Me.Panel1.TabIndex = 6
        '
        'TxtProp3Suffix
        '
        Me.TxtProp3Suffix.AccessibleName = "TxtProp3Suffix"
        Me.TxtProp3Suffix.Enabled = False
        Me.TxtProp3Suffix.Location = New System.Drawing.Point(84, 288)
        Me.TxtProp3Suffix.Name = "TxtProp3Suffix"
        Me.TxtProp3Suffix.Size = New System.Drawing.Size(67, 20)
        Me.TxtProp3Suffix.TabIndex = 148
        '
        'TxtProp3Prefix
        '
        Me.TxtProp3Prefix.AccessibleName = "TxtProp3Prefix"
        Me.TxtProp3Prefix.Enabled = False
        Me.TxtProp3Prefix.Location = New System.Drawing.Point(10, 288)
        Me.TxtProp3Prefix.Name = "TxtProp3Prefix"
        Me.TxtProp3Prefix.Size = New System.Drawing.Size(67, 20)
        Me.TxtProp3Prefix.TabIndex = 147
        '
        'TxtProp2Suffix
        '
        Me.TxtProp2Suffix.AccessibleName = "TxtProp2Suffix"
        Me.TxtProp2Suffix.Enabled = False
        Me.TxtProp2Suffix.Location = New System.Drawing.Point(84, 200)
        Me.TxtProp2Suffix.Name = "TxtProp2Suffix"
        Me.TxtProp2Suffix.Size = New System.Drawing.Size(67, 20)
        Me.TxtProp2Suffix.TabIndex = 144
        '
        'TxtProp2Prefix
        '
        Me.TxtProp2Prefix.AccessibleName = "TxtProp2Prefix"
        Me.TxtProp2Prefix.Enabled = False
        Me.TxtProp2Prefix.Location = New System.Drawing.Point(10, 200)
        Me.TxtProp2Prefix.Name = "TxtProp2Prefix"
        Me.TxtProp2Prefix.Size = New System.Drawing.Size(67, 20)
        Me.TxtProp2Prefix.TabIndex = 143
        '
        'TxtProp1Suffix
        '
        Me.TxtProp1Suffix.AccessibleName = "TxtProp1Suffix"
        Me.TxtProp1Suffix.Enabled = False
        Me.TxtProp1Suffix.Location = New System.Drawing.Point(83, 112)
        Me.TxtProp1Suffix.Name = "TxtProp1Suffix"
        Me.TxtProp1Suffix.Size = New System.Drawing.Size(67, 20)
        Me.TxtProp1Suffix.TabIndex = 140
        '
        'TxtProp1Prefix
        '
        Me.TxtProp1Prefix.AccessibleName = "TxtProp1Prefix"
        Me.TxtProp1Prefix.Enabled = False
        Me.TxtProp1Prefix.Location = New System.Drawing.Point(10, 112)
        Me.TxtProp1Prefix.Name = "TxtProp1Prefix"
        Me.TxtProp1Prefix.Size = New System.Drawing.Size(67, 20)
        Me.TxtProp1Prefix.TabIndex = 139
        '
        'TxtDisplayName
        '
        Me.TxtDisplayName.AccessibleName = "TxtDisplayName"
        Me.TxtDisplayName.Location = New System.Drawing.Point(10, 24)
        Me.TxtDisplayName.Name = "TxtDisplayName"
        Me.TxtDisplayName.Size = New System.Drawing.Size(295, 20)
        Me.TxtDisplayName.TabIndex = 136
        '
        'GroupLine2
        '
        Me.GroupLine2.AccessibleName = "GroupLine2"
        Me.GroupLine2.Caption = "Property 3"
        Me.GroupLine2.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine2.Location = New System.Drawing.Point(7, 225)
        Me.GroupLine2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine2.Name = "GroupLine2"
        Me.GroupLine2.Size = New System.Drawing.Size(298, 19)
        Me.GroupLine2.TabIndex = 163
        Me.GroupLine2.TabStop = False
        Me.GroupLine2.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.GroupLine1.Caption = "Property 2"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(7, 137)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(298, 19)
        Me.GroupLine1.TabIndex = 162
        Me.GroupLine1.TabStop = False
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'GroupLine9
        '
        Me.GroupLine9.AccessibleName = "GroupLine9"
        Me.GroupLine9.Caption = "Property 1"
        Me.GroupLine9.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine9.Location = New System.Drawing.Point(7, 49)
        Me.GroupLine9.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine9.Name = "GroupLine9"
        Me.GroupLine9.Size = New System.Drawing.Size(298, 19)
        Me.GroupLine9.TabIndex = 100
        Me.GroupLine9.TabStop = False
        Me.GroupLine9.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'BtnSelProp3
        '
        Me.BtnSelProp3.AccessibleName = "BtnSelProp3"
        Me.BtnSelProp3.Enabled = False
        Me.BtnSelProp3.Location = New System.Drawing.Point(277, 245)
        Me.BtnSelProp3.Name = "BtnSelProp3"
        Me.BtnSelProp3.Size = New System.Drawing.Size(29, 23)
        Me.BtnSelProp3.TabIndex = 145
        Me.BtnSelProp3.Text = "..."
        Me.BtnSelProp3.UseVisualStyleBackColor = True
        '
        'BtnSelProp2
        '
        Me.BtnSelProp2.AccessibleName = "BtnSelProp2"
        Me.BtnSelProp2.Enabled = False
        Me.BtnSelProp2.Location = New System.Drawing.Point(277, 157)
        Me.BtnSelProp2.Name = "BtnSelProp2"
        Me.BtnSelProp2.Size = New System.Drawing.Size(29, 23)
        Me.BtnSelProp2.TabIndex = 141
        Me.BtnSelProp2.Text = "..."
        Me.BtnSelProp2.UseVisualStyleBackColor = True
        '
        'BtnSelProp1
        '
        Me.BtnSelProp1.AccessibleName = "BtnSelProp1"
        Me.BtnSelProp1.Location = New System.Drawing.Point(277, 69)
        Me.BtnSelProp1.Name = "BtnSelProp1"
        Me.BtnSelProp1.Size = New System.Drawing.Size(29, 23)
        Me.BtnSelProp1.TabIndex = 137
        Me.BtnSelProp1.Text = "..."
        Me.BtnSelProp1.UseVisualStyleBackColor = True
        '
        'Label0
        '
        Me.Label0.AccessibleName = "Label0"
        Me.Label0.AutoSize = True
        Me.Label0.Location = New System.Drawing.Point(7, 8)
        Me.Label0.Name = "Label0"
        Me.Label0.Size = New System.Drawing.Size(35, 13)
        Me.Label0.TabIndex = 155
        Me.Label0.Text = "Name"
        '
        'lblP3suffix
        '
        Me.lblP3suffix.AccessibleName = "lblP3suffix"
        Me.lblP3suffix.AutoSize = True
        Me.lblP3suffix.Enabled = False
        Me.lblP3suffix.Location = New System.Drawing.Point(81, 272)
        Me.lblP3suffix.Name = "lblP3suffix"
        Me.lblP3suffix.Size = New System.Drawing.Size(33, 13)
        Me.lblP3suffix.TabIndex = 160
        Me.lblP3suffix.Text = "Suffix"
        '
        'lblP2suffix
        '
        Me.lblP2suffix.AccessibleName = "lblP2suffix"
        Me.lblP2suffix.AutoSize = True
        Me.lblP2suffix.Enabled = False
        Me.lblP2suffix.Location = New System.Drawing.Point(81, 184)
        Me.lblP2suffix.Name = "lblP2suffix"
        Me.lblP2suffix.Size = New System.Drawing.Size(33, 13)
        Me.lblP2suffix.TabIndex = 161
        Me.lblP2suffix.Text = "Suffix"
        '
        'lblP1suffix
        '
        Me.lblP1suffix.AccessibleName = "lblP1suffix"
        Me.lblP1suffix.AutoSize = True
        Me.lblP1suffix.Enabled = False
        Me.lblP1suffix.Location = New System.Drawing.Point(81, 96)
        Me.lblP1suffix.Name = "lblP1suffix"
        Me.lblP1suffix.Size = New System.Drawing.Size(33, 13)
        Me.lblP1suffix.TabIndex = 159
        Me.lblP1suffix.Text = "Suffix"
        '
        'lblP3prefix
        '
        Me.lblP3prefix.AccessibleName = "lblP3prefix"
        Me.lblP3prefix.AutoSize = True
        Me.lblP3prefix.Enabled = False
        Me.lblP3prefix.Location = New System.Drawing.Point(7, 272)
        Me.lblP3prefix.Name = "lblP3prefix"
        Me.lblP3prefix.Size = New System.Drawing.Size(33, 13)
        Me.lblP3prefix.TabIndex = 157
        Me.lblP3prefix.Text = "Prefix"
        '
        'lblP2prefix
        '
        Me.lblP2prefix.AccessibleName = "lblP2prefix"
        Me.lblP2prefix.AutoSize = True
        Me.lblP2prefix.Enabled = False
        Me.lblP2prefix.Location = New System.Drawing.Point(7, 184)
        Me.lblP2prefix.Name = "lblP2prefix"
        Me.lblP2prefix.Size = New System.Drawing.Size(33, 13)
        Me.lblP2prefix.TabIndex = 156
        Me.lblP2prefix.Text = "Prefix"
        '
        'lblP1prefix
        '
        Me.lblP1prefix.AccessibleName = "lblP1prefix"
        Me.lblP1prefix.AutoSize = True
        Me.lblP1prefix.Enabled = False
        Me.lblP1prefix.Location = New System.Drawing.Point(7, 96)
        Me.lblP1prefix.Name = "lblP1prefix"
        Me.lblP1prefix.Size = New System.Drawing.Size(33, 13)
        Me.lblP1prefix.TabIndex = 158
        Me.lblP1prefix.Text = "Prefix"
        '
        'TxtProp3
        '
        Me.TxtProp3.AccessibleName = "TxtProp3"
        Me.TxtProp3.BackColor = System.Drawing.SystemColors.Window
        Me.TxtProp3.Location = New System.Drawing.Point(10, 247)
        Me.TxtProp3.Name = "TxtProp3"
        Me.TxtProp3.ReadOnly = True
        Me.TxtProp3.Size = New System.Drawing.Size(261, 20)
        Me.TxtProp3.TabIndex = 151
        '
        'ChkProp3UnitDisplay
        '
        Me.ChkProp3UnitDisplay.AccessibleName = "ChkProp3UnitDisplay"
        Me.ChkProp3UnitDisplay.AutoSize = True
        Me.ChkProp3UnitDisplay.Enabled = False
        Me.ChkProp3UnitDisplay.Location = New System.Drawing.Point(161, 290)
        Me.ChkProp3UnitDisplay.Name = "ChkProp3UnitDisplay"
        Me.ChkProp3UnitDisplay.Size = New System.Drawing.Size(80, 17)
        Me.ChkProp3UnitDisplay.TabIndex = 146
        Me.ChkProp3UnitDisplay.Text = "Display unit"
        Me.ChkProp3UnitDisplay.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkProp3UnitDisplay.UseVisualStyleBackColor = True
        '
        'TxtProp2
        '
        Me.TxtProp2.AccessibleName = "TxtProp2"
        Me.TxtProp2.BackColor = System.Drawing.SystemColors.Window
        Me.TxtProp2.Location = New System.Drawing.Point(10, 159)
        Me.TxtProp2.Name = "TxtProp2"
        Me.TxtProp2.ReadOnly = True
        Me.TxtProp2.Size = New System.Drawing.Size(261, 20)
        Me.TxtProp2.TabIndex = 149
        '
        'ChkProp2UnitDisplay
        '
        Me.ChkProp2UnitDisplay.AccessibleName = "ChkProp2UnitDisplay"
        Me.ChkProp2UnitDisplay.AutoSize = True
        Me.ChkProp2UnitDisplay.Enabled = False
        Me.ChkProp2UnitDisplay.Location = New System.Drawing.Point(161, 202)
        Me.ChkProp2UnitDisplay.Name = "ChkProp2UnitDisplay"
        Me.ChkProp2UnitDisplay.Size = New System.Drawing.Size(80, 17)
        Me.ChkProp2UnitDisplay.TabIndex = 142
        Me.ChkProp2UnitDisplay.Text = "Display unit"
        Me.ChkProp2UnitDisplay.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkProp2UnitDisplay.UseVisualStyleBackColor = True
        '
        'TxtProp1
        '
        Me.TxtProp1.AccessibleName = "TxtProp1"
        Me.TxtProp1.BackColor = System.Drawing.SystemColors.Window
        Me.TxtProp1.Location = New System.Drawing.Point(10, 71)
        Me.TxtProp1.Name = "TxtProp1"
        Me.TxtProp1.ReadOnly = True
        Me.TxtProp1.Size = New System.Drawing.Size(261, 20)
        Me.TxtProp1.TabIndex = 150
        '
        'ChkProp1UnitDisplay
        '
        Me.ChkProp1UnitDisplay.AccessibleName = "ChkProp1UnitDisplay"
        Me.ChkProp1UnitDisplay.AutoSize = True
        Me.ChkProp1UnitDisplay.Enabled = False
        Me.ChkProp1UnitDisplay.Location = New System.Drawing.Point(160, 114)
        Me.ChkProp1UnitDisplay.Name = "ChkProp1UnitDisplay"
        Me.ChkProp1UnitDisplay.Size = New System.Drawing.Size(80, 17)
        Me.ChkProp1UnitDisplay.TabIndex = 138
        Me.ChkProp1UnitDisplay.Text = "Display unit"
        Me.ChkProp1UnitDisplay.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkProp1UnitDisplay.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.AccessibleName = "BtnCancel"
        Me.BtnCancel.Location = New System.Drawing.Point(231, 321)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 25)
        Me.BtnCancel.TabIndex = 5
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'BtnAdd
        '
        Me.BtnAdd.AccessibleName = "BtnAdd"
        Me.BtnAdd.Location = New System.Drawing.Point(151, 321)
        Me.BtnAdd.Name = "BtnAdd"
        Me.BtnAdd.Size = New System.Drawing.Size(75, 25)
        Me.BtnAdd.TabIndex = 4
        Me.BtnAdd.Text = "Add"
        Me.BtnAdd.UseVisualStyleBackColor = True
        '
        'FDisplayFormat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(315, 355)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnAdd)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FDisplayFormat"
        Me.ShowIcon = False
        Me.Text = "Add New Display Format"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BtnSelProp3 As System.Windows.Forms.Button
    Friend WithEvents BtnSelProp2 As System.Windows.Forms.Button
    Friend WithEvents BtnSelProp1 As System.Windows.Forms.Button
    Friend WithEvents Label0 As System.Windows.Forms.Label
    Friend WithEvents TxtDisplayName As System.Windows.Forms.TextBox
    Friend WithEvents lblP3suffix As System.Windows.Forms.Label
    Friend WithEvents lblP2suffix As System.Windows.Forms.Label
    Friend WithEvents lblP1suffix As System.Windows.Forms.Label
    Friend WithEvents lblP3prefix As System.Windows.Forms.Label
    Friend WithEvents lblP2prefix As System.Windows.Forms.Label
    Friend WithEvents lblP1prefix As System.Windows.Forms.Label
    Friend WithEvents TxtProp3Suffix As System.Windows.Forms.TextBox
    Friend WithEvents TxtProp2Suffix As System.Windows.Forms.TextBox
    Friend WithEvents TxtProp1Suffix As System.Windows.Forms.TextBox
    Friend WithEvents TxtProp3Prefix As System.Windows.Forms.TextBox
    Friend WithEvents TxtProp2Prefix As System.Windows.Forms.TextBox
    Friend WithEvents TxtProp1Prefix As System.Windows.Forms.TextBox
    Friend WithEvents TxtProp3 As System.Windows.Forms.TextBox
    Friend WithEvents ChkProp3UnitDisplay As System.Windows.Forms.CheckBox
    Friend WithEvents TxtProp2 As System.Windows.Forms.TextBox
    Friend WithEvents ChkProp2UnitDisplay As System.Windows.Forms.CheckBox
    Friend WithEvents TxtProp1 As System.Windows.Forms.TextBox
    Friend WithEvents ChkProp1UnitDisplay As System.Windows.Forms.CheckBox
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnAdd As System.Windows.Forms.Button
    Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine9 As HyDrawControls.GroupLine
End Class
