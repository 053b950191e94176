Imports HyDrawControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fSetLibrary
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
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TextCompDataPath = New System.Windows.Forms.TextBox()
        Me.CommandCompDataPathBrowse = New System.Windows.Forms.Button()
        Me.TextLibraryDataPath = New System.Windows.Forms.TextBox()
        Me.CommandLibraryDataPathBrowse = New System.Windows.Forms.Button()
        Me.TextStackDataPath = New System.Windows.Forms.TextBox()
        Me.CommandStackDataPathBrowse = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PnlMSAccess = New System.Windows.Forms.Panel()
        Me.PanelSelectDatabase = New System.Windows.Forms.Panel()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.LblDatabase = New HyDrawControls.GroupLine()
        Me.rdbbtnMSAcessSetLib = New System.Windows.Forms.RadioButton()
        Me.rdbbtnMSSQLSetLib = New System.Windows.Forms.RadioButton()
        Me.PnlMSSQL = New System.Windows.Forms.Panel()
        Me.TxtLocalDatabasenameSQL = New System.Windows.Forms.TextBox()
        Me.TxtLocalPwdSQL = New System.Windows.Forms.TextBox()
        Me.TxtLocalUserNameSQL = New System.Windows.Forms.TextBox()
        Me.TxtLocalServerNameSQL = New System.Windows.Forms.TextBox()
        Me.CommandStackDataPathBrowseSQL = New System.Windows.Forms.Button()
        Me.TextStackDataPathSQL = New System.Windows.Forms.TextBox()
        Me.CommandLibraryDataPathBrowseSQL = New System.Windows.Forms.Button()
        Me.TextLibraryDataPathSQL = New System.Windows.Forms.TextBox()
        Me.LabelServerName = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LabelUserName = New System.Windows.Forms.Label()
        Me.LabelPassword = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PnlMSAccess.SuspendLayout()
        Me.PanelSelectDatabase.SuspendLayout()
        Me.PnlMSSQL.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.AccessibleName = "OK_Button"
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(1122, 6)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 25)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.AccessibleName = "Cancel_Button"
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(1202, 6)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 25)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'Label25
        '
        Me.Label25.AccessibleName = "Label25"
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(8, 48)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(46, 13)
        Me.Label25.TabIndex = 92
        Me.Label25.Text = "Symbols"
        '
        'Label16
        '
        Me.Label16.AccessibleName = "Label16"
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(8, 4)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(30, 13)
        Me.Label16.TabIndex = 93
        Me.Label16.Text = "Data"
        '
        'Label11
        '
        Me.Label11.AccessibleName = "Label11"
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(8, 94)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(66, 13)
        Me.Label11.TabIndex = 94
        Me.Label11.Text = "Sub-systems"
        '
        'TextCompDataPath
        '
        Me.TextCompDataPath.AcceptsReturn = True
        Me.TextCompDataPath.AccessibleName = "TextCompDataPath"
        Me.TextCompDataPath.BackColor = System.Drawing.SystemColors.Window
        Me.TextCompDataPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextCompDataPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextCompDataPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextCompDataPath.Location = New System.Drawing.Point(10, 20)
        Me.TextCompDataPath.MaxLength = 0
        Me.TextCompDataPath.Name = "TextCompDataPath"
        Me.TextCompDataPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextCompDataPath.Size = New System.Drawing.Size(529, 20)
        Me.TextCompDataPath.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.TextCompDataPath, "…\HyDraw Library\Data")
        '
        'CommandCompDataPathBrowse
        '
        Me.CommandCompDataPathBrowse.AccessibleName = "CommandCompDataPathBrowse"
        Me.CommandCompDataPathBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.CommandCompDataPathBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandCompDataPathBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandCompDataPathBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandCompDataPathBrowse.Location = New System.Drawing.Point(545, 16)
        Me.CommandCompDataPathBrowse.Name = "CommandCompDataPathBrowse"
        Me.CommandCompDataPathBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandCompDataPathBrowse.Size = New System.Drawing.Size(75, 25)
        Me.CommandCompDataPathBrowse.TabIndex = 2
        Me.CommandCompDataPathBrowse.Text = "Browse..."
        Me.CommandCompDataPathBrowse.UseVisualStyleBackColor = True
        '
        'TextLibraryDataPath
        '
        Me.TextLibraryDataPath.AcceptsReturn = True
        Me.TextLibraryDataPath.AccessibleName = "TextLibraryDataPath"
        Me.TextLibraryDataPath.BackColor = System.Drawing.SystemColors.Window
        Me.TextLibraryDataPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextLibraryDataPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextLibraryDataPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextLibraryDataPath.Location = New System.Drawing.Point(10, 66)
        Me.TextLibraryDataPath.MaxLength = 0
        Me.TextLibraryDataPath.Name = "TextLibraryDataPath"
        Me.TextLibraryDataPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextLibraryDataPath.Size = New System.Drawing.Size(529, 20)
        Me.TextLibraryDataPath.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.TextLibraryDataPath, "…\HyDraw Library\Symbol Library")
        '
        'CommandLibraryDataPathBrowse
        '
        Me.CommandLibraryDataPathBrowse.AccessibleName = "CommandLibraryDataPathBrowse"
        Me.CommandLibraryDataPathBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.CommandLibraryDataPathBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandLibraryDataPathBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandLibraryDataPathBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandLibraryDataPathBrowse.Location = New System.Drawing.Point(545, 62)
        Me.CommandLibraryDataPathBrowse.Name = "CommandLibraryDataPathBrowse"
        Me.CommandLibraryDataPathBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandLibraryDataPathBrowse.Size = New System.Drawing.Size(75, 25)
        Me.CommandLibraryDataPathBrowse.TabIndex = 4
        Me.CommandLibraryDataPathBrowse.Text = "Browse..."
        Me.CommandLibraryDataPathBrowse.UseVisualStyleBackColor = True
        '
        'TextStackDataPath
        '
        Me.TextStackDataPath.AcceptsReturn = True
        Me.TextStackDataPath.AccessibleName = "TextStackDataPath"
        Me.TextStackDataPath.BackColor = System.Drawing.SystemColors.Window
        Me.TextStackDataPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextStackDataPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextStackDataPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextStackDataPath.Location = New System.Drawing.Point(10, 112)
        Me.TextStackDataPath.MaxLength = 0
        Me.TextStackDataPath.Name = "TextStackDataPath"
        Me.TextStackDataPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextStackDataPath.Size = New System.Drawing.Size(529, 20)
        Me.TextStackDataPath.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.TextStackDataPath, "…\HyDraw Library\Sub-system")
        '
        'CommandStackDataPathBrowse
        '
        Me.CommandStackDataPathBrowse.AccessibleName = "CommandStackDataPathBrowse"
        Me.CommandStackDataPathBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.CommandStackDataPathBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandStackDataPathBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandStackDataPathBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandStackDataPathBrowse.Location = New System.Drawing.Point(545, 108)
        Me.CommandStackDataPathBrowse.Name = "CommandStackDataPathBrowse"
        Me.CommandStackDataPathBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandStackDataPathBrowse.Size = New System.Drawing.Size(75, 25)
        Me.CommandStackDataPathBrowse.TabIndex = 6
        Me.CommandStackDataPathBrowse.Text = "Browse..."
        Me.CommandStackDataPathBrowse.UseVisualStyleBackColor = True
        '
        'FolderBrowserDialog1
        '
        Me.FolderBrowserDialog1.ShowNewFolderButton = False
        '
        'PnlMSAccess
        '
        Me.PnlMSAccess.Controls.Add(Me.TextCompDataPath)
        Me.PnlMSAccess.Controls.Add(Me.CommandCompDataPathBrowse)
        Me.PnlMSAccess.Controls.Add(Me.TextLibraryDataPath)
        Me.PnlMSAccess.Controls.Add(Me.CommandLibraryDataPathBrowse)
        Me.PnlMSAccess.Controls.Add(Me.TextStackDataPath)
        Me.PnlMSAccess.Controls.Add(Me.CommandStackDataPathBrowse)
        Me.PnlMSAccess.Controls.Add(Me.Label16)
        Me.PnlMSAccess.Controls.Add(Me.Label25)
        Me.PnlMSAccess.Controls.Add(Me.Label11)
        Me.PnlMSAccess.Location = New System.Drawing.Point(7, 6)
        Me.PnlMSAccess.Name = "PnlMSAccess"
        Me.PnlMSAccess.Size = New System.Drawing.Size(626, 147)
        Me.PnlMSAccess.TabIndex = 96
        '
        'PanelSelectDatabase
        '
        Me.PanelSelectDatabase.Controls.Add(Me.GroupLine1)
        Me.PanelSelectDatabase.Controls.Add(Me.LblDatabase)
        Me.PanelSelectDatabase.Controls.Add(Me.rdbbtnMSAcessSetLib)
        Me.PanelSelectDatabase.Controls.Add(Me.rdbbtnMSSQLSetLib)
        Me.PanelSelectDatabase.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelSelectDatabase.Location = New System.Drawing.Point(0, 0)
        Me.PanelSelectDatabase.Name = "PanelSelectDatabase"
        Me.PanelSelectDatabase.Size = New System.Drawing.Size(1286, 81)
        Me.PanelSelectDatabase.TabIndex = 149
        '
        'GroupLine1
        '
        Me.GroupLine1.AccessibleName = "LblDatabase"
        Me.GroupLine1.Caption = "Library Path"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(8, 65)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(611, 19)
        Me.GroupLine1.TabIndex = 109
        Me.GroupLine1.TabStop = False
        Me.GroupLine1.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'LblDatabase
        '
        Me.LblDatabase.AccessibleName = "LblDatabase"
        Me.LblDatabase.Caption = "Database"
        Me.LblDatabase.LineColor = System.Drawing.Color.DarkGray
        Me.LblDatabase.Location = New System.Drawing.Point(8, 5)
        Me.LblDatabase.Margin = New System.Windows.Forms.Padding(0)
        Me.LblDatabase.Name = "LblDatabase"
        Me.LblDatabase.Size = New System.Drawing.Size(611, 19)
        Me.LblDatabase.TabIndex = 108
        Me.LblDatabase.TabStop = False
        Me.LblDatabase.TextColor = System.Drawing.SystemColors.ActiveCaptionText
        '
        'rdbbtnMSAcessSetLib
        '
        Me.rdbbtnMSAcessSetLib.AutoSize = True
        Me.rdbbtnMSAcessSetLib.Checked = True
        Me.rdbbtnMSAcessSetLib.Location = New System.Drawing.Point(10, 25)
        Me.rdbbtnMSAcessSetLib.Name = "rdbbtnMSAcessSetLib"
        Me.rdbbtnMSAcessSetLib.Size = New System.Drawing.Size(79, 17)
        Me.rdbbtnMSAcessSetLib.TabIndex = 106
        Me.rdbbtnMSAcessSetLib.TabStop = True
        Me.rdbbtnMSAcessSetLib.Text = "MS Access"
        Me.rdbbtnMSAcessSetLib.UseVisualStyleBackColor = True
        '
        'rdbbtnMSSQLSetLib
        '
        Me.rdbbtnMSSQLSetLib.AutoSize = True
        Me.rdbbtnMSSQLSetLib.Location = New System.Drawing.Point(10, 45)
        Me.rdbbtnMSSQLSetLib.Name = "rdbbtnMSSQLSetLib"
        Me.rdbbtnMSSQLSetLib.Size = New System.Drawing.Size(65, 17)
        Me.rdbbtnMSSQLSetLib.TabIndex = 107
        Me.rdbbtnMSSQLSetLib.Text = "MS SQL"
        Me.rdbbtnMSSQLSetLib.UseVisualStyleBackColor = True
        '
        'PnlMSSQL
        '
        Me.PnlMSSQL.Controls.Add(Me.TxtLocalDatabasenameSQL)
        Me.PnlMSSQL.Controls.Add(Me.TxtLocalPwdSQL)
        Me.PnlMSSQL.Controls.Add(Me.TxtLocalUserNameSQL)
        Me.PnlMSSQL.Controls.Add(Me.TxtLocalServerNameSQL)
        Me.PnlMSSQL.Controls.Add(Me.CommandStackDataPathBrowseSQL)
        Me.PnlMSSQL.Controls.Add(Me.TextStackDataPathSQL)
        Me.PnlMSSQL.Controls.Add(Me.CommandLibraryDataPathBrowseSQL)
        Me.PnlMSSQL.Controls.Add(Me.TextLibraryDataPathSQL)
        Me.PnlMSSQL.Controls.Add(Me.LabelServerName)
        Me.PnlMSSQL.Controls.Add(Me.Label4)
        Me.PnlMSSQL.Controls.Add(Me.Label6)
        Me.PnlMSSQL.Controls.Add(Me.Label2)
        Me.PnlMSSQL.Controls.Add(Me.LabelUserName)
        Me.PnlMSSQL.Controls.Add(Me.LabelPassword)
        Me.PnlMSSQL.Location = New System.Drawing.Point(639, 6)
        Me.PnlMSSQL.Name = "PnlMSSQL"
        Me.PnlMSSQL.Size = New System.Drawing.Size(628, 186)
        Me.PnlMSSQL.TabIndex = 0
        '
        'TxtLocalDatabasenameSQL
        '
        Me.TxtLocalDatabasenameSQL.AccessibleName = "TxtLocalDatabasenameSQL"
        Me.TxtLocalDatabasenameSQL.Location = New System.Drawing.Point(421, 20)
        Me.TxtLocalDatabasenameSQL.Name = "TxtLocalDatabasenameSQL"
        Me.TxtLocalDatabasenameSQL.Size = New System.Drawing.Size(198, 20)
        Me.TxtLocalDatabasenameSQL.TabIndex = 178
        '
        'TxtLocalPwdSQL
        '
        Me.TxtLocalPwdSQL.AccessibleName = "TxtLocalPwdSQL"
        Me.TxtLocalPwdSQL.Location = New System.Drawing.Point(216, 64)
        Me.TxtLocalPwdSQL.Name = "TxtLocalPwdSQL"
        Me.TxtLocalPwdSQL.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtLocalPwdSQL.Size = New System.Drawing.Size(198, 20)
        Me.TxtLocalPwdSQL.TabIndex = 180
        '
        'TxtLocalUserNameSQL
        '
        Me.TxtLocalUserNameSQL.AccessibleName = "TxtLocalUserNameSQL"
        Me.TxtLocalUserNameSQL.Location = New System.Drawing.Point(10, 64)
        Me.TxtLocalUserNameSQL.Name = "TxtLocalUserNameSQL"
        Me.TxtLocalUserNameSQL.Size = New System.Drawing.Size(199, 20)
        Me.TxtLocalUserNameSQL.TabIndex = 179
        '
        'TxtLocalServerNameSQL
        '
        Me.TxtLocalServerNameSQL.AccessibleName = "TxtLocalServerNameSQL"
        Me.TxtLocalServerNameSQL.Location = New System.Drawing.Point(10, 20)
        Me.TxtLocalServerNameSQL.Name = "TxtLocalServerNameSQL"
        Me.TxtLocalServerNameSQL.Size = New System.Drawing.Size(404, 20)
        Me.TxtLocalServerNameSQL.TabIndex = 177
        '
        'CommandStackDataPathBrowseSQL
        '
        Me.CommandStackDataPathBrowseSQL.AccessibleName = "CommandStackDataPathBrowseSQL"
        Me.CommandStackDataPathBrowseSQL.BackColor = System.Drawing.SystemColors.Control
        Me.CommandStackDataPathBrowseSQL.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandStackDataPathBrowseSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandStackDataPathBrowseSQL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandStackDataPathBrowseSQL.Location = New System.Drawing.Point(545, 152)
        Me.CommandStackDataPathBrowseSQL.Name = "CommandStackDataPathBrowseSQL"
        Me.CommandStackDataPathBrowseSQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandStackDataPathBrowseSQL.Size = New System.Drawing.Size(75, 25)
        Me.CommandStackDataPathBrowseSQL.TabIndex = 184
        Me.CommandStackDataPathBrowseSQL.Text = "Browse..."
        Me.CommandStackDataPathBrowseSQL.UseVisualStyleBackColor = True
        '
        'TextStackDataPathSQL
        '
        Me.TextStackDataPathSQL.AcceptsReturn = True
        Me.TextStackDataPathSQL.AccessibleName = "TextStackDataPathSQL"
        Me.TextStackDataPathSQL.BackColor = System.Drawing.SystemColors.Window
        Me.TextStackDataPathSQL.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextStackDataPathSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextStackDataPathSQL.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextStackDataPathSQL.Location = New System.Drawing.Point(10, 156)
        Me.TextStackDataPathSQL.MaxLength = 0
        Me.TextStackDataPathSQL.Name = "TextStackDataPathSQL"
        Me.TextStackDataPathSQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextStackDataPathSQL.Size = New System.Drawing.Size(529, 20)
        Me.TextStackDataPathSQL.TabIndex = 183
        '
        'CommandLibraryDataPathBrowseSQL
        '
        Me.CommandLibraryDataPathBrowseSQL.AccessibleName = "CommandLibraryDataPathBrowseSQL"
        Me.CommandLibraryDataPathBrowseSQL.BackColor = System.Drawing.SystemColors.Control
        Me.CommandLibraryDataPathBrowseSQL.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandLibraryDataPathBrowseSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandLibraryDataPathBrowseSQL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandLibraryDataPathBrowseSQL.Location = New System.Drawing.Point(545, 106)
        Me.CommandLibraryDataPathBrowseSQL.Name = "CommandLibraryDataPathBrowseSQL"
        Me.CommandLibraryDataPathBrowseSQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandLibraryDataPathBrowseSQL.Size = New System.Drawing.Size(75, 25)
        Me.CommandLibraryDataPathBrowseSQL.TabIndex = 182
        Me.CommandLibraryDataPathBrowseSQL.Text = "Browse..."
        Me.CommandLibraryDataPathBrowseSQL.UseVisualStyleBackColor = True
        '
        'TextLibraryDataPathSQL
        '
        Me.TextLibraryDataPathSQL.AcceptsReturn = True
        Me.TextLibraryDataPathSQL.AccessibleName = "TextLibraryDataPathSQL"
        Me.TextLibraryDataPathSQL.BackColor = System.Drawing.SystemColors.Window
        Me.TextLibraryDataPathSQL.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextLibraryDataPathSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextLibraryDataPathSQL.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextLibraryDataPathSQL.Location = New System.Drawing.Point(10, 110)
        Me.TextLibraryDataPathSQL.MaxLength = 0
        Me.TextLibraryDataPathSQL.Name = "TextLibraryDataPathSQL"
        Me.TextLibraryDataPathSQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextLibraryDataPathSQL.Size = New System.Drawing.Size(529, 20)
        Me.TextLibraryDataPathSQL.TabIndex = 181
        '
        'LabelServerName
        '
        Me.LabelServerName.AutoSize = True
        Me.LabelServerName.Location = New System.Drawing.Point(8, 4)
        Me.LabelServerName.Name = "LabelServerName"
        Me.LabelServerName.Size = New System.Drawing.Size(69, 13)
        Me.LabelServerName.TabIndex = 188
        Me.LabelServerName.Text = "Server Name"
        '
        'Label4
        '
        Me.Label4.AccessibleName = "LblLocSymbol"
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 92)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(46, 13)
        Me.Label4.TabIndex = 186
        Me.Label4.Text = "Symbols"
        '
        'Label6
        '
        Me.Label6.AccessibleName = "LblLocSubSystem"
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(8, 138)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(66, 13)
        Me.Label6.TabIndex = 187
        Me.Label6.Text = "Sub-systems"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(419, 4)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(84, 13)
        Me.Label2.TabIndex = 189
        Me.Label2.Text = "Database Name"
        '
        'LabelUserName
        '
        Me.LabelUserName.AutoSize = True
        Me.LabelUserName.Location = New System.Drawing.Point(8, 48)
        Me.LabelUserName.Name = "LabelUserName"
        Me.LabelUserName.Size = New System.Drawing.Size(60, 13)
        Me.LabelUserName.TabIndex = 190
        Me.LabelUserName.Text = "User Name"
        '
        'LabelPassword
        '
        Me.LabelPassword.AutoSize = True
        Me.LabelPassword.Location = New System.Drawing.Point(214, 48)
        Me.LabelPassword.Name = "LabelPassword"
        Me.LabelPassword.Size = New System.Drawing.Size(53, 13)
        Me.LabelPassword.TabIndex = 191
        Me.LabelPassword.Text = "Password"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Cancel_Button)
        Me.Panel1.Controls.Add(Me.OK_Button)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 264)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1286, 40)
        Me.Panel1.TabIndex = 150
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.PnlMSSQL)
        Me.Panel2.Controls.Add(Me.PnlMSAccess)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 81)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1286, 183)
        Me.Panel2.TabIndex = 151
        '
        'fSetLibrary
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(1286, 304)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.PanelSelectDatabase)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fSetLibrary"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Set Library Path"
        Me.PnlMSAccess.ResumeLayout(False)
        Me.PnlMSAccess.PerformLayout()
        Me.PanelSelectDatabase.ResumeLayout(False)
        Me.PanelSelectDatabase.PerformLayout()
        Me.PnlMSSQL.ResumeLayout(False)
        Me.PnlMSSQL.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Public WithEvents TextCompDataPath As System.Windows.Forms.TextBox
    Public WithEvents CommandCompDataPathBrowse As System.Windows.Forms.Button
    Public WithEvents TextLibraryDataPath As System.Windows.Forms.TextBox
    Public WithEvents CommandLibraryDataPathBrowse As System.Windows.Forms.Button
    Public WithEvents TextStackDataPath As System.Windows.Forms.TextBox
    Public WithEvents CommandStackDataPathBrowse As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PnlMSAccess As System.Windows.Forms.Panel
    Friend WithEvents PanelSelectDatabase As System.Windows.Forms.Panel
    Friend WithEvents LblDatabase As GroupLine
    Friend WithEvents rdbbtnMSAcessSetLib As System.Windows.Forms.RadioButton
    Friend WithEvents rdbbtnMSSQLSetLib As System.Windows.Forms.RadioButton
    Friend WithEvents PnlMSSQL As System.Windows.Forms.Panel
    Friend WithEvents TxtLocalDatabasenameSQL As TextBox
    Friend WithEvents TxtLocalPwdSQL As TextBox
    Friend WithEvents TxtLocalUserNameSQL As TextBox
    Friend WithEvents TxtLocalServerNameSQL As TextBox
    Public WithEvents CommandStackDataPathBrowseSQL As Button
    Public WithEvents TextStackDataPathSQL As TextBox
    Public WithEvents CommandLibraryDataPathBrowseSQL As Button
    Public WithEvents TextLibraryDataPathSQL As TextBox
    Friend WithEvents LabelServerName As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents LabelUserName As Label
    Friend WithEvents LabelPassword As Label
    Friend WithEvents GroupLine1 As GroupLine
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel2 As Panel
End Class
