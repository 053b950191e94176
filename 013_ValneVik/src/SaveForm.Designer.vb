<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SaveForm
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
        Me.Btn_SaveChanges = New System.Windows.Forms.Button()
        Me.Btn_DiscardChanges = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.LblSaveChanges = New System.Windows.Forms.Label()
        Me.LblClickOK = New System.Windows.Forms.Label()
        Me.LblClickCancel = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Btn_SaveChanges
        '
        Me.Btn_SaveChanges.AccessibleName = "Btn_SaveChanges"
        Me.Btn_SaveChanges.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Btn_SaveChanges.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Btn_SaveChanges.FlatAppearance.BorderSize = 0
        Me.Btn_SaveChanges.Location = New System.Drawing.Point(178, 6)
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
        Me.Btn_DiscardChanges.Location = New System.Drawing.Point(259, 6)
        Me.Btn_DiscardChanges.Name = "Btn_DiscardChanges"
        Me.Btn_DiscardChanges.Size = New System.Drawing.Size(75, 22)
        Me.Btn_DiscardChanges.TabIndex = 1
        Me.Btn_DiscardChanges.Text = "Cancel"
        Me.Btn_DiscardChanges.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureBox1.Enabled = False
        Me.PictureBox1.Image = My.Resources.Resources.Capture1
        Me.PictureBox1.InitialImage = My.Resources.Resources.Capture1
        Me.PictureBox1.Location = New System.Drawing.Point(9, 23)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(57, 41)
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.TabStop = False
        '
        'LblSaveChanges
        '
        Me.LblSaveChanges.AccessibleName = "LblSaveChanges"
        Me.LblSaveChanges.Location = New System.Drawing.Point(61, 21)
        Me.LblSaveChanges.Name = "LblSaveChanges"
        Me.LblSaveChanges.Size = New System.Drawing.Size(272, 23)
        Me.LblSaveChanges.TabIndex = 7
        Me.LblSaveChanges.Text = "All Changes will be saved."
        '
        'LblClickOK
        '
        Me.LblClickOK.AccessibleName = "LblClickOK"
        Me.LblClickOK.Location = New System.Drawing.Point(61, 58)
        Me.LblClickOK.Name = "LblClickOK"
        Me.LblClickOK.Size = New System.Drawing.Size(272, 13)
        Me.LblClickOK.TabIndex = 4
        Me.LblClickOK.Text = "- To save changes, click OK,"
        '
        'LblClickCancel
        '
        Me.LblClickCancel.AccessibleName = "LblClickCancel"
        Me.LblClickCancel.Location = New System.Drawing.Point(61, 72)
        Me.LblClickCancel.Name = "LblClickCancel"
        Me.LblClickCancel.Size = New System.Drawing.Size(272, 13)
        Me.LblClickCancel.TabIndex = 8
        Me.LblClickCancel.Text = "- To cancel the command, click Cancel."
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Panel1.Controls.Add(Me.Btn_SaveChanges)
        Me.Panel1.Controls.Add(Me.Btn_DiscardChanges)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 101)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(345, 35)
        Me.Panel1.TabIndex = 9
        '
        'SaveForm
        '
        Me.AcceptButton = Me.Btn_SaveChanges
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.CancelButton = Me.Btn_DiscardChanges
        Me.ClientSize = New System.Drawing.Size(345, 136)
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
        Me.Text = "Save Changes"
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Btn_SaveChanges As System.Windows.Forms.Button
    Friend WithEvents Btn_DiscardChanges As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents LblSaveChanges As System.Windows.Forms.Label
    Friend WithEvents LblClickOK As System.Windows.Forms.Label
    Friend WithEvents LblClickCancel As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
End Class
