<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ISOBuilingBlocks
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.PanelBottomDock = New System.Windows.Forms.Panel()
        Me.LblHelp = New System.Windows.Forms.Label()
        PanelFill = New System.Windows.Forms.Panel()
        Me.PanelBottomDock.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottomDock
        '
        Me.PanelBottomDock.AccessibleDescription = ""
        Me.PanelBottomDock.AccessibleName = "PanelBottomDock"
        Me.PanelBottomDock.Controls.Add(Me.LblHelp)
        Me.PanelBottomDock.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottomDock.Location = New System.Drawing.Point(0, 442)
        Me.PanelBottomDock.Name = "PanelBottomDock"
        Me.PanelBottomDock.Size = New System.Drawing.Size(346, 21)
        Me.PanelBottomDock.TabIndex = 1
        '
        'LblHelp
        '
        Me.LblHelp.AccessibleName = "LblHelp"
        Me.LblHelp.AutoSize = True
        Me.LblHelp.Location = New System.Drawing.Point(3, 2)
        Me.LblHelp.Name = "LblHelp"
        Me.LblHelp.Size = New System.Drawing.Size(29, 13)
        Me.LblHelp.TabIndex = 0
        Me.LblHelp.Text = "Help"
        '
        'PanelFill
        '
        PanelFill.AccessibleName = "PanelFill"
        PanelFill.AutoScroll = True
        PanelFill.AutoSize = True
        PanelFill.Dock = System.Windows.Forms.DockStyle.Fill
        PanelFill.Location = New System.Drawing.Point(0, 0)
        PanelFill.Name = "PanelFill"
        PanelFill.Size = New System.Drawing.Size(346, 442)
        PanelFill.TabIndex = 2
        '
        'ISOBuilingBlocks
        '
        Me.AccessibleName = "ISOBuilingBlocks"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(PanelFill)
        Me.Controls.Add(Me.PanelBottomDock)
        Me.Name = "ISOBuilingBlocks"
        Me.Size = New System.Drawing.Size(346, 463)
        Me.PanelBottomDock.ResumeLayout(False)
        Me.PanelBottomDock.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PanelBottomDock As Windows.Forms.Panel
    Friend WithEvents LblHelp As Windows.Forms.Label
    Friend Shared WithEvents PanelFill As Windows.Forms.Panel
End Class
