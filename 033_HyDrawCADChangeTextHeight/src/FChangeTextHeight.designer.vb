<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FChangeTextHeight
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
    Public WithEvents ChkDisplay As System.Windows.Forms.CheckBox
    Public WithEvents TxtHeight As System.Windows.Forms.TextBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents butOK As System.Windows.Forms.Button
    Public WithEvents cmdClose As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.GroupLine5 = New HyDrawControls.GroupLine()
        Me.chkChildItems = New System.Windows.Forms.CheckBox()
        Me.ChkHoseID = New System.Windows.Forms.CheckBox()
        Me.chkSolenoidText = New System.Windows.Forms.CheckBox()
        Me.chkItemID = New System.Windows.Forms.CheckBox()
        Me.ChkDisplay = New System.Windows.Forms.CheckBox
        Me.TxtHeight = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.butOK = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.LblStatus = New System.Windows.Forms.Label()
        Me.Frame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.GroupLine5)
        Me.Frame1.Controls.Add(Me.chkChildItems)
        Me.Frame1.Controls.Add(Me.ChkHoseID)
        Me.Frame1.Controls.Add(Me.chkSolenoidText)
        Me.Frame1.Controls.Add(Me.chkItemID)
        Me.Frame1.Controls.Add(Me.ChkDisplay)
        Me.Frame1.Controls.Add(Me.TxtHeight)
        Me.Frame1.Controls.Add(Me.Label2)
        Me.Frame1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(2, -4)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(237, 211)
        Me.Frame1.TabIndex = 2
        Me.Frame1.TabStop = False
        '
        'GroupLine5
        '
        Me.GroupLine5.Caption = "Sub system"
        Me.GroupLine5.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine5.Location = New System.Drawing.Point(13, 157)
        Me.GroupLine5.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine5.Name = "GroupLine5"
        Me.GroupLine5.Size = New System.Drawing.Size(219, 19)
        Me.GroupLine5.TabIndex = 10
        Me.GroupLine5.TabStop = False
        Me.GroupLine5.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'chkChildItems
        '
        Me.chkChildItems.AutoSize = True
        Me.chkChildItems.Checked = True
        Me.chkChildItems.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkChildItems.Location = New System.Drawing.Point(13, 182)
        Me.chkChildItems.Name = "chkChildItems"
        Me.chkChildItems.Size = New System.Drawing.Size(113, 18)
        Me.chkChildItems.TabIndex = 9
        Me.chkChildItems.Text = "Include child items"
        Me.chkChildItems.UseVisualStyleBackColor = True
        '
        'ChkHoseID
        '
        Me.ChkHoseID.AutoSize = True
        Me.ChkHoseID.Checked = True
        Me.ChkHoseID.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkHoseID.Location = New System.Drawing.Point(13, 136)
        Me.ChkHoseID.Name = "ChkHoseID"
        Me.ChkHoseID.Size = New System.Drawing.Size(100, 18)
        Me.ChkHoseID.TabIndex = 8
        Me.ChkHoseID.Text = "Update Hose ID"
        Me.ChkHoseID.UseVisualStyleBackColor = True
        '
        'chkSolenoidText
        '
        Me.chkSolenoidText.AutoSize = True
        Me.chkSolenoidText.Checked = True
        Me.chkSolenoidText.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSolenoidText.Location = New System.Drawing.Point(13, 115)
        Me.chkSolenoidText.Name = "chkSolenoidText"
        Me.chkSolenoidText.Size = New System.Drawing.Size(124, 18)
        Me.chkSolenoidText.TabIndex = 8
        Me.chkSolenoidText.Text = "Update solenoid text"
        Me.chkSolenoidText.UseVisualStyleBackColor = True
        '
        'chkItemID
        '
        Me.chkItemID.AutoSize = True
        Me.chkItemID.BackColor = System.Drawing.SystemColors.Control
        Me.chkItemID.Checked = True
        Me.chkItemID.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkItemID.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkItemID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkItemID.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkItemID.Location = New System.Drawing.Point(13, 64)
        Me.chkItemID.Name = "chkItemID"
        Me.chkItemID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkItemID.Size = New System.Drawing.Size(98, 17)
        Me.chkItemID.TabIndex = 3
        Me.chkItemID.Text = "Update Item ID"
        Me.chkItemID.UseVisualStyleBackColor = True
        '
        'ChkDisplay
        '
        Me.ChkDisplay.AutoSize = True
        Me.ChkDisplay.BackColor = System.Drawing.SystemColors.Control
        Me.ChkDisplay.Checked = True
        Me.ChkDisplay.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkDisplay.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkDisplay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkDisplay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkDisplay.Location = New System.Drawing.Point(13, 90)
        Me.ChkDisplay.Name = "ChkDisplay"
        Me.ChkDisplay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkDisplay.Size = New System.Drawing.Size(122, 17)
        Me.ChkDisplay.TabIndex = 4
        Me.ChkDisplay.Text = "Update property text"
        Me.ChkDisplay.UseVisualStyleBackColor = True
        '
        'TxtHeight
        '
        Me.TxtHeight.AcceptsReturn = True
        Me.TxtHeight.BackColor = System.Drawing.SystemColors.Window
        Me.TxtHeight.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtHeight.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtHeight.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtHeight.Location = New System.Drawing.Point(13, 32)
        Me.TxtHeight.MaxLength = 0
        Me.TxtHeight.Name = "TxtHeight"
        Me.TxtHeight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtHeight.Size = New System.Drawing.Size(174, 20)
        Me.TxtHeight.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(10, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(108, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Change text height to"
        '
        'butOK
        '
        Me.butOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butOK.BackColor = System.Drawing.SystemColors.Control
        Me.butOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.butOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.butOK.Location = New System.Drawing.Point(83, 234)
        Me.butOK.Name = "butOK"
        Me.butOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.butOK.Size = New System.Drawing.Size(75, 25)
        Me.butOK.TabIndex = 0
        Me.butOK.Text = "OK"
        Me.butOK.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(164, 234)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(75, 25)
        Me.cmdClose.TabIndex = 1
        Me.cmdClose.Text = "Cancel"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'LblStatus
        '
        Me.LblStatus.AutoSize = True
        Me.LblStatus.Location = New System.Drawing.Point(12, 210)
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.Size = New System.Drawing.Size(44, 14)
        Me.LblStatus.TabIndex = 6
        Me.LblStatus.Text = "Status :"
        Me.LblStatus.Visible = False
        '
        'Frame1
        '
        Me.Frame1.AccessibleName = "Frame1"
        '
        'GroupLine5
        '
        Me.GroupLine5.AccessibleName = "GroupLine5"
        '
        'chkChildItems
        '
        Me.chkChildItems.AccessibleName = "chkChildItems"
        '
        'ChkHoseID
        '
        Me.ChkHoseID.AccessibleName = "ChkHoseID"
        '
        'chkSolenoidText
        '
        Me.chkSolenoidText.AccessibleName = "chkSolenoidText"
        '
        'chkItemID
        '
        Me.chkItemID.AccessibleName = "chkItemID"
        '
        'ChkDisplay
        '
        Me.ChkDisplay.AccessibleName = "ChkDisplay"
        '
        'TxtHeight
        '
        Me.TxtHeight.AccessibleName = "TxtHeight"
        '
        'Label2
        '
        Me.Label2.AccessibleName = "Label2"
        '
        'butOK
        '
        Me.butOK.AccessibleName = "butOK"
        '
        'cmdClose
        '
        Me.cmdClose.AccessibleName = "cmdClose"
        '
        'LblStatus
        '
        Me.LblStatus.AccessibleName = "LblStatus"
        '
        'FChangeTextHeight
        '
        Me.AcceptButton = Me.butOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(243, 268)
        Me.Controls.Add(Me.LblStatus)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.butOK)
        Me.Controls.Add(Me.cmdClose)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(1, 58)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FChangeTextHeight"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Change Text Height"
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents chkItemID As System.Windows.Forms.CheckBox
    Friend WithEvents LblStatus As System.Windows.Forms.Label
    Friend WithEvents chkChildItems As System.Windows.Forms.CheckBox
    Friend WithEvents chkSolenoidText As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine5 As HyDrawControls.GroupLine
    Friend WithEvents ChkHoseID As System.Windows.Forms.CheckBox
#End Region
End Class
