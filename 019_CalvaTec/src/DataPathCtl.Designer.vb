<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataPathCtl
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
        Me.components = New System.ComponentModel.Container
        Me.LblCorpData = New System.Windows.Forms.Label
        Me.TextCorporateDataPath = New System.Windows.Forms.TextBox
        Me.BtnCorporateData = New System.Windows.Forms.Button
        Me.ChkIsCorporateDataAccess = New System.Windows.Forms.CheckBox
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.ToolTipSettings = New System.Windows.Forms.ToolTip(Me.components)
        Me.BtnCorporateSubSystem = New System.Windows.Forms.Button
        Me.BtnCorporateSymbolLibrary = New System.Windows.Forms.Button
        Me.BtnCorporateSymbolLibrarySQL = New System.Windows.Forms.Button
        Me.BtnCorporateSubSystemSQL = New System.Windows.Forms.Button
        Me.CommandLibraryDataPathBrowseSQL = New System.Windows.Forms.Button
        Me.CommandStackDataPathBrowseSQL = New System.Windows.Forms.Button
        Me.CommandCompDataPathBrowse = New System.Windows.Forms.Button
        Me.CommandLibraryDataPathBrowse = New System.Windows.Forms.Button
        Me.CommandStackDataPathBrowse = New System.Windows.Forms.Button
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupLine3 = New HyDrawControls.GroupLine
        Me.TextCorporateSymLibPath = New System.Windows.Forms.TextBox
        Me.TextCorporateSubSysPath = New System.Windows.Forms.TextBox
        Me.LblCorpSymbol = New System.Windows.Forms.Label
        Me.LblCorpSubSystem = New System.Windows.Forms.Label
        Me.rdbbtnMSAcess = New System.Windows.Forms.RadioButton
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.PanelMSSQLCorporate = New System.Windows.Forms.Panel
        Me.TxtCorporateDatabasenameSQL = New System.Windows.Forms.TextBox
        Me.TxtCorporateUserNameSQL = New System.Windows.Forms.TextBox
        Me.TxtCorporatePwdSQL = New System.Windows.Forms.TextBox
        Me.TxtCorporateServerNameSQL = New System.Windows.Forms.TextBox
        Me.GroupLine5 = New HyDrawControls.GroupLine
        Me.TextCorporateSubSysPathSQL = New System.Windows.Forms.TextBox
        Me.TextCorporateSymLibPathSQL = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.ChkIsCorporateDataSQL = New System.Windows.Forms.CheckBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.PanelMSSQLLocal = New System.Windows.Forms.Panel
        Me.TxtLocalDatabasenameSQL = New System.Windows.Forms.TextBox
        Me.TxtLocalPwdSQL = New System.Windows.Forms.TextBox
        Me.TxtLocalUserNameSQL = New System.Windows.Forms.TextBox
        Me.GroupLine4 = New HyDrawControls.GroupLine
        Me.TxtLocalServerNameSQL = New System.Windows.Forms.TextBox
        Me.TextStackDataPathSQL = New System.Windows.Forms.TextBox
        Me.TextLibraryDataPathSQL = New System.Windows.Forms.TextBox
        Me.LabelServerName = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.ChkIsLocalDataSQL = New System.Windows.Forms.CheckBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.LabelUserName = New System.Windows.Forms.Label
        Me.LabelPassword = New System.Windows.Forms.Label
        Me.PanelMSAccessCorporate = New System.Windows.Forms.Panel
        Me.PanelMSAccessLocal = New System.Windows.Forms.Panel
        Me.TextStackDataPath = New System.Windows.Forms.TextBox
        Me.TextLibraryDataPath = New System.Windows.Forms.TextBox
        Me.TextCompDataPath = New System.Windows.Forms.TextBox
        Me.GroupLine6 = New HyDrawControls.GroupLine
        Me.ChkIsLocalDataAccess = New System.Windows.Forms.CheckBox
        Me.LblLocalData = New System.Windows.Forms.Label
        Me.LblLocSymbol = New System.Windows.Forms.Label
        Me.LblLocSubSystem = New System.Windows.Forms.Label
        Me.rdbbtnMSSQL = New System.Windows.Forms.RadioButton
        Me.PanelSelectDatabase = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.GroupLine1 = New HyDrawControls.GroupLine
        Me.RBtnLocal = New System.Windows.Forms.RadioButton
        Me.RBtnCorporate = New System.Windows.Forms.RadioButton
        Me.LblDatabase = New HyDrawControls.GroupLine
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker
        Me.Panel2.SuspendLayout()
        Me.PanelMSSQLCorporate.SuspendLayout()
        Me.PanelMSSQLLocal.SuspendLayout()
        Me.PanelMSAccessCorporate.SuspendLayout()
        Me.PanelMSAccessLocal.SuspendLayout()
        Me.PanelSelectDatabase.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LblCorpData
        '
        Me.LblCorpData.AccessibleName = "LblCorpData"
        Me.LblCorpData.AutoSize = True
        Me.LblCorpData.Location = New System.Drawing.Point(3, 35)
        Me.LblCorpData.Margin = New System.Windows.Forms.Padding(0)
        Me.LblCorpData.Name = "LblCorpData"
        Me.LblCorpData.Size = New System.Drawing.Size(30, 13)
        Me.LblCorpData.TabIndex = 133
        Me.LblCorpData.Text = "Data"
        '
        'TextCorporateDataPath
        '
        Me.TextCorporateDataPath.AcceptsReturn = True
        Me.TextCorporateDataPath.AccessibleName = "TextCorporateDataPath"
        Me.TextCorporateDataPath.BackColor = System.Drawing.SystemColors.Window
        Me.TextCorporateDataPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextCorporateDataPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextCorporateDataPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextCorporateDataPath.Location = New System.Drawing.Point(6, 53)
        Me.TextCorporateDataPath.MaxLength = 0
        Me.TextCorporateDataPath.Name = "TextCorporateDataPath"
        Me.TextCorporateDataPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextCorporateDataPath.Size = New System.Drawing.Size(530, 20)
        Me.TextCorporateDataPath.TabIndex = 104
        '
        'BtnCorporateData
        '
        Me.BtnCorporateData.AccessibleName = "BtnCorporateData"
        Me.BtnCorporateData.BackColor = System.Drawing.SystemColors.Control
        Me.BtnCorporateData.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnCorporateData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCorporateData.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnCorporateData.Location = New System.Drawing.Point(542, 49)
        Me.BtnCorporateData.Name = "BtnCorporateData"
        Me.BtnCorporateData.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnCorporateData.Size = New System.Drawing.Size(75, 25)
        Me.BtnCorporateData.TabIndex = 105
        Me.BtnCorporateData.Text = "Browse..."
        Me.ToolTipSettings.SetToolTip(Me.BtnCorporateData, "…\HyDraw Library\Data")
        Me.BtnCorporateData.UseVisualStyleBackColor = True
        '
        'ChkIsCorporateDataAccess
        '
        Me.ChkIsCorporateDataAccess.AccessibleName = "ChkIsCorporateDataAccess"
        Me.ChkIsCorporateDataAccess.AutoSize = True
        Me.ChkIsCorporateDataAccess.BackColor = System.Drawing.Color.Transparent
        Me.ChkIsCorporateDataAccess.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkIsCorporateDataAccess.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkIsCorporateDataAccess.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkIsCorporateDataAccess.Location = New System.Drawing.Point(6, 180)
        Me.ChkIsCorporateDataAccess.Name = "ChkIsCorporateDataAccess"
        Me.ChkIsCorporateDataAccess.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkIsCorporateDataAccess.Size = New System.Drawing.Size(118, 17)
        Me.ChkIsCorporateDataAccess.TabIndex = 110
        Me.ChkIsCorporateDataAccess.Text = "Enable modification"
        Me.ChkIsCorporateDataAccess.UseVisualStyleBackColor = False
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'BtnCorporateSubSystem
        '
        Me.BtnCorporateSubSystem.AccessibleName = "BtnCorporateSubSystem"
        Me.BtnCorporateSubSystem.BackColor = System.Drawing.SystemColors.Control
        Me.BtnCorporateSubSystem.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnCorporateSubSystem.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCorporateSubSystem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnCorporateSubSystem.Location = New System.Drawing.Point(542, 147)
        Me.BtnCorporateSubSystem.Name = "BtnCorporateSubSystem"
        Me.BtnCorporateSubSystem.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnCorporateSubSystem.Size = New System.Drawing.Size(75, 25)
        Me.BtnCorporateSubSystem.TabIndex = 109
        Me.BtnCorporateSubSystem.Text = "Browse..."
        Me.ToolTipSettings.SetToolTip(Me.BtnCorporateSubSystem, "…\HyDraw Library\Sub-system")
        Me.BtnCorporateSubSystem.UseVisualStyleBackColor = True
        '
        'BtnCorporateSymbolLibrary
        '
        Me.BtnCorporateSymbolLibrary.AccessibleName = "BtnCorporateSymbolLibrary"
        Me.BtnCorporateSymbolLibrary.BackColor = System.Drawing.SystemColors.Control
        Me.BtnCorporateSymbolLibrary.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnCorporateSymbolLibrary.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCorporateSymbolLibrary.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnCorporateSymbolLibrary.Location = New System.Drawing.Point(542, 98)
        Me.BtnCorporateSymbolLibrary.Name = "BtnCorporateSymbolLibrary"
        Me.BtnCorporateSymbolLibrary.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnCorporateSymbolLibrary.Size = New System.Drawing.Size(75, 25)
        Me.BtnCorporateSymbolLibrary.TabIndex = 107
        Me.BtnCorporateSymbolLibrary.Text = "Browse..."
        Me.ToolTipSettings.SetToolTip(Me.BtnCorporateSymbolLibrary, "…\HyDraw Library\Symbol Library")
        Me.BtnCorporateSymbolLibrary.UseVisualStyleBackColor = True
        '
        'BtnCorporateSymbolLibrarySQL
        '
        Me.BtnCorporateSymbolLibrarySQL.AccessibleName = "BtnCorporateSymbolLibrarySQL"
        Me.BtnCorporateSymbolLibrarySQL.BackColor = System.Drawing.SystemColors.Control
        Me.BtnCorporateSymbolLibrarySQL.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnCorporateSymbolLibrarySQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCorporateSymbolLibrarySQL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnCorporateSymbolLibrarySQL.Location = New System.Drawing.Point(542, 139)
        Me.BtnCorporateSymbolLibrarySQL.Name = "BtnCorporateSymbolLibrarySQL"
        Me.BtnCorporateSymbolLibrarySQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnCorporateSymbolLibrarySQL.Size = New System.Drawing.Size(75, 25)
        Me.BtnCorporateSymbolLibrarySQL.TabIndex = 121
        Me.BtnCorporateSymbolLibrarySQL.Text = "Browse..."
        Me.ToolTipSettings.SetToolTip(Me.BtnCorporateSymbolLibrarySQL, "…\HyDraw Library\Symbol Library")
        Me.BtnCorporateSymbolLibrarySQL.UseVisualStyleBackColor = True
        '
        'BtnCorporateSubSystemSQL
        '
        Me.BtnCorporateSubSystemSQL.AccessibleName = "BtnCorporateSubSystemSQL"
        Me.BtnCorporateSubSystemSQL.BackColor = System.Drawing.SystemColors.Control
        Me.BtnCorporateSubSystemSQL.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnCorporateSubSystemSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCorporateSubSystemSQL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnCorporateSubSystemSQL.Location = New System.Drawing.Point(542, 188)
        Me.BtnCorporateSubSystemSQL.Name = "BtnCorporateSubSystemSQL"
        Me.BtnCorporateSubSystemSQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnCorporateSubSystemSQL.Size = New System.Drawing.Size(75, 25)
        Me.BtnCorporateSubSystemSQL.TabIndex = 123
        Me.BtnCorporateSubSystemSQL.Text = "Browse..."
        Me.ToolTipSettings.SetToolTip(Me.BtnCorporateSubSystemSQL, "…\HyDraw Library\Sub-system")
        Me.BtnCorporateSubSystemSQL.UseVisualStyleBackColor = True
        '
        'CommandLibraryDataPathBrowseSQL
        '
        Me.CommandLibraryDataPathBrowseSQL.AccessibleName = "CommandLibraryDataPathBrowseSQL"
        Me.CommandLibraryDataPathBrowseSQL.BackColor = System.Drawing.SystemColors.Control
        Me.CommandLibraryDataPathBrowseSQL.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandLibraryDataPathBrowseSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandLibraryDataPathBrowseSQL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandLibraryDataPathBrowseSQL.Location = New System.Drawing.Point(542, 139)
        Me.CommandLibraryDataPathBrowseSQL.Name = "CommandLibraryDataPathBrowseSQL"
        Me.CommandLibraryDataPathBrowseSQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandLibraryDataPathBrowseSQL.Size = New System.Drawing.Size(75, 25)
        Me.CommandLibraryDataPathBrowseSQL.TabIndex = 121
        Me.CommandLibraryDataPathBrowseSQL.Text = "Browse..."
        Me.ToolTipSettings.SetToolTip(Me.CommandLibraryDataPathBrowseSQL, "…\HyDraw Library\Symbol Library")
        Me.CommandLibraryDataPathBrowseSQL.UseVisualStyleBackColor = True
        '
        'CommandStackDataPathBrowseSQL
        '
        Me.CommandStackDataPathBrowseSQL.AccessibleName = "CommandStackDataPathBrowseSQL"
        Me.CommandStackDataPathBrowseSQL.BackColor = System.Drawing.SystemColors.Control
        Me.CommandStackDataPathBrowseSQL.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandStackDataPathBrowseSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandStackDataPathBrowseSQL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandStackDataPathBrowseSQL.Location = New System.Drawing.Point(542, 188)
        Me.CommandStackDataPathBrowseSQL.Name = "CommandStackDataPathBrowseSQL"
        Me.CommandStackDataPathBrowseSQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandStackDataPathBrowseSQL.Size = New System.Drawing.Size(75, 25)
        Me.CommandStackDataPathBrowseSQL.TabIndex = 123
        Me.CommandStackDataPathBrowseSQL.Text = "Browse..."
        Me.ToolTipSettings.SetToolTip(Me.CommandStackDataPathBrowseSQL, "…\HyDraw Library\Sub-system")
        Me.CommandStackDataPathBrowseSQL.UseVisualStyleBackColor = True
        '
        'CommandCompDataPathBrowse
        '
        Me.CommandCompDataPathBrowse.AccessibleName = "CommandCompDataPathBrowse"
        Me.CommandCompDataPathBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.CommandCompDataPathBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandCompDataPathBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandCompDataPathBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandCompDataPathBrowse.Location = New System.Drawing.Point(542, 49)
        Me.CommandCompDataPathBrowse.Name = "CommandCompDataPathBrowse"
        Me.CommandCompDataPathBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandCompDataPathBrowse.Size = New System.Drawing.Size(75, 25)
        Me.CommandCompDataPathBrowse.TabIndex = 137
        Me.CommandCompDataPathBrowse.Text = "Browse..."
        Me.ToolTipSettings.SetToolTip(Me.CommandCompDataPathBrowse, "…\HyDraw Library\Data")
        Me.CommandCompDataPathBrowse.UseVisualStyleBackColor = True
        '
        'CommandLibraryDataPathBrowse
        '
        Me.CommandLibraryDataPathBrowse.AccessibleName = "CommandLibraryDataPathBrowse"
        Me.CommandLibraryDataPathBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.CommandLibraryDataPathBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandLibraryDataPathBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandLibraryDataPathBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandLibraryDataPathBrowse.Location = New System.Drawing.Point(542, 98)
        Me.CommandLibraryDataPathBrowse.Name = "CommandLibraryDataPathBrowse"
        Me.CommandLibraryDataPathBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandLibraryDataPathBrowse.Size = New System.Drawing.Size(75, 25)
        Me.CommandLibraryDataPathBrowse.TabIndex = 139
        Me.CommandLibraryDataPathBrowse.Text = "Browse..."
        Me.ToolTipSettings.SetToolTip(Me.CommandLibraryDataPathBrowse, "…\HyDraw Library\Symbol Library")
        Me.CommandLibraryDataPathBrowse.UseVisualStyleBackColor = True
        '
        'CommandStackDataPathBrowse
        '
        Me.CommandStackDataPathBrowse.AccessibleName = "CommandStackDataPathBrowse"
        Me.CommandStackDataPathBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.CommandStackDataPathBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandStackDataPathBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandStackDataPathBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandStackDataPathBrowse.Location = New System.Drawing.Point(542, 147)
        Me.CommandStackDataPathBrowse.Name = "CommandStackDataPathBrowse"
        Me.CommandStackDataPathBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandStackDataPathBrowse.Size = New System.Drawing.Size(75, 25)
        Me.CommandStackDataPathBrowse.TabIndex = 141
        Me.CommandStackDataPathBrowse.Text = "Browse..."
        Me.ToolTipSettings.SetToolTip(Me.CommandStackDataPathBrowse, "…\HyDraw Library\Sub-system")
        Me.CommandStackDataPathBrowse.UseVisualStyleBackColor = True
        '
        'ImageList2
        '
        Me.ImageList2.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList2.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        '
        'GroupLine3
        '
        Me.GroupLine3.AccessibleName = "LblLibrary"
        Me.GroupLine3.Caption = "Corporate Library"
        Me.GroupLine3.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine3.Location = New System.Drawing.Point(4, 15)
        Me.GroupLine3.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine3.Name = "GroupLine3"
        Me.GroupLine3.Size = New System.Drawing.Size(612, 19)
        Me.GroupLine3.TabIndex = 136
        Me.GroupLine3.TabStop = False
        Me.GroupLine3.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'TextCorporateSymLibPath
        '
        Me.TextCorporateSymLibPath.AcceptsReturn = True
        Me.TextCorporateSymLibPath.AccessibleName = "TextCorporateSymLibPath"
        Me.TextCorporateSymLibPath.BackColor = System.Drawing.SystemColors.Window
        Me.TextCorporateSymLibPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextCorporateSymLibPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextCorporateSymLibPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextCorporateSymLibPath.Location = New System.Drawing.Point(6, 102)
        Me.TextCorporateSymLibPath.MaxLength = 0
        Me.TextCorporateSymLibPath.Name = "TextCorporateSymLibPath"
        Me.TextCorporateSymLibPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextCorporateSymLibPath.Size = New System.Drawing.Size(530, 20)
        Me.TextCorporateSymLibPath.TabIndex = 106
        '
        'TextCorporateSubSysPath
        '
        Me.TextCorporateSubSysPath.AcceptsReturn = True
        Me.TextCorporateSubSysPath.AccessibleName = "TextCorporateSubSysPath"
        Me.TextCorporateSubSysPath.BackColor = System.Drawing.SystemColors.Window
        Me.TextCorporateSubSysPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextCorporateSubSysPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextCorporateSubSysPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextCorporateSubSysPath.Location = New System.Drawing.Point(6, 151)
        Me.TextCorporateSubSysPath.MaxLength = 0
        Me.TextCorporateSubSysPath.Name = "TextCorporateSubSysPath"
        Me.TextCorporateSubSysPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextCorporateSubSysPath.Size = New System.Drawing.Size(530, 20)
        Me.TextCorporateSubSysPath.TabIndex = 108
        '
        'LblCorpSymbol
        '
        Me.LblCorpSymbol.AccessibleName = "LblCorpSymbol"
        Me.LblCorpSymbol.AutoSize = True
        Me.LblCorpSymbol.Location = New System.Drawing.Point(3, 82)
        Me.LblCorpSymbol.Margin = New System.Windows.Forms.Padding(0)
        Me.LblCorpSymbol.Name = "LblCorpSymbol"
        Me.LblCorpSymbol.Size = New System.Drawing.Size(46, 13)
        Me.LblCorpSymbol.TabIndex = 132
        Me.LblCorpSymbol.Text = "Symbols"
        '
        'LblCorpSubSystem
        '
        Me.LblCorpSubSystem.AccessibleName = "LblCorpSubSystem"
        Me.LblCorpSubSystem.AutoSize = True
        Me.LblCorpSubSystem.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCorpSubSystem.Location = New System.Drawing.Point(3, 131)
        Me.LblCorpSubSystem.Margin = New System.Windows.Forms.Padding(0)
        Me.LblCorpSubSystem.Name = "LblCorpSubSystem"
        Me.LblCorpSubSystem.Size = New System.Drawing.Size(66, 13)
        Me.LblCorpSubSystem.TabIndex = 134
        Me.LblCorpSubSystem.Text = "Sub-systems"
        '
        'rdbbtnMSAcess
        '
        Me.rdbbtnMSAcess.AutoSize = True
        Me.rdbbtnMSAcess.Checked = True
        Me.rdbbtnMSAcess.Location = New System.Drawing.Point(6, 20)
        Me.rdbbtnMSAcess.Name = "rdbbtnMSAcess"
        Me.rdbbtnMSAcess.Size = New System.Drawing.Size(79, 17)
        Me.rdbbtnMSAcess.TabIndex = 106
        Me.rdbbtnMSAcess.TabStop = True
        Me.rdbbtnMSAcess.Text = "MS Access"
        Me.rdbbtnMSAcess.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.PanelMSSQLCorporate)
        Me.Panel2.Controls.Add(Me.PanelMSSQLLocal)
        Me.Panel2.Controls.Add(Me.PanelMSAccessCorporate)
        Me.Panel2.Controls.Add(Me.PanelMSAccessLocal)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 65)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1300, 565)
        Me.Panel2.TabIndex = 149
        '
        'PanelMSSQLCorporate
        '
        Me.PanelMSSQLCorporate.AccessibleName = "PanelMSSQLCorporate"
        Me.PanelMSSQLCorporate.Controls.Add(Me.TxtCorporateDatabasenameSQL)
        Me.PanelMSSQLCorporate.Controls.Add(Me.TxtCorporateUserNameSQL)
        Me.PanelMSSQLCorporate.Controls.Add(Me.TxtCorporatePwdSQL)
        Me.PanelMSSQLCorporate.Controls.Add(Me.TxtCorporateServerNameSQL)
        Me.PanelMSSQLCorporate.Controls.Add(Me.GroupLine5)
        Me.PanelMSSQLCorporate.Controls.Add(Me.BtnCorporateSubSystemSQL)
        Me.PanelMSSQLCorporate.Controls.Add(Me.TextCorporateSubSysPathSQL)
        Me.PanelMSSQLCorporate.Controls.Add(Me.BtnCorporateSymbolLibrarySQL)
        Me.PanelMSSQLCorporate.Controls.Add(Me.TextCorporateSymLibPathSQL)
        Me.PanelMSSQLCorporate.Controls.Add(Me.Label5)
        Me.PanelMSSQLCorporate.Controls.Add(Me.Label1)
        Me.PanelMSSQLCorporate.Controls.Add(Me.Label2)
        Me.PanelMSSQLCorporate.Controls.Add(Me.Label7)
        Me.PanelMSSQLCorporate.Controls.Add(Me.ChkIsCorporateDataSQL)
        Me.PanelMSSQLCorporate.Controls.Add(Me.Label3)
        Me.PanelMSSQLCorporate.Controls.Add(Me.Label8)
        Me.PanelMSSQLCorporate.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelMSSQLCorporate.Location = New System.Drawing.Point(632, 300)
        Me.PanelMSSQLCorporate.Name = "PanelMSSQLCorporate"
        Me.PanelMSSQLCorporate.Size = New System.Drawing.Size(668, 265)
        Me.PanelMSSQLCorporate.TabIndex = 151
        '
        'TxtCorporateDatabasenameSQL
        '
        Me.TxtCorporateDatabasenameSQL.AccessibleName = "TxtCorporateDatabasenameSQL"
        Me.TxtCorporateDatabasenameSQL.Location = New System.Drawing.Point(418, 51)
        Me.TxtCorporateDatabasenameSQL.Name = "TxtCorporateDatabasenameSQL"
        Me.TxtCorporateDatabasenameSQL.Size = New System.Drawing.Size(198, 20)
        Me.TxtCorporateDatabasenameSQL.TabIndex = 117
        '
        'TxtCorporateUserNameSQL
        '
        Me.TxtCorporateUserNameSQL.AccessibleName = "TxtCorporateUserNameSQL"
        Me.TxtCorporateUserNameSQL.Location = New System.Drawing.Point(7, 95)
        Me.TxtCorporateUserNameSQL.Name = "TxtCorporateUserNameSQL"
        Me.TxtCorporateUserNameSQL.Size = New System.Drawing.Size(199, 20)
        Me.TxtCorporateUserNameSQL.TabIndex = 118
        '
        'TxtCorporatePwdSQL
        '
        Me.TxtCorporatePwdSQL.AccessibleName = "TxtCorporatePwdSQL"
        Me.TxtCorporatePwdSQL.Location = New System.Drawing.Point(213, 95)
        Me.TxtCorporatePwdSQL.Name = "TxtCorporatePwdSQL"
        Me.TxtCorporatePwdSQL.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtCorporatePwdSQL.Size = New System.Drawing.Size(198, 20)
        Me.TxtCorporatePwdSQL.TabIndex = 119
        '
        'TxtCorporateServerNameSQL
        '
        Me.TxtCorporateServerNameSQL.AccessibleName = "TxtCorporateServerNameSQL"
        Me.TxtCorporateServerNameSQL.Location = New System.Drawing.Point(7, 51)
        Me.TxtCorporateServerNameSQL.Name = "TxtCorporateServerNameSQL"
        Me.TxtCorporateServerNameSQL.Size = New System.Drawing.Size(404, 20)
        Me.TxtCorporateServerNameSQL.TabIndex = 116
        '
        'GroupLine5
        '
        Me.GroupLine5.AccessibleName = "LblLibrary"
        Me.GroupLine5.Caption = "Corporate Library"
        Me.GroupLine5.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine5.Location = New System.Drawing.Point(4, 15)
        Me.GroupLine5.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine5.Name = "GroupLine5"
        Me.GroupLine5.Size = New System.Drawing.Size(612, 19)
        Me.GroupLine5.TabIndex = 186
        Me.GroupLine5.TabStop = False
        Me.GroupLine5.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'TextCorporateSubSysPathSQL
        '
        Me.TextCorporateSubSysPathSQL.AcceptsReturn = True
        Me.TextCorporateSubSysPathSQL.AccessibleName = "TextCorporateSubSysPathSQL"
        Me.TextCorporateSubSysPathSQL.BackColor = System.Drawing.SystemColors.Window
        Me.TextCorporateSubSysPathSQL.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextCorporateSubSysPathSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextCorporateSubSysPathSQL.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextCorporateSubSysPathSQL.Location = New System.Drawing.Point(7, 192)
        Me.TextCorporateSubSysPathSQL.MaxLength = 0
        Me.TextCorporateSubSysPathSQL.Name = "TextCorporateSubSysPathSQL"
        Me.TextCorporateSubSysPathSQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextCorporateSubSysPathSQL.Size = New System.Drawing.Size(529, 20)
        Me.TextCorporateSubSysPathSQL.TabIndex = 122
        '
        'TextCorporateSymLibPathSQL
        '
        Me.TextCorporateSymLibPathSQL.AcceptsReturn = True
        Me.TextCorporateSymLibPathSQL.AccessibleName = "TextCorporateSymLibPathSQL"
        Me.TextCorporateSymLibPathSQL.BackColor = System.Drawing.SystemColors.Window
        Me.TextCorporateSymLibPathSQL.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextCorporateSymLibPathSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextCorporateSymLibPathSQL.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextCorporateSymLibPathSQL.Location = New System.Drawing.Point(7, 143)
        Me.TextCorporateSymLibPathSQL.MaxLength = 0
        Me.TextCorporateSymLibPathSQL.Name = "TextCorporateSymLibPathSQL"
        Me.TextCorporateSymLibPathSQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextCorporateSymLibPathSQL.Size = New System.Drawing.Size(529, 20)
        Me.TextCorporateSymLibPathSQL.TabIndex = 120
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(4, 79)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 13)
        Me.Label5.TabIndex = 183
        Me.Label5.Text = "User Name"
        '
        'Label1
        '
        Me.Label1.AccessibleName = "LblCorpSymbol"
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 123)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 13)
        Me.Label1.TabIndex = 154
        Me.Label1.Text = "Symbols"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(210, 79)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 13)
        Me.Label2.TabIndex = 184
        Me.Label2.Text = "Password"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(415, 35)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(84, 13)
        Me.Label7.TabIndex = 182
        Me.Label7.Text = "Database Name"
        '
        'ChkIsCorporateDataSQL
        '
        Me.ChkIsCorporateDataSQL.AccessibleName = "ChkIsCorporateDataSQL"
        Me.ChkIsCorporateDataSQL.AutoSize = True
        Me.ChkIsCorporateDataSQL.BackColor = System.Drawing.Color.Transparent
        Me.ChkIsCorporateDataSQL.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkIsCorporateDataSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkIsCorporateDataSQL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkIsCorporateDataSQL.Location = New System.Drawing.Point(7, 221)
        Me.ChkIsCorporateDataSQL.Name = "ChkIsCorporateDataSQL"
        Me.ChkIsCorporateDataSQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkIsCorporateDataSQL.Size = New System.Drawing.Size(118, 17)
        Me.ChkIsCorporateDataSQL.TabIndex = 124
        Me.ChkIsCorporateDataSQL.Text = "Enable modification"
        Me.ChkIsCorporateDataSQL.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.AccessibleName = "LblCorpSubSystem"
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(4, 172)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(66, 13)
        Me.Label3.TabIndex = 156
        Me.Label3.Text = "Sub-systems"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(4, 35)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(69, 13)
        Me.Label8.TabIndex = 181
        Me.Label8.Text = "Server Name"
        '
        'PanelMSSQLLocal
        '
        Me.PanelMSSQLLocal.AccessibleName = "PanelMSSQLLocal"
        Me.PanelMSSQLLocal.Controls.Add(Me.TxtLocalDatabasenameSQL)
        Me.PanelMSSQLLocal.Controls.Add(Me.TxtLocalPwdSQL)
        Me.PanelMSSQLLocal.Controls.Add(Me.TxtLocalUserNameSQL)
        Me.PanelMSSQLLocal.Controls.Add(Me.GroupLine4)
        Me.PanelMSSQLLocal.Controls.Add(Me.TxtLocalServerNameSQL)
        Me.PanelMSSQLLocal.Controls.Add(Me.CommandStackDataPathBrowseSQL)
        Me.PanelMSSQLLocal.Controls.Add(Me.TextStackDataPathSQL)
        Me.PanelMSSQLLocal.Controls.Add(Me.CommandLibraryDataPathBrowseSQL)
        Me.PanelMSSQLLocal.Controls.Add(Me.TextLibraryDataPathSQL)
        Me.PanelMSSQLLocal.Controls.Add(Me.LabelServerName)
        Me.PanelMSSQLLocal.Controls.Add(Me.Label4)
        Me.PanelMSSQLLocal.Controls.Add(Me.Label6)
        Me.PanelMSSQLLocal.Controls.Add(Me.ChkIsLocalDataSQL)
        Me.PanelMSSQLLocal.Controls.Add(Me.Label11)
        Me.PanelMSSQLLocal.Controls.Add(Me.LabelUserName)
        Me.PanelMSSQLLocal.Controls.Add(Me.LabelPassword)
        Me.PanelMSSQLLocal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMSSQLLocal.Location = New System.Drawing.Point(632, 0)
        Me.PanelMSSQLLocal.Name = "PanelMSSQLLocal"
        Me.PanelMSSQLLocal.Size = New System.Drawing.Size(668, 565)
        Me.PanelMSSQLLocal.TabIndex = 150
        '
        'TxtLocalDatabasenameSQL
        '
        Me.TxtLocalDatabasenameSQL.AccessibleName = "TxtLocalDatabasenameSQL"
        Me.TxtLocalDatabasenameSQL.Location = New System.Drawing.Point(418, 51)
        Me.TxtLocalDatabasenameSQL.Name = "TxtLocalDatabasenameSQL"
        Me.TxtLocalDatabasenameSQL.Size = New System.Drawing.Size(198, 20)
        Me.TxtLocalDatabasenameSQL.TabIndex = 117
        '
        'TxtLocalPwdSQL
        '
        Me.TxtLocalPwdSQL.AccessibleName = "TxtLocalPwdSQL"
        Me.TxtLocalPwdSQL.Location = New System.Drawing.Point(213, 95)
        Me.TxtLocalPwdSQL.Name = "TxtLocalPwdSQL"
        Me.TxtLocalPwdSQL.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtLocalPwdSQL.Size = New System.Drawing.Size(198, 20)
        Me.TxtLocalPwdSQL.TabIndex = 119
        '
        'TxtLocalUserNameSQL
        '
        Me.TxtLocalUserNameSQL.AccessibleName = "TxtLocalUserNameSQL"
        Me.TxtLocalUserNameSQL.Location = New System.Drawing.Point(7, 95)
        Me.TxtLocalUserNameSQL.Name = "TxtLocalUserNameSQL"
        Me.TxtLocalUserNameSQL.Size = New System.Drawing.Size(199, 20)
        Me.TxtLocalUserNameSQL.TabIndex = 118
        '
        'GroupLine4
        '
        Me.GroupLine4.AccessibleName = "LblLibrary"
        Me.GroupLine4.Caption = "Local Library"
        Me.GroupLine4.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine4.Location = New System.Drawing.Point(4, 15)
        Me.GroupLine4.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine4.Name = "GroupLine4"
        Me.GroupLine4.Size = New System.Drawing.Size(612, 19)
        Me.GroupLine4.TabIndex = 185
        Me.GroupLine4.TabStop = False
        Me.GroupLine4.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'TxtLocalServerNameSQL
        '
        Me.TxtLocalServerNameSQL.AccessibleName = "TxtLocalServerNameSQL"
        Me.TxtLocalServerNameSQL.Location = New System.Drawing.Point(7, 51)
        Me.TxtLocalServerNameSQL.Name = "TxtLocalServerNameSQL"
        Me.TxtLocalServerNameSQL.Size = New System.Drawing.Size(404, 20)
        Me.TxtLocalServerNameSQL.TabIndex = 116
        '
        'TextStackDataPathSQL
        '
        Me.TextStackDataPathSQL.AcceptsReturn = True
        Me.TextStackDataPathSQL.AccessibleName = "TextStackDataPathSQL"
        Me.TextStackDataPathSQL.BackColor = System.Drawing.SystemColors.Window
        Me.TextStackDataPathSQL.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextStackDataPathSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextStackDataPathSQL.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextStackDataPathSQL.Location = New System.Drawing.Point(7, 192)
        Me.TextStackDataPathSQL.MaxLength = 0
        Me.TextStackDataPathSQL.Name = "TextStackDataPathSQL"
        Me.TextStackDataPathSQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextStackDataPathSQL.Size = New System.Drawing.Size(529, 20)
        Me.TextStackDataPathSQL.TabIndex = 122
        '
        'TextLibraryDataPathSQL
        '
        Me.TextLibraryDataPathSQL.AcceptsReturn = True
        Me.TextLibraryDataPathSQL.AccessibleName = "TextLibraryDataPathSQL"
        Me.TextLibraryDataPathSQL.BackColor = System.Drawing.SystemColors.Window
        Me.TextLibraryDataPathSQL.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextLibraryDataPathSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextLibraryDataPathSQL.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextLibraryDataPathSQL.Location = New System.Drawing.Point(7, 143)
        Me.TextLibraryDataPathSQL.MaxLength = 0
        Me.TextLibraryDataPathSQL.Name = "TextLibraryDataPathSQL"
        Me.TextLibraryDataPathSQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextLibraryDataPathSQL.Size = New System.Drawing.Size(529, 20)
        Me.TextLibraryDataPathSQL.TabIndex = 120
        '
        'LabelServerName
        '
        Me.LabelServerName.AutoSize = True
        Me.LabelServerName.Location = New System.Drawing.Point(4, 35)
        Me.LabelServerName.Name = "LabelServerName"
        Me.LabelServerName.Size = New System.Drawing.Size(69, 13)
        Me.LabelServerName.TabIndex = 173
        Me.LabelServerName.Text = "Server Name"
        '
        'Label4
        '
        Me.Label4.AccessibleName = "LblLocSymbol"
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(4, 123)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(46, 13)
        Me.Label4.TabIndex = 152
        Me.Label4.Text = "Symbols"
        '
        'Label6
        '
        Me.Label6.AccessibleName = "LblLocSubSystem"
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(4, 172)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(66, 13)
        Me.Label6.TabIndex = 153
        Me.Label6.Text = "Sub-systems"
        '
        'ChkIsLocalDataSQL
        '
        Me.ChkIsLocalDataSQL.AccessibleName = "ChkIsLocalDataSQL"
        Me.ChkIsLocalDataSQL.AutoSize = True
        Me.ChkIsLocalDataSQL.BackColor = System.Drawing.Color.Transparent
        Me.ChkIsLocalDataSQL.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkIsLocalDataSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkIsLocalDataSQL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkIsLocalDataSQL.Location = New System.Drawing.Point(7, 221)
        Me.ChkIsLocalDataSQL.Name = "ChkIsLocalDataSQL"
        Me.ChkIsLocalDataSQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkIsLocalDataSQL.Size = New System.Drawing.Size(118, 17)
        Me.ChkIsLocalDataSQL.TabIndex = 124
        Me.ChkIsLocalDataSQL.Text = "Enable modification"
        Me.ChkIsLocalDataSQL.UseVisualStyleBackColor = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(415, 35)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(84, 13)
        Me.Label11.TabIndex = 174
        Me.Label11.Text = "Database Name"
        '
        'LabelUserName
        '
        Me.LabelUserName.AutoSize = True
        Me.LabelUserName.Location = New System.Drawing.Point(4, 79)
        Me.LabelUserName.Name = "LabelUserName"
        Me.LabelUserName.Size = New System.Drawing.Size(60, 13)
        Me.LabelUserName.TabIndex = 175
        Me.LabelUserName.Text = "User Name"
        '
        'LabelPassword
        '
        Me.LabelPassword.AutoSize = True
        Me.LabelPassword.Location = New System.Drawing.Point(210, 79)
        Me.LabelPassword.Name = "LabelPassword"
        Me.LabelPassword.Size = New System.Drawing.Size(53, 13)
        Me.LabelPassword.TabIndex = 176
        Me.LabelPassword.Text = "Password"
        '
        'PanelMSAccessCorporate
        '
        Me.PanelMSAccessCorporate.Controls.Add(Me.TextCorporateDataPath)
        Me.PanelMSAccessCorporate.Controls.Add(Me.GroupLine3)
        Me.PanelMSAccessCorporate.Controls.Add(Me.BtnCorporateData)
        Me.PanelMSAccessCorporate.Controls.Add(Me.LblCorpData)
        Me.PanelMSAccessCorporate.Controls.Add(Me.TextCorporateSymLibPath)
        Me.PanelMSAccessCorporate.Controls.Add(Me.LblCorpSubSystem)
        Me.PanelMSAccessCorporate.Controls.Add(Me.BtnCorporateSymbolLibrary)
        Me.PanelMSAccessCorporate.Controls.Add(Me.LblCorpSymbol)
        Me.PanelMSAccessCorporate.Controls.Add(Me.TextCorporateSubSysPath)
        Me.PanelMSAccessCorporate.Controls.Add(Me.ChkIsCorporateDataAccess)
        Me.PanelMSAccessCorporate.Controls.Add(Me.BtnCorporateSubSystem)
        Me.PanelMSAccessCorporate.Location = New System.Drawing.Point(3, 231)
        Me.PanelMSAccessCorporate.Name = "PanelMSAccessCorporate"
        Me.PanelMSAccessCorporate.Size = New System.Drawing.Size(630, 200)
        Me.PanelMSAccessCorporate.TabIndex = 149
        '
        'PanelMSAccessLocal
        '
        Me.PanelMSAccessLocal.AccessibleName = "PanelMSAccessLocal"
        Me.PanelMSAccessLocal.Controls.Add(Me.TextStackDataPath)
        Me.PanelMSAccessLocal.Controls.Add(Me.TextLibraryDataPath)
        Me.PanelMSAccessLocal.Controls.Add(Me.TextCompDataPath)
        Me.PanelMSAccessLocal.Controls.Add(Me.GroupLine6)
        Me.PanelMSAccessLocal.Controls.Add(Me.ChkIsLocalDataAccess)
        Me.PanelMSAccessLocal.Controls.Add(Me.CommandCompDataPathBrowse)
        Me.PanelMSAccessLocal.Controls.Add(Me.CommandLibraryDataPathBrowse)
        Me.PanelMSAccessLocal.Controls.Add(Me.CommandStackDataPathBrowse)
        Me.PanelMSAccessLocal.Controls.Add(Me.LblLocalData)
        Me.PanelMSAccessLocal.Controls.Add(Me.LblLocSymbol)
        Me.PanelMSAccessLocal.Controls.Add(Me.LblLocSubSystem)
        Me.PanelMSAccessLocal.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelMSAccessLocal.Location = New System.Drawing.Point(0, 0)
        Me.PanelMSAccessLocal.Name = "PanelMSAccessLocal"
        Me.PanelMSAccessLocal.Size = New System.Drawing.Size(632, 565)
        Me.PanelMSAccessLocal.TabIndex = 148
        '
        'TextStackDataPath
        '
        Me.TextStackDataPath.AcceptsReturn = True
        Me.TextStackDataPath.AccessibleName = "TextStackDataPath"
        Me.TextStackDataPath.BackColor = System.Drawing.SystemColors.Window
        Me.TextStackDataPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextStackDataPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextStackDataPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextStackDataPath.Location = New System.Drawing.Point(6, 151)
        Me.TextStackDataPath.MaxLength = 0
        Me.TextStackDataPath.Name = "TextStackDataPath"
        Me.TextStackDataPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextStackDataPath.Size = New System.Drawing.Size(530, 20)
        Me.TextStackDataPath.TabIndex = 140
        '
        'TextLibraryDataPath
        '
        Me.TextLibraryDataPath.AcceptsReturn = True
        Me.TextLibraryDataPath.AccessibleName = "TextLibraryDataPath"
        Me.TextLibraryDataPath.BackColor = System.Drawing.SystemColors.Window
        Me.TextLibraryDataPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextLibraryDataPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextLibraryDataPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextLibraryDataPath.Location = New System.Drawing.Point(6, 102)
        Me.TextLibraryDataPath.MaxLength = 0
        Me.TextLibraryDataPath.Name = "TextLibraryDataPath"
        Me.TextLibraryDataPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextLibraryDataPath.Size = New System.Drawing.Size(530, 20)
        Me.TextLibraryDataPath.TabIndex = 138
        '
        'TextCompDataPath
        '
        Me.TextCompDataPath.AcceptsReturn = True
        Me.TextCompDataPath.AccessibleName = "TextCompDataPath"
        Me.TextCompDataPath.BackColor = System.Drawing.SystemColors.Window
        Me.TextCompDataPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextCompDataPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextCompDataPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextCompDataPath.Location = New System.Drawing.Point(6, 53)
        Me.TextCompDataPath.MaxLength = 0
        Me.TextCompDataPath.Name = "TextCompDataPath"
        Me.TextCompDataPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextCompDataPath.Size = New System.Drawing.Size(530, 20)
        Me.TextCompDataPath.TabIndex = 136
        '
        'GroupLine6
        '
        Me.GroupLine6.AccessibleName = "LblLibrary"
        Me.GroupLine6.Caption = "Local Library"
        Me.GroupLine6.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine6.Location = New System.Drawing.Point(3, 15)
        Me.GroupLine6.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine6.Name = "GroupLine6"
        Me.GroupLine6.Size = New System.Drawing.Size(613, 19)
        Me.GroupLine6.TabIndex = 143
        Me.GroupLine6.TabStop = False
        Me.GroupLine6.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'ChkIsLocalDataAccess
        '
        Me.ChkIsLocalDataAccess.AccessibleName = "ChkIsLocalDataAccess"
        Me.ChkIsLocalDataAccess.AutoSize = True
        Me.ChkIsLocalDataAccess.BackColor = System.Drawing.Color.Transparent
        Me.ChkIsLocalDataAccess.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkIsLocalDataAccess.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkIsLocalDataAccess.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkIsLocalDataAccess.Location = New System.Drawing.Point(6, 180)
        Me.ChkIsLocalDataAccess.Name = "ChkIsLocalDataAccess"
        Me.ChkIsLocalDataAccess.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkIsLocalDataAccess.Size = New System.Drawing.Size(118, 17)
        Me.ChkIsLocalDataAccess.TabIndex = 142
        Me.ChkIsLocalDataAccess.Text = "Enable modification"
        Me.ChkIsLocalDataAccess.UseVisualStyleBackColor = False
        '
        'LblLocalData
        '
        Me.LblLocalData.AccessibleName = "LblLocalData"
        Me.LblLocalData.AutoSize = True
        Me.LblLocalData.Location = New System.Drawing.Point(3, 35)
        Me.LblLocalData.Margin = New System.Windows.Forms.Padding(0)
        Me.LblLocalData.Name = "LblLocalData"
        Me.LblLocalData.Size = New System.Drawing.Size(30, 13)
        Me.LblLocalData.TabIndex = 144
        Me.LblLocalData.Text = "Data"
        '
        'LblLocSymbol
        '
        Me.LblLocSymbol.AccessibleName = "LblLocSymbol"
        Me.LblLocSymbol.AutoSize = True
        Me.LblLocSymbol.Location = New System.Drawing.Point(3, 82)
        Me.LblLocSymbol.Margin = New System.Windows.Forms.Padding(0)
        Me.LblLocSymbol.Name = "LblLocSymbol"
        Me.LblLocSymbol.Size = New System.Drawing.Size(46, 13)
        Me.LblLocSymbol.TabIndex = 145
        Me.LblLocSymbol.Text = "Symbols"
        '
        'LblLocSubSystem
        '
        Me.LblLocSubSystem.AccessibleName = "LblLocSubSystem"
        Me.LblLocSubSystem.AutoSize = True
        Me.LblLocSubSystem.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblLocSubSystem.Location = New System.Drawing.Point(3, 131)
        Me.LblLocSubSystem.Margin = New System.Windows.Forms.Padding(0)
        Me.LblLocSubSystem.Name = "LblLocSubSystem"
        Me.LblLocSubSystem.Size = New System.Drawing.Size(66, 13)
        Me.LblLocSubSystem.TabIndex = 137
        Me.LblLocSubSystem.Text = "Sub-systems"
        '
        'rdbbtnMSSQL
        '
        Me.rdbbtnMSSQL.AutoSize = True
        Me.rdbbtnMSSQL.Location = New System.Drawing.Point(6, 40)
        Me.rdbbtnMSSQL.Name = "rdbbtnMSSQL"
        Me.rdbbtnMSSQL.Size = New System.Drawing.Size(65, 17)
        Me.rdbbtnMSSQL.TabIndex = 107
        Me.rdbbtnMSSQL.Text = "MS SQL"
        Me.rdbbtnMSSQL.UseVisualStyleBackColor = True
        '
        'PanelSelectDatabase
        '
        Me.PanelSelectDatabase.Controls.Add(Me.Panel1)
        Me.PanelSelectDatabase.Controls.Add(Me.LblDatabase)
        Me.PanelSelectDatabase.Controls.Add(Me.rdbbtnMSAcess)
        Me.PanelSelectDatabase.Controls.Add(Me.rdbbtnMSSQL)
        Me.PanelSelectDatabase.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelSelectDatabase.Location = New System.Drawing.Point(0, 0)
        Me.PanelSelectDatabase.Name = "PanelSelectDatabase"
        Me.PanelSelectDatabase.Size = New System.Drawing.Size(1300, 65)
        Me.PanelSelectDatabase.TabIndex = 148
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupLine1)
        Me.Panel1.Controls.Add(Me.RBtnLocal)
        Me.Panel1.Controls.Add(Me.RBtnCorporate)
        Me.Panel1.Location = New System.Drawing.Point(325, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(313, 65)
        Me.Panel1.TabIndex = 117
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "LblDatabase"
        Me.GroupLine1.Caption = "Active Library"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(3, 0)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(288, 19)
        Me.GroupLine1.TabIndex = 116
        Me.GroupLine1.TabStop = False
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'RBtnLocal
        '
        Me.RBtnLocal.AccessibleName = "RBtnLocal"
        Me.RBtnLocal.AutoSize = True
        Me.RBtnLocal.Checked = True
        Me.RBtnLocal.Location = New System.Drawing.Point(5, 20)
        Me.RBtnLocal.Name = "RBtnLocal"
        Me.RBtnLocal.Size = New System.Drawing.Size(51, 17)
        Me.RBtnLocal.TabIndex = 114
        Me.RBtnLocal.TabStop = True
        Me.RBtnLocal.Text = "Local"
        Me.RBtnLocal.UseVisualStyleBackColor = True
        '
        'RBtnCorporate
        '
        Me.RBtnCorporate.AccessibleName = "RBtnCorporate"
        Me.RBtnCorporate.AutoSize = True
        Me.RBtnCorporate.Location = New System.Drawing.Point(5, 40)
        Me.RBtnCorporate.Name = "RBtnCorporate"
        Me.RBtnCorporate.Size = New System.Drawing.Size(71, 17)
        Me.RBtnCorporate.TabIndex = 115
        Me.RBtnCorporate.Text = "Corporate"
        Me.RBtnCorporate.UseVisualStyleBackColor = True
        '
        'LblDatabase
        '
        Me.LblDatabase.AccessibleName = "LblDatabase"
        Me.LblDatabase.Caption = "Database"
        Me.LblDatabase.LineColor = System.Drawing.Color.DarkGray
        Me.LblDatabase.Location = New System.Drawing.Point(3, 0)
        Me.LblDatabase.Margin = New System.Windows.Forms.Padding(0)
        Me.LblDatabase.Name = "LblDatabase"
        Me.LblDatabase.Size = New System.Drawing.Size(287, 19)
        Me.LblDatabase.TabIndex = 108
        Me.LblDatabase.TabStop = False
        Me.LblDatabase.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'DataPathCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.PanelSelectDatabase)
        Me.Name = "DataPathCtl"
        Me.Size = New System.Drawing.Size(1300, 630)
        Me.Panel2.ResumeLayout(False)
        Me.PanelMSSQLCorporate.ResumeLayout(False)
        Me.PanelMSSQLCorporate.PerformLayout()
        Me.PanelMSSQLLocal.ResumeLayout(False)
        Me.PanelMSSQLLocal.PerformLayout()
        Me.PanelMSAccessCorporate.ResumeLayout(False)
        Me.PanelMSAccessCorporate.PerformLayout()
        Me.PanelMSAccessLocal.ResumeLayout(False)
        Me.PanelMSAccessLocal.PerformLayout()
        Me.PanelSelectDatabase.ResumeLayout(False)
        Me.PanelSelectDatabase.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LblCorpData As System.Windows.Forms.Label
    Public WithEvents TextCorporateDataPath As System.Windows.Forms.TextBox
    Public WithEvents BtnCorporateData As System.Windows.Forms.Button
    Public WithEvents ChkIsCorporateDataAccess As System.Windows.Forms.CheckBox
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolTipSettings As System.Windows.Forms.ToolTip
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents rdbbtnMSAcess As System.Windows.Forms.RadioButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents rdbbtnMSSQL As System.Windows.Forms.RadioButton
    Friend WithEvents LblCorpSymbol As System.Windows.Forms.Label
    Friend WithEvents LblCorpSubSystem As System.Windows.Forms.Label
    Public WithEvents TextCorporateSymLibPath As System.Windows.Forms.TextBox
    Public WithEvents BtnCorporateSymbolLibrary As System.Windows.Forms.Button
    Public WithEvents TextCorporateSubSysPath As System.Windows.Forms.TextBox
    Public WithEvents BtnCorporateSubSystem As System.Windows.Forms.Button
    Friend WithEvents PanelSelectDatabase As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents TextCorporateSymLibPathSQL As System.Windows.Forms.TextBox
    Public WithEvents BtnCorporateSymbolLibrarySQL As System.Windows.Forms.Button
    Public WithEvents TextCorporateSubSysPathSQL As System.Windows.Forms.TextBox
    Public WithEvents BtnCorporateSubSystemSQL As System.Windows.Forms.Button
    Public WithEvents ChkIsCorporateDataSQL As System.Windows.Forms.CheckBox
    Public WithEvents ChkIsLocalDataSQL As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents TextLibraryDataPathSQL As System.Windows.Forms.TextBox
    Public WithEvents CommandLibraryDataPathBrowseSQL As System.Windows.Forms.Button
    Public WithEvents TextStackDataPathSQL As System.Windows.Forms.TextBox
    Public WithEvents CommandStackDataPathBrowseSQL As System.Windows.Forms.Button
    Friend WithEvents LabelPassword As System.Windows.Forms.Label
    Friend WithEvents LabelUserName As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents LabelServerName As System.Windows.Forms.Label
    Friend WithEvents TxtLocalServerNameSQL As System.Windows.Forms.TextBox
    Friend WithEvents TxtLocalUserNameSQL As System.Windows.Forms.TextBox
    Friend WithEvents TxtLocalPwdSQL As System.Windows.Forms.TextBox
    Friend WithEvents TxtLocalDatabasenameSQL As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TxtCorporateServerNameSQL As System.Windows.Forms.TextBox
    Friend WithEvents TxtCorporateUserNameSQL As System.Windows.Forms.TextBox
    Friend WithEvents TxtCorporatePwdSQL As System.Windows.Forms.TextBox
    Friend WithEvents TxtCorporateDatabasenameSQL As System.Windows.Forms.TextBox
    Friend WithEvents LblDatabase As HyDrawControls.GroupLine
    Friend WithEvents GroupLine3 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine5 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine4 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents RBtnCorporate As System.Windows.Forms.RadioButton
    Friend WithEvents RBtnLocal As System.Windows.Forms.RadioButton
    Friend WithEvents PanelMSAccessCorporate As System.Windows.Forms.Panel
    Friend WithEvents PanelMSAccessLocal As System.Windows.Forms.Panel
    Friend WithEvents LblLocSubSystem As System.Windows.Forms.Label
    Friend WithEvents LblLocSymbol As System.Windows.Forms.Label
    Friend WithEvents LblLocalData As System.Windows.Forms.Label
    Friend WithEvents GroupLine6 As HyDrawControls.GroupLine
    Public WithEvents ChkIsLocalDataAccess As System.Windows.Forms.CheckBox
    Public WithEvents TextCompDataPath As System.Windows.Forms.TextBox
    Public WithEvents CommandCompDataPathBrowse As System.Windows.Forms.Button
    Public WithEvents TextLibraryDataPath As System.Windows.Forms.TextBox
    Public WithEvents CommandLibraryDataPathBrowse As System.Windows.Forms.Button
    Public WithEvents TextStackDataPath As System.Windows.Forms.TextBox
    Public WithEvents CommandStackDataPathBrowse As System.Windows.Forms.Button
    Friend WithEvents PanelMSSQLLocal As System.Windows.Forms.Panel
    Friend WithEvents PanelMSSQLCorporate As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker

End Class
