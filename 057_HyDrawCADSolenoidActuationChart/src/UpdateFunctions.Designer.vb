<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UpdateFunctions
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
        Me.PanelProperties = New System.Windows.Forms.Panel()
        Me.LbFunctions = New System.Windows.Forms.ListBox()
        Me.TxtfuncName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ButtModifyFunc = New System.Windows.Forms.Button()
        Me.ButtCancel = New System.Windows.Forms.Button()
        Me.ButtOK = New System.Windows.Forms.Button()
        Me.PanelProperties.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelProperties
        '
        Me.PanelProperties.Controls.Add(Me.LbFunctions)
        Me.PanelProperties.Controls.Add(Me.TxtfuncName)
        Me.PanelProperties.Controls.Add(Me.Label1)
        Me.PanelProperties.Controls.Add(Me.ButtModifyFunc)
        Me.PanelProperties.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelProperties.Location = New System.Drawing.Point(0, 0)
        Me.PanelProperties.Name = "PanelProperties"
        Me.PanelProperties.Size = New System.Drawing.Size(284, 264)
        Me.PanelProperties.TabIndex = 3
        '
        'LbFunctions
        '
        Me.LbFunctions.AccessibleName = "LbFunctions"
        Me.LbFunctions.FormattingEnabled = True
        Me.LbFunctions.Location = New System.Drawing.Point(10, 10)
        Me.LbFunctions.Name = "LbFunctions"
        Me.LbFunctions.Size = New System.Drawing.Size(264, 173)
        Me.LbFunctions.TabIndex = 16
        '
        'TxtfuncName
        '
        Me.TxtfuncName.AccessibleName = "TxtfuncName"
        Me.TxtfuncName.Location = New System.Drawing.Point(10, 207)
        Me.TxtfuncName.Name = "TxtfuncName"
        Me.TxtfuncName.Size = New System.Drawing.Size(264, 20)
        Me.TxtfuncName.TabIndex = 15
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 191)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 13)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Function"
        '
        'ButtModifyFunc
        '
        Me.ButtModifyFunc.AccessibleName = "ButtModifyFunc"
        Me.ButtModifyFunc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtModifyFunc.AutoSize = True
        Me.ButtModifyFunc.Enabled = False
        Me.ButtModifyFunc.Location = New System.Drawing.Point(200, 233)
        Me.ButtModifyFunc.MinimumSize = New System.Drawing.Size(75, 25)
        Me.ButtModifyFunc.Name = "ButtModifyFunc"
        Me.ButtModifyFunc.Size = New System.Drawing.Size(75, 25)
        Me.ButtModifyFunc.TabIndex = 12
        Me.ButtModifyFunc.Text = "Update"
        Me.ButtModifyFunc.UseVisualStyleBackColor = True
        '
        'ButtCancel
        '
        Me.ButtCancel.AccessibleName = "ButtCancel"
        Me.ButtCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtCancel.Location = New System.Drawing.Point(200, 270)
        Me.ButtCancel.Name = "ButtCancel"
        Me.ButtCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButtCancel.TabIndex = 1
        Me.ButtCancel.Text = "Cancel"
        Me.ButtCancel.UseVisualStyleBackColor = True
        '
        'ButtOK
        '
        Me.ButtOK.AccessibleName = "ButtOK"
        Me.ButtOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtOK.Location = New System.Drawing.Point(120, 270)
        Me.ButtOK.Name = "ButtOK"
        Me.ButtOK.Size = New System.Drawing.Size(75, 25)
        Me.ButtOK.TabIndex = 0
        Me.ButtOK.Text = "OK"
        Me.ButtOK.UseVisualStyleBackColor = True
        '
        'UpdateFunctions
        '
        Me.AcceptButton = Me.ButtOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButtCancel
        Me.ClientSize = New System.Drawing.Size(284, 304)
        Me.Controls.Add(Me.PanelProperties)
        Me.Controls.Add(Me.ButtCancel)
        Me.Controls.Add(Me.ButtOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UpdateFunctions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Update Function"
        Me.PanelProperties.ResumeLayout(False)
        Me.PanelProperties.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelProperties As System.Windows.Forms.Panel
    Friend WithEvents ButtCancel As System.Windows.Forms.Button
    Friend WithEvents ButtOK As System.Windows.Forms.Button
    Friend WithEvents ButtModifyFunc As System.Windows.Forms.Button
    Friend WithEvents TxtfuncName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LbFunctions As System.Windows.Forms.ListBox
End Class
