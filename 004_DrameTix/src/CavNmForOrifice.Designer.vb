<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CavNmForOrifice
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
        Me.LabelLib = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CavitiesLstbx = New System.Windows.Forms.ListBox()
        Me.PlugPortCmboBx = New System.Windows.Forms.ComboBox()
        Me.butOK = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabelLib
        '
        Me.LabelLib.AutoSize = True
        Me.LabelLib.Location = New System.Drawing.Point(5, 5)
        Me.LabelLib.Name = "LabelLib"
        Me.LabelLib.Size = New System.Drawing.Size(50, 13)
        Me.LabelLib.TabIndex = 0
        Me.LabelLib.Text = "Plug Port"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(5, 53)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(44, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Cavities"
        '
        'CavitiesLstbx
        '
        Me.CavitiesLstbx.FormattingEnabled = True
        Me.CavitiesLstbx.Location = New System.Drawing.Point(8, 72)
        Me.CavitiesLstbx.Name = "CavitiesLstbx"
        Me.CavitiesLstbx.Size = New System.Drawing.Size(227, 147)
        Me.CavitiesLstbx.TabIndex = 2
        '
        'PlugPortCmboBx
        '
        Me.PlugPortCmboBx.FormattingEnabled = True
        Me.PlugPortCmboBx.Location = New System.Drawing.Point(8, 23)
        Me.PlugPortCmboBx.Name = "PlugPortCmboBx"
        Me.PlugPortCmboBx.Size = New System.Drawing.Size(227, 21)
        Me.PlugPortCmboBx.TabIndex = 3
        '
        'butOK
        '
        Me.butOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.butOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.butOK.Location = New System.Drawing.Point(43, 230)
        Me.butOK.Name = "butOK"
        Me.butOK.Size = New System.Drawing.Size(75, 25)
        Me.butOK.TabIndex = 4
        Me.butOK.Text = "OK"
        Me.butOK.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(124, 230)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 25)
        Me.Button2.TabIndex = 5
        Me.Button2.Text = "Cancel"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'CavNmForOrifice
        '
        Me.Label2.AccessibleName = "Label2"
        Me.CavitiesLstbx.AccessibleName = "CavitiesLstbx"
        Me.PlugPortCmboBx.AccessibleName = "PlugPortCmboBx"
        Me.butOK.AccessibleName = "butOK"
        Me.Button2.AccessibleName = "Button2"

        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(243, 266)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.butOK)
        Me.Controls.Add(Me.PlugPortCmboBx)
        Me.Controls.Add(Me.CavitiesLstbx)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LabelLib)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CavNmForOrifice"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Assign Orifice Cavity"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelLib As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CavitiesLstbx As System.Windows.Forms.ListBox
    Friend WithEvents PlugPortCmboBx As System.Windows.Forms.ComboBox
    Friend WithEvents butOK As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
