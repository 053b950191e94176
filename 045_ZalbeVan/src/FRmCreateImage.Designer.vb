<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRmCreateImage
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TextBox1 = New Windows.Forms.TextBox()
        Me.Browse = New Windows.Forms.Button()
        Me.OK = New Windows.Forms.Button()
        Me.Cancel = New Windows.Forms.Button()
        Me.Label1 = New Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New Windows.Forms.FolderBrowserDialog()
        Me.SuspendLayout
        '
        'TextBox1
        '
        Me.TextBox1.Location = New Drawing.Point(3, 9)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New Drawing.Size(192, 20)
        Me.TextBox1.TabIndex = 0
        '
        'Browse
        '
        Me.Browse.Location = New Drawing.Point(201, 6)
        Me.Browse.Name = "Browse"
        Me.Browse.Size = New Drawing.Size(75, 23)
        Me.Browse.TabIndex = 1
        Me.Browse.Text = "Browse"
        Me.Browse.UseVisualStyleBackColor = true
        '
        'OK
        '
        Me.OK.Location = New Drawing.Point(96, 60)
        Me.OK.Name = "OK"
        Me.OK.Size = New Drawing.Size(75, 23)
        Me.OK.TabIndex = 2
        Me.OK.Text = "OK"
        Me.OK.UseVisualStyleBackColor = true
        '
        'Cancel
        '
        Me.Cancel.Location = New Drawing.Point(186, 61)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 3
        Me.Cancel.Text = "Cancel"
        Me.Cancel.UseVisualStyleBackColor = true
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Location = New Drawing.Point(12, 37)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New Drawing.Size(99, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Total No. of Files = "
        '
        'FolderBrowserDialog1
        '
        Me.FolderBrowserDialog1.SelectedPath = "C:\VEST"
        Me.FolderBrowserDialog1.ShowNewFolderButton = false
        '
        'FRmCreateImage
        '
        Me.AutoScaleDimensions = New Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New Drawing.Size(284, 89)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.OK)
        Me.Controls.Add(Me.Browse)
        Me.Controls.Add(Me.TextBox1)
        Me.Name = "FRmCreateImage"
        Me.Text = "CreateImage"
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub

    Friend WithEvents TextBox1 As Windows.Forms.TextBox
    Friend WithEvents Browse As Windows.Forms.Button
    Friend WithEvents OK As Windows.Forms.Button
    Friend WithEvents Cancel As Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label1 As Windows.Forms.Label
End Class
