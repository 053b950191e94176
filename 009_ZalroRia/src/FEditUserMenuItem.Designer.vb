Partial Class FEditUserMenuItem
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Public WithEvents TextBoxName As System.Windows.Forms.TextBox
    Friend WithEvents LabelNodeName As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.TextBoxName = New System.Windows.Forms.TextBox
        Me.LabelNodeName = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ButtonCancel
        '
        Me.ButtonCancel.AccessibleName = "ButtonCancel"
        Me.ButtonCancel.Location = New System.Drawing.Point(144, 51)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButtonCancel.TabIndex = 3
        Me.ButtonCancel.Text = "Cancel"
        '
        'ButtonOK
        '
        Me.ButtonOK.AccessibleName = "ButtonOK"
        Me.ButtonOK.Location = New System.Drawing.Point(64, 51)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 25)
        Me.ButtonOK.TabIndex = 2
        Me.ButtonOK.Text = "OK"
        '
        'TextBoxName
        '
        Me.TextBoxName.AccessibleName = "TextBoxName"
        Me.TextBoxName.Location = New System.Drawing.Point(6, 25)
        Me.TextBoxName.MaxLength = 50
        Me.TextBoxName.Name = "TextBoxName"
        Me.TextBoxName.Size = New System.Drawing.Size(213, 20)
        Me.TextBoxName.TabIndex = 1
        '
        'LabelNodeName
        '
        Me.LabelNodeName.AccessibleName = "LabelNodeName"
        Me.LabelNodeName.AutoSize = True
        Me.LabelNodeName.Location = New System.Drawing.Point(3, 9)
        Me.LabelNodeName.Name = "LabelNodeName"
        Me.LabelNodeName.Size = New System.Drawing.Size(35, 13)
        Me.LabelNodeName.TabIndex = 5
        Me.LabelNodeName.Text = "Name"
        '
        'FEditUserMenuItem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.ClientSize = New System.Drawing.Size(233, 84)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.TextBoxName)
        Me.Controls.Add(Me.LabelNodeName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FEditUserMenuItem"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Rename Folder"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
