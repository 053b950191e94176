''' <summary>
''' First page of the import and export wizard: whether settings are exported or imported.
''' </summary>
Public Class UserControl1
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents LblSelect As System.Windows.Forms.Label
    ''' <summary>
    ''' RbExport starts checked, so export is the chosen operation until RbImport is picked.
    ''' </summary>
    Friend WithEvents RbExport As System.Windows.Forms.RadioButton
    Friend WithEvents RbImport As System.Windows.Forms.RadioButton

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.LblSelect = New System.Windows.Forms.Label()
        Me.RbExport = New System.Windows.Forms.RadioButton()
        Me.RbImport = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        '
        'LblSelect
        '
        Me.LblSelect.AutoSize = True
        Me.LblSelect.Location = New System.Drawing.Point(12, 14)
        Me.LblSelect.Name = "LblSelect"
        Me.LblSelect.Text = "Select the operation :"
        '
        'RbExport
        '
        Me.RbExport.AutoSize = True
        Me.RbExport.Checked = True
        Me.RbExport.Location = New System.Drawing.Point(30, 45)
        Me.RbExport.Name = "RbExport"
        Me.RbExport.TabIndex = 0
        Me.RbExport.TabStop = True
        Me.RbExport.Text = "Export Settings"
        '
        'RbImport
        '
        Me.RbImport.AutoSize = True
        Me.RbImport.Location = New System.Drawing.Point(30, 75)
        Me.RbImport.Name = "RbImport"
        Me.RbImport.TabIndex = 1
        Me.RbImport.Text = "Import Settings"
        '
        'UserControl1
        '
        Me.Controls.Add(Me.LblSelect)
        Me.Controls.Add(Me.RbExport)
        Me.Controls.Add(Me.RbImport)
        Me.Name = "UserControl1"
        Me.Size = New System.Drawing.Size(360, 144)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
