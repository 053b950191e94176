<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FAccessory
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ButSave = New System.Windows.Forms.Button()
        Me.ButRemove = New System.Windows.Forms.Button()
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.ButAdd = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ButtSearch = New System.Windows.Forms.Button()
        Me.RbtnLinked = New System.Windows.Forms.RadioButton()
        Me.RBtnAll = New System.Windows.Forms.RadioButton()
        Me.PanelOptions = New System.Windows.Forms.Panel()
        Me.LblType = New System.Windows.Forms.Label()
        Me.ComboCompType = New System.Windows.Forms.ComboBox()
        Me.CombManufacturer = New TalvaBex.VESTCheckComboBox.CheckedComboBox()
        Me.ChkCompAsAcc = New System.Windows.Forms.CheckBox()
        Me.lblManufacturer = New System.Windows.Forms.Label()
        Me.ButtnClear = New System.Windows.Forms.Button()
        Me.PanelResults = New System.Windows.Forms.Panel()
        Me.PanelDGV = New System.Windows.Forms.Panel()
        Me.DGVAll = New System.Windows.Forms.DataGridView()
        Me.PanelResultLable = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PanelFirstSearchProperty = New System.Windows.Forms.Panel()
        Me.txtModelCode = New System.Windows.Forms.TextBox()
        Me.LblModelCode = New System.Windows.Forms.Label()
        Me.PanelAllAccessories = New System.Windows.Forms.Panel()
        Me.PanelResizable = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.DGVSelected = New System.Windows.Forms.DataGridView()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.PanelType = New System.Windows.Forms.Panel()
        Me.GrpDescription = New HyDrawControls.GroupLine()
        Me.PanelLinkedAcc = New System.Windows.Forms.Panel()
        Me.DGVLinked = New System.Windows.Forms.DataGridView()
        Me.ModelCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Manufacturer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Discription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Size = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RatedFlow = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Quantity = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IsAdded = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.PanelActions = New System.Windows.Forms.Panel()
        Me.PanelMain = New System.Windows.Forms.Panel()
        Me.PanelLibSwitching = New System.Windows.Forms.Panel()
        Me.rbLocalComponentData = New System.Windows.Forms.RadioButton()
        Me.RbtOEM = New System.Windows.Forms.RadioButton()
        Me.PanelOptions.SuspendLayout()
        Me.PanelResults.SuspendLayout()
        Me.PanelDGV.SuspendLayout()
        CType(Me.DGVAll, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelResultLable.SuspendLayout()
        Me.PanelFirstSearchProperty.SuspendLayout()
        Me.PanelAllAccessories.SuspendLayout()
        Me.PanelResizable.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.DGVSelected, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.PanelType.SuspendLayout()
        Me.PanelLinkedAcc.SuspendLayout()
        CType(Me.DGVLinked, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelActions.SuspendLayout()
        Me.PanelMain.SuspendLayout()
        Me.PanelLibSwitching.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButSave
        '
        Me.ButSave.AccessibleName = "ButSave"
        Me.ButSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButSave.Enabled = False
        Me.ButSave.Location = New System.Drawing.Point(396, 9)
        Me.ButSave.Name = "ButSave"
        Me.ButSave.Size = New System.Drawing.Size(75, 25)
        Me.ButSave.TabIndex = 1
        Me.ButSave.Text = "OK"
        Me.ButSave.UseVisualStyleBackColor = True
        '
        'ButRemove
        '
        Me.ButRemove.AccessibleName = "ButRemove"
        Me.ButRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButRemove.Enabled = False
        Me.ButRemove.Location = New System.Drawing.Point(479, 2)
        Me.ButRemove.Name = "ButRemove"
        Me.ButRemove.Size = New System.Drawing.Size(75, 25)
        Me.ButRemove.TabIndex = 4
        Me.ButRemove.Text = "Remove"
        Me.ButRemove.UseVisualStyleBackColor = True
        '
        'ButCancel
        '
        Me.ButCancel.AccessibleName = "ButCancel"
        Me.ButCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButCancel.Location = New System.Drawing.Point(478, 9)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButCancel.TabIndex = 0
        Me.ButCancel.Text = "Cancel"
        Me.ButCancel.UseVisualStyleBackColor = True
        '
        'ButAdd
        '
        Me.ButAdd.AccessibleName = "ButAdd"
        Me.ButAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButAdd.Enabled = False
        Me.ButAdd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButAdd.Location = New System.Drawing.Point(479, 6)
        Me.ButAdd.Name = "ButAdd"
        Me.ButAdd.Size = New System.Drawing.Size(75, 25)
        Me.ButAdd.TabIndex = 3
        Me.ButAdd.Text = "Add"
        Me.ButAdd.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AccessibleName = "Label4"
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(7, 31)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(108, 13)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Selected accessories"
        '
        'ButtSearch
        '
        Me.ButtSearch.AccessibleName = "ButtSearch"
        Me.ButtSearch.Location = New System.Drawing.Point(398, 14)
        Me.ButtSearch.Name = "ButtSearch"
        Me.ButtSearch.Size = New System.Drawing.Size(75, 25)
        Me.ButtSearch.TabIndex = 17
        Me.ButtSearch.Text = "Search"
        Me.ButtSearch.UseVisualStyleBackColor = True
        '
        'RbtnLinked
        '
        Me.RbtnLinked.AccessibleName = "RbtnLinked"
        Me.RbtnLinked.AutoSize = True
        Me.RbtnLinked.Location = New System.Drawing.Point(10, 8)
        Me.RbtnLinked.Name = "RbtnLinked"
        Me.RbtnLinked.Size = New System.Drawing.Size(156, 17)
        Me.RbtnLinked.TabIndex = 145
        Me.RbtnLinked.TabStop = True
        Me.RbtnLinked.Text = "Accessories linked to model"
        Me.RbtnLinked.UseVisualStyleBackColor = True
        '
        'RBtnAll
        '
        Me.RBtnAll.AccessibleName = "RBtnAll"
        Me.RBtnAll.AutoSize = True
        Me.RBtnAll.Location = New System.Drawing.Point(282, 8)
        Me.RBtnAll.Name = "RBtnAll"
        Me.RBtnAll.Size = New System.Drawing.Size(96, 17)
        Me.RBtnAll.TabIndex = 146
        Me.RBtnAll.TabStop = True
        Me.RBtnAll.Text = "All Accessories"
        Me.RBtnAll.UseVisualStyleBackColor = True
        '
        'PanelOptions
        '
        Me.PanelOptions.Controls.Add(Me.LblType)
        Me.PanelOptions.Controls.Add(Me.ComboCompType)
        Me.PanelOptions.Controls.Add(Me.CombManufacturer)
        Me.PanelOptions.Controls.Add(Me.ChkCompAsAcc)
        Me.PanelOptions.Controls.Add(Me.lblManufacturer)
        Me.PanelOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelOptions.Location = New System.Drawing.Point(0, 0)
        Me.PanelOptions.Name = "PanelOptions"
        Me.PanelOptions.Size = New System.Drawing.Size(563, 75)
        Me.PanelOptions.TabIndex = 207
        '
        'LblType
        '
        Me.LblType.AccessibleName = "LblType"
        Me.LblType.AutoSize = True
        Me.LblType.Location = New System.Drawing.Point(192, 30)
        Me.LblType.Name = "LblType"
        Me.LblType.Size = New System.Drawing.Size(83, 13)
        Me.LblType.TabIndex = 213
        Me.LblType.Text = "Accessory Type"
        '
        'ComboCompType
        '
        Me.ComboCompType.AccessibleName = "ComboCompType"
        Me.ComboCompType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboCompType.FormattingEnabled = True
        Me.ComboCompType.Location = New System.Drawing.Point(195, 47)
        Me.ComboCompType.Name = "ComboCompType"
        Me.ComboCompType.Size = New System.Drawing.Size(358, 21)
        Me.ComboCompType.TabIndex = 212
        '
        'CombManufacturer
        '
        Me.CombManufacturer.CheckOnClick = True
        Me.CombManufacturer.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.CombManufacturer.DropDownHeight = 1
        Me.CombManufacturer.FormattingEnabled = True
        Me.CombManufacturer.IntegralHeight = False
        Me.CombManufacturer.Location = New System.Drawing.Point(10, 47)
        Me.CombManufacturer.Name = "CombManufacturer"
        Me.CombManufacturer.Size = New System.Drawing.Size(174, 21)
        Me.CombManufacturer.TabIndex = 211
        Me.CombManufacturer.ValueSeparator = ";"
        '
        'ChkCompAsAcc
        '
        Me.ChkCompAsAcc.AccessibleName = "ChkCompAsAcc"
        Me.ChkCompAsAcc.AutoSize = True
        Me.ChkCompAsAcc.Location = New System.Drawing.Point(10, 6)
        Me.ChkCompAsAcc.Name = "ChkCompAsAcc"
        Me.ChkCompAsAcc.Size = New System.Drawing.Size(166, 17)
        Me.ChkCompAsAcc.TabIndex = 148
        Me.ChkCompAsAcc.Text = "Use component as accessory"
        Me.ChkCompAsAcc.UseVisualStyleBackColor = True
        '
        'lblManufacturer
        '
        Me.lblManufacturer.AccessibleName = "lblManufacturer"
        Me.lblManufacturer.AutoSize = True
        Me.lblManufacturer.BackColor = System.Drawing.SystemColors.Control
        Me.lblManufacturer.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblManufacturer.Location = New System.Drawing.Point(10, 31)
        Me.lblManufacturer.Name = "lblManufacturer"
        Me.lblManufacturer.Size = New System.Drawing.Size(70, 13)
        Me.lblManufacturer.TabIndex = 210
        Me.lblManufacturer.Text = "Manufacturer"
        '
        'ButtnClear
        '
        Me.ButtnClear.AccessibleName = "ButtnClear"
        Me.ButtnClear.Location = New System.Drawing.Point(478, 14)
        Me.ButtnClear.Name = "ButtnClear"
        Me.ButtnClear.Size = New System.Drawing.Size(75, 25)
        Me.ButtnClear.TabIndex = 208
        Me.ButtnClear.Text = "Reset"
        Me.ButtnClear.UseVisualStyleBackColor = True
        '
        'PanelResults
        '
        Me.PanelResults.Controls.Add(Me.PanelDGV)
        Me.PanelResults.Controls.Add(Me.PanelResultLable)
        Me.PanelResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelResults.Location = New System.Drawing.Point(0, 42)
        Me.PanelResults.Name = "PanelResults"
        Me.PanelResults.Padding = New System.Windows.Forms.Padding(10, 2, 10, 0)
        Me.PanelResults.Size = New System.Drawing.Size(563, 248)
        Me.PanelResults.TabIndex = 208
        '
        'PanelDGV
        '
        Me.PanelDGV.Controls.Add(Me.DGVAll)
        Me.PanelDGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDGV.Location = New System.Drawing.Point(10, 21)
        Me.PanelDGV.Name = "PanelDGV"
        Me.PanelDGV.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.PanelDGV.Size = New System.Drawing.Size(543, 227)
        Me.PanelDGV.TabIndex = 211
        '
        'DGVAll
        '
        Me.DGVAll.AccessibleName = "DGVAll"
        Me.DGVAll.AllowUserToAddRows = False
        Me.DGVAll.AllowUserToDeleteRows = False
        Me.DGVAll.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DGVAll.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DGVAll.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DGVAll.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DGVAll.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.DGVAll.ColumnHeadersHeight = 26
        Me.DGVAll.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DGVAll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGVAll.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGVAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DGVAll.Location = New System.Drawing.Point(0, 3)
        Me.DGVAll.Margin = New System.Windows.Forms.Padding(5)
        Me.DGVAll.MultiSelect = False
        Me.DGVAll.Name = "DGVAll"
        Me.DGVAll.RowHeadersVisible = False
        Me.DGVAll.RowTemplate.Height = 20
        Me.DGVAll.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVAll.ShowCellErrors = False
        Me.DGVAll.ShowEditingIcon = False
        Me.DGVAll.ShowRowErrors = False
        Me.DGVAll.Size = New System.Drawing.Size(543, 224)
        Me.DGVAll.TabIndex = 208
        '
        'PanelResultLable
        '
        Me.PanelResultLable.Controls.Add(Me.Label1)
        Me.PanelResultLable.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelResultLable.Location = New System.Drawing.Point(10, 2)
        Me.PanelResultLable.Name = "PanelResultLable"
        Me.PanelResultLable.Padding = New System.Windows.Forms.Padding(0, 0, 0, 4)
        Me.PanelResultLable.Size = New System.Drawing.Size(543, 19)
        Me.PanelResultLable.TabIndex = 210
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Search results"
        '
        'PanelFirstSearchProperty
        '
        Me.PanelFirstSearchProperty.AccessibleName = "PanelFirstSearchProperty"
        Me.PanelFirstSearchProperty.AutoSize = True
        Me.PanelFirstSearchProperty.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PanelFirstSearchProperty.Controls.Add(Me.txtModelCode)
        Me.PanelFirstSearchProperty.Controls.Add(Me.ButtnClear)
        Me.PanelFirstSearchProperty.Controls.Add(Me.LblModelCode)
        Me.PanelFirstSearchProperty.Controls.Add(Me.ButtSearch)
        Me.PanelFirstSearchProperty.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelFirstSearchProperty.Location = New System.Drawing.Point(0, 0)
        Me.PanelFirstSearchProperty.Name = "PanelFirstSearchProperty"
        Me.PanelFirstSearchProperty.Size = New System.Drawing.Size(563, 42)
        Me.PanelFirstSearchProperty.TabIndex = 212
        '
        'txtModelCode
        '
        Me.txtModelCode.AccessibleName = "txtModelCode"
        Me.txtModelCode.Location = New System.Drawing.Point(11, 18)
        Me.txtModelCode.Name = "txtModelCode"
        Me.txtModelCode.Size = New System.Drawing.Size(174, 20)
        Me.txtModelCode.TabIndex = 213
        '
        'LblModelCode
        '
        Me.LblModelCode.AccessibleName = "Label3"
        Me.LblModelCode.AutoSize = True
        Me.LblModelCode.Location = New System.Drawing.Point(8, 3)
        Me.LblModelCode.Name = "LblModelCode"
        Me.LblModelCode.Size = New System.Drawing.Size(64, 13)
        Me.LblModelCode.TabIndex = 212
        Me.LblModelCode.Text = "Model Code"
        '
        'PanelAllAccessories
        '
        Me.PanelAllAccessories.Controls.Add(Me.PanelResizable)
        Me.PanelAllAccessories.Controls.Add(Me.PanelOptions)
        Me.PanelAllAccessories.Controls.Add(Me.Panel1)
        Me.PanelAllAccessories.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelAllAccessories.Location = New System.Drawing.Point(0, 42)
        Me.PanelAllAccessories.Name = "PanelAllAccessories"
        Me.PanelAllAccessories.Size = New System.Drawing.Size(563, 551)
        Me.PanelAllAccessories.TabIndex = 213
        '
        'PanelResizable
        '
        Me.PanelResizable.Controls.Add(Me.PanelResults)
        Me.PanelResizable.Controls.Add(Me.PanelFirstSearchProperty)
        Me.PanelResizable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelResizable.Location = New System.Drawing.Point(0, 75)
        Me.PanelResizable.Name = "PanelResizable"
        Me.PanelResizable.Size = New System.Drawing.Size(563, 290)
        Me.PanelResizable.TabIndex = 213
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.ButAdd)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 365)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(563, 186)
        Me.Panel1.TabIndex = 214
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Panel4)
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 46)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(563, 140)
        Me.Panel2.TabIndex = 210
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.DGVSelected)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Padding = New System.Windows.Forms.Padding(10, 1, 10, 4)
        Me.Panel4.Size = New System.Drawing.Size(563, 110)
        Me.Panel4.TabIndex = 211
        '
        'DGVSelected
        '
        Me.DGVSelected.AccessibleName = "DGVSelected"
        Me.DGVSelected.AllowUserToAddRows = False
        Me.DGVSelected.AllowUserToDeleteRows = False
        Me.DGVSelected.AllowUserToResizeRows = False
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DGVSelected.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle2
        Me.DGVSelected.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DGVSelected.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DGVSelected.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.DGVSelected.ColumnHeadersHeight = 26
        Me.DGVSelected.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DGVSelected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGVSelected.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DGVSelected.Location = New System.Drawing.Point(10, 1)
        Me.DGVSelected.Margin = New System.Windows.Forms.Padding(5)
        Me.DGVSelected.MultiSelect = False
        Me.DGVSelected.Name = "DGVSelected"
        Me.DGVSelected.RowHeadersVisible = False
        Me.DGVSelected.RowTemplate.Height = 20
        Me.DGVSelected.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVSelected.ShowCellErrors = False
        Me.DGVSelected.ShowEditingIcon = False
        Me.DGVSelected.ShowRowErrors = False
        Me.DGVSelected.Size = New System.Drawing.Size(543, 105)
        Me.DGVSelected.TabIndex = 209
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.ButRemove)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 110)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(563, 30)
        Me.Panel3.TabIndex = 210
        '
        'PanelType
        '
        Me.PanelType.Controls.Add(Me.GrpDescription)
        Me.PanelType.Controls.Add(Me.RbtnLinked)
        Me.PanelType.Controls.Add(Me.RBtnAll)
        Me.PanelType.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelType.Location = New System.Drawing.Point(0, 0)
        Me.PanelType.Name = "PanelType"
        Me.PanelType.Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.PanelType.Size = New System.Drawing.Size(562, 42)
        Me.PanelType.TabIndex = 215
        '
        'GrpDescription
        '
        Me.GrpDescription.AccessibleName = "GroupLine"
        Me.GrpDescription.Caption = "Search criteria"
        Me.GrpDescription.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GrpDescription.LineColor = System.Drawing.Color.DarkGray
        Me.GrpDescription.Location = New System.Drawing.Point(0, 28)
        Me.GrpDescription.Margin = New System.Windows.Forms.Padding(0)
        Me.GrpDescription.Name = "GrpDescription"
        Me.GrpDescription.Padding = New System.Windows.Forms.Padding(8, 0, 10, 2)
        Me.GrpDescription.Size = New System.Drawing.Size(552, 14)
        Me.GrpDescription.TabIndex = 147
        Me.GrpDescription.TextColor = System.Drawing.Color.Black
        '
        'PanelLinkedAcc
        '
        Me.PanelLinkedAcc.Controls.Add(Me.DGVLinked)
        Me.PanelLinkedAcc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelLinkedAcc.Location = New System.Drawing.Point(563, 42)
        Me.PanelLinkedAcc.Name = "PanelLinkedAcc"
        Me.PanelLinkedAcc.Padding = New System.Windows.Forms.Padding(10, 8, 10, 10)
        Me.PanelLinkedAcc.Size = New System.Drawing.Size(0, 551)
        Me.PanelLinkedAcc.TabIndex = 216
        '
        'DGVLinked
        '
        Me.DGVLinked.AccessibleName = "DGVLinked"
        Me.DGVLinked.AllowUserToAddRows = False
        Me.DGVLinked.AllowUserToDeleteRows = False
        Me.DGVLinked.AllowUserToResizeRows = False
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.Beige
        Me.DGVLinked.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle3
        Me.DGVLinked.BackgroundColor = System.Drawing.Color.White
        Me.DGVLinked.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGVLinked.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DGVLinked.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVLinked.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ModelCode, Me.Manufacturer, Me.Discription, Me.Size, Me.RatedFlow, Me.Quantity, Me.IsAdded})
        Me.DGVLinked.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGVLinked.Location = New System.Drawing.Point(10, 8)
        Me.DGVLinked.Name = "DGVLinked"
        Me.DGVLinked.RowHeadersVisible = False
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.DGVLinked.RowsDefaultCellStyle = DataGridViewCellStyle5
        Me.DGVLinked.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVLinked.Size = New System.Drawing.Size(0, 533)
        Me.DGVLinked.TabIndex = 13
        '
        'ModelCode
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.ModelCode.DefaultCellStyle = DataGridViewCellStyle6
        Me.ModelCode.Frozen = True
        Me.ModelCode.HeaderText = "Model Code"
        Me.ModelCode.Name = "ModelCode"
        Me.ModelCode.ReadOnly = True
        '
        'Manufacturer
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Manufacturer.DefaultCellStyle = DataGridViewCellStyle7
        Me.Manufacturer.Frozen = True
        Me.Manufacturer.HeaderText = "Manufacturer"
        Me.Manufacturer.Name = "Manufacturer"
        Me.Manufacturer.ReadOnly = True
        '
        'Discription
        '
        Me.Discription.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Discription.DefaultCellStyle = DataGridViewCellStyle8
        Me.Discription.Frozen = True
        Me.Discription.HeaderText = "Discription"
        Me.Discription.Name = "Discription"
        Me.Discription.ReadOnly = True
        Me.Discription.Width = 180
        '
        'Size
        '
        Me.Size.Frozen = True
        Me.Size.HeaderText = "Size"
        Me.Size.Name = "Size"
        '
        'RatedFlow
        '
        Me.RatedFlow.Frozen = True
        Me.RatedFlow.HeaderText = "Rated Flow"
        Me.RatedFlow.Name = "RatedFlow"
        '
        'Quantity
        '
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Quantity.DefaultCellStyle = DataGridViewCellStyle9
        Me.Quantity.Frozen = True
        Me.Quantity.HeaderText = "Quantity"
        Me.Quantity.Name = "Quantity"
        Me.Quantity.ReadOnly = True
        Me.Quantity.Width = 60
        '
        'IsAdded
        '
        Me.IsAdded.HeaderText = "Included"
        Me.IsAdded.Name = "IsAdded"
        Me.IsAdded.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.IsAdded.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.IsAdded.Width = 50
        '
        'PanelActions
        '
        Me.PanelActions.Controls.Add(Me.ButSave)
        Me.PanelActions.Controls.Add(Me.ButCancel)
        Me.PanelActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelActions.Location = New System.Drawing.Point(0, 593)
        Me.PanelActions.Name = "PanelActions"
        Me.PanelActions.Size = New System.Drawing.Size(562, 43)
        Me.PanelActions.TabIndex = 217
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.PanelLinkedAcc)
        Me.PanelMain.Controls.Add(Me.PanelAllAccessories)
        Me.PanelMain.Controls.Add(Me.PanelType)
        Me.PanelMain.Controls.Add(Me.PanelActions)
        Me.PanelMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelMain.Location = New System.Drawing.Point(0, 30)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(562, 636)
        Me.PanelMain.TabIndex = 218
        '
        'PanelLibSwitching
        '
        Me.PanelLibSwitching.Controls.Add(Me.rbLocalComponentData)
        Me.PanelLibSwitching.Controls.Add(Me.RbtOEM)
        Me.PanelLibSwitching.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelLibSwitching.Location = New System.Drawing.Point(0, 0)
        Me.PanelLibSwitching.Name = "PanelLibSwitching"
        Me.PanelLibSwitching.Size = New System.Drawing.Size(562, 30)
        Me.PanelLibSwitching.TabIndex = 219
        '
        'rbLocalComponentData
        '
        Me.rbLocalComponentData.AccessibleName = "rbLocalComponentData"
        Me.rbLocalComponentData.AutoSize = True
        Me.rbLocalComponentData.Location = New System.Drawing.Point(10, 7)
        Me.rbLocalComponentData.Name = "rbLocalComponentData"
        Me.rbLocalComponentData.Size = New System.Drawing.Size(94, 17)
        Me.rbLocalComponentData.TabIndex = 182
        Me.rbLocalComponentData.Text = "My local library"
        Me.rbLocalComponentData.UseVisualStyleBackColor = True
        '
        'RbtOEM
        '
        Me.RbtOEM.AccessibleName = "RbtOEM"
        Me.RbtOEM.AutoSize = True
        Me.RbtOEM.Location = New System.Drawing.Point(282, 7)
        Me.RbtOEM.Name = "RbtOEM"
        Me.RbtOEM.Size = New System.Drawing.Size(132, 17)
        Me.RbtOEM.TabIndex = 181
        Me.RbtOEM.Text = "Manufacturer Supplied"
        Me.RbtOEM.UseVisualStyleBackColor = True
        Me.RbtOEM.Visible = False
        '
        'FAccessory
        '
        Me.AcceptButton = Me.ButSave
        Me.AccessibleName = "FAccessory"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButCancel
        Me.ClientSize = New System.Drawing.Size(562, 666)
        Me.Controls.Add(Me.PanelMain)
        Me.Controls.Add(Me.PanelLibSwitching)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(578, 705)
        Me.Name = "FAccessory"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Select Accessories from Library"
        Me.PanelOptions.ResumeLayout(False)
        Me.PanelOptions.PerformLayout()
        Me.PanelResults.ResumeLayout(False)
        Me.PanelDGV.ResumeLayout(False)
        CType(Me.DGVAll, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelResultLable.ResumeLayout(False)
        Me.PanelResultLable.PerformLayout()
        Me.PanelFirstSearchProperty.ResumeLayout(False)
        Me.PanelFirstSearchProperty.PerformLayout()
        Me.PanelAllAccessories.ResumeLayout(False)
        Me.PanelResizable.ResumeLayout(False)
        Me.PanelResizable.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        CType(Me.DGVSelected, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.PanelType.ResumeLayout(False)
        Me.PanelType.PerformLayout()
        Me.PanelLinkedAcc.ResumeLayout(False)
        CType(Me.DGVLinked, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelActions.ResumeLayout(False)
        Me.PanelMain.ResumeLayout(False)
        Me.PanelLibSwitching.ResumeLayout(False)
        Me.PanelLibSwitching.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButSave As System.Windows.Forms.Button
    Friend WithEvents ButRemove As System.Windows.Forms.Button
    Friend WithEvents ButCancel As System.Windows.Forms.Button
    Friend WithEvents ButAdd As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ButtSearch As System.Windows.Forms.Button
    Friend WithEvents RbtnLinked As System.Windows.Forms.RadioButton
    Friend WithEvents RBtnAll As System.Windows.Forms.RadioButton
    Friend WithEvents ButtnClear As System.Windows.Forms.Button
    Friend WithEvents PanelResults As System.Windows.Forms.Panel
    Friend WithEvents DGVAll As System.Windows.Forms.DataGridView
    Friend WithEvents PanelOptions As System.Windows.Forms.Panel
    Friend WithEvents PanelFirstSearchProperty As System.Windows.Forms.Panel
    Friend WithEvents ChkCompAsAcc As System.Windows.Forms.CheckBox
    Friend WithEvents PanelAllAccessories As System.Windows.Forms.Panel
    Friend WithEvents PanelDGV As System.Windows.Forms.Panel
    Friend WithEvents PanelResultLable As System.Windows.Forms.Panel
    Friend WithEvents PanelResizable As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PanelType As System.Windows.Forms.Panel
    Friend WithEvents PanelLinkedAcc As System.Windows.Forms.Panel
    Friend WithEvents PanelActions As System.Windows.Forms.Panel
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents DGVSelected As System.Windows.Forms.DataGridView
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents DGVLinked As System.Windows.Forms.DataGridView
    Friend WithEvents ModelCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Manufacturer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Discription As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Size As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RatedFlow As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Quantity As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IsAdded As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents GrpDescription As HyDrawControls.GroupLine
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PanelLibSwitching As System.Windows.Forms.Panel
    Friend WithEvents RbtOEM As System.Windows.Forms.RadioButton
    Friend WithEvents rbLocalComponentData As System.Windows.Forms.RadioButton
    Friend WithEvents LblType As System.Windows.Forms.Label
    Friend WithEvents ComboCompType As System.Windows.Forms.ComboBox
    Friend WithEvents CombManufacturer As VESTCheckComboBox.CheckedComboBox
    Friend WithEvents lblManufacturer As System.Windows.Forms.Label
    Friend WithEvents txtModelCode As System.Windows.Forms.TextBox
    Friend WithEvents LblModelCode As System.Windows.Forms.Label
End Class
