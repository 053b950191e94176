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
        Panel1 = New Panel()
        Btn_SaveChanges = New Button()
        Btn_DiscardChanges = New Button()
        LblClickCancel = New Label()
        LblClickOK = New Label()
        LblSaveChanges = New Label()
        PictureBox1 = New PictureBox()
        Panel1.SuspendLayout()
        CType(PictureBox1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' Panel1
        ' 
        Panel1.BackColor = Color.WhiteSmoke
        Panel1.Controls.Add(Btn_SaveChanges)
        Panel1.Controls.Add(Btn_DiscardChanges)
        Panel1.Dock = DockStyle.Bottom
        Panel1.Location = New Point(0, 148)
        Panel1.Margin = New Padding(4, 4, 4, 4)
        Panel1.Name = "Panel1"
        Panel1.Size = New Size(490, 56)
        Panel1.TabIndex = 14
        ' 
        ' Btn_SaveChanges
        ' 
        Btn_SaveChanges.AccessibleName = "Btn_SaveChanges"
        Btn_SaveChanges.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Btn_SaveChanges.BackgroundImageLayout = ImageLayout.Center
        Btn_SaveChanges.DialogResult = DialogResult.OK
        Btn_SaveChanges.FlatAppearance.BorderSize = 0
        Btn_SaveChanges.Location = New Point(244, 9)
        Btn_SaveChanges.Margin = New Padding(4, 4, 4, 4)
        Btn_SaveChanges.Name = "Btn_SaveChanges"
        Btn_SaveChanges.Size = New Size(112, 33)
        Btn_SaveChanges.TabIndex = 0
        Btn_SaveChanges.Text = "OK"
        Btn_SaveChanges.UseVisualStyleBackColor = True
        ' 
        ' Btn_DiscardChanges
        ' 
        Btn_DiscardChanges.AccessibleName = "Btn_DiscardChanges"
        Btn_DiscardChanges.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Btn_DiscardChanges.BackgroundImageLayout = ImageLayout.Center
        Btn_DiscardChanges.DialogResult = DialogResult.Cancel
        Btn_DiscardChanges.FlatAppearance.BorderSize = 0
        Btn_DiscardChanges.Location = New Point(364, 9)
        Btn_DiscardChanges.Margin = New Padding(4, 4, 4, 4)
        Btn_DiscardChanges.Name = "Btn_DiscardChanges"
        Btn_DiscardChanges.Size = New Size(112, 33)
        Btn_DiscardChanges.TabIndex = 1
        Btn_DiscardChanges.Text = "Cancel"
        Btn_DiscardChanges.UseVisualStyleBackColor = True
        ' 
        ' LblClickCancel
        ' 
        LblClickCancel.AccessibleName = "LblClickCancel"
        LblClickCancel.Location = New Point(92, 92)
        LblClickCancel.Margin = New Padding(4, 0, 4, 0)
        LblClickCancel.Name = "LblClickCancel"
        LblClickCancel.Size = New Size(382, 24)
        LblClickCancel.TabIndex = 13
        LblClickCancel.Text = "- To cancel the command, click Cancel."
        ' 
        ' LblClickOK
        ' 
        LblClickOK.AccessibleName = "LblClickOK"
        LblClickOK.AutoSize = True
        LblClickOK.Location = New Point(92, 69)
        LblClickOK.Margin = New Padding(4, 0, 4, 0)
        LblClickOK.Name = "LblClickOK"
        LblClickOK.Size = New Size(227, 25)
        LblClickOK.TabIndex = 10
        LblClickOK.Text = "- To save changes, click OK,"
        ' 
        ' LblSaveChanges
        ' 
        LblSaveChanges.AccessibleName = "LblSaveChanges"
        LblSaveChanges.Location = New Point(92, 18)
        LblSaveChanges.Margin = New Padding(4, 0, 4, 0)
        LblSaveChanges.Name = "LblSaveChanges"
        LblSaveChanges.Size = New Size(292, 54)
        LblSaveChanges.TabIndex = 12
        LblSaveChanges.Text = "All Changes will be saved."
        ' 
        ' PictureBox1
        ' 
        PictureBox1.BackgroundImage = My.Resources.Resources.Capture111
        PictureBox1.BackgroundImageLayout = ImageLayout.Stretch
        PictureBox1.Enabled = False
        PictureBox1.ErrorImage = Nothing
        PictureBox1.InitialImage = Nothing
        PictureBox1.Location = New Point(14, 18)
        PictureBox1.Margin = New Padding(0)
        PictureBox1.Name = "PictureBox1"
        PictureBox1.Size = New Size(86, 62)
        PictureBox1.TabIndex = 11
        PictureBox1.TabStop = False
        ' 
        ' SaveForm
        ' 
        AutoScaleDimensions = New SizeF(144F, 144F)
        AutoScaleMode = AutoScaleMode.Dpi
        BackColor = Color.White
        ClientSize = New Size(490, 204)
        Controls.Add(Panel1)
        Controls.Add(LblClickCancel)
        Controls.Add(LblClickOK)
        Controls.Add(LblSaveChanges)
        Controls.Add(PictureBox1)
        ForeColor = Color.Black
        FormBorderStyle = FormBorderStyle.FixedSingle
        Margin = New Padding(4, 4, 4, 4)
        MaximizeBox = False
        MinimizeBox = False
        Name = "SaveForm"
        ShowIcon = False
        ShowInTaskbar = False
        SizeGripStyle = SizeGripStyle.Hide
        StartPosition = FormStartPosition.CenterScreen
        Text = "Save "
        TopMost = True
        Panel1.ResumeLayout(False)
        CType(PictureBox1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Btn_SaveChanges As Button
    Friend WithEvents Btn_DiscardChanges As Button
    Friend WithEvents LblClickCancel As Label
    Friend WithEvents LblClickOK As Label
    Friend WithEvents LblSaveChanges As Label
    Friend WithEvents PictureBox1 As PictureBox
End Class
