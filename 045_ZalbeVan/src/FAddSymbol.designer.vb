<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FAddSymbol
    Inherits System.Windows.Forms.Form
	
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ComboCompType = New System.Windows.Forms.ComboBox()
        Me.ComboSymbolType = New System.Windows.Forms.ComboBox()
        Me.chkStackable = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LblMessage = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.GroupLine2 = New HyDrawControls.GroupLine()
        Me.SuspendLayout()
        '
        'ComboCompType
        '
        Me.ComboCompType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboCompType.BackColor = System.Drawing.SystemColors.Window
        Me.ComboCompType.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboCompType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboCompType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboCompType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboCompType.Location = New System.Drawing.Point(11, 81)
        Me.ComboCompType.Name = "ComboCompType"
        Me.ComboCompType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboCompType.Size = New System.Drawing.Size(410, 21)
        Me.ComboCompType.TabIndex = 6
        '
        'ComboSymbolType
        '
        Me.ComboSymbolType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboSymbolType.BackColor = System.Drawing.SystemColors.Window
        Me.ComboSymbolType.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboSymbolType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSymbolType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboSymbolType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboSymbolType.Location = New System.Drawing.Point(12, 38)
        Me.ComboSymbolType.Name = "ComboSymbolType"
        Me.ComboSymbolType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboSymbolType.Size = New System.Drawing.Size(410, 21)
        Me.ComboSymbolType.TabIndex = 5
        '
        'chkStackable
        '
        Me.chkStackable.AutoSize = True
        Me.chkStackable.BackColor = System.Drawing.SystemColors.Control
        Me.chkStackable.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkStackable.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkStackable.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkStackable.Location = New System.Drawing.Point(12, 111)
        Me.chkStackable.Name = "chkStackable"
        Me.chkStackable.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkStackable.Size = New System.Drawing.Size(118, 17)
        Me.chkStackable.TabIndex = 4
        Me.chkStackable.Text = "Is stackable symbol"
        Me.chkStackable.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(8, 64)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(84, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Component type"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(9, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(59, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Application"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'LblMessage
        '
        Me.LblMessage.AutoSize = True
        Me.LblMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMessage.ForeColor = System.Drawing.Color.Blue
        Me.LblMessage.Location = New System.Drawing.Point(12, 131)
        Me.LblMessage.Name = "LblMessage"
        Me.LblMessage.Size = New System.Drawing.Size(123, 13)
        Me.LblMessage.TabIndex = 9
        Me.LblMessage.Text = "Adding new symbol.."
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(218, 154)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.cmdCancel.TabIndex = 16
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(137, 154)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(75, 25)
        Me.cmdOk.TabIndex = 15
        Me.cmdOk.Text = "OK"
        Me.cmdOk.UseMnemonic = False
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'GroupLine2
        '
        Me.GroupLine2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupLine2.Caption = "Symbol properties"
        Me.GroupLine2.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine2.Location = New System.Drawing.Point(3, 2)
        Me.GroupLine2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine2.Name = "GroupLine2"
        Me.GroupLine2.Size = New System.Drawing.Size(418, 17)
        Me.GroupLine2.TabIndex = 18
        Me.GroupLine2.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'ComboCompType
        '
        Me.ComboCompType.AccessibleName = "ComboCompType"
        '
        'ComboSymbolType
        '
        Me.ComboSymbolType.AccessibleName = "ComboSymbolType"
        '
        'chkStackable
        '
        Me.chkStackable.AccessibleName = "chkStackable"
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Label1"
        '
        'Label2
        '
        Me.Label2.AccessibleName = "Label2"
        '
        'LblMessage
        '
        Me.LblMessage.AccessibleName = "LblMessage"
        '
        'cmdCancel
        '
        Me.cmdCancel.AccessibleName = "cmdCancel"
        '
        'cmdOk
        '
        Me.cmdOk.AccessibleName = "cmdOk"
        '
        'GroupLine2
        '
        Me.GroupLine2.AccessibleName = "GroupLine2"
        '
        'FAddSymbol
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(430, 189)
        Me.Controls.Add(Me.ComboCompType)
        Me.Controls.Add(Me.ComboSymbolType)
        Me.Controls.Add(Me.GroupLine2)
        Me.Controls.Add(Me.chkStackable)
        Me.Controls.Add(Me.LblMessage)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdOk)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FAddSymbol"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Add Symbol"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents ComboCompType As System.Windows.Forms.ComboBox
    Public WithEvents ComboSymbolType As System.Windows.Forms.ComboBox
    Public WithEvents chkStackable As System.Windows.Forms.CheckBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LblMessage As System.Windows.Forms.Label
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
End Class
