<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FComponentSelect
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.rbLocalComponentData = New System.Windows.Forms.RadioButton()
        Me.rbVESTOnlineData = New System.Windows.Forms.RadioButton()
        Me.TxtModelFamily = New System.Windows.Forms.TextBox()
        Me.LblModelFamily = New System.Windows.Forms.Label()
        Me.txtDesignPropTest = New System.Windows.Forms.TextBox()
        Me.TxtModelCode = New System.Windows.Forms.TextBox()
        Me.LblModelCode = New System.Windows.Forms.Label()
        Me.LblManufacturer = New System.Windows.Forms.Label()
        Me.lblDesignPropTest = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.rbAllModels = New System.Windows.Forms.RadioButton()
        Me.rbLinkedModels = New System.Windows.Forms.RadioButton()
        Me.panelAccessories = New System.Windows.Forms.Panel()
        Me.RadReplace = New System.Windows.Forms.RadioButton()
        Me.RadAdd = New System.Windows.Forms.RadioButton()
        Me.ChkIncludeAcces = New System.Windows.Forms.CheckBox()
        Me.StatusLbl = New System.Windows.Forms.Label()
        Me.GroupLine2 = New HyDrawControls.GroupLine()
        Me.ButtCancel = New System.Windows.Forms.Button()
        Me.ButtSearch = New System.Windows.Forms.Button()
        Me.ButtOK = New System.Windows.Forms.Button()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.RbtOEM = New System.Windows.Forms.RadioButton()
        Me.ComManufacturer = New TalvaBex.VESTCheckComboBox.CheckedComboBox()
        Me.GroupLine3 = New HyDrawControls.GroupLine()
        Me.PanelFirstSearchProperty = New System.Windows.Forms.Panel()
        Me.Prop1Operator = New System.Windows.Forms.Label()
        Me.Range1 = New System.Windows.Forms.Label()
        Me.DGVModelProperties = New TalvaBex.SafeDataGridView()
        Me.PanelLast = New System.Windows.Forms.Panel()
        Me.PanelDGV = New System.Windows.Forms.Panel()
        Me.PanelSearchButton = New System.Windows.Forms.Panel()
        Me.ButtnClear = New System.Windows.Forms.Button()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.Panel2.SuspendLayout()
        Me.panelAccessories.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.PanelFirstSearchProperty.SuspendLayout()
        CType(Me.DGVModelProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelLast.SuspendLayout()
        Me.PanelDGV.SuspendLayout()
        Me.PanelSearchButton.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(1, 20)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'rbLocalComponentData
        '
        Me.rbLocalComponentData.AccessibleName = "rbLocalComponentData"
        Me.rbLocalComponentData.AutoSize = True
        Me.rbLocalComponentData.Location = New System.Drawing.Point(10, 8)
        Me.rbLocalComponentData.Name = "rbLocalComponentData"
        Me.rbLocalComponentData.Size = New System.Drawing.Size(94, 17)
        Me.rbLocalComponentData.TabIndex = 15
        Me.rbLocalComponentData.Text = "My local library"
        Me.rbLocalComponentData.UseVisualStyleBackColor = True
        '
        'rbVESTOnlineData
        '
        Me.rbVESTOnlineData.AccessibleName = "rbVESTOnlineData"
        Me.rbVESTOnlineData.AutoSize = True
        Me.rbVESTOnlineData.Location = New System.Drawing.Point(195, 8)
        Me.rbVESTOnlineData.Name = "rbVESTOnlineData"
        Me.rbVESTOnlineData.Size = New System.Drawing.Size(126, 17)
        Me.rbVESTOnlineData.TabIndex = 15
        Me.rbVESTOnlineData.Text = "CydeVik.com"
        Me.rbVESTOnlineData.UseVisualStyleBackColor = True
        '
        'TxtModelFamily
        '
        Me.TxtModelFamily.AccessibleName = "TxtModelFamily"
        Me.TxtModelFamily.Location = New System.Drawing.Point(10, 66)
        Me.TxtModelFamily.Name = "TxtModelFamily"
        Me.TxtModelFamily.Size = New System.Drawing.Size(175, 20)
        Me.TxtModelFamily.TabIndex = 174
        '
        'LblModelFamily
        '
        Me.LblModelFamily.AccessibleName = "LblModelFamily"
        Me.LblModelFamily.AutoSize = True
        Me.LblModelFamily.Location = New System.Drawing.Point(7, 48)
        Me.LblModelFamily.Name = "LblModelFamily"
        Me.LblModelFamily.Size = New System.Drawing.Size(68, 13)
        Me.LblModelFamily.TabIndex = 173
        Me.LblModelFamily.Text = "Model Family"
        '
        'txtDesignPropTest
        '
        Me.txtDesignPropTest.AccessibleName = "txtDesignPropTest"
        Me.txtDesignPropTest.Location = New System.Drawing.Point(10, 21)
        Me.txtDesignPropTest.Name = "txtDesignPropTest"
        Me.txtDesignPropTest.Size = New System.Drawing.Size(175, 20)
        Me.txtDesignPropTest.TabIndex = 153
        Me.txtDesignPropTest.Visible = False
        '
        'TxtModelCode
        '
        Me.TxtModelCode.AccessibleName = "TxtModelCode"
        Me.TxtModelCode.Location = New System.Drawing.Point(195, 66)
        Me.TxtModelCode.Name = "TxtModelCode"
        Me.TxtModelCode.Size = New System.Drawing.Size(175, 20)
        Me.TxtModelCode.TabIndex = 151
        '
        'LblModelCode
        '
        Me.LblModelCode.AccessibleName = "LblModelCode"
        Me.LblModelCode.AutoSize = True
        Me.LblModelCode.Location = New System.Drawing.Point(192, 48)
        Me.LblModelCode.Name = "LblModelCode"
        Me.LblModelCode.Size = New System.Drawing.Size(64, 13)
        Me.LblModelCode.TabIndex = 149
        Me.LblModelCode.Text = "Model Code"
        '
        'LblManufacturer
        '
        Me.LblManufacturer.AccessibleName = "LblManufacturer"
        Me.LblManufacturer.AutoSize = True
        Me.LblManufacturer.Location = New System.Drawing.Point(377, 48)
        Me.LblManufacturer.Name = "LblManufacturer"
        Me.LblManufacturer.Size = New System.Drawing.Size(70, 13)
        Me.LblManufacturer.TabIndex = 147
        Me.LblManufacturer.Text = "Manufacturer"
        '
        'lblDesignPropTest
        '
        Me.lblDesignPropTest.AccessibleName = "lblDesignPropTest"
        Me.lblDesignPropTest.AutoSize = True
        Me.lblDesignPropTest.Location = New System.Drawing.Point(7, 4)
        Me.lblDesignPropTest.Name = "lblDesignPropTest"
        Me.lblDesignPropTest.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDesignPropTest.Size = New System.Drawing.Size(52, 13)
        Me.lblDesignPropTest.TabIndex = 137
        Me.lblDesignPropTest.Text = "Property1"
        Me.lblDesignPropTest.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDesignPropTest.Visible = False
        '
        'Panel2
        '
        Me.Panel2.AccessibleName = "Panel2"
        Me.Panel2.Controls.Add(Me.rbAllModels)
        Me.Panel2.Controls.Add(Me.rbLinkedModels)
        Me.Panel2.Location = New System.Drawing.Point(7, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(378, 28)
        Me.Panel2.TabIndex = 196
        '
        'rbAllModels
        '
        Me.rbAllModels.AccessibleName = "rbAllModels"
        Me.rbAllModels.AutoSize = True
        Me.rbAllModels.Location = New System.Drawing.Point(188, 3)
        Me.rbAllModels.Name = "rbAllModels"
        Me.rbAllModels.Size = New System.Drawing.Size(72, 17)
        Me.rbAllModels.TabIndex = 15
        Me.rbAllModels.Text = "All models"
        Me.rbAllModels.UseVisualStyleBackColor = True
        '
        'rbLinkedModels
        '
        Me.rbLinkedModels.AccessibleName = "rbLinkedModels"
        Me.rbLinkedModels.AutoSize = True
        Me.rbLinkedModels.Checked = True
        Me.rbLinkedModels.Location = New System.Drawing.Point(3, 3)
        Me.rbLinkedModels.Name = "rbLinkedModels"
        Me.rbLinkedModels.Size = New System.Drawing.Size(137, 17)
        Me.rbLinkedModels.TabIndex = 14
        Me.rbLinkedModels.TabStop = True
        Me.rbLinkedModels.Text = "Models linked to symbol"
        Me.rbLinkedModels.UseVisualStyleBackColor = True
        '
        'panelAccessories
        '
        Me.panelAccessories.AccessibleName = "panelAccessories"
        Me.panelAccessories.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.panelAccessories.Controls.Add(Me.RadReplace)
        Me.panelAccessories.Controls.Add(Me.RadAdd)
        Me.panelAccessories.Enabled = False
        Me.panelAccessories.Location = New System.Drawing.Point(12, 24)
        Me.panelAccessories.Name = "panelAccessories"
        Me.panelAccessories.Size = New System.Drawing.Size(286, 32)
        Me.panelAccessories.TabIndex = 195
        '
        'RadReplace
        '
        Me.RadReplace.AccessibleName = "RadReplace"
        Me.RadReplace.AutoSize = True
        Me.RadReplace.Checked = True
        Me.RadReplace.Location = New System.Drawing.Point(16, 2)
        Me.RadReplace.Name = "RadReplace"
        Me.RadReplace.Size = New System.Drawing.Size(65, 17)
        Me.RadReplace.TabIndex = 1
        Me.RadReplace.TabStop = True
        Me.RadReplace.Text = "Replace"
        Me.RadReplace.UseVisualStyleBackColor = True
        '
        'RadAdd
        '
        Me.RadAdd.AccessibleName = "RadAdd"
        Me.RadAdd.AutoSize = True
        Me.RadAdd.Location = New System.Drawing.Point(95, 2)
        Me.RadAdd.Name = "RadAdd"
        Me.RadAdd.Size = New System.Drawing.Size(44, 17)
        Me.RadAdd.TabIndex = 0
        Me.RadAdd.Text = "Add"
        Me.RadAdd.UseVisualStyleBackColor = True
        '
        'ChkIncludeAcces
        '
        Me.ChkIncludeAcces.AccessibleName = "ChkIncludeAcces"
        Me.ChkIncludeAcces.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ChkIncludeAcces.AutoSize = True
        Me.ChkIncludeAcces.Checked = True
        Me.ChkIncludeAcces.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkIncludeAcces.Location = New System.Drawing.Point(12, 6)
        Me.ChkIncludeAcces.Name = "ChkIncludeAcces"
        Me.ChkIncludeAcces.Size = New System.Drawing.Size(120, 17)
        Me.ChkIncludeAcces.TabIndex = 194
        Me.ChkIncludeAcces.Text = "Include accessories"
        Me.ChkIncludeAcces.UseVisualStyleBackColor = True
        '
        'StatusLbl
        '
        Me.StatusLbl.AccessibleName = "StatusLbl"
        Me.StatusLbl.AutoSize = True
        Me.StatusLbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StatusLbl.Location = New System.Drawing.Point(405, 10)
        Me.StatusLbl.Name = "StatusLbl"
        Me.StatusLbl.Size = New System.Drawing.Size(102, 13)
        Me.StatusLbl.TabIndex = 193
        Me.StatusLbl.Text = "Populating models..."
        Me.StatusLbl.Visible = False
        '
        'GroupLine2
        '
        Me.GroupLine2.AccessibleName = "GroupLine2"
        Me.GroupLine2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupLine2.Caption = "Search results"
        Me.GroupLine2.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine2.Location = New System.Drawing.Point(7, 36)
        Me.GroupLine2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine2.Name = "GroupLine2"
        Me.GroupLine2.Size = New System.Drawing.Size(749, 15)
        Me.GroupLine2.TabIndex = 190
        Me.GroupLine2.TabStop = False
        Me.GroupLine2.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'ButtCancel
        '
        Me.ButtCancel.AccessibleName = "ButtCancel"
        Me.ButtCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtCancel.Location = New System.Drawing.Point(679, 22)
        Me.ButtCancel.Name = "ButtCancel"
        Me.ButtCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButtCancel.TabIndex = 189
        Me.ButtCancel.Text = "Cancel"
        Me.ButtCancel.UseVisualStyleBackColor = True
        '
        'ButtSearch
        '
        Me.ButtSearch.AccessibleName = "ButtSearch"
        Me.ButtSearch.Location = New System.Drawing.Point(602, 7)
        Me.ButtSearch.Name = "ButtSearch"
        Me.ButtSearch.Size = New System.Drawing.Size(75, 25)
        Me.ButtSearch.TabIndex = 191
        Me.ButtSearch.Text = "Search"
        Me.ButtSearch.UseVisualStyleBackColor = True
        '
        'ButtOK
        '
        Me.ButtOK.AccessibleName = "ButtOK"
        Me.ButtOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtOK.Location = New System.Drawing.Point(602, 22)
        Me.ButtOK.Name = "ButtOK"
        Me.ButtOK.Size = New System.Drawing.Size(75, 25)
        Me.ButtOK.TabIndex = 188
        Me.ButtOK.Text = "OK"
        Me.ButtOK.UseVisualStyleBackColor = True
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.RbtOEM)
        Me.PanelTop.Controls.Add(Me.ComManufacturer)
        Me.PanelTop.Controls.Add(Me.GroupLine3)
        Me.PanelTop.Controls.Add(Me.rbLocalComponentData)
        Me.PanelTop.Controls.Add(Me.rbVESTOnlineData)
        Me.PanelTop.Controls.Add(Me.TxtModelFamily)
        Me.PanelTop.Controls.Add(Me.LblManufacturer)
        Me.PanelTop.Controls.Add(Me.LblModelCode)
        Me.PanelTop.Controls.Add(Me.TxtModelCode)
        Me.PanelTop.Controls.Add(Me.LblModelFamily)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(766, 90)
        Me.PanelTop.TabIndex = 204
        '
        'RbtOEM
        '
        Me.RbtOEM.AccessibleName = "RbtOEM"
        Me.RbtOEM.AutoSize = True
        Me.RbtOEM.Location = New System.Drawing.Point(381, 8)
        Me.RbtOEM.Name = "RbtOEM"
        Me.RbtOEM.Size = New System.Drawing.Size(129, 17)
        Me.RbtOEM.TabIndex = 180
        Me.RbtOEM.Text = "Manufacturer Certified"
        Me.RbtOEM.UseVisualStyleBackColor = True
        Me.RbtOEM.Visible = False
        '
        'ComManufacturer
        '
        Me.ComManufacturer.AccessibleName = "ComManufacturer"
        Me.ComManufacturer.CheckOnClick = True
        Me.ComManufacturer.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.ComManufacturer.DropDownHeight = 1
        Me.ComManufacturer.FormattingEnabled = True
        Me.ComManufacturer.IntegralHeight = False
        Me.ComManufacturer.Location = New System.Drawing.Point(380, 65)
        Me.ComManufacturer.Name = "ComManufacturer"
        Me.ComManufacturer.Size = New System.Drawing.Size(175, 21)
        Me.ComManufacturer.TabIndex = 178
        Me.ComManufacturer.ValueSeparator = ";"
        '
        'GroupLine3
        '
        Me.GroupLine3.AccessibleName = "GroupLine3"
        Me.GroupLine3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupLine3.BackColor = System.Drawing.SystemColors.Control
        Me.GroupLine3.Caption = "Search criteria"
        Me.GroupLine3.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine3.Location = New System.Drawing.Point(7, 28)
        Me.GroupLine3.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine3.Name = "GroupLine3"
        Me.GroupLine3.Size = New System.Drawing.Size(752, 17)
        Me.GroupLine3.TabIndex = 177
        Me.GroupLine3.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'PanelFirstSearchProperty
        '
        Me.PanelFirstSearchProperty.AccessibleName = "PanelFirstSearchProperty"
        Me.PanelFirstSearchProperty.AutoSize = True
        Me.PanelFirstSearchProperty.Controls.Add(Me.Prop1Operator)
        Me.PanelFirstSearchProperty.Controls.Add(Me.Range1)
        Me.PanelFirstSearchProperty.Controls.Add(Me.txtDesignPropTest)
        Me.PanelFirstSearchProperty.Controls.Add(Me.lblDesignPropTest)
        Me.PanelFirstSearchProperty.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelFirstSearchProperty.Location = New System.Drawing.Point(0, 90)
        Me.PanelFirstSearchProperty.Name = "PanelFirstSearchProperty"
        Me.PanelFirstSearchProperty.Size = New System.Drawing.Size(766, 44)
        Me.PanelFirstSearchProperty.TabIndex = 205
        '
        'Prop1Operator
        '
        Me.Prop1Operator.AccessibleName = "Prop1Operator"
        Me.Prop1Operator.AutoSize = True
        Me.Prop1Operator.Location = New System.Drawing.Point(70, 3)
        Me.Prop1Operator.Name = "Prop1Operator"
        Me.Prop1Operator.Size = New System.Drawing.Size(0, 13)
        Me.Prop1Operator.TabIndex = 206
        Me.Prop1Operator.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Prop1Operator.Visible = False
        '
        'Range1
        '
        Me.Range1.AccessibleName = "Range1"
        Me.Range1.AutoSize = True
        Me.Range1.Location = New System.Drawing.Point(157, 4)
        Me.Range1.Name = "Range1"
        Me.Range1.Size = New System.Drawing.Size(27, 13)
        Me.Range1.TabIndex = 205
        Me.Range1.Text = "Rng"
        Me.Range1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Range1.Visible = False
        '
        'DGVModelProperties
        '
        Me.DGVModelProperties.AccessibleName = "DGVModelProperties"
        Me.DGVModelProperties.AllowUserToAddRows = False
        Me.DGVModelProperties.AllowUserToDeleteRows = False
        Me.DGVModelProperties.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DGVModelProperties.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DGVModelProperties.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGVModelProperties.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DGVModelProperties.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DGVModelProperties.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGVModelProperties.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.DGVModelProperties.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGVModelProperties.DefaultCellStyle = DataGridViewCellStyle3
        Me.DGVModelProperties.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGVModelProperties.Location = New System.Drawing.Point(10, 2)
        Me.DGVModelProperties.Margin = New System.Windows.Forms.Padding(0)
        Me.DGVModelProperties.MultiSelect = False
        Me.DGVModelProperties.Name = "DGVModelProperties"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGVModelProperties.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DGVModelProperties.RowHeadersVisible = False
        Me.DGVModelProperties.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVModelProperties.ShowCellErrors = False
        Me.DGVModelProperties.ShowEditingIcon = False
        Me.DGVModelProperties.ShowRowErrors = False
        Me.DGVModelProperties.Size = New System.Drawing.Size(746, 397)
        Me.DGVModelProperties.TabIndex = 214
        '
        'PanelLast
        '
        Me.PanelLast.AccessibleName = "PanelLast"
        Me.PanelLast.Controls.Add(Me.PanelDGV)
        Me.PanelLast.Controls.Add(Me.PanelSearchButton)
        Me.PanelLast.Controls.Add(Me.PanelBottom)
        Me.PanelLast.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelLast.Location = New System.Drawing.Point(0, 134)
        Me.PanelLast.Name = "PanelLast"
        Me.PanelLast.Size = New System.Drawing.Size(766, 517)
        Me.PanelLast.TabIndex = 176
        '
        'PanelDGV
        '
        Me.PanelDGV.AccessibleName = "PanelDGV"
        Me.PanelDGV.Controls.Add(Me.DGVModelProperties)
        Me.PanelDGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDGV.Location = New System.Drawing.Point(0, 56)
        Me.PanelDGV.Margin = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.PanelDGV.Name = "PanelDGV"
        Me.PanelDGV.Size = New System.Drawing.Size(766, 402)
        Me.PanelDGV.TabIndex = 214
        '
        'PanelSearchButton
        '
        Me.PanelSearchButton.Controls.Add(Me.GroupLine2)
        Me.PanelSearchButton.Controls.Add(Me.StatusLbl)
        Me.PanelSearchButton.Controls.Add(Me.ButtnClear)
        Me.PanelSearchButton.Controls.Add(Me.ButtSearch)
        Me.PanelSearchButton.Controls.Add(Me.Panel2)
        Me.PanelSearchButton.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelSearchButton.Location = New System.Drawing.Point(0, 0)
        Me.PanelSearchButton.Name = "PanelSearchButton"
        Me.PanelSearchButton.Size = New System.Drawing.Size(766, 56)
        Me.PanelSearchButton.TabIndex = 213
        '
        'ButtnClear
        '
        Me.ButtnClear.AccessibleName = "ButtnClear"
        Me.ButtnClear.Location = New System.Drawing.Point(682, 7)
        Me.ButtnClear.Name = "ButtnClear"
        Me.ButtnClear.Size = New System.Drawing.Size(75, 25)
        Me.ButtnClear.TabIndex = 191
        Me.ButtnClear.Text = "Reset"
        Me.ButtnClear.UseVisualStyleBackColor = True
        '
        'PanelBottom
        '
        Me.PanelBottom.AccessibleName = "PanelBottom"
        Me.PanelBottom.Controls.Add(Me.ChkIncludeAcces)
        Me.PanelBottom.Controls.Add(Me.ButtOK)
        Me.PanelBottom.Controls.Add(Me.ButtCancel)
        Me.PanelBottom.Controls.Add(Me.panelAccessories)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 458)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(766, 59)
        Me.PanelBottom.TabIndex = 211
        '
        'FComponentSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(766, 651)
        Me.Controls.Add(Me.PanelLast)
        Me.Controls.Add(Me.PanelFirstSearchProperty)
        Me.Controls.Add(Me.PanelTop)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(782, 650)
        Me.Name = "FComponentSelect"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Select from Library"
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.panelAccessories.ResumeLayout(False)
        Me.panelAccessories.PerformLayout()
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        Me.PanelFirstSearchProperty.ResumeLayout(False)
        Me.PanelFirstSearchProperty.PerformLayout()
        CType(Me.DGVModelProperties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelLast.ResumeLayout(False)
        Me.PanelDGV.ResumeLayout(False)
        Me.PanelSearchButton.ResumeLayout(False)
        Me.PanelSearchButton.PerformLayout()
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelBottom.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents rbLocalComponentData As System.Windows.Forms.RadioButton
    Friend WithEvents rbVESTOnlineData As System.Windows.Forms.RadioButton
    Friend WithEvents TxtModelFamily As System.Windows.Forms.TextBox
    Friend WithEvents LblModelFamily As System.Windows.Forms.Label
    Friend WithEvents txtDesignPropTest As System.Windows.Forms.TextBox
    Friend WithEvents TxtModelCode As System.Windows.Forms.TextBox
    Friend WithEvents LblModelCode As System.Windows.Forms.Label
    Friend WithEvents LblManufacturer As System.Windows.Forms.Label
    Friend WithEvents lblDesignPropTest As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents rbAllModels As System.Windows.Forms.RadioButton
    Friend WithEvents rbLinkedModels As System.Windows.Forms.RadioButton
    Friend WithEvents panelAccessories As System.Windows.Forms.Panel
    Friend WithEvents RadReplace As System.Windows.Forms.RadioButton
    Friend WithEvents RadAdd As System.Windows.Forms.RadioButton
    Friend WithEvents ChkIncludeAcces As System.Windows.Forms.CheckBox
    Friend WithEvents StatusLbl As System.Windows.Forms.Label
    Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
    Friend WithEvents ButtCancel As System.Windows.Forms.Button
    Friend WithEvents ButtSearch As System.Windows.Forms.Button
    Friend WithEvents ButtOK As System.Windows.Forms.Button
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents PanelFirstSearchProperty As System.Windows.Forms.Panel
    Friend WithEvents PanelLast As System.Windows.Forms.Panel
    Friend WithEvents PanelSearchButton As System.Windows.Forms.Panel
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents DGVModelProperties As TalvaBex.SafeDataGridView
    Friend WithEvents txtDesignProp1com As System.Windows.Forms.ComboBox
    Friend WithEvents txtDesignProp2com As System.Windows.Forms.ComboBox
    Friend WithEvents txtDesignProp3com As System.Windows.Forms.ComboBox
    Friend WithEvents txtDesignProp4com As System.Windows.Forms.ComboBox
    Friend WithEvents txtDesignProp5com As System.Windows.Forms.ComboBox
    Friend WithEvents txtDesignProp6com As System.Windows.Forms.ComboBox
    Friend WithEvents txtDesignProp7com As System.Windows.Forms.ComboBox
    Friend WithEvents txtDesignProp8com As System.Windows.Forms.ComboBox
    Friend WithEvents PanelDGV As System.Windows.Forms.Panel
    Friend WithEvents ButtnClear As System.Windows.Forms.Button
    Friend WithEvents Prop1Operator As System.Windows.Forms.Label
    Friend WithEvents Range1 As System.Windows.Forms.Label
    Friend WithEvents GroupLine3 As HyDrawControls.GroupLine
    Friend WithEvents ComManufacturer As TalvaBex.VESTCheckComboBox.CheckedComboBox
    Friend WithEvents RbtOEM As System.Windows.Forms.RadioButton
End Class
