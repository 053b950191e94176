<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInsertCavity
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
    Public WithEvents LabelNet As System.Windows.Forms.Label
    Public WithEvents grpNet As System.Windows.Forms.GroupBox
    Public WithEvents chkISConstruction As System.Windows.Forms.CheckBox
    Public WithEvents chkMutipleCavity As System.Windows.Forms.CheckBox
    Public WithEvents Command1 As System.Windows.Forms.Button
    Public WithEvents lstLibraryName As System.Windows.Forms.ListBox
    Public WithEvents txtComponentID As System.Windows.Forms.TextBox
	Public WithEvents lstCavityName As System.Windows.Forms.ListBox
    Public WithEvents cmdBrowse As System.Windows.Forms.Button
	Public WithEvents cmdApply As System.Windows.Forms.Button
    Public WithEvents txtLibraryPath As System.Windows.Forms.TextBox
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents optInches As System.Windows.Forms.RadioButton
    Public WithEvents optMM As System.Windows.Forms.RadioButton
	Public WithEvents frmUnits As System.Windows.Forms.GroupBox
	Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label3 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpNet = New System.Windows.Forms.GroupBox
        Me._txtNetName_7 = New System.Windows.Forms.TextBox
        Me._txtNetName_6 = New System.Windows.Forms.TextBox
        Me._txtNetName_5 = New System.Windows.Forms.TextBox
        Me._txtNetName_4 = New System.Windows.Forms.TextBox
        Me._txtNetName_3 = New System.Windows.Forms.TextBox
        Me._txtNetName_2 = New System.Windows.Forms.TextBox
        Me._txtNetName_1 = New System.Windows.Forms.TextBox
        Me._txtNetName_0 = New System.Windows.Forms.TextBox
        Me._lblPort_7 = New System.Windows.Forms.Label
        Me._lblPort_6 = New System.Windows.Forms.Label
        Me._lblPort_5 = New System.Windows.Forms.Label
        Me._lblPort_4 = New System.Windows.Forms.Label
        Me._lblPort_3 = New System.Windows.Forms.Label
        Me._lblPort_2 = New System.Windows.Forms.Label
        Me._lblPort_1 = New System.Windows.Forms.Label
        Me._lblPort_0 = New System.Windows.Forms.Label
        Me.LabelNet = New System.Windows.Forms.Label
        Me.chkISConstruction = New System.Windows.Forms.CheckBox
        Me.chkMutipleCavity = New System.Windows.Forms.CheckBox
        Me.Command1 = New System.Windows.Forms.Button
        Me.lstLibraryName = New System.Windows.Forms.ListBox
        Me.txtComponentID = New System.Windows.Forms.TextBox
        Me.lstCavityName = New System.Windows.Forms.ListBox
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.cmdApply = New System.Windows.Forms.Button
        Me.txtLibraryPath = New System.Windows.Forms.TextBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.frmUnits = New System.Windows.Forms.GroupBox
        Me.optInches = New System.Windows.Forms.RadioButton
        Me.optMM = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.FolderDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.grpNet.SuspendLayout()
        Me.frmUnits.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpNet
        '
        Me.grpNet.BackColor = System.Drawing.SystemColors.Control
        Me.grpNet.Controls.Add(Me._txtNetName_7)
        Me.grpNet.Controls.Add(Me._txtNetName_6)
        Me.grpNet.Controls.Add(Me._txtNetName_5)
        Me.grpNet.Controls.Add(Me._txtNetName_4)
        Me.grpNet.Controls.Add(Me._txtNetName_3)
        Me.grpNet.Controls.Add(Me._txtNetName_2)
        Me.grpNet.Controls.Add(Me._txtNetName_1)
        Me.grpNet.Controls.Add(Me._txtNetName_0)
        Me.grpNet.Controls.Add(Me._lblPort_7)
        Me.grpNet.Controls.Add(Me._lblPort_6)
        Me.grpNet.Controls.Add(Me._lblPort_5)
        Me.grpNet.Controls.Add(Me._lblPort_4)
        Me.grpNet.Controls.Add(Me._lblPort_3)
        Me.grpNet.Controls.Add(Me._lblPort_2)
        Me.grpNet.Controls.Add(Me._lblPort_1)
        Me.grpNet.Controls.Add(Me._lblPort_0)
        Me.grpNet.Controls.Add(Me.LabelNet)
        Me.grpNet.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpNet.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpNet.Location = New System.Drawing.Point(360, 51)
        Me.grpNet.Name = "grpNet"
        Me.grpNet.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.grpNet.Size = New System.Drawing.Size(129, 228)
        Me.grpNet.TabIndex = 6
        Me.grpNet.TabStop = False
        '
        '_txtNetName_7
        '
        Me._txtNetName_7.AcceptsReturn = True
        Me._txtNetName_7.BackColor = System.Drawing.SystemColors.Control
        Me._txtNetName_7.Enabled = False
        Me._txtNetName_7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtNetName_7.Location = New System.Drawing.Point(56, 179)
        Me._txtNetName_7.MaxLength = 0
        Me._txtNetName_7.Name = "_txtNetName_7"
        Me._txtNetName_7.Size = New System.Drawing.Size(60, 20)
        Me._txtNetName_7.TabIndex = 7
        Me._txtNetName_7.Text = "Port 1"
        '
        '_txtNetName_6
        '
        Me._txtNetName_6.AcceptsReturn = True
        Me._txtNetName_6.BackColor = System.Drawing.SystemColors.Control
        Me._txtNetName_6.Enabled = False
        Me._txtNetName_6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtNetName_6.Location = New System.Drawing.Point(56, 158)
        Me._txtNetName_6.MaxLength = 0
        Me._txtNetName_6.Name = "_txtNetName_6"
        Me._txtNetName_6.Size = New System.Drawing.Size(60, 20)
        Me._txtNetName_6.TabIndex = 6
        Me._txtNetName_6.Text = "Port 1"
        '
        '_txtNetName_5
        '
        Me._txtNetName_5.AcceptsReturn = True
        Me._txtNetName_5.BackColor = System.Drawing.SystemColors.Control
        Me._txtNetName_5.Enabled = False
        Me._txtNetName_5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtNetName_5.Location = New System.Drawing.Point(56, 137)
        Me._txtNetName_5.MaxLength = 0
        Me._txtNetName_5.Name = "_txtNetName_5"
        Me._txtNetName_5.Size = New System.Drawing.Size(60, 20)
        Me._txtNetName_5.TabIndex = 5
        Me._txtNetName_5.Text = "Port 1"
        '
        '_txtNetName_4
        '
        Me._txtNetName_4.AcceptsReturn = True
        Me._txtNetName_4.BackColor = System.Drawing.SystemColors.Control
        Me._txtNetName_4.Enabled = False
        Me._txtNetName_4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtNetName_4.Location = New System.Drawing.Point(56, 115)
        Me._txtNetName_4.MaxLength = 0
        Me._txtNetName_4.Name = "_txtNetName_4"
        Me._txtNetName_4.Size = New System.Drawing.Size(60, 20)
        Me._txtNetName_4.TabIndex = 4
        Me._txtNetName_4.Text = "Port 1"
        '
        '_txtNetName_3
        '
        Me._txtNetName_3.AcceptsReturn = True
        Me._txtNetName_3.BackColor = System.Drawing.SystemColors.Control
        Me._txtNetName_3.Enabled = False
        Me._txtNetName_3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtNetName_3.Location = New System.Drawing.Point(56, 94)
        Me._txtNetName_3.MaxLength = 0
        Me._txtNetName_3.Name = "_txtNetName_3"
        Me._txtNetName_3.Size = New System.Drawing.Size(60, 20)
        Me._txtNetName_3.TabIndex = 3
        Me._txtNetName_3.Text = "Port 1"
        '
        '_txtNetName_2
        '
        Me._txtNetName_2.AcceptsReturn = True
        Me._txtNetName_2.BackColor = System.Drawing.SystemColors.Control
        Me._txtNetName_2.Enabled = False
        Me._txtNetName_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtNetName_2.Location = New System.Drawing.Point(56, 73)
        Me._txtNetName_2.MaxLength = 0
        Me._txtNetName_2.Name = "_txtNetName_2"
        Me._txtNetName_2.Size = New System.Drawing.Size(60, 20)
        Me._txtNetName_2.TabIndex = 2
        Me._txtNetName_2.Text = "Port 1"
        '
        '_txtNetName_1
        '
        Me._txtNetName_1.AcceptsReturn = True
        Me._txtNetName_1.BackColor = System.Drawing.SystemColors.Control
        Me._txtNetName_1.Enabled = False
        Me._txtNetName_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtNetName_1.Location = New System.Drawing.Point(56, 51)
        Me._txtNetName_1.MaxLength = 0
        Me._txtNetName_1.Name = "_txtNetName_1"
        Me._txtNetName_1.Size = New System.Drawing.Size(60, 20)
        Me._txtNetName_1.TabIndex = 1
        Me._txtNetName_1.Text = "Port 1"
        '
        '_txtNetName_0
        '
        Me._txtNetName_0.AcceptsReturn = True
        Me._txtNetName_0.BackColor = System.Drawing.SystemColors.Control
        Me._txtNetName_0.Enabled = False
        Me._txtNetName_0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtNetName_0.Location = New System.Drawing.Point(56, 30)
        Me._txtNetName_0.MaxLength = 0
        Me._txtNetName_0.Name = "_txtNetName_0"
        Me._txtNetName_0.Size = New System.Drawing.Size(60, 20)
        Me._txtNetName_0.TabIndex = 0
        Me._txtNetName_0.Text = "Port 1"
        '
        '_lblPort_7
        '
        Me._lblPort_7.AutoSize = True
        Me._lblPort_7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._lblPort_7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblPort_7.Location = New System.Drawing.Point(6, 182)
        Me._lblPort_7.Name = "_lblPort_7"
        Me._lblPort_7.Size = New System.Drawing.Size(35, 13)
        Me._lblPort_7.TabIndex = 16
        Me._lblPort_7.Text = "Port 8"
        Me._lblPort_7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_lblPort_6
        '
        Me._lblPort_6.AutoSize = True
        Me._lblPort_6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._lblPort_6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblPort_6.Location = New System.Drawing.Point(6, 161)
        Me._lblPort_6.Name = "_lblPort_6"
        Me._lblPort_6.Size = New System.Drawing.Size(35, 13)
        Me._lblPort_6.TabIndex = 15
        Me._lblPort_6.Text = "Port 7"
        Me._lblPort_6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_lblPort_5
        '
        Me._lblPort_5.AutoSize = True
        Me._lblPort_5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._lblPort_5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblPort_5.Location = New System.Drawing.Point(6, 140)
        Me._lblPort_5.Name = "_lblPort_5"
        Me._lblPort_5.Size = New System.Drawing.Size(35, 13)
        Me._lblPort_5.TabIndex = 14
        Me._lblPort_5.Text = "Port 6"
        Me._lblPort_5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_lblPort_4
        '
        Me._lblPort_4.AutoSize = True
        Me._lblPort_4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._lblPort_4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblPort_4.Location = New System.Drawing.Point(6, 118)
        Me._lblPort_4.Name = "_lblPort_4"
        Me._lblPort_4.Size = New System.Drawing.Size(35, 13)
        Me._lblPort_4.TabIndex = 13
        Me._lblPort_4.Text = "Port 5"
        Me._lblPort_4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_lblPort_3
        '
        Me._lblPort_3.AutoSize = True
        Me._lblPort_3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._lblPort_3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblPort_3.Location = New System.Drawing.Point(6, 97)
        Me._lblPort_3.Name = "_lblPort_3"
        Me._lblPort_3.Size = New System.Drawing.Size(35, 13)
        Me._lblPort_3.TabIndex = 12
        Me._lblPort_3.Text = "Port 4"
        Me._lblPort_3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_lblPort_2
        '
        Me._lblPort_2.AutoSize = True
        Me._lblPort_2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._lblPort_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblPort_2.Location = New System.Drawing.Point(6, 75)
        Me._lblPort_2.Name = "_lblPort_2"
        Me._lblPort_2.Size = New System.Drawing.Size(35, 13)
        Me._lblPort_2.TabIndex = 11
        Me._lblPort_2.Text = "Port 3"
        Me._lblPort_2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_lblPort_1
        '
        Me._lblPort_1.AutoSize = True
        Me._lblPort_1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._lblPort_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblPort_1.Location = New System.Drawing.Point(6, 54)
        Me._lblPort_1.Name = "_lblPort_1"
        Me._lblPort_1.Size = New System.Drawing.Size(35, 13)
        Me._lblPort_1.TabIndex = 10
        Me._lblPort_1.Text = "Port 2"
        Me._lblPort_1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_lblPort_0
        '
        Me._lblPort_0.AutoSize = True
        Me._lblPort_0.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._lblPort_0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblPort_0.Location = New System.Drawing.Point(6, 33)
        Me._lblPort_0.Name = "_lblPort_0"
        Me._lblPort_0.Size = New System.Drawing.Size(35, 13)
        Me._lblPort_0.TabIndex = 9
        Me._lblPort_0.Text = "Port 1"
        Me._lblPort_0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelNet
        '
        Me.LabelNet.AutoSize = True
        Me.LabelNet.BackColor = System.Drawing.SystemColors.Control
        Me.LabelNet.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelNet.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LabelNet.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelNet.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelNet.Location = New System.Drawing.Point(53, 15)
        Me.LabelNet.Name = "LabelNet"
        Me.LabelNet.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelNet.Size = New System.Drawing.Size(55, 13)
        Me.LabelNet.TabIndex = 8
        Me.LabelNet.Text = "Net Name"
        Me.LabelNet.Visible = False
        '
        'chkISConstruction
        '
        Me.chkISConstruction.AutoSize = True
        Me.chkISConstruction.BackColor = System.Drawing.SystemColors.Control
        Me.chkISConstruction.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkISConstruction.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkISConstruction.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkISConstruction.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkISConstruction.Location = New System.Drawing.Point(360, 298)
        Me.chkISConstruction.Name = "chkISConstruction"
        Me.chkISConstruction.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkISConstruction.Size = New System.Drawing.Size(113, 18)
        Me.chkISConstruction.TabIndex = 5
        Me.chkISConstruction.Text = "Construction Port"
        Me.chkISConstruction.UseVisualStyleBackColor = False
        '
        'chkMutipleCavity
        '
        Me.chkMutipleCavity.AutoSize = True
        Me.chkMutipleCavity.BackColor = System.Drawing.SystemColors.Control
        Me.chkMutipleCavity.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkMutipleCavity.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkMutipleCavity.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMutipleCavity.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkMutipleCavity.Location = New System.Drawing.Point(11, 298)
        Me.chkMutipleCavity.Name = "chkMutipleCavity"
        Me.chkMutipleCavity.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkMutipleCavity.Size = New System.Drawing.Size(137, 18)
        Me.chkMutipleCavity.TabIndex = 10
        Me.chkMutipleCavity.Text = "Insert Multiple Cavities"
        Me.chkMutipleCavity.UseVisualStyleBackColor = False
        '
        'Command1
        '
        Me.Command1.BackColor = System.Drawing.SystemColors.Control
        Me.Command1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Command1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command1.Location = New System.Drawing.Point(299, 329)
        Me.Command1.Name = "Command1"
        Me.Command1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command1.Size = New System.Drawing.Size(57, 23)
        Me.Command1.TabIndex = 15
        Me.Command1.TabStop = False
        Me.Command1.UseVisualStyleBackColor = True
        Me.Command1.Visible = False
        '
        'lstLibraryName
        '
        Me.lstLibraryName.BackColor = System.Drawing.SystemColors.Window
        Me.lstLibraryName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstLibraryName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstLibraryName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstLibraryName.Location = New System.Drawing.Point(11, 60)
        Me.lstLibraryName.Name = "lstLibraryName"
        Me.lstLibraryName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstLibraryName.Size = New System.Drawing.Size(161, 212)
        Me.lstLibraryName.Sorted = True
        Me.lstLibraryName.TabIndex = 2
        Me.lstLibraryName.TabStop = False
        '
        'txtComponentID
        '
        Me.txtComponentID.AcceptsReturn = True
        Me.txtComponentID.BackColor = System.Drawing.SystemColors.Window
        Me.txtComponentID.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtComponentID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtComponentID.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtComponentID.Location = New System.Drawing.Point(261, 296)
        Me.txtComponentID.MaxLength = 0
        Me.txtComponentID.Name = "txtComponentID"
        Me.txtComponentID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtComponentID.Size = New System.Drawing.Size(90, 20)
        Me.txtComponentID.TabIndex = 4
        '
        'lstCavityName
        '
        Me.lstCavityName.BackColor = System.Drawing.SystemColors.Window
        Me.lstCavityName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstCavityName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstCavityName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstCavityName.Location = New System.Drawing.Point(181, 60)
        Me.lstCavityName.Name = "lstCavityName"
        Me.lstCavityName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstCavityName.Size = New System.Drawing.Size(170, 212)
        Me.lstCavityName.Sorted = True
        Me.lstCavityName.TabIndex = 3
        Me.lstCavityName.TabStop = False
        '
        'cmdBrowse
        '
        Me.cmdBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBrowse.Location = New System.Drawing.Point(358, 10)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBrowse.Size = New System.Drawing.Size(63, 22)
        Me.cmdBrowse.TabIndex = 8
        Me.cmdBrowse.Text = "Browse..."
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'cmdApply
        '
        Me.cmdApply.BackColor = System.Drawing.SystemColors.Control
        Me.cmdApply.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdApply.Enabled = False
        Me.cmdApply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdApply.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApply.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdApply.Location = New System.Drawing.Point(426, 10)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdApply.Size = New System.Drawing.Size(63, 22)
        Me.cmdApply.TabIndex = 9
        Me.cmdApply.Text = "Apply"
        Me.cmdApply.UseVisualStyleBackColor = True
        '
        'txtLibraryPath
        '
        Me.txtLibraryPath.AcceptsReturn = True
        Me.txtLibraryPath.BackColor = System.Drawing.SystemColors.Window
        Me.txtLibraryPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLibraryPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLibraryPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLibraryPath.Location = New System.Drawing.Point(79, 12)
        Me.txtLibraryPath.MaxLength = 0
        Me.txtLibraryPath.Name = "txtLibraryPath"
        Me.txtLibraryPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLibraryPath.Size = New System.Drawing.Size(269, 20)
        Me.txtLibraryPath.TabIndex = 7
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(364, 329)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(57, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(429, 329)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(57, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmUnits
        '
        Me.frmUnits.BackColor = System.Drawing.SystemColors.Control
        Me.frmUnits.Controls.Add(Me.optInches)
        Me.frmUnits.Controls.Add(Me.optMM)
        Me.frmUnits.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frmUnits.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmUnits.Location = New System.Drawing.Point(12, 409)
        Me.frmUnits.Name = "frmUnits"
        Me.frmUnits.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmUnits.Size = New System.Drawing.Size(119, 40)
        Me.frmUnits.TabIndex = 21
        Me.frmUnits.TabStop = False
        Me.frmUnits.Text = "Units"
        '
        'optInches
        '
        Me.optInches.BackColor = System.Drawing.SystemColors.Control
        Me.optInches.Checked = True
        Me.optInches.Cursor = System.Windows.Forms.Cursors.Default
        Me.optInches.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optInches.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optInches.Location = New System.Drawing.Point(12, 15)
        Me.optInches.Name = "optInches"
        Me.optInches.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optInches.Size = New System.Drawing.Size(57, 22)
        Me.optInches.TabIndex = 19
        Me.optInches.TabStop = True
        Me.optInches.Text = "Inches"
        Me.optInches.UseVisualStyleBackColor = False
        '
        'optMM
        '
        Me.optMM.BackColor = System.Drawing.SystemColors.Control
        Me.optMM.Cursor = System.Windows.Forms.Cursors.Default
        Me.optMM.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optMM.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optMM.Location = New System.Drawing.Point(74, 15)
        Me.optMM.Name = "optMM"
        Me.optMM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optMM.Size = New System.Drawing.Size(41, 22)
        Me.optMM.TabIndex = 20
        Me.optMM.TabStop = True
        Me.optMM.Text = "MM"
        Me.optMM.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(11, 44)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(69, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Library Name"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(178, 300)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(75, 13)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Component ID"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(180, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(113, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Footprint/Cavity Name"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(11, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(63, 13)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Library Path"
        '
        'FolderDialog1
        '
        Me.FolderDialog1.Description = "Select the path to the folder containing MDTools library."
        Me.FolderDialog1.ShowNewFolderButton = False
        '
        'frmInsertCavity
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(497, 360)
        Me.Controls.Add(Me.grpNet)
        Me.Controls.Add(Me.chkISConstruction)
        Me.Controls.Add(Me.chkMutipleCavity)
        Me.Controls.Add(Me.Command1)
        Me.Controls.Add(Me.lstLibraryName)
        Me.Controls.Add(Me.txtComponentID)
        Me.Controls.Add(Me.lstCavityName)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.txtLibraryPath)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.frmUnits)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInsertCavity"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Insert Cavity"
        Me.grpNet.ResumeLayout(False)
        Me.grpNet.PerformLayout()
        Me.frmUnits.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
	Friend WithEvents _lblPort_0 As System.Windows.Forms.Label
	Friend WithEvents _lblPort_1 As System.Windows.Forms.Label
	Friend WithEvents _lblPort_3 As System.Windows.Forms.Label
	Friend WithEvents _lblPort_2 As System.Windows.Forms.Label
	Friend WithEvents _lblPort_7 As System.Windows.Forms.Label
	Friend WithEvents _lblPort_6 As System.Windows.Forms.Label
	Friend WithEvents _lblPort_5 As System.Windows.Forms.Label
	Friend WithEvents _lblPort_4 As System.Windows.Forms.Label
    Friend WithEvents _txtNetName_0 As System.Windows.Forms.TextBox
    Friend WithEvents _txtNetName_1 As System.Windows.Forms.TextBox
    Friend WithEvents _txtNetName_7 As System.Windows.Forms.TextBox
    Friend WithEvents _txtNetName_6 As System.Windows.Forms.TextBox
    Friend WithEvents _txtNetName_5 As System.Windows.Forms.TextBox
    Friend WithEvents _txtNetName_4 As System.Windows.Forms.TextBox
    Friend WithEvents _txtNetName_3 As System.Windows.Forms.TextBox
    Friend WithEvents _txtNetName_2 As System.Windows.Forms.TextBox
    Friend WithEvents FolderDialog1 As System.Windows.Forms.FolderBrowserDialog
#End Region
End Class
