<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SymbolEditorRibbon
    Inherits System.Windows.Forms.UserControl

    'UserControl 覆寫 Dispose 以清除元件清單。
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

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.LblLabel = New System.Windows.Forms.Label()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsbFullLoc = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbOpenLoc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LblLabel
        '
        Me.LblLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(6, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.LblLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblLabel.Location = New System.Drawing.Point(0, 0)
        Me.LblLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblLabel.Name = "LblLabel"
        Me.LblLabel.Size = New System.Drawing.Size(562, 61)
        Me.LblLabel.TabIndex = 0
        Me.LblLabel.Text = "Symbol Editor"
        Me.LblLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbFullLoc, Me.tsbOpenLoc})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(169, 48)
        '
        'tsbFullLoc
        '
        Me.tsbFullLoc.AccessibleName = "tsbFullLoc"
        Me.tsbFullLoc.Name = "tsbFullLoc"
        Me.tsbFullLoc.Size = New System.Drawing.Size(168, 22)
        Me.tsbFullLoc.Text = "Copy full file path"
        '
        'tsbOpenLoc
        '
        Me.tsbOpenLoc.AccessibleName = "tsbOpenLoc"
        Me.tsbOpenLoc.Name = "tsbOpenLoc"
        Me.tsbOpenLoc.Size = New System.Drawing.Size(168, 22)
        Me.tsbOpenLoc.Text = "Show in folder"
        '
        'SymbolEditorRibbon
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.Controls.Add(Me.LblLabel)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "SymbolEditorRibbon"
        Me.Size = New System.Drawing.Size(562, 61)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LblLabel As Label
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents tsbFullLoc As ToolStripMenuItem
    Friend WithEvents tsbOpenLoc As ToolStripMenuItem
End Class
