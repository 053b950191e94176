Imports HyDrawControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MDToolsLibraryCtl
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
        Me.PanelSQLMDTools = New System.Windows.Forms.Panel()
        Me.TxtMDToolsPwdSQL = New System.Windows.Forms.TextBox()
        Me.TxtMDToolsUserNameSQL = New System.Windows.Forms.TextBox()
        Me.TxtMDToolsServerNameSQL = New System.Windows.Forms.TextBox()
        Me.LabelServerName = New System.Windows.Forms.Label()
        Me.LabelUserName = New System.Windows.Forms.Label()
        Me.LabelPassword = New System.Windows.Forms.Label()
        Me.TextMDMM = New System.Windows.Forms.TextBox()
        Me.LblCavityMM = New System.Windows.Forms.Label()
        Me.TextMDCommon = New System.Windows.Forms.TextBox()
        Me.TextMDInch = New System.Windows.Forms.TextBox()
        Me.LblCavityInch = New System.Windows.Forms.Label()
        Me.LblCavityCommon = New System.Windows.Forms.Label()
        Me.LblMDLib = New System.Windows.Forms.Label()
        Me.TextMDToolPath = New System.Windows.Forms.TextBox()
        Me.MDToolPathBrowse = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.PanelSelectDatabase = New System.Windows.Forms.Panel()
        Me.LblDatabase = New HyDrawControls.GroupLine()
        Me.rdbbtnMSAcess = New System.Windows.Forms.RadioButton()
        Me.rdbbtnMSSQL = New System.Windows.Forms.RadioButton()
        Me.PanelAccessMDTools = New System.Windows.Forms.Panel()
        Me.PanelSQLMDTools.SuspendLayout()
        Me.PanelSelectDatabase.SuspendLayout()
        Me.PanelAccessMDTools.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelSQLMDTools
        '
        Me.PanelSQLMDTools.AccessibleName = "PanelSQLMDTools"
        Me.PanelSQLMDTools.Controls.Add(Me.TxtMDToolsPwdSQL)
        Me.PanelSQLMDTools.Controls.Add(Me.TxtMDToolsUserNameSQL)
        Me.PanelSQLMDTools.Controls.Add(Me.TxtMDToolsServerNameSQL)
        Me.PanelSQLMDTools.Controls.Add(Me.LabelServerName)
        Me.PanelSQLMDTools.Controls.Add(Me.LabelUserName)
        Me.PanelSQLMDTools.Controls.Add(Me.LabelPassword)
        Me.PanelSQLMDTools.Controls.Add(Me.TextMDMM)
        Me.PanelSQLMDTools.Controls.Add(Me.LblCavityMM)
        Me.PanelSQLMDTools.Controls.Add(Me.TextMDCommon)
        Me.PanelSQLMDTools.Controls.Add(Me.TextMDInch)
        Me.PanelSQLMDTools.Controls.Add(Me.LblCavityInch)
        Me.PanelSQLMDTools.Controls.Add(Me.LblCavityCommon)
        Me.PanelSQLMDTools.Location = New System.Drawing.Point(6, 111)
        Me.PanelSQLMDTools.Name = "PanelSQLMDTools"
        Me.PanelSQLMDTools.Size = New System.Drawing.Size(619, 289)
        Me.PanelSQLMDTools.TabIndex = 147
        '
        'TxtMDToolsPwdSQL
        '
        Me.TxtMDToolsPwdSQL.AccessibleName = "TxtLocalPwdSQL"
        Me.TxtMDToolsPwdSQL.Location = New System.Drawing.Point(313, 62)
        Me.TxtMDToolsPwdSQL.Name = "TxtMDToolsPwdSQL"
        Me.TxtMDToolsPwdSQL.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtMDToolsPwdSQL.Size = New System.Drawing.Size(303, 20)
        Me.TxtMDToolsPwdSQL.TabIndex = 140
        '
        'TxtMDToolsUserNameSQL
        '
        Me.TxtMDToolsUserNameSQL.AccessibleName = "TxtLocalUserNameSQL"
        Me.TxtMDToolsUserNameSQL.Location = New System.Drawing.Point(6, 62)
        Me.TxtMDToolsUserNameSQL.Name = "TxtMDToolsUserNameSQL"
        Me.TxtMDToolsUserNameSQL.Size = New System.Drawing.Size(300, 20)
        Me.TxtMDToolsUserNameSQL.TabIndex = 139
        '
        'TxtMDToolsServerNameSQL
        '
        Me.TxtMDToolsServerNameSQL.AccessibleName = "TxtLocalServerNameSQL"
        Me.TxtMDToolsServerNameSQL.Location = New System.Drawing.Point(6, 18)
        Me.TxtMDToolsServerNameSQL.Name = "TxtMDToolsServerNameSQL"
        Me.TxtMDToolsServerNameSQL.Size = New System.Drawing.Size(610, 20)
        Me.TxtMDToolsServerNameSQL.TabIndex = 138
        '
        'LabelServerName
        '
        Me.LabelServerName.AutoSize = True
        Me.LabelServerName.Location = New System.Drawing.Point(4, 2)
        Me.LabelServerName.Name = "LabelServerName"
        Me.LabelServerName.Size = New System.Drawing.Size(69, 13)
        Me.LabelServerName.TabIndex = 144
        Me.LabelServerName.Text = "Server Name"
        '
        'LabelUserName
        '
        Me.LabelUserName.AutoSize = True
        Me.LabelUserName.Location = New System.Drawing.Point(4, 46)
        Me.LabelUserName.Name = "LabelUserName"
        Me.LabelUserName.Size = New System.Drawing.Size(60, 13)
        Me.LabelUserName.TabIndex = 145
        Me.LabelUserName.Text = "User Name"
        '
        'LabelPassword
        '
        Me.LabelPassword.AutoSize = True
        Me.LabelPassword.Location = New System.Drawing.Point(310, 46)
        Me.LabelPassword.Name = "LabelPassword"
        Me.LabelPassword.Size = New System.Drawing.Size(53, 13)
        Me.LabelPassword.TabIndex = 146
        Me.LabelPassword.Text = "Password"
        '
        'TextMDMM
        '
        Me.TextMDMM.AcceptsReturn = True
        Me.TextMDMM.AccessibleName = "TextMDMM"
        Me.TextMDMM.BackColor = System.Drawing.SystemColors.Window
        Me.TextMDMM.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextMDMM.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextMDMM.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextMDMM.Location = New System.Drawing.Point(6, 108)
        Me.TextMDMM.MaxLength = 0
        Me.TextMDMM.Name = "TextMDMM"
        Me.TextMDMM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextMDMM.Size = New System.Drawing.Size(300, 20)
        Me.TextMDMM.TabIndex = 141
        '
        'LblCavityMM
        '
        Me.LblCavityMM.AccessibleName = "LblCavityMM"
        Me.LblCavityMM.AutoSize = True
        Me.LblCavityMM.Location = New System.Drawing.Point(4, 90)
        Me.LblCavityMM.Name = "LblCavityMM"
        Me.LblCavityMM.Size = New System.Drawing.Size(108, 13)
        Me.LblCavityMM.TabIndex = 147
        Me.LblCavityMM.Text = "Cavity Library (Metric)"
        '
        'TextMDCommon
        '
        Me.TextMDCommon.AcceptsReturn = True
        Me.TextMDCommon.AccessibleName = "TextMDCommon"
        Me.TextMDCommon.BackColor = System.Drawing.SystemColors.Window
        Me.TextMDCommon.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextMDCommon.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextMDCommon.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextMDCommon.Location = New System.Drawing.Point(6, 200)
        Me.TextMDCommon.MaxLength = 0
        Me.TextMDCommon.Name = "TextMDCommon"
        Me.TextMDCommon.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextMDCommon.Size = New System.Drawing.Size(300, 20)
        Me.TextMDCommon.TabIndex = 143
        '
        'TextMDInch
        '
        Me.TextMDInch.AcceptsReturn = True
        Me.TextMDInch.AccessibleName = "TextMDInch"
        Me.TextMDInch.BackColor = System.Drawing.SystemColors.Window
        Me.TextMDInch.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextMDInch.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextMDInch.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextMDInch.Location = New System.Drawing.Point(6, 154)
        Me.TextMDInch.MaxLength = 0
        Me.TextMDInch.Name = "TextMDInch"
        Me.TextMDInch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextMDInch.Size = New System.Drawing.Size(300, 20)
        Me.TextMDInch.TabIndex = 142
        '
        'LblCavityInch
        '
        Me.LblCavityInch.AccessibleName = "LblCavityInch"
        Me.LblCavityInch.AutoSize = True
        Me.LblCavityInch.Location = New System.Drawing.Point(4, 136)
        Me.LblCavityInch.Name = "LblCavityInch"
        Me.LblCavityInch.Size = New System.Drawing.Size(100, 13)
        Me.LblCavityInch.TabIndex = 148
        Me.LblCavityInch.Text = "Cavity Library (Inch)"
        '
        'LblCavityCommon
        '
        Me.LblCavityCommon.AccessibleName = "LblCavityCommon"
        Me.LblCavityCommon.AutoSize = True
        Me.LblCavityCommon.Location = New System.Drawing.Point(4, 182)
        Me.LblCavityCommon.Name = "LblCavityCommon"
        Me.LblCavityCommon.Size = New System.Drawing.Size(108, 13)
        Me.LblCavityCommon.TabIndex = 149
        Me.LblCavityCommon.Text = "Miscellaneous Library"
        '
        'LblMDLib
        '
        Me.LblMDLib.AccessibleName = "LblMDLib"
        Me.LblMDLib.AutoSize = True
        Me.LblMDLib.Location = New System.Drawing.Point(3, 2)
        Me.LblMDLib.Name = "LblMDLib"
        Me.LblMDLib.Size = New System.Drawing.Size(63, 13)
        Me.LblMDLib.TabIndex = 143
        Me.LblMDLib.Text = "Library Path"
        '
        'TextMDToolPath
        '
        Me.TextMDToolPath.AcceptsReturn = True
        Me.TextMDToolPath.AccessibleName = "TextMDToolPath"
        Me.TextMDToolPath.BackColor = System.Drawing.SystemColors.Window
        Me.TextMDToolPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextMDToolPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextMDToolPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextMDToolPath.Location = New System.Drawing.Point(6, 20)
        Me.TextMDToolPath.MaxLength = 0
        Me.TextMDToolPath.Name = "TextMDToolPath"
        Me.TextMDToolPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextMDToolPath.Size = New System.Drawing.Size(530, 20)
        Me.TextMDToolPath.TabIndex = 136
        '
        'MDToolPathBrowse
        '
        Me.MDToolPathBrowse.AccessibleName = "MDToolPathBrowse"
        Me.MDToolPathBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.MDToolPathBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.MDToolPathBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MDToolPathBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MDToolPathBrowse.Location = New System.Drawing.Point(542, 16)
        Me.MDToolPathBrowse.Name = "MDToolPathBrowse"
        Me.MDToolPathBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.MDToolPathBrowse.Size = New System.Drawing.Size(75, 25)
        Me.MDToolPathBrowse.TabIndex = 137
        Me.MDToolPathBrowse.Text = "Browse..."
        Me.MDToolPathBrowse.UseVisualStyleBackColor = True
        '
        'PanelSelectDatabase
        '
        Me.PanelSelectDatabase.Controls.Add(Me.LblDatabase)
        Me.PanelSelectDatabase.Controls.Add(Me.rdbbtnMSAcess)
        Me.PanelSelectDatabase.Controls.Add(Me.rdbbtnMSSQL)
        Me.PanelSelectDatabase.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelSelectDatabase.Location = New System.Drawing.Point(0, 0)
        Me.PanelSelectDatabase.Name = "PanelSelectDatabase"
        Me.PanelSelectDatabase.Size = New System.Drawing.Size(625, 61)
        Me.PanelSelectDatabase.TabIndex = 149
        '
        'LblDatabase
        '
        Me.LblDatabase.AccessibleName = "LblDatabase"
        Me.LblDatabase.Caption = "Database"
        Me.LblDatabase.LineColor = System.Drawing.Color.DarkGray
        Me.LblDatabase.Location = New System.Drawing.Point(3, 0)
        Me.LblDatabase.Margin = New System.Windows.Forms.Padding(0)
        Me.LblDatabase.Name = "LblDatabase"
        Me.LblDatabase.Size = New System.Drawing.Size(613, 19)
        Me.LblDatabase.TabIndex = 108
        Me.LblDatabase.TabStop = False
        Me.LblDatabase.TextColor = System.Drawing.SystemColors.ActiveCaptionText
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
        'PanelAccessMDTools
        '
        Me.PanelAccessMDTools.Controls.Add(Me.MDToolPathBrowse)
        Me.PanelAccessMDTools.Controls.Add(Me.TextMDToolPath)
        Me.PanelAccessMDTools.Controls.Add(Me.LblMDLib)
        Me.PanelAccessMDTools.Location = New System.Drawing.Point(4, 62)
        Me.PanelAccessMDTools.Name = "PanelAccessMDTools"
        Me.PanelAccessMDTools.Size = New System.Drawing.Size(618, 50)
        Me.PanelAccessMDTools.TabIndex = 150
        '
        'MDToolsLibraryCtl
        '
        Me.AccessibleName = "MDToolsLibraryCtl"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Controls.Add(Me.PanelSQLMDTools)
        Me.Controls.Add(Me.PanelAccessMDTools)
        Me.Controls.Add(Me.PanelSelectDatabase)
        Me.Name = "MDToolsLibraryCtl"
        Me.Size = New System.Drawing.Size(625, 449)
        Me.PanelSQLMDTools.ResumeLayout(False)
        Me.PanelSQLMDTools.PerformLayout()
        Me.PanelSelectDatabase.ResumeLayout(False)
        Me.PanelSelectDatabase.PerformLayout()
        Me.PanelAccessMDTools.ResumeLayout(False)
        Me.PanelAccessMDTools.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelSQLMDTools As System.Windows.Forms.Panel
    Friend WithEvents LblCavityCommon As System.Windows.Forms.Label
    Public WithEvents TextMDMM As System.Windows.Forms.TextBox
    Friend WithEvents LblCavityMM As System.Windows.Forms.Label
    Friend WithEvents LblCavityInch As System.Windows.Forms.Label
    Public WithEvents TextMDCommon As System.Windows.Forms.TextBox
    Public WithEvents TextMDInch As System.Windows.Forms.TextBox
    Friend WithEvents LblMDLib As System.Windows.Forms.Label
    Public WithEvents TextMDToolPath As System.Windows.Forms.TextBox
    Public WithEvents MDToolPathBrowse As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents PanelSelectDatabase As System.Windows.Forms.Panel
    Friend WithEvents LblDatabase As HyDrawControls.GroupLine
    Friend WithEvents rdbbtnMSAcess As System.Windows.Forms.RadioButton
    Friend WithEvents rdbbtnMSSQL As System.Windows.Forms.RadioButton
    Friend WithEvents PanelAccessMDTools As System.Windows.Forms.Panel
    Friend WithEvents TxtMDToolsPwdSQL As System.Windows.Forms.TextBox
    Friend WithEvents TxtMDToolsUserNameSQL As System.Windows.Forms.TextBox
    Friend WithEvents TxtMDToolsServerNameSQL As System.Windows.Forms.TextBox
    Friend WithEvents LabelServerName As System.Windows.Forms.Label
    Friend WithEvents LabelUserName As System.Windows.Forms.Label
    Friend WithEvents LabelPassword As System.Windows.Forms.Label

End Class
