<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FLicenseSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLicenseSettings))
        Me.BtnApply = New System.Windows.Forms.Button()
        Me.LabelServerIPAddress = New System.Windows.Forms.Label()
        Me.TextBoxServerIPAddress = New System.Windows.Forms.TextBox()
        Me.TextBoxServerPort = New System.Windows.Forms.TextBox()
        Me.LabelServerPort = New System.Windows.Forms.Label()
        Me.BtnActivate = New System.Windows.Forms.Button()
        Me.RadioButtonNetwork = New System.Windows.Forms.RadioButton()
        Me.RadioButtonStandAlone = New System.Windows.Forms.RadioButton()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.TabLicenseOption = New System.Windows.Forms.TabControl()
        Me.TabPageLicenseSettings = New System.Windows.Forms.TabPage()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.TabPageLicenseStorage = New System.Windows.Forms.TabPage()
        Me.GroupLine5 = New HyDrawControls.GroupLine()
        Me.TxtLicenseKey = New System.Windows.Forms.TextBox()
        Me.LblLicenseLey = New System.Windows.Forms.Label()
        Me.TxtExpireDate = New System.Windows.Forms.TextBox()
        Me.LblExpirationDate = New System.Windows.Forms.Label()
        Me.TxtProductVersion = New System.Windows.Forms.TextBox()
        Me.LblProductVersion = New System.Windows.Forms.Label()
        Me.TxtProductName = New System.Windows.Forms.TextBox()
        Me.LblProductName = New System.Windows.Forms.Label()
        Me.TxtLineType = New System.Windows.Forms.TextBox()
        Me.LblLicenseType = New System.Windows.Forms.Label()
        Me.TxtLicenseStatus = New System.Windows.Forms.TextBox()
        Me.LblLicenseStatus = New System.Windows.Forms.Label()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.BtnRefreshTS = New System.Windows.Forms.Button()
        Me.TabPageBorrow = New System.Windows.Forms.TabPage()
        Me.BtnBorrowRefresh = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DateTimePickerBorrow = New System.Windows.Forms.DateTimePicker()
        Me.GLReturn = New HyDrawControls.GroupLine()
        Me.GLAvalbleProdLicense = New HyDrawControls.GroupLine()
        Me.DGVBorrowedLicense = New System.Windows.Forms.DataGridView()
        Me.ColBorrowProduct = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColLicense = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGVAvailableLicense = New System.Windows.Forms.DataGridView()
        Me.ColProduct = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColInUsed = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.BtnReturn = New System.Windows.Forms.Button()
        Me.BtnBorrow = New System.Windows.Forms.Button()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabLicenseOption.SuspendLayout()
        Me.TabPageLicenseSettings.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageLicenseStorage.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageBorrow.SuspendLayout()
        CType(Me.DGVBorrowedLicense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGVAvailableLicense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelTop.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnApply
        '
        Me.BtnApply.Enabled = False
        Me.BtnApply.Location = New System.Drawing.Point(487, 183)
        Me.BtnApply.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnApply.Name = "BtnApply"
        Me.BtnApply.Size = New System.Drawing.Size(72, 23)
        Me.BtnApply.TabIndex = 10
        Me.BtnApply.Text = "Apply"
        Me.BtnApply.UseVisualStyleBackColor = True
        '
        'LabelServerIPAddress
        '
        Me.LabelServerIPAddress.AutoSize = True
        Me.LabelServerIPAddress.Location = New System.Drawing.Point(240, 117)
        Me.LabelServerIPAddress.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelServerIPAddress.Name = "LabelServerIPAddress"
        Me.LabelServerIPAddress.Size = New System.Drawing.Size(97, 13)
        Me.LabelServerIPAddress.TabIndex = 4
        Me.LabelServerIPAddress.Text = "Name / IP Address"
        '
        'TextBoxServerIPAddress
        '
        Me.TextBoxServerIPAddress.Location = New System.Drawing.Point(241, 137)
        Me.TextBoxServerIPAddress.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBoxServerIPAddress.Name = "TextBoxServerIPAddress"
        Me.TextBoxServerIPAddress.Size = New System.Drawing.Size(319, 20)
        Me.TextBoxServerIPAddress.TabIndex = 5
        '
        'TextBoxServerPort
        '
        Me.TextBoxServerPort.Location = New System.Drawing.Point(241, 187)
        Me.TextBoxServerPort.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBoxServerPort.Name = "TextBoxServerPort"
        Me.TextBoxServerPort.Size = New System.Drawing.Size(114, 20)
        Me.TextBoxServerPort.TabIndex = 7
        '
        'LabelServerPort
        '
        Me.LabelServerPort.AutoSize = True
        Me.LabelServerPort.Location = New System.Drawing.Point(240, 169)
        Me.LabelServerPort.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelServerPort.Name = "LabelServerPort"
        Me.LabelServerPort.Size = New System.Drawing.Size(64, 13)
        Me.LabelServerPort.TabIndex = 6
        Me.LabelServerPort.Text = "Port number"
        '
        'BtnActivate
        '
        Me.BtnActivate.Location = New System.Drawing.Point(465, 27)
        Me.BtnActivate.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnActivate.Name = "BtnActivate"
        Me.BtnActivate.Size = New System.Drawing.Size(94, 23)
        Me.BtnActivate.TabIndex = 9
        Me.BtnActivate.UseVisualStyleBackColor = True
        '
        'RadioButtonNetwork
        '
        Me.RadioButtonNetwork.AutoSize = True
        Me.RadioButtonNetwork.Location = New System.Drawing.Point(211, 71)
        Me.RadioButtonNetwork.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioButtonNetwork.Name = "RadioButtonNetwork"
        Me.RadioButtonNetwork.Size = New System.Drawing.Size(101, 17)
        Me.RadioButtonNetwork.TabIndex = 1
        Me.RadioButtonNetwork.Text = "Network license"
        '
        'RadioButtonStandAlone
        '
        Me.RadioButtonStandAlone.AutoSize = True
        Me.RadioButtonStandAlone.Location = New System.Drawing.Point(211, 31)
        Me.RadioButtonStandAlone.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioButtonStandAlone.Name = "RadioButtonStandAlone"
        Me.RadioButtonStandAlone.Size = New System.Drawing.Size(115, 17)
        Me.RadioButtonStandAlone.TabIndex = 0
        Me.RadioButtonStandAlone.Text = "Standalone license"
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(229, 9)
        Me.ButtonOk.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(72, 23)
        Me.ButtonOk.TabIndex = 1
        Me.ButtonOk.Text = "OK"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(307, 9)
        Me.ButtonCancel.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(72, 23)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "Cancel"
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'TabLicenseOption
        '
        Me.TabLicenseOption.Controls.Add(Me.TabPageLicenseSettings)
        Me.TabLicenseOption.Controls.Add(Me.TabPageLicenseStorage)
        Me.TabLicenseOption.Controls.Add(Me.TabPageBorrow)
        Me.TabLicenseOption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabLicenseOption.Location = New System.Drawing.Point(0, 0)
        Me.TabLicenseOption.Margin = New System.Windows.Forms.Padding(2)
        Me.TabLicenseOption.Name = "TabLicenseOption"
        Me.TabLicenseOption.SelectedIndex = 0
        Me.TabLicenseOption.Size = New System.Drawing.Size(623, 409)
        Me.TabLicenseOption.TabIndex = 3
        '
        'TabPageLicenseSettings
        '
        Me.TabPageLicenseSettings.Controls.Add(Me.BtnApply)
        Me.TabPageLicenseSettings.Controls.Add(Me.BtnActivate)
        Me.TabPageLicenseSettings.Controls.Add(Me.LabelServerIPAddress)
        Me.TabPageLicenseSettings.Controls.Add(Me.TextBoxServerIPAddress)
        Me.TabPageLicenseSettings.Controls.Add(Me.TextBoxServerPort)
        Me.TabPageLicenseSettings.Controls.Add(Me.RadioButtonStandAlone)
        Me.TabPageLicenseSettings.Controls.Add(Me.LabelServerPort)
        Me.TabPageLicenseSettings.Controls.Add(Me.RadioButtonNetwork)
        Me.TabPageLicenseSettings.Controls.Add(Me.GroupLine1)
        Me.TabPageLicenseSettings.Controls.Add(Me.PictureBox1)
        Me.TabPageLicenseSettings.Location = New System.Drawing.Point(4, 22)
        Me.TabPageLicenseSettings.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPageLicenseSettings.Name = "TabPageLicenseSettings"
        Me.TabPageLicenseSettings.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPageLicenseSettings.Size = New System.Drawing.Size(615, 383)
        Me.TabPageLicenseSettings.TabIndex = 0
        Me.TabPageLicenseSettings.Text = "License Options"
        Me.TabPageLicenseSettings.UseVisualStyleBackColor = True
        '
        'GroupLine1
        '
        Me.GroupLine1.Caption = "License server"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(233, 95)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(326, 17)
        Me.GroupLine1.TabIndex = 34
        Me.GroupLine1.TextColor = System.Drawing.Color.Blue
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox1.Image = My.Resources.Resources.LicenseManagerSplash_STA_CAD900
        Me.PictureBox1.Location = New System.Drawing.Point(2, 2)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(199, 379)
        Me.PictureBox1.TabIndex = 24
        Me.PictureBox1.TabStop = False
        '
        'TabPageLicenseStorage
        '
        Me.TabPageLicenseStorage.Controls.Add(Me.GroupLine5)
        Me.TabPageLicenseStorage.Controls.Add(Me.TxtLicenseKey)
        Me.TabPageLicenseStorage.Controls.Add(Me.LblLicenseLey)
        Me.TabPageLicenseStorage.Controls.Add(Me.TxtExpireDate)
        Me.TabPageLicenseStorage.Controls.Add(Me.LblExpirationDate)
        Me.TabPageLicenseStorage.Controls.Add(Me.TxtProductVersion)
        Me.TabPageLicenseStorage.Controls.Add(Me.LblProductVersion)
        Me.TabPageLicenseStorage.Controls.Add(Me.TxtProductName)
        Me.TabPageLicenseStorage.Controls.Add(Me.LblProductName)
        Me.TabPageLicenseStorage.Controls.Add(Me.TxtLineType)
        Me.TabPageLicenseStorage.Controls.Add(Me.LblLicenseType)
        Me.TabPageLicenseStorage.Controls.Add(Me.TxtLicenseStatus)
        Me.TabPageLicenseStorage.Controls.Add(Me.LblLicenseStatus)
        Me.TabPageLicenseStorage.Controls.Add(Me.PictureBox3)
        Me.TabPageLicenseStorage.Controls.Add(Me.BtnRefreshTS)
        Me.TabPageLicenseStorage.Location = New System.Drawing.Point(4, 22)
        Me.TabPageLicenseStorage.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPageLicenseStorage.Name = "TabPageLicenseStorage"
        Me.TabPageLicenseStorage.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPageLicenseStorage.Size = New System.Drawing.Size(615, 383)
        Me.TabPageLicenseStorage.TabIndex = 1
        Me.TabPageLicenseStorage.Text = "License Details"
        Me.TabPageLicenseStorage.UseVisualStyleBackColor = True
        '
        'GroupLine5
        '
        Me.GroupLine5.Caption = "License information"
        Me.GroupLine5.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine5.Location = New System.Drawing.Point(217, 12)
        Me.GroupLine5.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine5.Name = "GroupLine5"
        Me.GroupLine5.Size = New System.Drawing.Size(375, 16)
        Me.GroupLine5.TabIndex = 42
        Me.GroupLine5.TextColor = System.Drawing.Color.Blue
        '
        'TxtLicenseKey
        '
        Me.TxtLicenseKey.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TxtLicenseKey.Enabled = False
        Me.TxtLicenseKey.Location = New System.Drawing.Point(219, 264)
        Me.TxtLicenseKey.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtLicenseKey.Name = "TxtLicenseKey"
        Me.TxtLicenseKey.ReadOnly = True
        Me.TxtLicenseKey.Size = New System.Drawing.Size(354, 20)
        Me.TxtLicenseKey.TabIndex = 39
        '
        'LblLicenseLey
        '
        Me.LblLicenseLey.AutoSize = True
        Me.LblLicenseLey.BackColor = System.Drawing.SystemColors.Window
        Me.LblLicenseLey.Location = New System.Drawing.Point(216, 249)
        Me.LblLicenseLey.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblLicenseLey.Name = "LblLicenseLey"
        Me.LblLicenseLey.Size = New System.Drawing.Size(67, 13)
        Me.LblLicenseLey.TabIndex = 35
        Me.LblLicenseLey.Text = "License key "
        Me.LblLicenseLey.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtExpireDate
        '
        Me.TxtExpireDate.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TxtExpireDate.Enabled = False
        Me.TxtExpireDate.Location = New System.Drawing.Point(219, 223)
        Me.TxtExpireDate.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtExpireDate.Name = "TxtExpireDate"
        Me.TxtExpireDate.ReadOnly = True
        Me.TxtExpireDate.Size = New System.Drawing.Size(354, 20)
        Me.TxtExpireDate.TabIndex = 41
        '
        'LblExpirationDate
        '
        Me.LblExpirationDate.AutoSize = True
        Me.LblExpirationDate.BackColor = System.Drawing.SystemColors.Window
        Me.LblExpirationDate.Location = New System.Drawing.Point(216, 207)
        Me.LblExpirationDate.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblExpirationDate.Name = "LblExpirationDate"
        Me.LblExpirationDate.Size = New System.Drawing.Size(80, 13)
        Me.LblExpirationDate.TabIndex = 34
        Me.LblExpirationDate.Text = "Expiration date "
        Me.LblExpirationDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtProductVersion
        '
        Me.TxtProductVersion.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TxtProductVersion.Enabled = False
        Me.TxtProductVersion.Location = New System.Drawing.Point(219, 98)
        Me.TxtProductVersion.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtProductVersion.Name = "TxtProductVersion"
        Me.TxtProductVersion.ReadOnly = True
        Me.TxtProductVersion.Size = New System.Drawing.Size(354, 20)
        Me.TxtProductVersion.TabIndex = 40
        '
        'LblProductVersion
        '
        Me.LblProductVersion.AutoSize = True
        Me.LblProductVersion.BackColor = System.Drawing.SystemColors.Window
        Me.LblProductVersion.Location = New System.Drawing.Point(216, 83)
        Me.LblProductVersion.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblProductVersion.Name = "LblProductVersion"
        Me.LblProductVersion.Size = New System.Drawing.Size(84, 13)
        Me.LblProductVersion.TabIndex = 33
        Me.LblProductVersion.Text = "Product version "
        Me.LblProductVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtProductName
        '
        Me.TxtProductName.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TxtProductName.Enabled = False
        Me.TxtProductName.Location = New System.Drawing.Point(219, 56)
        Me.TxtProductName.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtProductName.Name = "TxtProductName"
        Me.TxtProductName.ReadOnly = True
        Me.TxtProductName.Size = New System.Drawing.Size(354, 20)
        Me.TxtProductName.TabIndex = 37
        '
        'LblProductName
        '
        Me.LblProductName.AutoSize = True
        Me.LblProductName.BackColor = System.Drawing.SystemColors.Window
        Me.LblProductName.Location = New System.Drawing.Point(216, 42)
        Me.LblProductName.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblProductName.Name = "LblProductName"
        Me.LblProductName.Size = New System.Drawing.Size(76, 13)
        Me.LblProductName.TabIndex = 32
        Me.LblProductName.Text = "Product name "
        Me.LblProductName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtLineType
        '
        Me.TxtLineType.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TxtLineType.Enabled = False
        Me.TxtLineType.Location = New System.Drawing.Point(219, 139)
        Me.TxtLineType.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtLineType.Name = "TxtLineType"
        Me.TxtLineType.ReadOnly = True
        Me.TxtLineType.Size = New System.Drawing.Size(354, 20)
        Me.TxtLineType.TabIndex = 31
        '
        'LblLicenseType
        '
        Me.LblLicenseType.AutoSize = True
        Me.LblLicenseType.BackColor = System.Drawing.SystemColors.Window
        Me.LblLicenseType.Location = New System.Drawing.Point(216, 125)
        Me.LblLicenseType.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblLicenseType.Name = "LblLicenseType"
        Me.LblLicenseType.Size = New System.Drawing.Size(70, 13)
        Me.LblLicenseType.TabIndex = 30
        Me.LblLicenseType.Text = "License type "
        Me.LblLicenseType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtLicenseStatus
        '
        Me.TxtLicenseStatus.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TxtLicenseStatus.Enabled = False
        Me.TxtLicenseStatus.Location = New System.Drawing.Point(219, 181)
        Me.TxtLicenseStatus.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtLicenseStatus.Name = "TxtLicenseStatus"
        Me.TxtLicenseStatus.ReadOnly = True
        Me.TxtLicenseStatus.Size = New System.Drawing.Size(354, 20)
        Me.TxtLicenseStatus.TabIndex = 29
        '
        'LblLicenseStatus
        '
        Me.LblLicenseStatus.AutoSize = True
        Me.LblLicenseStatus.BackColor = System.Drawing.SystemColors.Window
        Me.LblLicenseStatus.Location = New System.Drawing.Point(216, 167)
        Me.LblLicenseStatus.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblLicenseStatus.Name = "LblLicenseStatus"
        Me.LblLicenseStatus.Size = New System.Drawing.Size(78, 13)
        Me.LblLicenseStatus.TabIndex = 28
        Me.LblLicenseStatus.Text = "License status "
        Me.LblLicenseStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox3
        '
        Me.PictureBox3.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox3.Image = My.Resources.Resources.LicenseManagerSplash_STA_CAD900
        Me.PictureBox3.Location = New System.Drawing.Point(2, 2)
        Me.PictureBox3.Margin = New System.Windows.Forms.Padding(2)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(199, 379)
        Me.PictureBox3.TabIndex = 23
        Me.PictureBox3.TabStop = False
        '
        'BtnRefreshTS
        '
        Me.BtnRefreshTS.Location = New System.Drawing.Point(499, 288)
        Me.BtnRefreshTS.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnRefreshTS.Name = "BtnRefreshTS"
        Me.BtnRefreshTS.Size = New System.Drawing.Size(72, 23)
        Me.BtnRefreshTS.TabIndex = 19
        Me.BtnRefreshTS.Text = "Refresh"
        Me.BtnRefreshTS.Visible = False
        '
        'TabPageBorrow
        '
        Me.TabPageBorrow.Controls.Add(Me.BtnBorrowRefresh)
        Me.TabPageBorrow.Controls.Add(Me.Label1)
        Me.TabPageBorrow.Controls.Add(Me.DateTimePickerBorrow)
        Me.TabPageBorrow.Controls.Add(Me.GLReturn)
        Me.TabPageBorrow.Controls.Add(Me.GLAvalbleProdLicense)
        Me.TabPageBorrow.Controls.Add(Me.DGVBorrowedLicense)
        Me.TabPageBorrow.Controls.Add(Me.DGVAvailableLicense)
        Me.TabPageBorrow.Controls.Add(Me.Label5)
        Me.TabPageBorrow.Controls.Add(Me.BtnReturn)
        Me.TabPageBorrow.Controls.Add(Me.BtnBorrow)
        Me.TabPageBorrow.Controls.Add(Me.PictureBox5)
        Me.TabPageBorrow.Location = New System.Drawing.Point(4, 22)
        Me.TabPageBorrow.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPageBorrow.Name = "TabPageBorrow"
        Me.TabPageBorrow.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPageBorrow.Size = New System.Drawing.Size(615, 383)
        Me.TabPageBorrow.TabIndex = 3
        Me.TabPageBorrow.Text = "License Borrowing"
        Me.TabPageBorrow.UseVisualStyleBackColor = True
        '
        'BtnBorrowRefresh
        '
        Me.BtnBorrowRefresh.Location = New System.Drawing.Point(518, 57)
        Me.BtnBorrowRefresh.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnBorrowRefresh.Name = "BtnBorrowRefresh"
        Me.BtnBorrowRefresh.Size = New System.Drawing.Size(72, 22)
        Me.BtnBorrowRefresh.TabIndex = 37
        Me.BtnBorrowRefresh.Text = "Refresh"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(213, 169)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label1.Size = New System.Drawing.Size(62, 13)
        Me.Label1.TabIndex = 36
        Me.Label1.Text = "Borrow until"
        '
        'DateTimePickerBorrow
        '
        Me.DateTimePickerBorrow.CustomFormat = "DD-MMM-YYYY"
        Me.DateTimePickerBorrow.Location = New System.Drawing.Point(212, 187)
        Me.DateTimePickerBorrow.Margin = New System.Windows.Forms.Padding(2)
        Me.DateTimePickerBorrow.MinDate = New Date(2013, 2, 25, 0, 0, 0, 0)
        Me.DateTimePickerBorrow.Name = "DateTimePickerBorrow"
        Me.DateTimePickerBorrow.Size = New System.Drawing.Size(234, 20)
        Me.DateTimePickerBorrow.TabIndex = 35
        Me.DateTimePickerBorrow.Value = New Date(2013, 2, 25, 0, 0, 0, 0)
        '
        'GLReturn
        '
        Me.GLReturn.Caption = "Borrowed license"
        Me.GLReturn.LineColor = System.Drawing.Color.DarkGray
        Me.GLReturn.Location = New System.Drawing.Point(211, 219)
        Me.GLReturn.Margin = New System.Windows.Forms.Padding(0)
        Me.GLReturn.Name = "GLReturn"
        Me.GLReturn.Size = New System.Drawing.Size(382, 18)
        Me.GLReturn.TabIndex = 34
        Me.GLReturn.TextColor = System.Drawing.Color.Blue
        '
        'GLAvalbleProdLicense
        '
        Me.GLAvalbleProdLicense.Caption = "Available license"
        Me.GLAvalbleProdLicense.LineColor = System.Drawing.Color.DarkGray
        Me.GLAvalbleProdLicense.Location = New System.Drawing.Point(207, 80)
        Me.GLAvalbleProdLicense.Margin = New System.Windows.Forms.Padding(0)
        Me.GLAvalbleProdLicense.Name = "GLAvalbleProdLicense"
        Me.GLAvalbleProdLicense.Size = New System.Drawing.Size(382, 18)
        Me.GLAvalbleProdLicense.TabIndex = 33
        Me.GLAvalbleProdLicense.TextColor = System.Drawing.Color.Blue
        '
        'DGVBorrowedLicense
        '
        Me.DGVBorrowedLicense.AllowUserToAddRows = False
        Me.DGVBorrowedLicense.AllowUserToDeleteRows = False
        Me.DGVBorrowedLicense.AllowUserToResizeColumns = False
        Me.DGVBorrowedLicense.AllowUserToResizeRows = False
        Me.DGVBorrowedLicense.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.DGVBorrowedLicense.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DGVBorrowedLicense.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColBorrowProduct, Me.ColLicense})
        Me.DGVBorrowedLicense.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGVBorrowedLicense.Location = New System.Drawing.Point(211, 239)
        Me.DGVBorrowedLicense.Margin = New System.Windows.Forms.Padding(2)
        Me.DGVBorrowedLicense.Name = "DGVBorrowedLicense"
        Me.DGVBorrowedLicense.RowHeadersVisible = False
        Me.DGVBorrowedLicense.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.DGVBorrowedLicense.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVBorrowedLicense.Size = New System.Drawing.Size(379, 63)
        Me.DGVBorrowedLicense.TabIndex = 32
        '
        'ColBorrowProduct
        '
        Me.ColBorrowProduct.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColBorrowProduct.HeaderText = "Product"
        Me.ColBorrowProduct.Name = "ColBorrowProduct"
        '
        'ColLicense
        '
        Me.ColLicense.FillWeight = 80.0!
        Me.ColLicense.HeaderText = "Expiration Date"
        Me.ColLicense.Name = "ColLicense"
        Me.ColLicense.Width = 150
        '
        'DGVAvailableLicense
        '
        Me.DGVAvailableLicense.AllowUserToAddRows = False
        Me.DGVAvailableLicense.AllowUserToDeleteRows = False
        Me.DGVAvailableLicense.AllowUserToResizeColumns = False
        Me.DGVAvailableLicense.AllowUserToResizeRows = False
        Me.DGVAvailableLicense.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.DGVAvailableLicense.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DGVAvailableLicense.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColProduct, Me.ColTotal, Me.ColInUsed})
        Me.DGVAvailableLicense.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGVAvailableLicense.Location = New System.Drawing.Point(211, 99)
        Me.DGVAvailableLicense.Margin = New System.Windows.Forms.Padding(2)
        Me.DGVAvailableLicense.Name = "DGVAvailableLicense"
        Me.DGVAvailableLicense.RowHeadersVisible = False
        Me.DGVAvailableLicense.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.DGVAvailableLicense.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVAvailableLicense.Size = New System.Drawing.Size(379, 62)
        Me.DGVAvailableLicense.TabIndex = 31
        '
        'ColProduct
        '
        Me.ColProduct.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColProduct.FillWeight = 90.0!
        Me.ColProduct.HeaderText = "Product"
        Me.ColProduct.Name = "ColProduct"
        '
        'ColTotal
        '
        Me.ColTotal.FillWeight = 50.0!
        Me.ColTotal.HeaderText = "Total"
        Me.ColTotal.Name = "ColTotal"
        Me.ColTotal.Width = 60
        '
        'ColInUsed
        '
        Me.ColInUsed.FillWeight = 50.0!
        Me.ColInUsed.HeaderText = "In use"
        Me.ColInUsed.Name = "ColInUsed"
        Me.ColInUsed.Width = 50
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(208, 6)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(350, 50)
        Me.Label5.TabIndex = 30
        Me.Label5.Text = "To borrow a license, select a license and then click Borrow. To return a license," & _
    " select the borrowed license and click Return."
        '
        'BtnReturn
        '
        Me.BtnReturn.Enabled = False
        Me.BtnReturn.Location = New System.Drawing.Point(518, 310)
        Me.BtnReturn.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnReturn.Name = "BtnReturn"
        Me.BtnReturn.Size = New System.Drawing.Size(72, 23)
        Me.BtnReturn.TabIndex = 29
        Me.BtnReturn.Text = "Return"
        '
        'BtnBorrow
        '
        Me.BtnBorrow.Location = New System.Drawing.Point(463, 182)
        Me.BtnBorrow.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnBorrow.Name = "BtnBorrow"
        Me.BtnBorrow.Size = New System.Drawing.Size(127, 23)
        Me.BtnBorrow.TabIndex = 28
        Me.BtnBorrow.Text = "Borrow"
        '
        'PictureBox5
        '
        Me.PictureBox5.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox5.Image = My.Resources.Resources.LicenseManagerSplash_STA_CAD900
        Me.PictureBox5.Location = New System.Drawing.Point(2, 2)
        Me.PictureBox5.Margin = New System.Windows.Forms.Padding(2)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(203, 379)
        Me.PictureBox5.TabIndex = 23
        Me.PictureBox5.TabStop = False
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.TabLicenseOption)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Margin = New System.Windows.Forms.Padding(2)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(623, 409)
        Me.PanelTop.TabIndex = 4
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ButtonOk)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 369)
        Me.PanelBottom.Margin = New System.Windows.Forms.Padding(2)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(623, 40)
        Me.PanelBottom.TabIndex = 5
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.PictureBox2)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Location = New System.Drawing.Point(5, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(602, 374)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "License Options"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'PictureBox2
        '
        Me.PictureBox2.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(3, 3)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(199, 368)
        Me.PictureBox2.TabIndex = 24
        Me.PictureBox2.TabStop = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.GroupBox4)
        Me.GroupBox3.Controls.Add(Me.Button3)
        Me.GroupBox3.Controls.Add(Me.Button4)
        Me.GroupBox3.Controls.Add(Me.RadioButton1)
        Me.GroupBox3.Controls.Add(Me.RadioButton2)
        Me.GroupBox3.Location = New System.Drawing.Point(207, 13)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(375, 287)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "License Options"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label2)
        Me.GroupBox4.Controls.Add(Me.Button2)
        Me.GroupBox4.Controls.Add(Me.Label3)
        Me.GroupBox4.Controls.Add(Me.TextBox1)
        Me.GroupBox4.Controls.Add(Me.TextBox2)
        Me.GroupBox4.Controls.Add(Me.Label4)
        Me.GroupBox4.Location = New System.Drawing.Point(29, 99)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(341, 105)
        Me.GroupBox4.TabIndex = 11
        Me.GroupBox4.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 84)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(171, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "* To borrow a license click Borrow."
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(262, 72)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(67, 25)
        Me.Button2.TabIndex = 10
        Me.Button2.Text = "Apply"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(7, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(134, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Server IP Address/ Name"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(151, 20)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(184, 20)
        Me.TextBox1.TabIndex = 5
        Me.TextBox1.Text = "localhost"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(151, 46)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(184, 20)
        Me.TextBox2.TabIndex = 7
        Me.TextBox2.Text = "27000"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(7, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(134, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Server Port"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(290, 29)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(67, 25)
        Me.Button3.TabIndex = 9
        Me.Button3.Text = "Activate"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(635, 132)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 23)
        Me.Button4.TabIndex = 8
        Me.Button4.Text = "Button4"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.Location = New System.Drawing.Point(29, 67)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(178, 26)
        Me.RadioButton1.TabIndex = 1
        Me.RadioButton1.Text = "Network License"
        '
        'RadioButton2
        '
        Me.RadioButton2.Location = New System.Drawing.Point(29, 31)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(178, 21)
        Me.RadioButton2.TabIndex = 0
        Me.RadioButton2.Text = "Stand Alone License"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.PictureBox4)
        Me.TabPage2.Controls.Add(Me.TextBox3)
        Me.TabPage2.Controls.Add(Me.Button5)
        Me.TabPage2.Location = New System.Drawing.Point(5, 23)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(602, 374)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "License Details"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'PictureBox4
        '
        Me.PictureBox4.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(3, 3)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(199, 368)
        Me.PictureBox4.TabIndex = 23
        Me.PictureBox4.TabStop = False
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(209, 7)
        Me.TextBox3.Multiline = True
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.ReadOnly = True
        Me.TextBox3.Size = New System.Drawing.Size(382, 280)
        Me.TextBox3.TabIndex = 21
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(524, 301)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(67, 25)
        Me.Button5.TabIndex = 19
        Me.Button5.Text = "Refresh"
        '
        'TabPage3
        '
        Me.TabPage3.Location = New System.Drawing.Point(5, 23)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(602, 374)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "License Barrow"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'FLicenseSettings
        '
        Me.AcceptButton = Me.ButtonOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(623, 409)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.Name = "FLicenseSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "HyDraw CAD900 License Manager"
        Me.TabLicenseOption.ResumeLayout(False)
        Me.TabPageLicenseSettings.ResumeLayout(False)
        Me.TabPageLicenseSettings.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageLicenseStorage.ResumeLayout(False)
        Me.TabPageLicenseStorage.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageBorrow.ResumeLayout(False)
        Me.TabPageBorrow.PerformLayout()
        CType(Me.DGVBorrowedLicense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGVAvailableLicense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelTop.ResumeLayout(False)
        Me.PanelBottom.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RadioButtonStandAlone As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonNetwork As System.Windows.Forms.RadioButton
    Friend WithEvents TextBoxServerIPAddress As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxServerPort As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents LabelServerPort As System.Windows.Forms.Label
    Friend WithEvents LabelServerIPAddress As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents BtnApply As System.Windows.Forms.Button
    Friend WithEvents BtnActivate As System.Windows.Forms.Button
    Friend WithEvents TabLicenseOption As System.Windows.Forms.TabControl
    Friend WithEvents TabPageLicenseSettings As System.Windows.Forms.TabPage
    Friend WithEvents TabPageLicenseStorage As System.Windows.Forms.TabPage
    Friend WithEvents BtnRefreshTS As System.Windows.Forms.Button
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents TabPageBorrow As System.Windows.Forms.TabPage
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents DateTimePickerBorrow As System.Windows.Forms.DateTimePicker
    Friend WithEvents GLReturn As HyDrawControls.GroupLine
    Friend WithEvents GLAvalbleProdLicense As HyDrawControls.GroupLine
    Friend WithEvents DGVBorrowedLicense As System.Windows.Forms.DataGridView
    Friend WithEvents DGVAvailableLicense As System.Windows.Forms.DataGridView
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents BtnReturn As System.Windows.Forms.Button
    Friend WithEvents BtnBorrow As System.Windows.Forms.Button
    Friend WithEvents ColProduct As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColTotal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColInUsed As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BtnBorrowRefresh As System.Windows.Forms.Button
    Friend WithEvents GroupLine5 As HyDrawControls.GroupLine
    Friend WithEvents TxtProductVersion As System.Windows.Forms.TextBox
    Friend WithEvents LblProductVersion As System.Windows.Forms.Label
    Friend WithEvents TxtProductName As System.Windows.Forms.TextBox
    Friend WithEvents LblProductName As System.Windows.Forms.Label
    Friend WithEvents TxtLicenseKey As System.Windows.Forms.TextBox
    Friend WithEvents LblLicenseLey As System.Windows.Forms.Label
    Friend WithEvents TxtExpireDate As System.Windows.Forms.TextBox
    Friend WithEvents LblExpirationDate As System.Windows.Forms.Label
    Friend WithEvents TxtLineType As System.Windows.Forms.TextBox
    Friend WithEvents LblLicenseType As System.Windows.Forms.Label
    Friend WithEvents TxtLicenseStatus As System.Windows.Forms.TextBox
    Friend WithEvents LblLicenseStatus As System.Windows.Forms.Label
    Friend WithEvents ColBorrowProduct As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColLicense As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
End Class
