<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSelectImportExport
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSelectImportExport))
        Me.CmdOk = New System.Windows.Forms.Button()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.BtnBack = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.PnlCommand = New System.Windows.Forms.Panel()
        Me.UCimportExport1 = New VESTImportExportSettings985.UCimportExport()
        Me.UserControl11 = New VESTImportExportSettings985.UserControl1()
        Me.PnlCommand.SuspendLayout()
        Me.SuspendLayout()
        '
        'CmdOk
        '
        Me.CmdOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CmdOk.Location = New System.Drawing.Point(87, 3)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.Size = New System.Drawing.Size(75, 25)
        Me.CmdOk.TabIndex = 1
        Me.CmdOk.Text = "Next"
        Me.CmdOk.UseVisualStyleBackColor = True
        '
        'CmdCancel
        '
        Me.CmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CmdCancel.Location = New System.Drawing.Point(167, 3)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.CmdCancel.TabIndex = 2
        Me.CmdCancel.Text = "Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'BtnBack
        '
        Me.BtnBack.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnBack.Location = New System.Drawing.Point(7, 3)
        Me.BtnBack.Name = "BtnBack"
        Me.BtnBack.Size = New System.Drawing.Size(75, 25)
        Me.BtnBack.TabIndex = 3
        Me.BtnBack.Text = "< Back"
        Me.BtnBack.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Location = New System.Drawing.Point(2, 142)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(382, 1)
        Me.Panel2.TabIndex = 6
        '
        'PnlCommand
        '
        Me.PnlCommand.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PnlCommand.Controls.Add(Me.BtnBack)
        Me.PnlCommand.Controls.Add(Me.CmdOk)
        Me.PnlCommand.Controls.Add(Me.CmdCancel)
        Me.PnlCommand.Location = New System.Drawing.Point(111, 153)
        Me.PnlCommand.Name = "PnlCommand"
        Me.PnlCommand.Padding = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.PnlCommand.Size = New System.Drawing.Size(247, 33)
        Me.PnlCommand.TabIndex = 9
        '
        'UCimportExport1
        '
        Me.UCimportExport1.Location = New System.Drawing.Point(2, 2)
        Me.UCimportExport1.Name = "UCimportExport1"
        Me.UCimportExport1.Padding = New System.Windows.Forms.Padding(2)
        Me.UCimportExport1.Size = New System.Drawing.Size(353, 141)
        Me.UCimportExport1.TabIndex = 1
        '
        'UserControl11
        '
        Me.UserControl11.Location = New System.Drawing.Point(2, 2)
        Me.UserControl11.Name = "UserControl11"
        Me.UserControl11.Size = New System.Drawing.Size(360, 144)
        Me.UserControl11.TabIndex = 8
        '
        'FrmSelectImportExport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(362, 190)
        Me.Controls.Add(Me.PnlCommand)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.UCimportExport1)
        Me.Controls.Add(Me.UserControl11)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(378, 229)
        Me.MinimizeBox = False
        Me.Name = "FrmSelectImportExport"
        Me.ShowIcon = False
        Me.Text = " MDTools 985 Import and Export Settings"
        Me.PnlCommand.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CmdOk As System.Windows.Forms.Button
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents BtnBack As System.Windows.Forms.Button
    Friend WithEvents UCimportExport1 As VESTImportExportSettings985.UCimportExport
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents UserControl11 As VESTImportExportSettings985.UserControl1
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents PnlCommand As System.Windows.Forms.Panel
End Class
