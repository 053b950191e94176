<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FNewUserMenuItem
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents TextBoxNodeName As System.Windows.Forms.TextBox
    Friend WithEvents LabelNodeName As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.TextBoxNodeName = New System.Windows.Forms.TextBox()
        Me.LabelNodeName = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'ButtonCancel
        '
        Me.ButtonCancel.AccessibleName = "ButtonCancel"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(135, 49)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButtonCancel.TabIndex = 3
        Me.ButtonCancel.Text = "Cancel"
        '
        'ButtonOK
        '
        Me.ButtonOK.AccessibleName = "ButtonOK"
        Me.ButtonOK.Location = New System.Drawing.Point(57, 49)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 25)
        Me.ButtonOK.TabIndex = 2
        Me.ButtonOK.Text = "OK"
        '
        'TextBoxNodeName
        '
        Me.TextBoxNodeName.AccessibleName = "TextBoxNodeName"
        Me.TextBoxNodeName.Location = New System.Drawing.Point(7, 23)
        Me.TextBoxNodeName.MaxLength = 50
        Me.TextBoxNodeName.Name = "TextBoxNodeName"
        Me.TextBoxNodeName.Size = New System.Drawing.Size(203, 20)
        Me.TextBoxNodeName.TabIndex = 1
        '
        'LabelNodeName
        '
        Me.LabelNodeName.AccessibleName = "LabelNodeName"
        Me.LabelNodeName.AutoSize = True
        Me.LabelNodeName.Location = New System.Drawing.Point(4, 7)
        Me.LabelNodeName.Name = "LabelNodeName"
        Me.LabelNodeName.Size = New System.Drawing.Size(35, 13)
        Me.LabelNodeName.TabIndex = 5
        Me.LabelNodeName.Text = "Name"
        '
        'FNewUserMenuItem
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(216, 86)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.TextBoxNodeName)
        Me.Controls.Add(Me.LabelNodeName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FNewUserMenuItem"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add New Folder"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
