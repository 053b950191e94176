<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FAssignOrifice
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
        Me.BtnAssign = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.LblAvOrifice = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'BtnAssign
        '
        Me.BtnAssign.Enabled = False
        Me.BtnAssign.Location = New System.Drawing.Point(235, 209)
        Me.BtnAssign.Name = "BtnAssign"
        Me.BtnAssign.Size = New System.Drawing.Size(75, 25)
        Me.BtnAssign.TabIndex = 0
        Me.BtnAssign.Text = "Assign"
        Me.BtnAssign.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.Location = New System.Drawing.Point(316, 209)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 25)
        Me.BtnCancel.TabIndex = 1
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'ListView1
        '
        Me.ListView1.Location = New System.Drawing.Point(7, 26)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(384, 177)
        Me.ListView1.TabIndex = 2
        Me.ListView1.UseCompatibleStateImageBehavior = False
        '
        'LblAvOrifice
        '
        Me.LblAvOrifice.AutoSize = True
        Me.LblAvOrifice.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.LblAvOrifice.Location = New System.Drawing.Point(7, 9)
        Me.LblAvOrifice.Name = "LblAvOrifice"
        Me.LblAvOrifice.Size = New System.Drawing.Size(103, 13)
        Me.LblAvOrifice.TabIndex = 3
        Me.LblAvOrifice.Text = "Available orifice disc"
        Me.BtnAssign.AccessibleName = "BtnAssign"
        Me.BtnCancel.AccessibleName = "BtnCancel"
        Me.ListView1.AccessibleName = "ListView1"
        Me.LblAvOrifice.AccessibleName = "LblAvOrifice"
        '
        'FAssignOrifice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(403, 246)
        Me.Controls.Add(Me.LblAvOrifice)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnAssign)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FAssignOrifice"
        Me.Text = "Assign Orifice Disc Symbol"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnAssign As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents LblAvOrifice As System.Windows.Forms.Label
  


End Class
