<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConnectionCtl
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.BtnReset = New System.Windows.Forms.Button()
        Me.ToolTipSettings = New System.Windows.Forms.ToolTip(Me.components)
        Me.TxtReturnLineVelocity = New System.Windows.Forms.TextBox()
        Me.TxtPressureLineVelocity = New System.Windows.Forms.TextBox()
        Me.LblReturnLine = New System.Windows.Forms.Label()
        Me.LblPressureLine = New System.Windows.Forms.Label()
        Me.lblVelocityUnit2 = New System.Windows.Forms.Label()
        Me.lblVelocityUnit1 = New System.Windows.Forms.Label()
        Me.ConnLineVelocity = New HyDrawControls.GroupLine()
        Me.Lbldotsizeunit = New System.Windows.Forms.Label()
        Me.Lbljumperunit = New System.Windows.Forms.Label()
        Me.TxtDotSize = New System.Windows.Forms.TextBox()
        Me.TxtJumperSize = New System.Windows.Forms.TextBox()
        Me.ChkNoJumper = New System.Windows.Forms.CheckBox()
        Me.GroupLine16 = New HyDrawControls.GroupLine()
        Me.GroupLine15 = New HyDrawControls.GroupLine()
        Me.LblJumperSize = New System.Windows.Forms.Label()
        Me.LblDotSize = New System.Windows.Forms.Label()
        Me.ImageConn = New System.Windows.Forms.PictureBox()
        Me.ImageLjump = New System.Windows.Forms.PictureBox()
        Me.ImageNjump = New System.Windows.Forms.PictureBox()
        Me.PanelConnection = New System.Windows.Forms.Panel()
        Me.DGVConnections = New System.Windows.Forms.DataGridView()
        Me.Type = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ConnectionLayer = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ConnectionLineWeight = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.GroupLine13 = New HyDrawControls.GroupLine()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.chkCircuitType = New System.Windows.Forms.CheckBox()
        Me.chkGridSquare = New System.Windows.Forms.CheckBox()
        Me.chkAutoInsert = New System.Windows.Forms.CheckBox()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionScale = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.InternalName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.ImageConn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageLjump, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageNjump, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelConnection.SuspendLayout()
        CType(Me.DGVConnections, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnReset
        '
        Me.BtnReset.AccessibleName = "BtnReset"
        Me.BtnReset.Location = New System.Drawing.Point(432, 308)
        Me.BtnReset.Name = "BtnReset"
        Me.BtnReset.Size = New System.Drawing.Size(187, 25)
        Me.BtnReset.TabIndex = 163
        Me.BtnReset.Text = "Reset Connection Properties"
        Me.BtnReset.UseVisualStyleBackColor = True
        '
        'TxtReturnLineVelocity
        '
        Me.TxtReturnLineVelocity.AccessibleName = "TxtReturnLineVelocity"
        Me.TxtReturnLineVelocity.Location = New System.Drawing.Point(13, 411)
        Me.TxtReturnLineVelocity.Name = "TxtReturnLineVelocity"
        Me.TxtReturnLineVelocity.Size = New System.Drawing.Size(57, 20)
        Me.TxtReturnLineVelocity.TabIndex = 240
        '
        'TxtPressureLineVelocity
        '
        Me.TxtPressureLineVelocity.AccessibleName = "TxtPressureLineVelocity"
        Me.TxtPressureLineVelocity.Location = New System.Drawing.Point(13, 368)
        Me.TxtPressureLineVelocity.Name = "TxtPressureLineVelocity"
        Me.TxtPressureLineVelocity.Size = New System.Drawing.Size(57, 20)
        Me.TxtPressureLineVelocity.TabIndex = 241
        '
        'LblReturnLine
        '
        Me.LblReturnLine.AccessibleName = "LblReturnLine"
        Me.LblReturnLine.AutoSize = True
        Me.LblReturnLine.Location = New System.Drawing.Point(8, 394)
        Me.LblReturnLine.Name = "LblReturnLine"
        Me.LblReturnLine.Size = New System.Drawing.Size(62, 13)
        Me.LblReturnLine.TabIndex = 239
        Me.LblReturnLine.Text = "Return Line"
        '
        'LblPressureLine
        '
        Me.LblPressureLine.AccessibleName = "LblPressureLine"
        Me.LblPressureLine.AutoSize = True
        Me.LblPressureLine.Location = New System.Drawing.Point(9, 352)
        Me.LblPressureLine.Name = "LblPressureLine"
        Me.LblPressureLine.Size = New System.Drawing.Size(71, 13)
        Me.LblPressureLine.TabIndex = 238
        Me.LblPressureLine.Text = "Pressure Line"
        '
        'lblVelocityUnit2
        '
        Me.lblVelocityUnit2.AccessibleName = "lblVelocityUnit2"
        Me.lblVelocityUnit2.AutoSize = True
        Me.lblVelocityUnit2.BackColor = System.Drawing.Color.Transparent
        Me.lblVelocityUnit2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVelocityUnit2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVelocityUnit2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVelocityUnit2.Location = New System.Drawing.Point(83, 414)
        Me.lblVelocityUnit2.Name = "lblVelocityUnit2"
        Me.lblVelocityUnit2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVelocityUnit2.Size = New System.Drawing.Size(23, 13)
        Me.lblVelocityUnit2.TabIndex = 236
        Me.lblVelocityUnit2.Text = "ft/s"
        '
        'lblVelocityUnit1
        '
        Me.lblVelocityUnit1.AccessibleName = "lblVelocityUnit1"
        Me.lblVelocityUnit1.AutoSize = True
        Me.lblVelocityUnit1.BackColor = System.Drawing.Color.Transparent
        Me.lblVelocityUnit1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVelocityUnit1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVelocityUnit1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVelocityUnit1.Location = New System.Drawing.Point(83, 371)
        Me.lblVelocityUnit1.Name = "lblVelocityUnit1"
        Me.lblVelocityUnit1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVelocityUnit1.Size = New System.Drawing.Size(23, 13)
        Me.lblVelocityUnit1.TabIndex = 237
        Me.lblVelocityUnit1.Text = "ft/s"
        '
        'ConnLineVelocity
        '
        Me.ConnLineVelocity.AccessibleName = "ConnLineVelocity"
        Me.ConnLineVelocity.Caption = "Recommended velocity"
        Me.ConnLineVelocity.LineColor = System.Drawing.Color.DarkGray
        Me.ConnLineVelocity.Location = New System.Drawing.Point(0, 333)
        Me.ConnLineVelocity.Margin = New System.Windows.Forms.Padding(0)
        Me.ConnLineVelocity.Name = "ConnLineVelocity"
        Me.ConnLineVelocity.Size = New System.Drawing.Size(149, 17)
        Me.ConnLineVelocity.TabIndex = 235
        Me.ConnLineVelocity.TabStop = False
        Me.ConnLineVelocity.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'Lbldotsizeunit
        '
        Me.Lbldotsizeunit.AccessibleName = "Lbldotsizeunit"
        Me.Lbldotsizeunit.AutoSize = True
        Me.Lbldotsizeunit.BackColor = System.Drawing.Color.Transparent
        Me.Lbldotsizeunit.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lbldotsizeunit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbldotsizeunit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Lbldotsizeunit.Location = New System.Drawing.Point(390, 414)
        Me.Lbldotsizeunit.Name = "Lbldotsizeunit"
        Me.Lbldotsizeunit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lbldotsizeunit.Size = New System.Drawing.Size(27, 13)
        Me.Lbldotsizeunit.TabIndex = 234
        Me.Lbldotsizeunit.Text = "inch"
        '
        'Lbljumperunit
        '
        Me.Lbljumperunit.AccessibleName = "Lbljumperunit"
        Me.Lbljumperunit.AutoSize = True
        Me.Lbljumperunit.BackColor = System.Drawing.Color.Transparent
        Me.Lbljumperunit.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lbljumperunit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbljumperunit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Lbljumperunit.Location = New System.Drawing.Point(234, 414)
        Me.Lbljumperunit.Name = "Lbljumperunit"
        Me.Lbljumperunit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lbljumperunit.Size = New System.Drawing.Size(27, 13)
        Me.Lbljumperunit.TabIndex = 233
        Me.Lbljumperunit.Text = "inch"
        '
        'TxtDotSize
        '
        Me.TxtDotSize.AccessibleName = "TxtDotSize"
        Me.TxtDotSize.Location = New System.Drawing.Point(329, 411)
        Me.TxtDotSize.Name = "TxtDotSize"
        Me.TxtDotSize.Size = New System.Drawing.Size(57, 20)
        Me.TxtDotSize.TabIndex = 227
        '
        'TxtJumperSize
        '
        Me.TxtJumperSize.AccessibleName = "TxtJumperSize"
        Me.TxtJumperSize.Location = New System.Drawing.Point(167, 411)
        Me.TxtJumperSize.Name = "TxtJumperSize"
        Me.TxtJumperSize.Size = New System.Drawing.Size(57, 20)
        Me.TxtJumperSize.TabIndex = 226
        '
        'ChkNoJumper
        '
        Me.ChkNoJumper.AccessibleName = "ChkNoJumper"
        Me.ChkNoJumper.AutoSize = True
        Me.ChkNoJumper.Location = New System.Drawing.Point(168, 370)
        Me.ChkNoJumper.Name = "ChkNoJumper"
        Me.ChkNoJumper.Size = New System.Drawing.Size(52, 17)
        Me.ChkNoJumper.TabIndex = 225
        Me.ChkNoJumper.Text = "None"
        Me.ChkNoJumper.UseVisualStyleBackColor = True
        '
        'GroupLine16
        '
        Me.GroupLine16.AccessibleName = "GroupLine16"
        Me.GroupLine16.Caption = "Dot"
        Me.GroupLine16.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine16.Location = New System.Drawing.Point(319, 333)
        Me.GroupLine16.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine16.Name = "GroupLine16"
        Me.GroupLine16.Size = New System.Drawing.Size(98, 19)
        Me.GroupLine16.TabIndex = 231
        Me.GroupLine16.TabStop = False
        Me.GroupLine16.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'GroupLine15
        '
        Me.GroupLine15.AccessibleName = "GroupLine15"
        Me.GroupLine15.Caption = "Jumper"
        Me.GroupLine15.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine15.Location = New System.Drawing.Point(167, 333)
        Me.GroupLine15.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine15.Name = "GroupLine15"
        Me.GroupLine15.Size = New System.Drawing.Size(139, 19)
        Me.GroupLine15.TabIndex = 230
        Me.GroupLine15.TabStop = False
        Me.GroupLine15.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'LblJumperSize
        '
        Me.LblJumperSize.AccessibleName = "LblJumperSize"
        Me.LblJumperSize.AutoSize = True
        Me.LblJumperSize.Location = New System.Drawing.Point(166, 394)
        Me.LblJumperSize.Name = "LblJumperSize"
        Me.LblJumperSize.Size = New System.Drawing.Size(62, 13)
        Me.LblJumperSize.TabIndex = 223
        Me.LblJumperSize.Text = "Jumper size"
        '
        'LblDotSize
        '
        Me.LblDotSize.AccessibleName = "LblDotSize"
        Me.LblDotSize.AutoSize = True
        Me.LblDotSize.Location = New System.Drawing.Point(326, 394)
        Me.LblDotSize.Name = "LblDotSize"
        Me.LblDotSize.Size = New System.Drawing.Size(45, 13)
        Me.LblDotSize.TabIndex = 224
        Me.LblDotSize.Text = "Dot size"
        '
        'ImageConn
        '
        Me.ImageConn.AccessibleName = "ImageConn"
        Me.ImageConn.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImageConn.ErrorImage = My.Resources.Resources.LineJump
        Me.ImageConn.Image = My.Resources.Resources.ConnectionDot
        Me.ImageConn.Location = New System.Drawing.Point(329, 359)
        Me.ImageConn.Name = "ImageConn"
        Me.ImageConn.Size = New System.Drawing.Size(51, 28)
        Me.ImageConn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.ImageConn.TabIndex = 228
        Me.ImageConn.TabStop = False
        '
        'ImageLjump
        '
        Me.ImageLjump.AccessibleName = "ImageLjump"
        Me.ImageLjump.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImageLjump.Image = My.Resources.Resources.LineJump
        Me.ImageLjump.Location = New System.Drawing.Point(227, 359)
        Me.ImageLjump.Name = "ImageLjump"
        Me.ImageLjump.Size = New System.Drawing.Size(51, 28)
        Me.ImageLjump.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.ImageLjump.TabIndex = 229
        Me.ImageLjump.TabStop = False
        '
        'ImageNjump
        '
        Me.ImageNjump.AccessibleName = "ImageNjump"
        Me.ImageNjump.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImageNjump.Image = My.Resources.Resources.NoLineJump
        Me.ImageNjump.Location = New System.Drawing.Point(227, 359)
        Me.ImageNjump.Name = "ImageNjump"
        Me.ImageNjump.Size = New System.Drawing.Size(51, 28)
        Me.ImageNjump.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.ImageNjump.TabIndex = 232
        Me.ImageNjump.TabStop = False
        Me.ImageNjump.Visible = False
        '
        'PanelConnection
        '
        Me.PanelConnection.AccessibleName = "PanelConnection"
        Me.PanelConnection.Controls.Add(Me.DGVConnections)
        Me.PanelConnection.Location = New System.Drawing.Point(5, 21)
        Me.PanelConnection.Name = "PanelConnection"
        Me.PanelConnection.Size = New System.Drawing.Size(611, 281)
        Me.PanelConnection.TabIndex = 248
        '
        'DGVConnections
        '
        Me.DGVConnections.AccessibleName = "DGVConnections"
        Me.DGVConnections.AllowUserToAddRows = False
        Me.DGVConnections.AllowUserToDeleteRows = False
        Me.DGVConnections.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.Beige
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.Black
        Me.DGVConnections.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DGVConnections.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGVConnections.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.DGVConnections.ColumnHeadersHeight = 30
        Me.DGVConnections.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DGVConnections.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ConnectionName, Me.Type, Me.ConnectionScale, Me.ConnectionLayer, Me.ConnectionLineWeight, Me.InternalName})
        Me.DGVConnections.Cursor = System.Windows.Forms.Cursors.Default
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGVConnections.DefaultCellStyle = DataGridViewCellStyle3
        Me.DGVConnections.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGVConnections.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DGVConnections.Location = New System.Drawing.Point(0, 0)
        Me.DGVConnections.MultiSelect = False
        Me.DGVConnections.Name = "DGVConnections"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGVConnections.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DGVConnections.RowHeadersVisible = False
        Me.DGVConnections.RowHeadersWidth = 20
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.Color.Black
        Me.DGVConnections.RowsDefaultCellStyle = DataGridViewCellStyle5
        Me.DGVConnections.RowTemplate.DefaultCellStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DGVConnections.RowTemplate.DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
        Me.DGVConnections.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVConnections.ShowCellErrors = False
        Me.DGVConnections.ShowRowErrors = False
        Me.DGVConnections.Size = New System.Drawing.Size(611, 281)
        Me.DGVConnections.TabIndex = 246
        Me.DGVConnections.TabStop = False
        '
        'Type
        '
        Me.Type.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Type.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Type.HeaderText = "Type"
        Me.Type.Items.AddRange(New Object() {"Pressure", "Tank", "Pilot", "Drain", "Suction"})
        Me.Type.MinimumWidth = 80
        Me.Type.Name = "Type"
        Me.Type.Width = 80
        '
        'ConnectionLayer
        '
        Me.ConnectionLayer.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ConnectionLayer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ConnectionLayer.HeaderText = "Layer"
        Me.ConnectionLayer.MinimumWidth = 90
        Me.ConnectionLayer.Name = "ConnectionLayer"
        '
        'ConnectionLineWeight
        '
        Me.ConnectionLineWeight.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ConnectionLineWeight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ConnectionLineWeight.HeaderText = "Weight"
        Me.ConnectionLineWeight.MaxDropDownItems = 100
        Me.ConnectionLineWeight.MinimumWidth = 70
        Me.ConnectionLineWeight.Name = "ConnectionLineWeight"
        Me.ConnectionLineWeight.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'GroupLine13
        '
        Me.GroupLine13.AccessibleName = "GroupLine13"
        Me.GroupLine13.Caption = "Connection properties"
        Me.GroupLine13.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine13.Location = New System.Drawing.Point(5, 0)
        Me.GroupLine13.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine13.Name = "GroupLine13"
        Me.GroupLine13.Size = New System.Drawing.Size(600, 18)
        Me.GroupLine13.TabIndex = 249
        Me.GroupLine13.TabStop = False
        Me.GroupLine13.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "GroupLine1"
        Me.GroupLine1.Caption = "Jumping reference"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(432, 333)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(184, 19)
        Me.GroupLine1.TabIndex = 231
        Me.GroupLine1.TabStop = False
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'chkCircuitType
        '
        Me.chkCircuitType.AccessibleName = "chkCircuitType"
        Me.chkCircuitType.AutoSize = True
        Me.chkCircuitType.Checked = True
        Me.chkCircuitType.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCircuitType.Location = New System.Drawing.Point(444, 359)
        Me.chkCircuitType.Name = "chkCircuitType"
        Me.chkCircuitType.Size = New System.Drawing.Size(99, 17)
        Me.chkCircuitType.TabIndex = 225
        Me.chkCircuitType.Text = "Use circuit type"
        Me.chkCircuitType.UseVisualStyleBackColor = True
        '
        'chkGridSquare
        '
        Me.chkGridSquare.AccessibleName = "chkGridSquare"
        Me.chkGridSquare.AutoSize = True
        Me.chkGridSquare.Checked = True
        Me.chkGridSquare.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkGridSquare.Location = New System.Drawing.Point(444, 384)
        Me.chkGridSquare.Name = "chkGridSquare"
        Me.chkGridSquare.Size = New System.Drawing.Size(100, 17)
        Me.chkGridSquare.TabIndex = 225
        Me.chkGridSquare.Text = "Use grid square"
        Me.chkGridSquare.UseVisualStyleBackColor = True
        '
        'chkAutoInsert
        '
        Me.chkAutoInsert.AccessibleName = "chkAutoInsert"
        Me.chkAutoInsert.AutoSize = True
        Me.chkAutoInsert.Location = New System.Drawing.Point(444, 407)
        Me.chkAutoInsert.Name = "chkAutoInsert"
        Me.chkAutoInsert.Size = New System.Drawing.Size(97, 17)
        Me.chkAutoInsert.TabIndex = 225
        Me.chkAutoInsert.Text = "Use auto insert"
        Me.chkAutoInsert.UseVisualStyleBackColor = True
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        Me.DataGridViewTextBoxColumn1.DefaultCellStyle = DataGridViewCellStyle6
        Me.DataGridViewTextBoxColumn1.FillWeight = 99.49239!
        Me.DataGridViewTextBoxColumn1.HeaderText = "Type"
        Me.DataGridViewTextBoxColumn1.MinimumWidth = 75
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.DataGridViewTextBoxColumn2.FillWeight = 101.5228!
        Me.DataGridViewTextBoxColumn2.HeaderText = "Scale"
        Me.DataGridViewTextBoxColumn2.MinimumWidth = 60
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn2.Width = 40
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn3.HeaderText = "Internal Name"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.Visible = False
        '
        'ConnectionName
        '
        Me.ConnectionName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        Me.ConnectionName.DefaultCellStyle = DataGridViewCellStyle7
        Me.ConnectionName.FillWeight = 99.49239!
        Me.ConnectionName.HeaderText = "Name"
        Me.ConnectionName.MinimumWidth = 80
        Me.ConnectionName.Name = "ConnectionName"
        Me.ConnectionName.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ConnectionName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ConnectionName.Width = 80
        '
        'ConnectionScale
        '
        Me.ConnectionScale.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.ConnectionScale.FillWeight = 101.5228!
        Me.ConnectionScale.HeaderText = "Scale"
        Me.ConnectionScale.MinimumWidth = 38
        Me.ConnectionScale.Name = "ConnectionScale"
        Me.ConnectionScale.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ConnectionScale.Width = 40
        '
        'InternalName
        '
        Me.InternalName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.InternalName.HeaderText = "Internal Name"
        Me.InternalName.Name = "InternalName"
        Me.InternalName.ReadOnly = True
        Me.InternalName.Visible = False
        Me.InternalName.Width = 50
        '
        'ConnectionCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.GroupLine13)
        Me.Controls.Add(Me.PanelConnection)
        Me.Controls.Add(Me.TxtReturnLineVelocity)
        Me.Controls.Add(Me.TxtPressureLineVelocity)
        Me.Controls.Add(Me.LblReturnLine)
        Me.Controls.Add(Me.LblPressureLine)
        Me.Controls.Add(Me.lblVelocityUnit2)
        Me.Controls.Add(Me.lblVelocityUnit1)
        Me.Controls.Add(Me.ConnLineVelocity)
        Me.Controls.Add(Me.Lbldotsizeunit)
        Me.Controls.Add(Me.Lbljumperunit)
        Me.Controls.Add(Me.TxtDotSize)
        Me.Controls.Add(Me.TxtJumperSize)
        Me.Controls.Add(Me.chkAutoInsert)
        Me.Controls.Add(Me.chkGridSquare)
        Me.Controls.Add(Me.chkCircuitType)
        Me.Controls.Add(Me.ChkNoJumper)
        Me.Controls.Add(Me.GroupLine1)
        Me.Controls.Add(Me.GroupLine16)
        Me.Controls.Add(Me.GroupLine15)
        Me.Controls.Add(Me.LblJumperSize)
        Me.Controls.Add(Me.LblDotSize)
        Me.Controls.Add(Me.ImageConn)
        Me.Controls.Add(Me.ImageLjump)
        Me.Controls.Add(Me.ImageNjump)
        Me.Controls.Add(Me.BtnReset)
        Me.Name = "ConnectionCtl"
        Me.Size = New System.Drawing.Size(619, 464)
        CType(Me.ImageConn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageLjump, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageNjump, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelConnection.ResumeLayout(False)
        CType(Me.DGVConnections, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnReset As System.Windows.Forms.Button
    Friend WithEvents ToolTipSettings As System.Windows.Forms.ToolTip
    Friend WithEvents TxtReturnLineVelocity As System.Windows.Forms.TextBox
    Friend WithEvents TxtPressureLineVelocity As System.Windows.Forms.TextBox
    Friend WithEvents LblReturnLine As System.Windows.Forms.Label
    Friend WithEvents LblPressureLine As System.Windows.Forms.Label
    Public WithEvents lblVelocityUnit2 As System.Windows.Forms.Label
    Public WithEvents lblVelocityUnit1 As System.Windows.Forms.Label
    Friend WithEvents ConnLineVelocity As HyDrawControls.GroupLine
    Public WithEvents Lbldotsizeunit As System.Windows.Forms.Label
    Public WithEvents Lbljumperunit As System.Windows.Forms.Label
    Friend WithEvents TxtDotSize As System.Windows.Forms.TextBox
    Friend WithEvents TxtJumperSize As System.Windows.Forms.TextBox
    Friend WithEvents ChkNoJumper As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLine16 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine15 As HyDrawControls.GroupLine
    Friend WithEvents LblJumperSize As System.Windows.Forms.Label
    Friend WithEvents LblDotSize As System.Windows.Forms.Label
    Public WithEvents ImageConn As System.Windows.Forms.PictureBox
    Public WithEvents ImageLjump As System.Windows.Forms.PictureBox
    Public WithEvents ImageNjump As System.Windows.Forms.PictureBox
    Friend WithEvents PanelConnection As System.Windows.Forms.Panel
    Friend WithEvents DGVConnections As System.Windows.Forms.DataGridView
    Friend WithEvents GroupLine13 As HyDrawControls.GroupLine
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents chkCircuitType As System.Windows.Forms.CheckBox
    Friend WithEvents chkGridSquare As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoInsert As System.Windows.Forms.CheckBox
    Friend WithEvents ConnectionName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Type As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ConnectionScale As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionLayer As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ConnectionLineWeight As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents InternalName As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
