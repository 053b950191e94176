<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SaveForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Btn_SaveChanges = New System.Windows.Forms.Button()
        Me.Btn_DiscardChanges = New System.Windows.Forms.Button()
        Me.LblClickCancel = New System.Windows.Forms.Label()
        Me.LblClickOK = New System.Windows.Forms.Label()
        Me.LblSaveChanges = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Panel1.Controls.Add(Me.Btn_SaveChanges)
        Me.Panel1.Controls.Add(Me.Btn_DiscardChanges)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 101)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(327, 35)
        Me.Panel1.TabIndex = 14
        '
        'Btn_SaveChanges
        '
        Me.Btn_SaveChanges.AccessibleName = "Btn_SaveChanges"
        Me.Btn_SaveChanges.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Btn_SaveChanges.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Btn_SaveChanges.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Btn_SaveChanges.FlatAppearance.BorderSize = 0
        Me.Btn_SaveChanges.Location = New System.Drawing.Point(160, 6)
        Me.Btn_SaveChanges.Name = "Btn_SaveChanges"
        Me.Btn_SaveChanges.Size = New System.Drawing.Size(75, 22)
        Me.Btn_SaveChanges.TabIndex = 0
        Me.Btn_SaveChanges.Text = "OK"
        Me.Btn_SaveChanges.UseVisualStyleBackColor = True
        '
        'Btn_DiscardChanges
        '
        Me.Btn_DiscardChanges.AccessibleName = "Btn_DiscardChanges"
        Me.Btn_DiscardChanges.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Btn_DiscardChanges.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Btn_DiscardChanges.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Btn_DiscardChanges.FlatAppearance.BorderSize = 0
        Me.Btn_DiscardChanges.Location = New System.Drawing.Point(241, 6)
        Me.Btn_DiscardChanges.Name = "Btn_DiscardChanges"
        Me.Btn_DiscardChanges.Size = New System.Drawing.Size(75, 22)
        Me.Btn_DiscardChanges.TabIndex = 1
        Me.Btn_DiscardChanges.Text = "Cancel"
        Me.Btn_DiscardChanges.UseVisualStyleBackColor = True
        '
        'LblClickCancel
        '
        Me.LblClickCancel.AccessibleName = "LblClickCancel"
        Me.LblClickCancel.Location = New System.Drawing.Point(61, 61)
        Me.LblClickCancel.Name = "LblClickCancel"
        Me.LblClickCancel.Size = New System.Drawing.Size(255, 16)
        Me.LblClickCancel.TabIndex = 13
        Me.LblClickCancel.Text = "- To cancel the command, click Cancel."
        '
        'LblClickOK
        '
        Me.LblClickOK.AccessibleName = "LblClickOK"
        Me.LblClickOK.AutoSize = True
        Me.LblClickOK.Location = New System.Drawing.Point(61, 48)
        Me.LblClickOK.Name = "LblClickOK"
        Me.LblClickOK.Size = New System.Drawing.Size(145, 13)
        Me.LblClickOK.TabIndex = 10
        Me.LblClickOK.Text = "- To save changes, click OK,"
        '
        'LblSaveChanges
        '
        Me.LblSaveChanges.AccessibleName = "LblSaveChanges"
        Me.LblSaveChanges.Location = New System.Drawing.Point(61, 12)
        Me.LblSaveChanges.Name = "LblSaveChanges"
        Me.LblSaveChanges.Size = New System.Drawing.Size(195, 36)
        Me.LblSaveChanges.TabIndex = 12
        Me.LblSaveChanges.Text = "All Changes will be saved."
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureBox1.Enabled = False
        Me.PictureBox1.Image = My.Resources.Resources.Capture11
        Me.PictureBox1.Location = New System.Drawing.Point(9, 12)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(57, 41)
        Me.PictureBox1.TabIndex = 11
        Me.PictureBox1.TabStop = False
        '
        'SaveForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(327, 136)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.LblClickCancel)
        Me.Controls.Add(Me.LblClickOK)
        Me.Controls.Add(Me.LblSaveChanges)
        Me.Controls.Add(Me.PictureBox1)
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SaveForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Save "
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Btn_SaveChanges As Button
    Friend WithEvents Btn_DiscardChanges As Button
    Friend WithEvents LblClickCancel As Label
    Friend WithEvents LblClickOK As Label
    Friend WithEvents LblSaveChanges As Label
    Friend WithEvents PictureBox1 As PictureBox
End Class
