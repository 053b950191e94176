<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MiscClt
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
        Me.ComboEnvLweight = New System.Windows.Forms.ComboBox()
        Me.LblEnvelopeUnit = New System.Windows.Forms.Label()
        Me.TxtEnvelopeLineTypeScale = New System.Windows.Forms.TextBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.RadEurope = New System.Windows.Forms.RadioButton()
        Me.RadUs = New System.Windows.Forms.RadioButton()
        Me.GroupLine7 = New HyDrawControls.GroupLine()
        Me.ChkCommandLine = New System.Windows.Forms.CheckBox()
        Me.chkChangeSymbolColor = New System.Windows.Forms.CheckBox()
        Me.ChkPropertyLoadbehavior = New System.Windows.Forms.CheckBox()
        Me.NumericList = New System.Windows.Forms.NumericUpDown()
        Me.NumericDisplayProp = New System.Windows.Forms.NumericUpDown()
        Me.ChkExplorerLoadbehavior = New System.Windows.Forms.CheckBox()
        Me.lblThickness = New System.Windows.Forms.Label()
        Me.NumericItemID = New System.Windows.Forms.NumericUpDown()
        Me.LblMiscScale = New System.Windows.Forms.Label()
        Me.LblEnveloperLayer = New System.Windows.Forms.Label()
        Me.LblEnvelopeType = New System.Windows.Forms.Label()
        Me.LblMiscDFormats = New System.Windows.Forms.Label()
        Me.LblMiscColor = New System.Windows.Forms.Label()
        Me.LblUnitCaption1 = New System.Windows.Forms.Label()
        Me.LblMiscListItems = New System.Windows.Forms.Label()
        Me.LblUnitCaption3 = New System.Windows.Forms.Label()
        Me.LblUnitCaption2 = New System.Windows.Forms.Label()
        Me.LblMiscItemID = New System.Windows.Forms.Label()
        Me.ButtEnvelopeColor = New System.Windows.Forms.Button()
        Me.ComEnvelopeLayer = New System.Windows.Forms.ComboBox()
        Me.ComEnvelopeLineType = New System.Windows.Forms.ComboBox()
        Me.GropLine = New HyDrawControls.GroupLine()
        Me.GroupLine11 = New HyDrawControls.GroupLine()
        Me.GroupLine6 = New HyDrawControls.GroupLine()
        Me.GroupLine10 = New HyDrawControls.GroupLine()
        Me.GroupLine9 = New HyDrawControls.GroupLine()
        Me.ToolTipSettings = New System.Windows.Forms.ToolTip(Me.components)
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.LblUnitCaption4 = New System.Windows.Forms.Label()
        Me.LblSolText = New System.Windows.Forms.Label()
        Me.NumericSolTextProp = New System.Windows.Forms.NumericUpDown()
        Me.Panel6.SuspendLayout()
        CType(Me.NumericList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericDisplayProp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericItemID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericSolTextProp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ComboEnvLweight
        '
        Me.ComboEnvLweight.AccessibleName = "ComboEnvLweight"
        Me.ComboEnvLweight.BackColor = System.Drawing.SystemColors.Control
        Me.ComboEnvLweight.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboEnvLweight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboEnvLweight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboEnvLweight.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboEnvLweight.Location = New System.Drawing.Point(423, 244)
        Me.ComboEnvLweight.Name = "ComboEnvLweight"
        Me.ComboEnvLweight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboEnvLweight.Size = New System.Drawing.Size(54, 21)
        Me.ComboEnvLweight.TabIndex = 136
        '
        'LblEnvelopeUnit
        '
        Me.LblEnvelopeUnit.AccessibleName = "LblEnvelopeUnit"
        Me.LblEnvelopeUnit.AutoSize = True
        Me.LblEnvelopeUnit.BackColor = System.Drawing.Color.Transparent
        Me.LblEnvelopeUnit.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblEnvelopeUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblEnvelopeUnit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblEnvelopeUnit.Location = New System.Drawing.Point(482, 248)
        Me.LblEnvelopeUnit.Margin = New System.Windows.Forms.Padding(1)
        Me.LblEnvelopeUnit.Name = "LblEnvelopeUnit"
        Me.LblEnvelopeUnit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblEnvelopeUnit.Size = New System.Drawing.Size(27, 13)
        Me.LblEnvelopeUnit.TabIndex = 135
        Me.LblEnvelopeUnit.Text = "inch"
        Me.LblEnvelopeUnit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtEnvelopeLineTypeScale
        '
        Me.TxtEnvelopeLineTypeScale.AcceptsReturn = True
        Me.TxtEnvelopeLineTypeScale.AccessibleName = "TxtEnvelopeLineTypeScale"
        Me.TxtEnvelopeLineTypeScale.BackColor = System.Drawing.Color.White
        Me.TxtEnvelopeLineTypeScale.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtEnvelopeLineTypeScale.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtEnvelopeLineTypeScale.ForeColor = System.Drawing.Color.Black
        Me.TxtEnvelopeLineTypeScale.Location = New System.Drawing.Point(224, 244)
        Me.TxtEnvelopeLineTypeScale.MaxLength = 15
        Me.TxtEnvelopeLineTypeScale.Name = "TxtEnvelopeLineTypeScale"
        Me.TxtEnvelopeLineTypeScale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtEnvelopeLineTypeScale.Size = New System.Drawing.Size(37, 20)
        Me.TxtEnvelopeLineTypeScale.TabIndex = 134
        Me.TxtEnvelopeLineTypeScale.Tag = ""
        Me.TxtEnvelopeLineTypeScale.Text = "1"
        '
        'Panel6
        '
        Me.Panel6.AccessibleName = "Panel6"
        Me.Panel6.Controls.Add(Me.RadEurope)
        Me.Panel6.Controls.Add(Me.RadUs)
        Me.Panel6.Location = New System.Drawing.Point(16, 145)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(225, 34)
        Me.Panel6.TabIndex = 133
        '
        'RadEurope
        '
        Me.RadEurope.AccessibleName = "RadEurope"
        Me.RadEurope.AutoSize = True
        Me.RadEurope.Location = New System.Drawing.Point(128, 8)
        Me.RadEurope.Name = "RadEurope"
        Me.RadEurope.Size = New System.Drawing.Size(59, 17)
        Me.RadEurope.TabIndex = 1
        Me.RadEurope.TabStop = True
        Me.RadEurope.Text = "Europe"
        Me.RadEurope.UseVisualStyleBackColor = True
        '
        'RadUs
        '
        Me.RadUs.AccessibleName = "RadUs"
        Me.RadUs.AutoSize = True
        Me.RadUs.Location = New System.Drawing.Point(19, 8)
        Me.RadUs.Name = "RadUs"
        Me.RadUs.Size = New System.Drawing.Size(40, 17)
        Me.RadUs.TabIndex = 0
        Me.RadUs.TabStop = True
        Me.RadUs.Text = "US"
        Me.RadUs.UseVisualStyleBackColor = True
        '
        'GroupLine7
        '
        Me.GroupLine7.AccessibleName = "GroupLine7"
        Me.GroupLine7.Caption = "Solenoid naming"
        Me.GroupLine7.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine7.Location = New System.Drawing.Point(13, 123)
        Me.GroupLine7.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine7.Name = "GroupLine7"
        Me.GroupLine7.Size = New System.Drawing.Size(228, 19)
        Me.GroupLine7.TabIndex = 132
        Me.GroupLine7.TabStop = False
        Me.GroupLine7.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'ChkCommandLine
        '
        Me.ChkCommandLine.AccessibleName = "ChkCommandLine"
        Me.ChkCommandLine.AutoSize = True
        Me.ChkCommandLine.BackColor = System.Drawing.Color.Transparent
        Me.ChkCommandLine.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkCommandLine.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkCommandLine.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkCommandLine.Location = New System.Drawing.Point(30, 325)
        Me.ChkCommandLine.Name = "ChkCommandLine"
        Me.ChkCommandLine.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkCommandLine.Size = New System.Drawing.Size(173, 17)
        Me.ChkCommandLine.TabIndex = 130
        Me.ChkCommandLine.Text = "Show options on command line"
        Me.ChkCommandLine.UseVisualStyleBackColor = False
        '
        'chkChangeSymbolColor
        '
        Me.chkChangeSymbolColor.AccessibleName = "chkChangeSymbolColor"
        Me.chkChangeSymbolColor.AutoSize = True
        Me.chkChangeSymbolColor.BackColor = System.Drawing.Color.Transparent
        Me.chkChangeSymbolColor.Checked = True
        Me.chkChangeSymbolColor.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkChangeSymbolColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkChangeSymbolColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkChangeSymbolColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkChangeSymbolColor.Location = New System.Drawing.Point(307, 148)
        Me.chkChangeSymbolColor.Name = "chkChangeSymbolColor"
        Me.chkChangeSymbolColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkChangeSymbolColor.Size = New System.Drawing.Size(71, 17)
        Me.chkChangeSymbolColor.TabIndex = 131
        Me.chkChangeSymbolColor.Text = "ISO 1219"
        Me.chkChangeSymbolColor.UseVisualStyleBackColor = False
        '
        'ChkPropertyLoadbehavior
        '
        Me.ChkPropertyLoadbehavior.AccessibleName = "ChkPropertyLoadbehavior"
        Me.ChkPropertyLoadbehavior.AutoSize = True
        Me.ChkPropertyLoadbehavior.BackColor = System.Drawing.Color.Transparent
        Me.ChkPropertyLoadbehavior.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkPropertyLoadbehavior.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkPropertyLoadbehavior.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkPropertyLoadbehavior.Location = New System.Drawing.Point(307, 63)
        Me.ChkPropertyLoadbehavior.Name = "ChkPropertyLoadbehavior"
        Me.ChkPropertyLoadbehavior.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkPropertyLoadbehavior.Size = New System.Drawing.Size(109, 17)
        Me.ChkPropertyLoadbehavior.TabIndex = 113
        Me.ChkPropertyLoadbehavior.Text = "Property manager"
        Me.ChkPropertyLoadbehavior.UseVisualStyleBackColor = False
        '
        'NumericList
        '
        Me.NumericList.AccessibleName = "NumericList"
        Me.NumericList.DecimalPlaces = 2
        Me.NumericList.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NumericList.InterceptArrowKeys = False
        Me.NumericList.Location = New System.Drawing.Point(125, 373)
        Me.NumericList.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericList.Name = "NumericList"
        Me.NumericList.Size = New System.Drawing.Size(64, 20)
        Me.NumericList.TabIndex = 108
        Me.NumericList.Value = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NumericList.Visible = False
        '
        'NumericDisplayProp
        '
        Me.NumericDisplayProp.AccessibleName = "NumericDisplayProp"
        Me.NumericDisplayProp.DecimalPlaces = 2
        Me.NumericDisplayProp.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NumericDisplayProp.InterceptArrowKeys = False
        Me.NumericDisplayProp.Location = New System.Drawing.Point(125, 62)
        Me.NumericDisplayProp.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericDisplayProp.Name = "NumericDisplayProp"
        Me.NumericDisplayProp.Size = New System.Drawing.Size(64, 20)
        Me.NumericDisplayProp.TabIndex = 107
        Me.NumericDisplayProp.Value = New Decimal(New Integer() {1, 0, 0, 131072})
        '
        'ChkExplorerLoadbehavior
        '
        Me.ChkExplorerLoadbehavior.AccessibleName = "ChkExplorerLoadbehavior"
        Me.ChkExplorerLoadbehavior.AutoSize = True
        Me.ChkExplorerLoadbehavior.BackColor = System.Drawing.Color.Transparent
        Me.ChkExplorerLoadbehavior.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkExplorerLoadbehavior.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkExplorerLoadbehavior.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkExplorerLoadbehavior.Location = New System.Drawing.Point(307, 37)
        Me.ChkExplorerLoadbehavior.Name = "ChkExplorerLoadbehavior"
        Me.ChkExplorerLoadbehavior.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkExplorerLoadbehavior.Size = New System.Drawing.Size(97, 17)
        Me.ChkExplorerLoadbehavior.TabIndex = 112
        Me.ChkExplorerLoadbehavior.Text = "Library explorer"
        Me.ChkExplorerLoadbehavior.UseVisualStyleBackColor = False
        '
        'lblThickness
        '
        Me.lblThickness.AccessibleName = "lblThickness"
        Me.lblThickness.AutoSize = True
        Me.lblThickness.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblThickness.Location = New System.Drawing.Point(423, 224)
        Me.lblThickness.Name = "lblThickness"
        Me.lblThickness.Size = New System.Drawing.Size(41, 13)
        Me.lblThickness.TabIndex = 117
        Me.lblThickness.Text = "Weight"
        '
        'NumericItemID
        '
        Me.NumericItemID.AccessibleName = "NumericItemID"
        Me.NumericItemID.DecimalPlaces = 2
        Me.NumericItemID.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NumericItemID.InterceptArrowKeys = False
        Me.NumericItemID.Location = New System.Drawing.Point(125, 34)
        Me.NumericItemID.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericItemID.Name = "NumericItemID"
        Me.NumericItemID.Size = New System.Drawing.Size(65, 20)
        Me.NumericItemID.TabIndex = 106
        Me.NumericItemID.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LblMiscScale
        '
        Me.LblMiscScale.AccessibleName = "LblMiscScale"
        Me.LblMiscScale.AutoSize = True
        Me.LblMiscScale.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMiscScale.Location = New System.Drawing.Point(224, 224)
        Me.LblMiscScale.Name = "LblMiscScale"
        Me.LblMiscScale.Size = New System.Drawing.Size(34, 13)
        Me.LblMiscScale.TabIndex = 116
        Me.LblMiscScale.Text = "Scale"
        '
        'LblEnveloperLayer
        '
        Me.LblEnveloperLayer.AccessibleName = "LblEnveloperLayer"
        Me.LblEnveloperLayer.AutoSize = True
        Me.LblEnveloperLayer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblEnveloperLayer.Location = New System.Drawing.Point(273, 224)
        Me.LblEnveloperLayer.Name = "LblEnveloperLayer"
        Me.LblEnveloperLayer.Size = New System.Drawing.Size(33, 13)
        Me.LblEnveloperLayer.TabIndex = 115
        Me.LblEnveloperLayer.Text = "Layer"
        '
        'LblEnvelopeType
        '
        Me.LblEnvelopeType.AccessibleName = "LblEnvelopeType"
        Me.LblEnvelopeType.AutoSize = True
        Me.LblEnvelopeType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblEnvelopeType.Location = New System.Drawing.Point(73, 224)
        Me.LblEnvelopeType.Name = "LblEnvelopeType"
        Me.LblEnvelopeType.Size = New System.Drawing.Size(50, 13)
        Me.LblEnvelopeType.TabIndex = 118
        Me.LblEnvelopeType.Text = "Line type"
        '
        'LblMiscDFormats
        '
        Me.LblMiscDFormats.AccessibleName = "LblMiscDFormats"
        Me.LblMiscDFormats.BackColor = System.Drawing.Color.Transparent
        Me.LblMiscDFormats.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblMiscDFormats.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMiscDFormats.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblMiscDFormats.Location = New System.Drawing.Point(25, 66)
        Me.LblMiscDFormats.Name = "LblMiscDFormats"
        Me.LblMiscDFormats.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblMiscDFormats.Size = New System.Drawing.Size(93, 13)
        Me.LblMiscDFormats.TabIndex = 120
        Me.LblMiscDFormats.Text = "Display formats"
        Me.LblMiscDFormats.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblMiscColor
        '
        Me.LblMiscColor.AccessibleName = "LblMiscColor"
        Me.LblMiscColor.AutoSize = True
        Me.LblMiscColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMiscColor.Location = New System.Drawing.Point(30, 224)
        Me.LblMiscColor.Name = "LblMiscColor"
        Me.LblMiscColor.Size = New System.Drawing.Size(31, 13)
        Me.LblMiscColor.TabIndex = 114
        Me.LblMiscColor.Text = "Color"
        '
        'LblUnitCaption1
        '
        Me.LblUnitCaption1.AccessibleName = "LblUnitCaption1"
        Me.LblUnitCaption1.AutoSize = True
        Me.LblUnitCaption1.BackColor = System.Drawing.Color.Transparent
        Me.LblUnitCaption1.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblUnitCaption1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblUnitCaption1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblUnitCaption1.Location = New System.Drawing.Point(194, 38)
        Me.LblUnitCaption1.Name = "LblUnitCaption1"
        Me.LblUnitCaption1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblUnitCaption1.Size = New System.Drawing.Size(27, 13)
        Me.LblUnitCaption1.TabIndex = 119
        Me.LblUnitCaption1.Text = "inch"
        '
        'LblMiscListItems
        '
        Me.LblMiscListItems.AccessibleName = "LblMiscListItems"
        Me.LblMiscListItems.BackColor = System.Drawing.Color.Transparent
        Me.LblMiscListItems.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblMiscListItems.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMiscListItems.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblMiscListItems.Location = New System.Drawing.Point(25, 377)
        Me.LblMiscListItems.Name = "LblMiscListItems"
        Me.LblMiscListItems.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblMiscListItems.Size = New System.Drawing.Size(93, 13)
        Me.LblMiscListItems.TabIndex = 121
        Me.LblMiscListItems.Text = "List items"
        Me.LblMiscListItems.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LblMiscListItems.Visible = False
        '
        'LblUnitCaption3
        '
        Me.LblUnitCaption3.AccessibleName = "LblUnitCaption3"
        Me.LblUnitCaption3.AutoSize = True
        Me.LblUnitCaption3.BackColor = System.Drawing.Color.Transparent
        Me.LblUnitCaption3.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblUnitCaption3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblUnitCaption3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblUnitCaption3.Location = New System.Drawing.Point(194, 377)
        Me.LblUnitCaption3.Name = "LblUnitCaption3"
        Me.LblUnitCaption3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblUnitCaption3.Size = New System.Drawing.Size(27, 13)
        Me.LblUnitCaption3.TabIndex = 123
        Me.LblUnitCaption3.Text = "inch"
        Me.LblUnitCaption3.Visible = False
        '
        'LblUnitCaption2
        '
        Me.LblUnitCaption2.AccessibleName = "LblUnitCaption2"
        Me.LblUnitCaption2.AutoSize = True
        Me.LblUnitCaption2.BackColor = System.Drawing.Color.Transparent
        Me.LblUnitCaption2.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblUnitCaption2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblUnitCaption2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblUnitCaption2.Location = New System.Drawing.Point(194, 66)
        Me.LblUnitCaption2.Name = "LblUnitCaption2"
        Me.LblUnitCaption2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblUnitCaption2.Size = New System.Drawing.Size(27, 13)
        Me.LblUnitCaption2.TabIndex = 124
        Me.LblUnitCaption2.Text = "inch"
        '
        'LblMiscItemID
        '
        Me.LblMiscItemID.AccessibleName = "LblMiscItemID"
        Me.LblMiscItemID.BackColor = System.Drawing.Color.Transparent
        Me.LblMiscItemID.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblMiscItemID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMiscItemID.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblMiscItemID.Location = New System.Drawing.Point(25, 38)
        Me.LblMiscItemID.Name = "LblMiscItemID"
        Me.LblMiscItemID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblMiscItemID.Size = New System.Drawing.Size(93, 13)
        Me.LblMiscItemID.TabIndex = 122
        Me.LblMiscItemID.Text = "Item ID"
        Me.LblMiscItemID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ButtEnvelopeColor
        '
        Me.ButtEnvelopeColor.AccessibleName = "ButtEnvelopeColor"
        Me.ButtEnvelopeColor.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.ButtEnvelopeColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtEnvelopeColor.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtEnvelopeColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtEnvelopeColor.Location = New System.Drawing.Point(30, 244)
        Me.ButtEnvelopeColor.Name = "ButtEnvelopeColor"
        Me.ButtEnvelopeColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtEnvelopeColor.Size = New System.Drawing.Size(21, 21)
        Me.ButtEnvelopeColor.TabIndex = 109
        Me.ButtEnvelopeColor.UseVisualStyleBackColor = False
        '
        'ComEnvelopeLayer
        '
        Me.ComEnvelopeLayer.AccessibleName = "ComEnvelopeLayer"
        Me.ComEnvelopeLayer.BackColor = System.Drawing.SystemColors.Window
        Me.ComEnvelopeLayer.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComEnvelopeLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComEnvelopeLayer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComEnvelopeLayer.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComEnvelopeLayer.Location = New System.Drawing.Point(273, 244)
        Me.ComEnvelopeLayer.Name = "ComEnvelopeLayer"
        Me.ComEnvelopeLayer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComEnvelopeLayer.Size = New System.Drawing.Size(137, 21)
        Me.ComEnvelopeLayer.TabIndex = 110
        '
        'ComEnvelopeLineType
        '
        Me.ComEnvelopeLineType.AccessibleName = "ComEnvelopeLineType"
        Me.ComEnvelopeLineType.BackColor = System.Drawing.SystemColors.Window
        Me.ComEnvelopeLineType.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComEnvelopeLineType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComEnvelopeLineType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComEnvelopeLineType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComEnvelopeLineType.Items.AddRange(New Object() {"Continuous"})
        Me.ComEnvelopeLineType.Location = New System.Drawing.Point(76, 244)
        Me.ComEnvelopeLineType.Name = "ComEnvelopeLineType"
        Me.ComEnvelopeLineType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComEnvelopeLineType.Size = New System.Drawing.Size(136, 21)
        Me.ComEnvelopeLineType.TabIndex = 111
        '
        'GropLine
        '
        Me.GropLine.AccessibleName = "GropLine"
        Me.GropLine.Caption = "Command options"
        Me.GropLine.LineColor = System.Drawing.Color.DarkGray
        Me.GropLine.Location = New System.Drawing.Point(16, 300)
        Me.GropLine.Margin = New System.Windows.Forms.Padding(0)
        Me.GropLine.Name = "GropLine"
        Me.GropLine.Size = New System.Drawing.Size(228, 19)
        Me.GropLine.TabIndex = 125
        Me.GropLine.TabStop = False
        Me.GropLine.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'GroupLine11
        '
        Me.GroupLine11.AccessibleName = "GroupLine11"
        Me.GroupLine11.Caption = "Envelope line"
        Me.GroupLine11.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine11.Location = New System.Drawing.Point(13, 199)
        Me.GroupLine11.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine11.Name = "GroupLine11"
        Me.GroupLine11.Size = New System.Drawing.Size(554, 19)
        Me.GroupLine11.TabIndex = 128
        Me.GroupLine11.TabStop = False
        Me.GroupLine11.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'GroupLine6
        '
        Me.GroupLine6.AccessibleName = "GroupLine6"
        Me.GroupLine6.Caption = "Symbol color"
        Me.GroupLine6.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine6.Location = New System.Drawing.Point(290, 123)
        Me.GroupLine6.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine6.Name = "GroupLine6"
        Me.GroupLine6.Size = New System.Drawing.Size(277, 19)
        Me.GroupLine6.TabIndex = 127
        Me.GroupLine6.TabStop = False
        Me.GroupLine6.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'GroupLine10
        '
        Me.GroupLine10.AccessibleName = "GroupLine10"
        Me.GroupLine10.Caption = "Load on startup"
        Me.GroupLine10.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine10.Location = New System.Drawing.Point(290, 8)
        Me.GroupLine10.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine10.Name = "GroupLine10"
        Me.GroupLine10.Size = New System.Drawing.Size(277, 19)
        Me.GroupLine10.TabIndex = 126
        Me.GroupLine10.TabStop = False
        Me.GroupLine10.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'GroupLine9
        '
        Me.GroupLine9.AccessibleName = "GroupLine9"
        Me.GroupLine9.Caption = "Text size"
        Me.GroupLine9.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine9.Location = New System.Drawing.Point(13, 8)
        Me.GroupLine9.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine9.Name = "GroupLine9"
        Me.GroupLine9.Size = New System.Drawing.Size(228, 19)
        Me.GroupLine9.TabIndex = 129
        Me.GroupLine9.TabStop = False
        Me.GroupLine9.TextColor = System.Drawing.SystemColors.ActiveCaption
        '
        'LblUnitCaption4
        '
        Me.LblUnitCaption4.AccessibleName = "LblUnitCaption4"
        Me.LblUnitCaption4.AutoSize = True
        Me.LblUnitCaption4.BackColor = System.Drawing.Color.Transparent
        Me.LblUnitCaption4.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblUnitCaption4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblUnitCaption4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblUnitCaption4.Location = New System.Drawing.Point(194, 92)
        Me.LblUnitCaption4.Name = "LblUnitCaption4"
        Me.LblUnitCaption4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblUnitCaption4.Size = New System.Drawing.Size(27, 13)
        Me.LblUnitCaption4.TabIndex = 124
        Me.LblUnitCaption4.Text = "inch"
        '
        'LblSolText
        '
        Me.LblSolText.AccessibleName = "LblSolText"
        Me.LblSolText.BackColor = System.Drawing.Color.Transparent
        Me.LblSolText.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblSolText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSolText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblSolText.Location = New System.Drawing.Point(25, 92)
        Me.LblSolText.Name = "LblSolText"
        Me.LblSolText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblSolText.Size = New System.Drawing.Size(93, 13)
        Me.LblSolText.TabIndex = 120
        Me.LblSolText.Text = "Solenoid text"
        Me.LblSolText.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'NumericSolTextProp
        '
        Me.NumericSolTextProp.AccessibleName = "NumericSolTextProp"
        Me.NumericSolTextProp.DecimalPlaces = 2
        Me.NumericSolTextProp.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NumericSolTextProp.InterceptArrowKeys = False
        Me.NumericSolTextProp.Location = New System.Drawing.Point(125, 88)
        Me.NumericSolTextProp.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericSolTextProp.Name = "NumericSolTextProp"
        Me.NumericSolTextProp.Size = New System.Drawing.Size(64, 20)
        Me.NumericSolTextProp.TabIndex = 107
        Me.NumericSolTextProp.Value = New Decimal(New Integer() {1, 0, 0, 131072})
        '
        'MiscClt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.ComboEnvLweight)
        Me.Controls.Add(Me.LblEnvelopeUnit)
        Me.Controls.Add(Me.TxtEnvelopeLineTypeScale)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.GroupLine7)
        Me.Controls.Add(Me.ChkCommandLine)
        Me.Controls.Add(Me.chkChangeSymbolColor)
        Me.Controls.Add(Me.ChkPropertyLoadbehavior)
        Me.Controls.Add(Me.NumericList)
        Me.Controls.Add(Me.NumericSolTextProp)
        Me.Controls.Add(Me.NumericDisplayProp)
        Me.Controls.Add(Me.ChkExplorerLoadbehavior)
        Me.Controls.Add(Me.lblThickness)
        Me.Controls.Add(Me.NumericItemID)
        Me.Controls.Add(Me.LblMiscScale)
        Me.Controls.Add(Me.LblEnveloperLayer)
        Me.Controls.Add(Me.LblSolText)
        Me.Controls.Add(Me.LblEnvelopeType)
        Me.Controls.Add(Me.LblMiscDFormats)
        Me.Controls.Add(Me.LblMiscColor)
        Me.Controls.Add(Me.LblUnitCaption1)
        Me.Controls.Add(Me.LblMiscListItems)
        Me.Controls.Add(Me.LblUnitCaption4)
        Me.Controls.Add(Me.LblUnitCaption3)
        Me.Controls.Add(Me.LblUnitCaption2)
        Me.Controls.Add(Me.LblMiscItemID)
        Me.Controls.Add(Me.ButtEnvelopeColor)
        Me.Controls.Add(Me.ComEnvelopeLayer)
        Me.Controls.Add(Me.ComEnvelopeLineType)
        Me.Controls.Add(Me.GropLine)
        Me.Controls.Add(Me.GroupLine11)
        Me.Controls.Add(Me.GroupLine6)
        Me.Controls.Add(Me.GroupLine10)
        Me.Controls.Add(Me.GroupLine9)
        Me.Name = "MiscClt"
        Me.Size = New System.Drawing.Size(567, 431)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        CType(Me.NumericList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericDisplayProp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericItemID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericSolTextProp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents ComboEnvLweight As ComboBox
    Public WithEvents LblEnvelopeUnit As Label
    Public WithEvents TxtEnvelopeLineTypeScale As TextBox
    Friend WithEvents Panel6 As Panel
    Friend WithEvents RadEurope As RadioButton
    Friend WithEvents RadUs As RadioButton
    Friend WithEvents GroupLine7 As HyDrawControls.GroupLine
    Public WithEvents ChkCommandLine As CheckBox
    Public WithEvents chkChangeSymbolColor As CheckBox
    Public WithEvents ChkPropertyLoadbehavior As CheckBox
    Friend WithEvents NumericList As NumericUpDown
    Friend WithEvents NumericDisplayProp As NumericUpDown
    Public WithEvents ChkExplorerLoadbehavior As CheckBox
    Friend WithEvents lblThickness As Label
    Friend WithEvents NumericItemID As NumericUpDown
    Friend WithEvents LblMiscScale As Label
    Friend WithEvents LblEnveloperLayer As Label
    Friend WithEvents LblEnvelopeType As Label
    Public WithEvents LblMiscDFormats As Label
    Friend WithEvents LblMiscColor As Label
    Public WithEvents LblUnitCaption1 As Label
    Public WithEvents LblMiscListItems As Label
    Public WithEvents LblUnitCaption3 As Label
    Public WithEvents LblUnitCaption2 As Label
    Public WithEvents LblMiscItemID As Label
    Public WithEvents ButtEnvelopeColor As Button
    Public WithEvents ComEnvelopeLayer As ComboBox
    Public WithEvents ComEnvelopeLineType As ComboBox
    Friend WithEvents GropLine As HyDrawControls.GroupLine
    Friend WithEvents GroupLine11 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine6 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine10 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine9 As HyDrawControls.GroupLine
    Friend WithEvents ToolTipSettings As ToolTip
    Friend WithEvents ColorDialog1 As ColorDialog
    Public WithEvents LblUnitCaption4 As Label
    Public WithEvents LblSolText As Label
    Friend WithEvents NumericSolTextProp As NumericUpDown
End Class
