<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FStatus
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public ToolTip1 As System.Windows.Forms.ToolTip

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

 
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container()
      Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
      Me.Label1 = New System.Windows.Forms.Label()
      Me.Panel3 = New System.Windows.Forms.Panel()
      Me.butCancel = New System.Windows.Forms.Button()
      Me.butOk = New System.Windows.Forms.Button()
      Me.PictureBox1 = New System.Windows.Forms.PictureBox()
      Me.chkSubItems = New System.Windows.Forms.CheckBox()
      Me.Panel3.SuspendLayout()
      CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'Label1
      '
      Me.Label1.AccessibleName = "Label1"
      Me.Label1.BackColor = System.Drawing.SystemColors.Control
      Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
      Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
      Me.Label1.Location = New System.Drawing.Point(50, 6)
      Me.Label1.Name = "Label1"
      Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.Label1.Size = New System.Drawing.Size(226, 43)
      Me.Label1.TabIndex = 0
      Me.Label1.Text = "Price data will be permanently removed." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Click OK" &
    " to continue."
      Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

      '
      'Panel3
      '
      Me.Panel3.AccessibleName = "Panel3"
      Me.Panel3.Controls.Add(Me.butCancel)
      Me.Panel3.Controls.Add(Me.butOk)
      Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
      Me.Panel3.Location = New System.Drawing.Point(0, 70)
      Me.Panel3.Name = "Panel3"
      Me.Panel3.Size = New System.Drawing.Size(284, 42)
      Me.Panel3.TabIndex = 0
      '
      'butCancel
      '
      Me.butCancel.AccessibleName = "butCancel"
      Me.butCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.butCancel.BackColor = System.Drawing.SystemColors.Control
      Me.butCancel.Cursor = System.Windows.Forms.Cursors.Default
      Me.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.butCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.butCancel.ForeColor = System.Drawing.SystemColors.ControlText
      Me.butCancel.Location = New System.Drawing.Point(200, 8)
      Me.butCancel.Name = "butCancel"
      Me.butCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.butCancel.Size = New System.Drawing.Size(75, 25)
      Me.butCancel.TabIndex = 1
      Me.butCancel.Text = "Cancel"
      Me.butCancel.UseVisualStyleBackColor = True

      '
      'butOk
      '
      Me.butOk.AccessibleName = "butOk"
      Me.butOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.butOk.BackColor = System.Drawing.SystemColors.Control
      Me.butOk.Cursor = System.Windows.Forms.Cursors.Default
      Me.butOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.butOk.ForeColor = System.Drawing.SystemColors.ControlText
      Me.butOk.Location = New System.Drawing.Point(120, 8)
      Me.butOk.Name = "butOk"
      Me.butOk.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.butOk.Size = New System.Drawing.Size(75, 25)
      Me.butOk.TabIndex = 0
      Me.butOk.Text = "OK"
      Me.butOk.UseVisualStyleBackColor = True

      '
      'PictureBox1
      '
      Me.PictureBox1.AccessibleName = "PictureBox1"
      Me.PictureBox1.Image = My.Resources.Resources.XMark
      Me.PictureBox1.Location = New System.Drawing.Point(4, 9)
      Me.PictureBox1.Name = "PictureBox1"
      Me.PictureBox1.Size = New System.Drawing.Size(42, 41)
      Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
      Me.PictureBox1.TabIndex = 2
      Me.PictureBox1.TabStop = False
      '
      'chkSubItems
      '
      Me.chkSubItems.AccessibleName = "chkSubItems"
      Me.chkSubItems.AutoSize = True
      Me.chkSubItems.Checked = True
      Me.chkSubItems.CheckState = System.Windows.Forms.CheckState.Checked
      Me.chkSubItems.ForeColor = System.Drawing.SystemColors.WindowText
      Me.chkSubItems.Location = New System.Drawing.Point(52, 50)
      Me.chkSubItems.Name = "chkSubItems"
      Me.chkSubItems.Size = New System.Drawing.Size(113, 17)
      Me.chkSubItems.TabIndex = 4
      Me.chkSubItems.Text = "Include child items"
      Me.chkSubItems.UseVisualStyleBackColor = True
      '
      'FStatus
      '
      Me.AcceptButton = Me.butOk
      Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
      Me.BackColor = System.Drawing.SystemColors.Control
      Me.CancelButton = Me.butCancel
      Me.ClientSize = New System.Drawing.Size(284, 112)
      Me.Controls.Add(Me.chkSubItems)
      Me.Controls.Add(Me.PictureBox1)
      Me.Controls.Add(Me.Panel3)
      Me.Controls.Add(Me.Label1)
      Me.Cursor = System.Windows.Forms.Cursors.Default
      Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.ForeColor = System.Drawing.SystemColors.WindowFrame
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
      Me.Location = New System.Drawing.Point(400, 300)
      Me.MaximizeBox = False
      Me.MinimizeBox = False
      Me.Name = "FStatus"
      Me.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.ShowIcon = False
      Me.ShowInTaskbar = False
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = "Purge Price Data"
      Me.Panel3.ResumeLayout(False)
      CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub
  Friend WithEvents Panel3 As System.Windows.Forms.Panel
  Public WithEvents butCancel As System.Windows.Forms.Button
  Public WithEvents butOk As System.Windows.Forms.Button
  Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
  Friend WithEvents chkSubItems As System.Windows.Forms.CheckBox
End Class
