<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ApplicationCtl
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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.RadElectrical = New System.Windows.Forms.RadioButton
        Me.RadHydraulic = New System.Windows.Forms.RadioButton
        Me.RadPneumatic = New System.Windows.Forms.RadioButton
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.AccessibleName = "Panel1"
        Me.Panel1.Controls.Add(Me.RadElectrical)
        Me.Panel1.Controls.Add(Me.RadHydraulic)
        Me.Panel1.Controls.Add(Me.RadPneumatic)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(531, 186)
        Me.Panel1.TabIndex = 6
        '
        'RadElectrical
        '
        Me.RadElectrical.AccessibleName = "RadElectrical"
        Me.RadElectrical.AutoSize = True
        Me.RadElectrical.Location = New System.Drawing.Point(6, 41)
        Me.RadElectrical.Name = "RadElectrical"
        Me.RadElectrical.Size = New System.Drawing.Size(68, 17)
        Me.RadElectrical.TabIndex = 2
        Me.RadElectrical.Text = "Electrical"
        Me.RadElectrical.UseVisualStyleBackColor = True
        '
        'RadHydraulic
        '
        Me.RadHydraulic.AccessibleName = "RadHydraulic"
        Me.RadHydraulic.AutoSize = True
        Me.RadHydraulic.Checked = True
        Me.RadHydraulic.Location = New System.Drawing.Point(6, 1)
        Me.RadHydraulic.Name = "RadHydraulic"
        Me.RadHydraulic.Size = New System.Drawing.Size(69, 17)
        Me.RadHydraulic.TabIndex = 0
        Me.RadHydraulic.TabStop = True
        Me.RadHydraulic.Text = "Hydraulic"
        Me.RadHydraulic.UseVisualStyleBackColor = True
        '
        'RadPneumatic
        '
        Me.RadPneumatic.AccessibleName = "RadPneumatic"
        Me.RadPneumatic.AutoSize = True
        Me.RadPneumatic.Location = New System.Drawing.Point(6, 21)
        Me.RadPneumatic.Name = "RadPneumatic"
        Me.RadPneumatic.Size = New System.Drawing.Size(75, 17)
        Me.RadPneumatic.TabIndex = 1
        Me.RadPneumatic.Text = "Pneumatic"
        Me.RadPneumatic.UseVisualStyleBackColor = True
        '
        'ApplicationCtl
        '
        Me.AccessibleName = "ApplicationCtl"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ApplicationCtl"
        Me.Size = New System.Drawing.Size(605, 449)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents RadElectrical As System.Windows.Forms.RadioButton
    Friend WithEvents RadHydraulic As System.Windows.Forms.RadioButton
    Friend WithEvents RadPneumatic As System.Windows.Forms.RadioButton

End Class
