<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BallloonCtl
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
        Me.HoseBalloonCtrl = New HeadingControlBalloon
        Me.SubSystemBalloonCtrl = New HeadingControlBalloon
        Me.AccessoryBalloonCtrl = New HeadingControlBalloon
        Me.CompBalloonCtrl = New HeadingControlBalloon
        Me.GroupLine7 = New HyDrawControls.GroupLine
        Me.GroupLine6 = New HyDrawControls.GroupLine
        Me.GroupLine5 = New HyDrawControls.GroupLine
        Me.ChkPortBalloons = New System.Windows.Forms.CheckBox
        Me.GroupLine3 = New HyDrawControls.GroupLine
        Me.SuspendLayout()
        '
        'HoseBalloonCtrl
        '
        Me.HoseBalloonCtrl.AccessibleName = "HoseBalloonCtrl"
        Me.HoseBalloonCtrl.AutoSize = True
        Me.HoseBalloonCtrl.BackColor = System.Drawing.Color.Transparent
        Me.HoseBalloonCtrl.Location = New System.Drawing.Point(5, 177)
        Me.HoseBalloonCtrl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.HoseBalloonCtrl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.HoseBalloonCtrl.Name = "HoseBalloonCtrl"
        Me.HoseBalloonCtrl.Size = New System.Drawing.Size(50, 45)
        Me.HoseBalloonCtrl.TabIndex = 68
        '
        'SubSystemBalloonCtrl
        '
        Me.SubSystemBalloonCtrl.AccessibleName = "SubSystemBalloonCtrl"
        Me.SubSystemBalloonCtrl.AutoSize = True
        Me.SubSystemBalloonCtrl.BackColor = System.Drawing.Color.Transparent
        Me.SubSystemBalloonCtrl.Location = New System.Drawing.Point(320, 20)
        Me.SubSystemBalloonCtrl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.SubSystemBalloonCtrl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.SubSystemBalloonCtrl.Name = "SubSystemBalloonCtrl"
        Me.SubSystemBalloonCtrl.Size = New System.Drawing.Size(50, 45)
        Me.SubSystemBalloonCtrl.TabIndex = 67
        '
        'AccessoryBalloonCtrl
        '
        Me.AccessoryBalloonCtrl.AccessibleName = "AccessoryBalloonCtrl"
        Me.AccessoryBalloonCtrl.AutoSize = True
        Me.AccessoryBalloonCtrl.BackColor = System.Drawing.Color.Transparent
        Me.AccessoryBalloonCtrl.Location = New System.Drawing.Point(320, 177)
        Me.AccessoryBalloonCtrl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.AccessoryBalloonCtrl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.AccessoryBalloonCtrl.Name = "AccessoryBalloonCtrl"
        Me.AccessoryBalloonCtrl.Size = New System.Drawing.Size(50, 45)
        Me.AccessoryBalloonCtrl.TabIndex = 66
        '
        'CompBalloonCtrl
        '
        Me.CompBalloonCtrl.AccessibleName = "CompBalloonCtrl"
        Me.CompBalloonCtrl.AutoSize = True
        Me.CompBalloonCtrl.BackColor = System.Drawing.Color.Transparent
        Me.CompBalloonCtrl.Location = New System.Drawing.Point(5, 20)
        Me.CompBalloonCtrl.MaximumSize = New System.Drawing.Size(150, 125)
        Me.CompBalloonCtrl.MinimumSize = New System.Drawing.Size(50, 45)
        Me.CompBalloonCtrl.Name = "CompBalloonCtrl"
        Me.CompBalloonCtrl.Size = New System.Drawing.Size(50, 45)
        Me.CompBalloonCtrl.TabIndex = 65
        '
        'GroupLine7
        '
        Me.GroupLine7.AccessibleName = "GroupLine7"
        Me.GroupLine7.Caption = "Hose"
        Me.GroupLine7.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine7.Location = New System.Drawing.Point(3, 157)
        Me.GroupLine7.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine7.Name = "GroupLine7"
        Me.GroupLine7.Size = New System.Drawing.Size(237, 19)
        Me.GroupLine7.TabIndex = 63
        Me.GroupLine7.TabStop = False
        Me.GroupLine7.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'GroupLine6
        '
        Me.GroupLine6.AccessibleName = "GroupLine6"
        Me.GroupLine6.Caption = "Accessory"
        Me.GroupLine6.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine6.Location = New System.Drawing.Point(319, 157)
        Me.GroupLine6.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine6.Name = "GroupLine6"
        Me.GroupLine6.Size = New System.Drawing.Size(297, 19)
        Me.GroupLine6.TabIndex = 64
        Me.GroupLine6.TabStop = False
        Me.GroupLine6.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'GroupLine5
        '
        Me.GroupLine5.AccessibleName = "GroupLine5"
        Me.GroupLine5.Caption = "Sub-System"
        Me.GroupLine5.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine5.Location = New System.Drawing.Point(319, 0)
        Me.GroupLine5.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine5.Name = "GroupLine5"
        Me.GroupLine5.Size = New System.Drawing.Size(297, 19)
        Me.GroupLine5.TabIndex = 62
        Me.GroupLine5.TabStop = False
        Me.GroupLine5.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'ChkPortBalloons
        '
        Me.ChkPortBalloons.AccessibleName = "ChkPortBalloons"
        Me.ChkPortBalloons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkPortBalloons.Location = New System.Drawing.Point(6, 67)
        Me.ChkPortBalloons.Name = "ChkPortBalloons"
        Me.ChkPortBalloons.Size = New System.Drawing.Size(234, 28)
        Me.ChkPortBalloons.TabIndex = 61
        Me.ChkPortBalloons.Text = "No balloons on external ports"
        Me.ChkPortBalloons.UseVisualStyleBackColor = True
        '
        'GroupLine3
        '
        Me.GroupLine3.AccessibleName = "GroupLine3"
        Me.GroupLine3.Caption = "Component"
        Me.GroupLine3.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine3.Location = New System.Drawing.Point(4, 0)
        Me.GroupLine3.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine3.Name = "GroupLine3"
        Me.GroupLine3.Size = New System.Drawing.Size(236, 19)
        Me.GroupLine3.TabIndex = 60
        Me.GroupLine3.TabStop = False
        Me.GroupLine3.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'BallloonCtl
        '
        Me.AccessibleName = "BallloonCtl"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.CompBalloonCtrl)
        Me.Controls.Add(Me.GroupLine3)
        Me.Controls.Add(Me.ChkPortBalloons)
        Me.Controls.Add(Me.GroupLine5)
        Me.Controls.Add(Me.SubSystemBalloonCtrl)
        Me.Controls.Add(Me.GroupLine7)
        Me.Controls.Add(Me.HoseBalloonCtrl)
        Me.Controls.Add(Me.AccessoryBalloonCtrl)
        Me.Controls.Add(Me.GroupLine6)
        Me.Name = "BallloonCtl"
        Me.Size = New System.Drawing.Size(625, 449)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents HoseBalloonCtrl As HeadingControlBalloon
    Friend WithEvents SubSystemBalloonCtrl As HeadingControlBalloon
    Friend WithEvents AccessoryBalloonCtrl As HeadingControlBalloon
    Friend WithEvents CompBalloonCtrl As HeadingControlBalloon
    Friend WithEvents GroupLine7 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine6 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine5 As HyDrawControls.GroupLine
    Friend WithEvents ChkPortBalloons As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine3 As HyDrawControls.GroupLine

End Class
