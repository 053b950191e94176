<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class FMatchConnectionProp
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ComboConnType = New System.Windows.Forms.ComboBox()
        Me.CheckCPPressure = New System.Windows.Forms.CheckBox()
        Me.CheckCPsize = New System.Windows.Forms.CheckBox()
        Me.CheckCPFTA = New System.Windows.Forms.CheckBox()
        Me.CheckCPFTT = New System.Windows.Forms.CheckBox()
        Me.LabelCPFTT = New System.Windows.Forms.Label()
        Me.LabelCPFTA = New System.Windows.Forms.Label()
        Me.LabelCPPressure = New System.Windows.Forms.Label()
        Me.LabelCPSize = New System.Windows.Forms.Label()
        Me.CheckConnType = New System.Windows.Forms.CheckBox()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.GroupLine2 = New HyDrawControls.GroupLine()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.CmdOk = New System.Windows.Forms.Button()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ComboConnType)
        Me.Panel2.Controls.Add(Me.CheckCPPressure)
        Me.Panel2.Controls.Add(Me.CheckCPsize)
        Me.Panel2.Controls.Add(Me.CheckCPFTA)
        Me.Panel2.Controls.Add(Me.CheckCPFTT)
        Me.Panel2.Controls.Add(Me.LabelCPFTT)
        Me.Panel2.Controls.Add(Me.LabelCPFTA)
        Me.Panel2.Controls.Add(Me.LabelCPPressure)
        Me.Panel2.Controls.Add(Me.LabelCPSize)
        Me.Panel2.Controls.Add(Me.CheckConnType)
        Me.Panel2.Controls.Add(Me.GroupLine1)
        Me.Panel2.Controls.Add(Me.GroupLine2)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(266, 178)
        Me.Panel2.TabIndex = 11
        '
        'ComboConnType
        '
        Me.ComboConnType.BackColor = System.Drawing.SystemColors.Window
        Me.ComboConnType.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboConnType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboConnType.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboConnType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboConnType.Location = New System.Drawing.Point(127, 28)
        Me.ComboConnType.Name = "ComboConnType"
        Me.ComboConnType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboConnType.Size = New System.Drawing.Size(122, 22)
        Me.ComboConnType.TabIndex = 44
        '
        'CheckCPPressure
        '
        Me.CheckCPPressure.BackColor = System.Drawing.SystemColors.Control
        Me.CheckCPPressure.Checked = True
        Me.CheckCPPressure.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckCPPressure.Cursor = System.Windows.Forms.Cursors.Default
        Me.CheckCPPressure.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckCPPressure.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckCPPressure.Location = New System.Drawing.Point(15, 102)
        Me.CheckCPPressure.Name = "CheckCPPressure"
        Me.CheckCPPressure.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckCPPressure.Size = New System.Drawing.Size(103, 21)
        Me.CheckCPPressure.TabIndex = 36
        Me.CheckCPPressure.Text = "Pressure"
        Me.CheckCPPressure.UseVisualStyleBackColor = False
        '
        'CheckCPsize
        '
        Me.CheckCPsize.BackColor = System.Drawing.SystemColors.Control
        Me.CheckCPsize.Checked = True
        Me.CheckCPsize.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckCPsize.Cursor = System.Windows.Forms.Cursors.Default
        Me.CheckCPsize.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckCPsize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckCPsize.Location = New System.Drawing.Point(15, 78)
        Me.CheckCPsize.Name = "CheckCPsize"
        Me.CheckCPsize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckCPsize.Size = New System.Drawing.Size(97, 21)
        Me.CheckCPsize.TabIndex = 35
        Me.CheckCPsize.Text = "Size"
        Me.CheckCPsize.UseVisualStyleBackColor = False
        '
        'CheckCPFTA
        '
        Me.CheckCPFTA.BackColor = System.Drawing.SystemColors.Control
        Me.CheckCPFTA.Checked = True
        Me.CheckCPFTA.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckCPFTA.Cursor = System.Windows.Forms.Cursors.Default
        Me.CheckCPFTA.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckCPFTA.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckCPFTA.Location = New System.Drawing.Point(15, 126)
        Me.CheckCPFTA.Name = "CheckCPFTA"
        Me.CheckCPFTA.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckCPFTA.Size = New System.Drawing.Size(106, 21)
        Me.CheckCPFTA.TabIndex = 37
        Me.CheckCPFTA.Text = "Flow to Actuator"
        Me.CheckCPFTA.UseVisualStyleBackColor = False
        '
        'CheckCPFTT
        '
        Me.CheckCPFTT.BackColor = System.Drawing.SystemColors.Control
        Me.CheckCPFTT.Checked = True
        Me.CheckCPFTT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckCPFTT.Cursor = System.Windows.Forms.Cursors.Default
        Me.CheckCPFTT.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckCPFTT.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckCPFTT.Location = New System.Drawing.Point(15, 150)
        Me.CheckCPFTT.Name = "CheckCPFTT"
        Me.CheckCPFTT.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckCPFTT.Size = New System.Drawing.Size(97, 21)
        Me.CheckCPFTT.TabIndex = 38
        Me.CheckCPFTT.Text = "Flow to Tank"
        Me.CheckCPFTT.UseVisualStyleBackColor = False
        '
        'LabelCPFTT
        '
        Me.LabelCPFTT.BackColor = System.Drawing.SystemColors.Control
        Me.LabelCPFTT.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelCPFTT.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelCPFTT.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelCPFTT.Location = New System.Drawing.Point(124, 151)
        Me.LabelCPFTT.Name = "LabelCPFTT"
        Me.LabelCPFTT.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelCPFTT.Size = New System.Drawing.Size(97, 17)
        Me.LabelCPFTT.TabIndex = 43
        '
        'LabelCPFTA
        '
        Me.LabelCPFTA.BackColor = System.Drawing.SystemColors.Control
        Me.LabelCPFTA.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelCPFTA.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelCPFTA.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelCPFTA.Location = New System.Drawing.Point(127, 126)
        Me.LabelCPFTA.Name = "LabelCPFTA"
        Me.LabelCPFTA.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelCPFTA.Size = New System.Drawing.Size(97, 17)
        Me.LabelCPFTA.TabIndex = 42
        '
        'LabelCPPressure
        '
        Me.LabelCPPressure.BackColor = System.Drawing.SystemColors.Control
        Me.LabelCPPressure.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelCPPressure.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelCPPressure.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelCPPressure.Location = New System.Drawing.Point(124, 101)
        Me.LabelCPPressure.Name = "LabelCPPressure"
        Me.LabelCPPressure.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelCPPressure.Size = New System.Drawing.Size(97, 17)
        Me.LabelCPPressure.TabIndex = 41
        '
        'LabelCPSize
        '
        Me.LabelCPSize.BackColor = System.Drawing.SystemColors.Control
        Me.LabelCPSize.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelCPSize.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelCPSize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelCPSize.Location = New System.Drawing.Point(124, 80)
        Me.LabelCPSize.Name = "LabelCPSize"
        Me.LabelCPSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelCPSize.Size = New System.Drawing.Size(97, 17)
        Me.LabelCPSize.TabIndex = 40
        '
        'CheckConnType
        '
        Me.CheckConnType.BackColor = System.Drawing.SystemColors.Control
        Me.CheckConnType.Checked = True
        Me.CheckConnType.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckConnType.Cursor = System.Windows.Forms.Cursors.Default
        Me.CheckConnType.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckConnType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckConnType.Location = New System.Drawing.Point(15, 29)
        Me.CheckConnType.Name = "CheckConnType"
        Me.CheckConnType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckConnType.Size = New System.Drawing.Size(109, 21)
        Me.CheckConnType.TabIndex = 21
        Me.CheckConnType.Text = "Connection type"
        Me.CheckConnType.UseVisualStyleBackColor = False
        '
        'GroupLine1
        '
        Me.GroupLine1.Caption = "Connection Properties"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(1, 56)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(260, 17)
        Me.GroupLine1.TabIndex = 7
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'GroupLine2
        '
        Me.GroupLine2.Caption = "Line Properties"
        Me.GroupLine2.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine2.Location = New System.Drawing.Point(1, 4)
        Me.GroupLine2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine2.Name = "GroupLine2"
        Me.GroupLine2.Size = New System.Drawing.Size(260, 20)
        Me.GroupLine2.TabIndex = 7
        Me.GroupLine2.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'CmdCancel
        '
        Me.CmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.Location = New System.Drawing.Point(190, 6)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(67, 25)
        Me.CmdCancel.TabIndex = 1
        Me.CmdCancel.Text = "Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'CmdOk
        '
        Me.CmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdOk.Location = New System.Drawing.Point(117, 6)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.Size = New System.Drawing.Size(67, 25)
        Me.CmdOk.TabIndex = 0
        Me.CmdOk.Text = "OK"
        Me.CmdOk.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.AutoSize = True
        Me.Panel4.Controls.Add(Me.CmdOk)
        Me.Panel4.Controls.Add(Me.CmdCancel)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 178)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(266, 37)
        Me.Panel4.TabIndex = 13
        '
        'FMatchConnectionProp
        '
        Me.AcceptButton = Me.CmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(266, 215)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(1, 58)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FMatchConnectionProp"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Copy Connection Properties"
        Me.Panel2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents CmdOk As System.Windows.Forms.Button
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
    Public WithEvents CheckCPPressure As System.Windows.Forms.CheckBox
    Public WithEvents CheckCPsize As System.Windows.Forms.CheckBox
    Public WithEvents CheckCPFTA As System.Windows.Forms.CheckBox
    Public WithEvents CheckCPFTT As System.Windows.Forms.CheckBox
    Public WithEvents LabelCPFTT As System.Windows.Forms.Label
    Public WithEvents LabelCPFTA As System.Windows.Forms.Label
    Public WithEvents LabelCPPressure As System.Windows.Forms.Label
    Public WithEvents LabelCPSize As System.Windows.Forms.Label
    Public WithEvents CheckConnType As System.Windows.Forms.CheckBox
    Public WithEvents ComboConnType As System.Windows.Forms.ComboBox
End Class
