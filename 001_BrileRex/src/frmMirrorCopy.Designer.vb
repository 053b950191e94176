<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMirrorCopy
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PnlSpace1 = New System.Windows.Forms.Panel()
        Me.GrpBHs = New System.Windows.Forms.GroupBox()
        Me.PnldrillHoles = New System.Windows.Forms.Panel()
        Me.chkBHFromBothSide = New System.Windows.Forms.CheckBox()
        Me.PnlBHGrid = New System.Windows.Forms.Panel()
        Me.DgvChangeBHs = New System.Windows.Forms.DataGridView()
        Me.ClmPortName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ClmExistingCavity = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ClmNewLibrary = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ClmNewCavity = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.PnlThreadOptions = New System.Windows.Forms.Panel()
        Me.rbtThroughWithCB = New System.Windows.Forms.RadioButton()
        Me.rbtThrough = New System.Windows.Forms.RadioButton()
        Me.PnlBHs = New System.Windows.Forms.Panel()
        Me.PnlOKCancel = New System.Windows.Forms.Panel()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.PnlSpace2 = New System.Windows.Forms.Panel()
        Me.PnlOrings = New System.Windows.Forms.Panel()
        Me.GrpOringGrooves = New System.Windows.Forms.GroupBox()
        Me.PnlOringGrid = New System.Windows.Forms.Panel()
        Me.DgvOrings = New System.Windows.Forms.DataGridView()
        Me.PnlMatingSurface = New System.Windows.Forms.Panel()
        Me.lblOringType = New System.Windows.Forms.Label()
        Me.rbtnCounterBore = New System.Windows.Forms.RadioButton()
        Me.rbtnGroove = New System.Windows.Forms.RadioButton()
        Me.PnlSpace3 = New System.Windows.Forms.Panel()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PortDia = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewComboBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewComboBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmOD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmWidth = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmIsCBore = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.GrpBHs.SuspendLayout()
        Me.PnldrillHoles.SuspendLayout()
        Me.PnlBHGrid.SuspendLayout()
        CType(Me.DgvChangeBHs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlThreadOptions.SuspendLayout()
        Me.PnlBHs.SuspendLayout()
        Me.PnlOKCancel.SuspendLayout()
        Me.PnlOrings.SuspendLayout()
        Me.GrpOringGrooves.SuspendLayout()
        Me.PnlOringGrid.SuspendLayout()
        CType(Me.DgvOrings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlMatingSurface.SuspendLayout()
        Me.SuspendLayout()
        '
        'PnlSpace1
        '
        Me.PnlSpace1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlSpace1.Location = New System.Drawing.Point(0, 0)
        Me.PnlSpace1.Name = "PnlSpace1"
        Me.PnlSpace1.Size = New System.Drawing.Size(489, 3)
        Me.PnlSpace1.TabIndex = 9
        '
        'GrpBHs
        '
        Me.GrpBHs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GrpBHs.Controls.Add(Me.PnldrillHoles)
        Me.GrpBHs.Controls.Add(Me.PnlBHGrid)
        Me.GrpBHs.Controls.Add(Me.PnlThreadOptions)
        Me.GrpBHs.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GrpBHs.Location = New System.Drawing.Point(10, 1)
        Me.GrpBHs.Name = "GrpBHs"
        Me.GrpBHs.Padding = New System.Windows.Forms.Padding(3, 2, 3, 3)
        Me.GrpBHs.Size = New System.Drawing.Size(469, 120)
        Me.GrpBHs.TabIndex = 11
        Me.GrpBHs.TabStop = False
        Me.GrpBHs.Text = "Bolt Holes"
        '
        'PnldrillHoles
        '
        Me.PnldrillHoles.Controls.Add(Me.chkBHFromBothSide)
        Me.PnldrillHoles.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnldrillHoles.Location = New System.Drawing.Point(3, 94)
        Me.PnldrillHoles.Name = "PnldrillHoles"
        Me.PnldrillHoles.Size = New System.Drawing.Size(463, 23)
        Me.PnldrillHoles.TabIndex = 2
        '
        'chkBHFromBothSide
        '
        Me.chkBHFromBothSide.AutoSize = True
        Me.chkBHFromBothSide.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkBHFromBothSide.Location = New System.Drawing.Point(7, 3)
        Me.chkBHFromBothSide.Name = "chkBHFromBothSide"
        Me.chkBHFromBothSide.Size = New System.Drawing.Size(122, 18)
        Me.chkBHFromBothSide.TabIndex = 3
        Me.chkBHFromBothSide.Text = "Drill from both ends"
        Me.chkBHFromBothSide.UseVisualStyleBackColor = True
        '
        'PnlBHGrid
        '
        Me.PnlBHGrid.Controls.Add(Me.DgvChangeBHs)
        Me.PnlBHGrid.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlBHGrid.Location = New System.Drawing.Point(3, 64)
        Me.PnlBHGrid.Name = "PnlBHGrid"
        Me.PnlBHGrid.Padding = New System.Windows.Forms.Padding(7, 0, 8, 0)
        Me.PnlBHGrid.Size = New System.Drawing.Size(463, 20)
        Me.PnlBHGrid.TabIndex = 1
        '
        'DgvChangeBHs
        '
        Me.DgvChangeBHs.AllowUserToAddRows = False
        Me.DgvChangeBHs.AllowUserToDeleteRows = False
        Me.DgvChangeBHs.AllowUserToResizeRows = False
        Me.DgvChangeBHs.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DgvChangeBHs.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.DgvChangeBHs.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle16.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle16.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle16.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle16.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DgvChangeBHs.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle16
        Me.DgvChangeBHs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvChangeBHs.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ClmPortName, Me.ClmExistingCavity, Me.ClmNewLibrary, Me.ClmNewCavity})
        Me.DgvChangeBHs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DgvChangeBHs.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DgvChangeBHs.EnableHeadersVisualStyles = False
        Me.DgvChangeBHs.Location = New System.Drawing.Point(7, 0)
        Me.DgvChangeBHs.Margin = New System.Windows.Forms.Padding(3, 3, 3, 7)
        Me.DgvChangeBHs.Name = "DgvChangeBHs"
        Me.DgvChangeBHs.RowHeadersVisible = False
        Me.DgvChangeBHs.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.DgvChangeBHs.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvChangeBHs.Size = New System.Drawing.Size(448, 20)
        Me.DgvChangeBHs.TabIndex = 7
        '
        'ClmPortName
        '
        Me.ClmPortName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.ClmPortName.FillWeight = 130.0!
        Me.ClmPortName.HeaderText = "Source Cavity"
        Me.ClmPortName.Name = "ClmPortName"
        Me.ClmPortName.ReadOnly = True
        Me.ClmPortName.Width = 98
        '
        'ClmExistingCavity
        '
        Me.ClmExistingCavity.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.ClmExistingCavity.DefaultCellStyle = DataGridViewCellStyle15
        Me.ClmExistingCavity.FillWeight = 55.0!
        Me.ClmExistingCavity.HeaderText = "Quantity"
        Me.ClmExistingCavity.Name = "ClmExistingCavity"
        Me.ClmExistingCavity.ReadOnly = True
        Me.ClmExistingCavity.Width = 71
        '
        'ClmNewLibrary
        '
        Me.ClmNewLibrary.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ClmNewLibrary.FillWeight = 90.16949!
        Me.ClmNewLibrary.HeaderText = "Library"
        Me.ClmNewLibrary.Name = "ClmNewLibrary"
        '
        'ClmNewCavity
        '
        Me.ClmNewCavity.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ClmNewCavity.FillWeight = 99.83051!
        Me.ClmNewCavity.HeaderText = "Mating Cavity"
        Me.ClmNewCavity.Name = "ClmNewCavity"
        '
        'PnlThreadOptions
        '
        Me.PnlThreadOptions.Controls.Add(Me.rbtThroughWithCB)
        Me.PnlThreadOptions.Controls.Add(Me.rbtThrough)
        Me.PnlThreadOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlThreadOptions.Location = New System.Drawing.Point(3, 15)
        Me.PnlThreadOptions.Name = "PnlThreadOptions"
        Me.PnlThreadOptions.Size = New System.Drawing.Size(463, 49)
        Me.PnlThreadOptions.TabIndex = 0
        '
        'rbtThroughWithCB
        '
        Me.rbtThroughWithCB.AutoSize = True
        Me.rbtThroughWithCB.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtThroughWithCB.Location = New System.Drawing.Point(7, 22)
        Me.rbtThroughWithCB.Name = "rbtThroughWithCB"
        Me.rbtThroughWithCB.Size = New System.Drawing.Size(158, 18)
        Me.rbtThroughWithCB.TabIndex = 1
        Me.rbtThroughWithCB.Text = "Through with Counter Bore"
        Me.rbtThroughWithCB.UseVisualStyleBackColor = True
        '
        'rbtThrough
        '
        Me.rbtThrough.AutoSize = True
        Me.rbtThrough.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtThrough.Location = New System.Drawing.Point(7, 2)
        Me.rbtThrough.Name = "rbtThrough"
        Me.rbtThrough.Size = New System.Drawing.Size(71, 18)
        Me.rbtThrough.TabIndex = 0
        Me.rbtThrough.Text = "Through"
        Me.rbtThrough.UseVisualStyleBackColor = True
        '
        'PnlBHs
        '
        Me.PnlBHs.Controls.Add(Me.GrpBHs)
        Me.PnlBHs.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlBHs.Location = New System.Drawing.Point(0, 3)
        Me.PnlBHs.Name = "PnlBHs"
        Me.PnlBHs.Size = New System.Drawing.Size(489, 127)
        Me.PnlBHs.TabIndex = 13
        '
        'PnlOKCancel
        '
        Me.PnlOKCancel.AutoSize = True
        Me.PnlOKCancel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PnlOKCancel.Controls.Add(Me.cmdOK)
        Me.PnlOKCancel.Controls.Add(Me.cmdCancel)
        Me.PnlOKCancel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnlOKCancel.Location = New System.Drawing.Point(0, 333)
        Me.PnlOKCancel.Name = "PnlOKCancel"
        Me.PnlOKCancel.Size = New System.Drawing.Size(489, 33)
        Me.PnlOKCancel.TabIndex = 45
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(327, 3)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(75, 25)
        Me.cmdOK.TabIndex = 33
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(404, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.cmdCancel.TabIndex = 34
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'PnlSpace2
        '
        Me.PnlSpace2.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlSpace2.Location = New System.Drawing.Point(0, 130)
        Me.PnlSpace2.Name = "PnlSpace2"
        Me.PnlSpace2.Size = New System.Drawing.Size(489, 3)
        Me.PnlSpace2.TabIndex = 48
        '
        'PnlOrings
        '
        Me.PnlOrings.Controls.Add(Me.GrpOringGrooves)
        Me.PnlOrings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlOrings.Location = New System.Drawing.Point(0, 133)
        Me.PnlOrings.Name = "PnlOrings"
        Me.PnlOrings.Size = New System.Drawing.Size(489, 197)
        Me.PnlOrings.TabIndex = 49
        '
        'GrpOringGrooves
        '
        Me.GrpOringGrooves.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GrpOringGrooves.Controls.Add(Me.PnlOringGrid)
        Me.GrpOringGrooves.Controls.Add(Me.PnlMatingSurface)
        Me.GrpOringGrooves.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GrpOringGrooves.Location = New System.Drawing.Point(10, -2)
        Me.GrpOringGrooves.Name = "GrpOringGrooves"
        Me.GrpOringGrooves.Padding = New System.Windows.Forms.Padding(3, 3, 3, 12)
        Me.GrpOringGrooves.Size = New System.Drawing.Size(469, 196)
        Me.GrpOringGrooves.TabIndex = 12
        Me.GrpOringGrooves.TabStop = False
        Me.GrpOringGrooves.Text = "O-ring Grooves"
        '
        'PnlOringGrid
        '
        Me.PnlOringGrid.Controls.Add(Me.DgvOrings)
        Me.PnlOringGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlOringGrid.Location = New System.Drawing.Point(3, 39)
        Me.PnlOringGrid.Name = "PnlOringGrid"
        Me.PnlOringGrid.Padding = New System.Windows.Forms.Padding(7, 0, 8, 0)
        Me.PnlOringGrid.Size = New System.Drawing.Size(463, 145)
        Me.PnlOringGrid.TabIndex = 2
        '
        'DgvOrings
        '
        Me.DgvOrings.AllowUserToAddRows = False
        Me.DgvOrings.AllowUserToDeleteRows = False
        Me.DgvOrings.AllowUserToResizeRows = False
        Me.DgvOrings.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.DgvOrings.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle17.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle17.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle17.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle17.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle17.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DgvOrings.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle17
        Me.DgvOrings.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvOrings.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.PortDia, Me.DataGridViewComboBoxColumn1, Me.DataGridViewComboBoxColumn2, Me.clmOD, Me.clmWidth, Me.clmIsCBore})
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DgvOrings.DefaultCellStyle = DataGridViewCellStyle4
        Me.DgvOrings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DgvOrings.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DgvOrings.EnableHeadersVisualStyles = False
        Me.DgvOrings.Location = New System.Drawing.Point(7, 0)
        Me.DgvOrings.MultiSelect = False
        Me.DgvOrings.Name = "DgvOrings"
        Me.DgvOrings.RowHeadersVisible = False
        Me.DgvOrings.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.DgvOrings.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DgvOrings.Size = New System.Drawing.Size(448, 145)
        Me.DgvOrings.TabIndex = 8
        '
        'PnlMatingSurface
        '
        Me.PnlMatingSurface.Controls.Add(Me.lblOringType)
        Me.PnlMatingSurface.Controls.Add(Me.rbtnCounterBore)
        Me.PnlMatingSurface.Controls.Add(Me.rbtnGroove)
        Me.PnlMatingSurface.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlMatingSurface.Location = New System.Drawing.Point(3, 16)
        Me.PnlMatingSurface.Name = "PnlMatingSurface"
        Me.PnlMatingSurface.Size = New System.Drawing.Size(463, 23)
        Me.PnlMatingSurface.TabIndex = 0
        '
        'lblOringType
        '
        Me.lblOringType.AutoSize = True
        Me.lblOringType.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblOringType.Location = New System.Drawing.Point(4, 3)
        Me.lblOringType.Name = "lblOringType"
        Me.lblOringType.Size = New System.Drawing.Size(31, 13)
        Me.lblOringType.TabIndex = 17
        Me.lblOringType.Text = "Type"
        '
        'rbtnCounterBore
        '
        Me.rbtnCounterBore.AutoSize = True
        Me.rbtnCounterBore.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtnCounterBore.Location = New System.Drawing.Point(107, 1)
        Me.rbtnCounterBore.Name = "rbtnCounterBore"
        Me.rbtnCounterBore.Size = New System.Drawing.Size(93, 18)
        Me.rbtnCounterBore.TabIndex = 15
        Me.rbtnCounterBore.Text = "Counter Bore"
        Me.rbtnCounterBore.UseVisualStyleBackColor = True
        '
        'rbtnGroove
        '
        Me.rbtnGroove.AutoSize = True
        Me.rbtnGroove.Checked = True
        Me.rbtnGroove.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtnGroove.Location = New System.Drawing.Point(41, 1)
        Me.rbtnGroove.Name = "rbtnGroove"
        Me.rbtnGroove.Size = New System.Drawing.Size(66, 18)
        Me.rbtnGroove.TabIndex = 16
        Me.rbtnGroove.TabStop = True
        Me.rbtnGroove.Text = "Groove"
        Me.rbtnGroove.UseVisualStyleBackColor = True
        '
        'PnlSpace3
        '
        Me.PnlSpace3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnlSpace3.Location = New System.Drawing.Point(0, 330)
        Me.PnlSpace3.Name = "PnlSpace3"
        Me.PnlSpace3.Size = New System.Drawing.Size(489, 3)
        Me.PnlSpace3.TabIndex = 46
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.DataGridViewTextBoxColumn1.DefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridViewTextBoxColumn1.FillWeight = 92.0!
        Me.DataGridViewTextBoxColumn1.HeaderText = "Port Name"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Width = 83
        '
        'PortDia
        '
        Me.PortDia.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.PortDia.DefaultCellStyle = DataGridViewCellStyle6
        Me.PortDia.FillWeight = 65.0!
        Me.PortDia.HeaderText = "Port Dia"
        Me.PortDia.Name = "PortDia"
        Me.PortDia.ReadOnly = True
        Me.PortDia.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.PortDia.Width = 75
        '
        'DataGridViewComboBoxColumn1
        '
        Me.DataGridViewComboBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.DataGridViewComboBoxColumn1.DefaultCellStyle = DataGridViewCellStyle7
        Me.DataGridViewComboBoxColumn1.FillWeight = 75.0!
        Me.DataGridViewComboBoxColumn1.HeaderText = "Dash #"
        Me.DataGridViewComboBoxColumn1.Name = "DataGridViewComboBoxColumn1"
        Me.DataGridViewComboBoxColumn1.ReadOnly = True
        Me.DataGridViewComboBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewComboBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewComboBoxColumn1.Width = 85
        '
        'DataGridViewComboBoxColumn2
        '
        Me.DataGridViewComboBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.DataGridViewComboBoxColumn2.DefaultCellStyle = DataGridViewCellStyle8
        Me.DataGridViewComboBoxColumn2.FillWeight = 19.54023!
        Me.DataGridViewComboBoxColumn2.HeaderText = "ID"
        Me.DataGridViewComboBoxColumn2.Name = "DataGridViewComboBoxColumn2"
        Me.DataGridViewComboBoxColumn2.ReadOnly = True
        Me.DataGridViewComboBoxColumn2.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewComboBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewComboBoxColumn2.Width = 67
        '
        'clmOD
        '
        Me.clmOD.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.clmOD.DefaultCellStyle = DataGridViewCellStyle9
        Me.clmOD.FillWeight = 19.54023!
        Me.clmOD.HeaderText = "OD"
        Me.clmOD.Name = "clmOD"
        Me.clmOD.ReadOnly = True
        Me.clmOD.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmOD.Width = 66
        '
        'clmWidth
        '
        Me.clmWidth.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.clmWidth.DefaultCellStyle = DataGridViewCellStyle10
        Me.clmWidth.FillWeight = 19.54023!
        Me.clmWidth.HeaderText = "Width"
        Me.clmWidth.Name = "clmWidth"
        Me.clmWidth.ReadOnly = True
        Me.clmWidth.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'clmIsCBore
        '
        Me.clmIsCBore.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.clmIsCBore.FillWeight = 85.0!
        Me.clmIsCBore.HeaderText = "Is C' Bore"
        Me.clmIsCBore.Name = "clmIsCBore"
        Me.clmIsCBore.ReadOnly = True
        Me.clmIsCBore.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.clmIsCBore.Visible = False
        Me.clmIsCBore.Width = 80
        '
        'frmMirrorCopy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(489, 366)
        Me.Controls.Add(Me.PnlOrings)
        Me.Controls.Add(Me.PnlSpace2)
        Me.Controls.Add(Me.PnlSpace3)
        Me.Controls.Add(Me.PnlOKCancel)
        Me.Controls.Add(Me.PnlBHs)
        Me.Controls.Add(Me.PnlSpace1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 50)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(480, 160)
        Me.Name = "frmMirrorCopy"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Mirror Footprint"
        Me.GrpBHs.ResumeLayout(False)
        Me.PnldrillHoles.ResumeLayout(False)
        Me.PnldrillHoles.PerformLayout()
        Me.PnlBHGrid.ResumeLayout(False)
        CType(Me.DgvChangeBHs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlThreadOptions.ResumeLayout(False)
        Me.PnlThreadOptions.PerformLayout()
        Me.PnlBHs.ResumeLayout(False)
        Me.PnlOKCancel.ResumeLayout(False)
        Me.PnlOrings.ResumeLayout(False)
        Me.GrpOringGrooves.ResumeLayout(False)
        Me.PnlOringGrid.ResumeLayout(False)
        CType(Me.DgvOrings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlMatingSurface.ResumeLayout(False)
        Me.PnlMatingSurface.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PnlSpace1 As System.Windows.Forms.Panel
    Friend WithEvents GrpBHs As System.Windows.Forms.GroupBox
    Friend WithEvents PnlBHGrid As System.Windows.Forms.Panel
    Friend WithEvents DgvChangeBHs As System.Windows.Forms.DataGridView
    Friend WithEvents PnlThreadOptions As System.Windows.Forms.Panel
    Friend WithEvents chkBHFromBothSide As CheckBox
    Friend WithEvents rbtThroughWithCB As RadioButton
    Friend WithEvents rbtThrough As RadioButton
    Friend WithEvents PnlBHs As Panel
    Friend WithEvents PnlOKCancel As Panel
    Public WithEvents cmdOK As Button
    Public WithEvents cmdCancel As Button
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PnlSpace2 As System.Windows.Forms.Panel
    Friend WithEvents PnlOrings As System.Windows.Forms.Panel
    Friend WithEvents GrpOringGrooves As System.Windows.Forms.GroupBox
    Friend WithEvents PnlOringGrid As System.Windows.Forms.Panel
    Friend WithEvents DgvOrings As System.Windows.Forms.DataGridView
    Friend WithEvents PnlMatingSurface As System.Windows.Forms.Panel
    Friend WithEvents lblOringType As System.Windows.Forms.Label
    Friend WithEvents rbtnCounterBore As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnGroove As System.Windows.Forms.RadioButton
    Friend WithEvents PnldrillHoles As System.Windows.Forms.Panel
    Friend WithEvents PnlSpace3 As Panel
    Friend WithEvents ClmPortName As DataGridViewTextBoxColumn
    Friend WithEvents ClmExistingCavity As DataGridViewTextBoxColumn
    Friend WithEvents ClmNewLibrary As DataGridViewComboBoxColumn
    Friend WithEvents ClmNewCavity As DataGridViewComboBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents PortDia As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewComboBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewComboBoxColumn2 As DataGridViewTextBoxColumn
    Friend WithEvents clmOD As DataGridViewTextBoxColumn
    Friend WithEvents clmWidth As DataGridViewTextBoxColumn
    Friend WithEvents clmIsCBore As DataGridViewCheckBoxColumn
End Class
