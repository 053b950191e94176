<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class frmRotateDisplayText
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRotateDisplayText))
        Me.butOK = New System.Windows.Forms.Button()
        Me.butCancel = New System.Windows.Forms.Button()
        Me.listProperties = New System.Windows.Forms.ListBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.butRotateLeft = New System.Windows.Forms.Button()
        Me.butRotateRight = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'butOK
        '
        Me.butOK.BackColor = System.Drawing.SystemColors.Control
        Me.butOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.butOK.Enabled = False
        Me.butOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.butOK.Location = New System.Drawing.Point(97, 229)
        Me.butOK.Name = "butOK"
        Me.butOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.butOK.Size = New System.Drawing.Size(75, 25)
        Me.butOK.TabIndex = 2
        Me.butOK.Text = "OK"
        Me.butOK.UseVisualStyleBackColor = True
        '
        'butCancel
        '
        Me.butCancel.BackColor = System.Drawing.SystemColors.Control
        Me.butCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.butCancel.Location = New System.Drawing.Point(174, 229)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.butCancel.Size = New System.Drawing.Size(75, 25)
        Me.butCancel.TabIndex = 3
        Me.butCancel.Text = "Cancel"
        Me.butCancel.UseVisualStyleBackColor = True
        '
        'listProperties
        '
        Me.listProperties.FormattingEnabled = True
        Me.listProperties.Location = New System.Drawing.Point(3, 4)
        Me.listProperties.Name = "listProperties"
        Me.listProperties.Size = New System.Drawing.Size(189, 212)
        Me.listProperties.TabIndex = 4
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.listProperties)
        Me.Panel1.Controls.Add(Me.butRotateLeft)
        Me.Panel1.Controls.Add(Me.butRotateRight)
        Me.Panel1.Location = New System.Drawing.Point(5, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(244, 220)
        Me.Panel1.TabIndex = 12
        '
        'butRotateLeft
        '
        Me.butRotateLeft.BackColor = System.Drawing.SystemColors.Control
        Me.butRotateLeft.Cursor = System.Windows.Forms.Cursors.Default
        Me.butRotateLeft.Enabled = False
        Me.butRotateLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butRotateLeft.ForeColor = System.Drawing.SystemColors.ControlText
        Me.butRotateLeft.Image = CType(resources.GetObject("butRotateLeft.Image"), System.Drawing.Image)
        Me.butRotateLeft.Location = New System.Drawing.Point(197, 116)
        Me.butRotateLeft.Name = "butRotateLeft"
        Me.butRotateLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.butRotateLeft.Size = New System.Drawing.Size(40, 35)
        Me.butRotateLeft.TabIndex = 2
        Me.ToolTip.SetToolTip(Me.butRotateLeft, "Rotate left")
        Me.butRotateLeft.UseVisualStyleBackColor = True
        '
        'butRotateRight
        '
        Me.butRotateRight.BackColor = System.Drawing.SystemColors.Control
        Me.butRotateRight.Cursor = System.Windows.Forms.Cursors.Default
        Me.butRotateRight.Enabled = False
        Me.butRotateRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butRotateRight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.butRotateRight.Image = CType(resources.GetObject("butRotateRight.Image"), System.Drawing.Image)
        Me.butRotateRight.Location = New System.Drawing.Point(197, 69)
        Me.butRotateRight.Name = "butRotateRight"
        Me.butRotateRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.butRotateRight.Size = New System.Drawing.Size(40, 35)
        Me.butRotateRight.TabIndex = 2
        Me.ToolTip.SetToolTip(Me.butRotateRight, "Rotate right")
        Me.butRotateRight.UseVisualStyleBackColor = True
        '
        'frmRotateDisplayText
        '
        Me.AcceptButton = Me.butOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.butCancel
        Me.ClientSize = New System.Drawing.Size(255, 262)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.butOK)
        Me.Controls.Add(Me.butCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(1, 58)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRotateDisplayText"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Rotate Property Text"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents butOK As System.Windows.Forms.Button
    Public WithEvents butCancel As System.Windows.Forms.Button
    Friend WithEvents listProperties As System.Windows.Forms.ListBox
    Public WithEvents butRotateRight As System.Windows.Forms.Button
    Public WithEvents butRotateLeft As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
End Class
