<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MiscAppCtl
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
        Me.ChkCommandLine = New System.Windows.Forms.CheckBox()
        Me.ChkPropertyLoadbehavior = New System.Windows.Forms.CheckBox()
        Me.ChkExplorerLoadbehavior = New System.Windows.Forms.CheckBox()
        Me.GropLine = New Global.HyDrawControls.GroupLine()
        Me.GroupLine10 = New Global.HyDrawControls.GroupLine()
        Me.ChkISOElementLoad = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'ChkCommandLine
        '
        Me.ChkCommandLine.AccessibleName = "ChkCommandLine"
        Me.ChkCommandLine.AutoSize = True
        Me.ChkCommandLine.BackColor = System.Drawing.Color.Transparent
        Me.ChkCommandLine.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkCommandLine.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkCommandLine.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkCommandLine.Location = New System.Drawing.Point(6, 2)
        Me.ChkCommandLine.Name = "ChkCommandLine"
        Me.ChkCommandLine.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkCommandLine.Size = New System.Drawing.Size(173, 17)
        Me.ChkCommandLine.TabIndex = 138
        Me.ChkCommandLine.Text = "Show options on command line"
        Me.ChkCommandLine.UseVisualStyleBackColor = False
        '
        'ChkPropertyLoadbehavior
        '
        Me.ChkPropertyLoadbehavior.AccessibleName = "ChkPropertyLoadbehavior"
        Me.ChkPropertyLoadbehavior.AutoSize = True
        Me.ChkPropertyLoadbehavior.BackColor = System.Drawing.Color.Transparent
        Me.ChkPropertyLoadbehavior.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkPropertyLoadbehavior.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkPropertyLoadbehavior.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkPropertyLoadbehavior.Location = New System.Drawing.Point(6, 62)
        Me.ChkPropertyLoadbehavior.Name = "ChkPropertyLoadbehavior"
        Me.ChkPropertyLoadbehavior.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkPropertyLoadbehavior.Size = New System.Drawing.Size(109, 17)
        Me.ChkPropertyLoadbehavior.TabIndex = 133
        Me.ChkPropertyLoadbehavior.Text = "Property manager"
        Me.ChkPropertyLoadbehavior.UseVisualStyleBackColor = False
        '
        'ChkExplorerLoadbehavior
        '
        Me.ChkExplorerLoadbehavior.AccessibleName = "ChkExplorerLoadbehavior"
        Me.ChkExplorerLoadbehavior.AutoSize = True
        Me.ChkExplorerLoadbehavior.BackColor = System.Drawing.Color.Transparent
        Me.ChkExplorerLoadbehavior.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkExplorerLoadbehavior.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkExplorerLoadbehavior.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkExplorerLoadbehavior.Location = New System.Drawing.Point(6, 42)
        Me.ChkExplorerLoadbehavior.Name = "ChkExplorerLoadbehavior"
        Me.ChkExplorerLoadbehavior.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkExplorerLoadbehavior.Size = New System.Drawing.Size(97, 17)
        Me.ChkExplorerLoadbehavior.TabIndex = 132
        Me.ChkExplorerLoadbehavior.Text = "Library explorer"
        Me.ChkExplorerLoadbehavior.UseVisualStyleBackColor = False
        '
        'GropLine
        '
        Me.GropLine.AccessibleName = "GropLine"
        Me.GropLine.Caption = "Command options"
        Me.GropLine.LineColor = System.Drawing.Color.DarkGray
        Me.GropLine.Location = New System.Drawing.Point(327, 0)
        Me.GropLine.Margin = New System.Windows.Forms.Padding(0)
        Me.GropLine.Name = "GropLine"
        Me.GropLine.Size = New System.Drawing.Size(286, 19)
        Me.GropLine.TabIndex = 136
        Me.GropLine.TabStop = False
        Me.GropLine.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.GropLine.Visible = False
        '
        'GroupLine10
        '
        Me.GroupLine10.AccessibleName = "GroupLine10"
        Me.GroupLine10.Caption = "Load on startup"
        Me.GroupLine10.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine10.Location = New System.Drawing.Point(3, 22)
        Me.GroupLine10.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine10.Name = "GroupLine10"
        Me.GroupLine10.Size = New System.Drawing.Size(286, 19)
        Me.GroupLine10.TabIndex = 137
        Me.GroupLine10.TabStop = False
        Me.GroupLine10.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'ChkISOElementLoad
        '
        Me.ChkISOElementLoad.AccessibleName = "ChkISOElementLoad"
        Me.ChkISOElementLoad.AutoSize = True
        Me.ChkISOElementLoad.BackColor = System.Drawing.Color.Transparent
        Me.ChkISOElementLoad.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkISOElementLoad.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkISOElementLoad.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkISOElementLoad.Location = New System.Drawing.Point(6, 82)
        Me.ChkISOElementLoad.Name = "ChkISOElementLoad"
        Me.ChkISOElementLoad.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkISOElementLoad.Size = New System.Drawing.Size(167, 17)
        Me.ChkISOElementLoad.TabIndex = 139
        Me.ChkISOElementLoad.Text = "ISO elements in Symbol Editor"
        Me.ChkISOElementLoad.UseVisualStyleBackColor = False
        '
        'MiscAppCtl
        '
        Me.AccessibleName = "TabMisc"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.ChkISOElementLoad)
        Me.Controls.Add(Me.ChkCommandLine)
        Me.Controls.Add(Me.ChkPropertyLoadbehavior)
        Me.Controls.Add(Me.ChkExplorerLoadbehavior)
        Me.Controls.Add(Me.GropLine)
        Me.Controls.Add(Me.GroupLine10)
        Me.Name = "MiscAppCtl"
        Me.Size = New System.Drawing.Size(625, 449)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents ChkCommandLine As CheckBox
    Public WithEvents ChkPropertyLoadbehavior As CheckBox
    Public WithEvents ChkExplorerLoadbehavior As CheckBox
    Friend WithEvents GropLine As HyDrawControls.GroupLine
    Friend WithEvents GroupLine10 As HyDrawControls.GroupLine
    Public WithEvents ChkISOElementLoad As CheckBox
End Class
