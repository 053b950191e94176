<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSlot
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents CmdCancel As System.Windows.Forms.Button
    Public WithEvents chkCavity As System.Windows.Forms.CheckBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents frameShowPorts As System.Windows.Forms.GroupBox
    Public WithEvents CmdOK As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSlot))
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.frameShowPorts = New System.Windows.Forms.GroupBox()
        Me.chkCavity = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CmdOK = New System.Windows.Forms.Button()
        Me.CmdExpend = New System.Windows.Forms.Button()
        Me.GroupBoxMachInfo = New System.Windows.Forms.GroupBox()
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LstBoxSlots = New System.Windows.Forms.ListBox()
        Me.FrRotation = New System.Windows.Forms.GroupBox()
        Me.PictureR90 = New System.Windows.Forms.PictureBox()
        Me.Option0 = New System.Windows.Forms.RadioButton()
        Me.Option90 = New System.Windows.Forms.RadioButton()
        Me.PictureR0 = New System.Windows.Forms.PictureBox()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.TxtSlDia = New System.Windows.Forms.TextBox()
        Me.TxtSlwidth = New System.Windows.Forms.TextBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.TxtSlDepth = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtMachiningID = New System.Windows.Forms.TextBox()
        Me.lblMachiningID = New System.Windows.Forms.Label()
        Me.TextSFName = New System.Windows.Forms.TextBox()
        Me.TextNetName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.frameShowPorts.SuspendLayout()
        Me.GroupBoxMachInfo.SuspendLayout()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.FrRotation.SuspendLayout()
        CType(Me.PictureR90, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureR0, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CmdCancel
        '
        Me.CmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.CmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdCancel.Location = New System.Drawing.Point(233, 304)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.CmdCancel.TabIndex = 10
        Me.CmdCancel.Text = "Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'frameShowPorts
        '
        Me.frameShowPorts.BackColor = System.Drawing.SystemColors.Control
        Me.frameShowPorts.Controls.Add(Me.chkCavity)
        Me.frameShowPorts.Controls.Add(Me.Label2)
        Me.frameShowPorts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frameShowPorts.Location = New System.Drawing.Point(349, 206)
        Me.frameShowPorts.Name = "frameShowPorts"
        Me.frameShowPorts.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frameShowPorts.Size = New System.Drawing.Size(145, 54)
        Me.frameShowPorts.TabIndex = 1
        Me.frameShowPorts.TabStop = False
        Me.frameShowPorts.Text = "Select"
        Me.frameShowPorts.Visible = False
        '
        'chkCavity
        '
        Me.chkCavity.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkCavity.BackColor = System.Drawing.SystemColors.Control
        Me.chkCavity.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkCavity.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCavity.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkCavity.Image = CType(resources.GetObject("chkCavity.Image"), System.Drawing.Image)
        Me.chkCavity.Location = New System.Drawing.Point(9, 18)
        Me.chkCavity.Name = "chkCavity"
        Me.chkCavity.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkCavity.Size = New System.Drawing.Size(25, 25)
        Me.chkCavity.TabIndex = 0
        Me.chkCavity.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.chkCavity.UseVisualStyleBackColor = True
        Me.chkCavity.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(37, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(25, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Slot"
        Me.Label2.Visible = False
        '
        'CmdOK
        '
        Me.CmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.CmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdOK.Location = New System.Drawing.Point(153, 304)
        Me.CmdOK.Name = "CmdOK"
        Me.CmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdOK.Size = New System.Drawing.Size(75, 25)
        Me.CmdOK.TabIndex = 9
        Me.CmdOK.Text = "OK"
        Me.CmdOK.UseVisualStyleBackColor = True
        '
        'CmdExpend
        '
        Me.CmdExpend.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdExpend.Location = New System.Drawing.Point(313, 304)
        Me.CmdExpend.Name = "CmdExpend"
        Me.CmdExpend.Size = New System.Drawing.Size(27, 25)
        Me.CmdExpend.TabIndex = 11
        Me.CmdExpend.Text = ">>"
        Me.CmdExpend.UseVisualStyleBackColor = True
        '
        'GroupBoxMachInfo
        '
        Me.GroupBoxMachInfo.Controls.Add(Me.DataGridView2)
        Me.GroupBoxMachInfo.Controls.Add(Me.DataGridView1)
        Me.GroupBoxMachInfo.Location = New System.Drawing.Point(349, 8)
        Me.GroupBoxMachInfo.Name = "GroupBoxMachInfo"
        Me.GroupBoxMachInfo.Size = New System.Drawing.Size(316, 191)
        Me.GroupBoxMachInfo.TabIndex = 17
        Me.GroupBoxMachInfo.TabStop = False
        Me.GroupBoxMachInfo.Text = "Machining Sequence "
        '
        'DataGridView2
        '
        Me.DataGridView2.AllowUserToAddRows = False
        Me.DataGridView2.AllowUserToDeleteRows = False
        Me.DataGridView2.AllowUserToResizeColumns = False
        Me.DataGridView2.AllowUserToResizeRows = False
        Me.DataGridView2.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DataGridView2.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.DataGridView2.BackgroundColor = System.Drawing.SystemColors.Control
        Me.DataGridView2.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView2.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView2.ColumnHeadersVisible = False
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView2.DefaultCellStyle = DataGridViewCellStyle14
        Me.DataGridView2.Location = New System.Drawing.Point(10, 37)
        Me.DataGridView2.MultiSelect = False
        Me.DataGridView2.Name = "DataGridView2"
        Me.DataGridView2.ReadOnly = True
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView2.RowHeadersDefaultCellStyle = DataGridViewCellStyle15
        Me.DataGridView2.RowHeadersVisible = False
        Me.DataGridView2.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.DataGridView2.Size = New System.Drawing.Size(17, 141)
        Me.DataGridView2.TabIndex = 1
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DataGridView1.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.DataGridView1.BackgroundColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle16.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle16.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle16.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle16.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle16
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.Column4})
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle17.BackColor = System.Drawing.SystemColors.ControlLightLight
        DataGridViewCellStyle17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle17.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle17.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle17.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle17.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle17
        Me.DataGridView1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridView1.EnableHeadersVisualStyles = False
        Me.DataGridView1.Location = New System.Drawing.Point(27, 19)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle18.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle18.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle18.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle18.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle18.SelectionForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle18.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle18
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders
        Me.DataGridView1.RowTemplate.DefaultCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight
        Me.DataGridView1.RowTemplate.DefaultCellStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.DataGridView1.RowTemplate.Height = 45
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DataGridView1.Size = New System.Drawing.Size(278, 160)
        Me.DataGridView1.TabIndex = 0
        '
        'Column1
        '
        Me.Column1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column1.FillWeight = 82.57191!
        Me.Column1.HeaderText = "Operation"
        Me.Column1.Name = "Column1"
        Me.Column1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Column2
        '
        Me.Column2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column2.FillWeight = 82.57191!
        Me.Column2.HeaderText = "Diameter"
        Me.Column2.Name = "Column2"
        Me.Column2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Column3
        '
        Me.Column3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column3.FillWeight = 82.57191!
        Me.Column3.HeaderText = "Depth"
        Me.Column3.Name = "Column3"
        Me.Column3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Column4
        '
        Me.Column4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column4.HeaderText = "Remarks"
        Me.Column4.Name = "Column4"
        Me.Column4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Controls.Add(Me.LstBoxSlots)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(192, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBox1.Size = New System.Drawing.Size(147, 162)
        Me.GroupBox1.TabIndex = 18
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Slots In Library"
        '
        'LstBoxSlots
        '
        Me.LstBoxSlots.FormattingEnabled = True
        Me.LstBoxSlots.ItemHeight = 14
        Me.LstBoxSlots.Items.AddRange(New Object() {"No Slots in Library"})
        Me.LstBoxSlots.Location = New System.Drawing.Point(10, 20)
        Me.LstBoxSlots.Name = "LstBoxSlots"
        Me.LstBoxSlots.Size = New System.Drawing.Size(133, 130)
        Me.LstBoxSlots.TabIndex = 0
        '
        'FrRotation
        '
        Me.FrRotation.BackColor = System.Drawing.SystemColors.Control
        Me.FrRotation.Controls.Add(Me.PictureR90)
        Me.FrRotation.Controls.Add(Me.Option0)
        Me.FrRotation.Controls.Add(Me.Option90)
        Me.FrRotation.Controls.Add(Me.PictureR0)
        Me.FrRotation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrRotation.Location = New System.Drawing.Point(192, 177)
        Me.FrRotation.Name = "FrRotation"
        Me.FrRotation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrRotation.Size = New System.Drawing.Size(147, 115)
        Me.FrRotation.TabIndex = 19
        Me.FrRotation.TabStop = False
        Me.FrRotation.Text = "Orientation"
        '
        'PictureR90
        '
        Me.PictureR90.BackgroundImage = My.Resources.Resources.SlotPictureR90_
        Me.PictureR90.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureR90.Location = New System.Drawing.Point(36, 19)
        Me.PictureR90.Name = "PictureR90"
        Me.PictureR90.Size = New System.Drawing.Size(66, 66)
        Me.PictureR90.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureR90.TabIndex = 11
        Me.PictureR90.TabStop = False
        '
        'Option0
        '
        Me.Option0.AutoSize = True
        Me.Option0.BackColor = System.Drawing.SystemColors.Control
        Me.Option0.Cursor = System.Windows.Forms.Cursors.Default
        Me.Option0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Option0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Option0.Location = New System.Drawing.Point(111, 45)
        Me.Option0.Name = "Option0"
        Me.Option0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Option0.Size = New System.Drawing.Size(14, 13)
        Me.Option0.TabIndex = 1
        Me.Option0.TabStop = True
        Me.Option0.UseVisualStyleBackColor = False
        '
        'Option90
        '
        Me.Option90.AutoSize = True
        Me.Option90.BackColor = System.Drawing.SystemColors.Control
        Me.Option90.Cursor = System.Windows.Forms.Cursors.Default
        Me.Option90.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Option90.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Option90.Location = New System.Drawing.Point(63, 90)
        Me.Option90.Name = "Option90"
        Me.Option90.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Option90.Size = New System.Drawing.Size(14, 13)
        Me.Option90.TabIndex = 0
        Me.Option90.TabStop = True
        Me.Option90.UseVisualStyleBackColor = False
        '
        'PictureR0
        '
        Me.PictureR0.BackColor = System.Drawing.SystemColors.Control
        Me.PictureR0.BackgroundImage = My.Resources.Resources.SlotPictureR0_
        Me.PictureR0.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureR0.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureR0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PictureR0.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PictureR0.Location = New System.Drawing.Point(36, 19)
        Me.PictureR0.Name = "PictureR0"
        Me.PictureR0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PictureR0.Size = New System.Drawing.Size(66, 66)
        Me.PictureR0.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureR0.TabIndex = 10
        Me.PictureR0.TabStop = False
        Me.PictureR0.Visible = False
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.TxtSlDia)
        Me.Frame1.Controls.Add(Me.TxtSlwidth)
        Me.Frame1.Controls.Add(Me.PictureBox2)
        Me.Frame1.Controls.Add(Me.TxtSlDepth)
        Me.Frame1.Controls.Add(Me.Label1)
        Me.Frame1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(10, 8)
        Me.Frame1.Margin = New System.Windows.Forms.Padding(0)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(172, 154)
        Me.Frame1.TabIndex = 20
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Dimensions"
        '
        'TxtSlDia
        '
        Me.TxtSlDia.AcceptsReturn = True
        Me.TxtSlDia.BackColor = System.Drawing.SystemColors.Window
        Me.TxtSlDia.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtSlDia.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtSlDia.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtSlDia.Location = New System.Drawing.Point(115, 59)
        Me.TxtSlDia.MaxLength = 10
        Me.TxtSlDia.Name = "TxtSlDia"
        Me.TxtSlDia.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtSlDia.Size = New System.Drawing.Size(47, 20)
        Me.TxtSlDia.TabIndex = 0
        Me.TxtSlDia.Text = " "
        '
        'TxtSlwidth
        '
        Me.TxtSlwidth.AcceptsReturn = True
        Me.TxtSlwidth.BackColor = System.Drawing.SystemColors.Window
        Me.TxtSlwidth.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtSlwidth.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtSlwidth.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtSlwidth.Location = New System.Drawing.Point(39, 22)
        Me.TxtSlwidth.MaxLength = 10
        Me.TxtSlwidth.Name = "TxtSlwidth"
        Me.TxtSlwidth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtSlwidth.Size = New System.Drawing.Size(47, 20)
        Me.TxtSlwidth.TabIndex = 1
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.slot2
        Me.PictureBox2.Location = New System.Drawing.Point(2, 13)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(164, 102)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.TabIndex = 4
        Me.PictureBox2.TabStop = False
        '
        'TxtSlDepth
        '
        Me.TxtSlDepth.AcceptsReturn = True
        Me.TxtSlDepth.BackColor = System.Drawing.SystemColors.Window
        Me.TxtSlDepth.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtSlDepth.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtSlDepth.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtSlDepth.Location = New System.Drawing.Point(46, 122)
        Me.TxtSlDepth.MaxLength = 0
        Me.TxtSlDepth.Name = "TxtSlDepth"
        Me.TxtSlDepth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtSlDepth.Size = New System.Drawing.Size(45, 20)
        Me.TxtSlDepth.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(7, 125)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(36, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Depth"
        '
        'TxtMachiningID
        '
        Me.TxtMachiningID.AcceptsReturn = True
        Me.TxtMachiningID.BackColor = System.Drawing.SystemColors.Window
        Me.TxtMachiningID.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtMachiningID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMachiningID.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtMachiningID.Location = New System.Drawing.Point(80, 201)
        Me.TxtMachiningID.MaxLength = 0
        Me.TxtMachiningID.Name = "TxtMachiningID"
        Me.TxtMachiningID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtMachiningID.Size = New System.Drawing.Size(65, 20)
        Me.TxtMachiningID.TabIndex = 24
        '
        'lblMachiningID
        '
        Me.lblMachiningID.AutoSize = True
        Me.lblMachiningID.BackColor = System.Drawing.SystemColors.Control
        Me.lblMachiningID.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMachiningID.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblMachiningID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMachiningID.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMachiningID.Location = New System.Drawing.Point(7, 205)
        Me.lblMachiningID.Name = "lblMachiningID"
        Me.lblMachiningID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMachiningID.Size = New System.Drawing.Size(70, 13)
        Me.lblMachiningID.TabIndex = 23
        Me.lblMachiningID.Text = "Machining ID"
        '
        'TextSFName
        '
        Me.TextSFName.AcceptsReturn = True
        Me.TextSFName.BackColor = System.Drawing.SystemColors.Window
        Me.TextSFName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextSFName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextSFName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextSFName.Location = New System.Drawing.Point(80, 171)
        Me.TextSFName.MaxLength = 0
        Me.TextSFName.Name = "TextSFName"
        Me.TextSFName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextSFName.Size = New System.Drawing.Size(65, 20)
        Me.TextSFName.TabIndex = 22
        '
        'TextNetName
        '
        Me.TextNetName.AcceptsReturn = True
        Me.TextNetName.BackColor = System.Drawing.SystemColors.Window
        Me.TextNetName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextNetName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextNetName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextNetName.Location = New System.Drawing.Point(80, 231)
        Me.TextNetName.MaxLength = 0
        Me.TextNetName.Name = "TextNetName"
        Me.TextNetName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextNetName.Size = New System.Drawing.Size(65, 20)
        Me.TextNetName.TabIndex = 26
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(7, 235)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "Net Name"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(7, 175)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(39, 13)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "Slot ID"
        '
        'Button1
        '
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.Location = New System.Drawing.Point(9, 304)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 25)
        Me.Button1.TabIndex = 27
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'frmEditSlot
        '
        Me.AcceptButton = Me.CmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(349, 338)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TxtMachiningID)
        Me.Controls.Add(Me.lblMachiningID)
        Me.Controls.Add(Me.TextSFName)
        Me.Controls.Add(Me.TextNetName)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.FrRotation)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBoxMachInfo)
        Me.Controls.Add(Me.CmdExpend)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.frameShowPorts)
        Me.Controls.Add(Me.CmdOK)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(16, 39)
        Me.Name = "frmEditSlot"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Edit Slot"
        Me.frameShowPorts.ResumeLayout(False)
        Me.frameShowPorts.PerformLayout()
        Me.GroupBoxMachInfo.ResumeLayout(False)
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.FrRotation.ResumeLayout(False)
        Me.FrRotation.PerformLayout()
        CType(Me.PictureR90, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureR0, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CmdExpend As System.Windows.Forms.Button
    Friend WithEvents GroupBoxMachInfo As System.Windows.Forms.GroupBox
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridView2 As System.Windows.Forms.DataGridView
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LstBoxSlots As System.Windows.Forms.ListBox
    Public WithEvents FrRotation As System.Windows.Forms.GroupBox
    Friend WithEvents PictureR90 As System.Windows.Forms.PictureBox
    Public WithEvents Option0 As System.Windows.Forms.RadioButton
    Public WithEvents Option90 As System.Windows.Forms.RadioButton
    Public WithEvents PictureR0 As System.Windows.Forms.PictureBox
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents TxtSlDia As System.Windows.Forms.TextBox
    Public WithEvents TxtSlwidth As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Public WithEvents TxtSlDepth As System.Windows.Forms.TextBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents TxtMachiningID As System.Windows.Forms.TextBox
    Public WithEvents lblMachiningID As System.Windows.Forms.Label
    Public WithEvents TextSFName As System.Windows.Forms.TextBox
    Public WithEvents TextNetName As System.Windows.Forms.TextBox
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
