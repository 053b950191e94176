<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenseAuthorization
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LicenseAuthorization))
        Me.PanelOuterTop = New System.Windows.Forms.Panel()
        Me.FrameFinish = New System.Windows.Forms.Panel()
        Me.LblVESTINCReplay = New System.Windows.Forms.Label()
        Me.LblSupport = New System.Windows.Forms.Label()
        Me.LblLable = New System.Windows.Forms.Label()
        Me.CommandClosePayNow = New System.Windows.Forms.Button()
        Me.FrameSendMail = New System.Windows.Forms.Panel()
        Me.CommandBackSendMail = New System.Windows.Forms.Button()
        Me.CommandSendEmail = New System.Windows.Forms.Button()
        Me.CommandCloseSendMail = New System.Windows.Forms.Button()
        Me.TextEmailAddress = New System.Windows.Forms.TextBox()
        Me.TextPhoneNumber = New System.Windows.Forms.TextBox()
        Me.TextCountry = New System.Windows.Forms.TextBox()
        Me.TextAddressLine2 = New System.Windows.Forms.TextBox()
        Me.TextAddressLine1 = New System.Windows.Forms.TextBox()
        Me.TextName = New System.Windows.Forms.TextBox()
        Me.TextCompanyName = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.FrameEnterAuthCode = New System.Windows.Forms.Panel()
        Me.CommandBackEnterAuthCode = New System.Windows.Forms.Button()
        Me.CommandFinishEnterAuthCode = New System.Windows.Forms.Button()
        Me.CommandCloseEnterAuthCode = New System.Windows.Forms.Button()
        Me.CommandBrowse = New System.Windows.Forms.Button()
        Me.TextLicenseCode = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.FrameSerialNo = New System.Windows.Forms.Panel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CommandBackSerialNo = New System.Windows.Forms.Button()
        Me.CommandNextSerialNo = New System.Windows.Forms.Button()
        Me.TextSerialNo3 = New System.Windows.Forms.TextBox()
        Me.TextSerialNo2 = New System.Windows.Forms.TextBox()
        Me.CommandCloseSerialNo = New System.Windows.Forms.Button()
        Me.TextSerialNo1 = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.FrameSubmitAuthorize = New System.Windows.Forms.Panel()
        Me.CommandBackSubmitAuthorize = New System.Windows.Forms.Button()
        Me.CommandCloseSubmitAuthorize = New System.Windows.Forms.Button()
        Me.CommandNextSubmitAuthorize = New System.Windows.Forms.Button()
        Me.FrameActivationMethods = New System.Windows.Forms.Panel()
        Me.RadEnter = New System.Windows.Forms.RadioButton()
        Me.RadSubmit = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.FrameAuthorize = New System.Windows.Forms.Panel()
        Me.LblLicenseType = New System.Windows.Forms.Label()
        Me.AuthorizeHyDraw = New System.Windows.Forms.RadioButton()
        Me.RunHyDraw = New System.Windows.Forms.RadioButton()
        Me.LabelRunHyDraw = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.LabelDaysLeft = New System.Windows.Forms.Label()
        Me.BtnNextFrameServer = New System.Windows.Forms.Button()
        Me.BtnCloseServer = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog()
        Me.PanelOuterTop.SuspendLayout()
        Me.FrameFinish.SuspendLayout()
        Me.FrameSendMail.SuspendLayout()
        Me.FrameEnterAuthCode.SuspendLayout()
        Me.FrameSerialNo.SuspendLayout()
        Me.FrameSubmitAuthorize.SuspendLayout()
        Me.FrameActivationMethods.SuspendLayout()
        Me.FrameAuthorize.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelOuterTop
        '
        Me.PanelOuterTop.Controls.Add(Me.FrameFinish)
        Me.PanelOuterTop.Controls.Add(Me.FrameSendMail)
        Me.PanelOuterTop.Controls.Add(Me.FrameEnterAuthCode)
        Me.PanelOuterTop.Controls.Add(Me.FrameSerialNo)
        Me.PanelOuterTop.Controls.Add(Me.FrameSubmitAuthorize)
        Me.PanelOuterTop.Controls.Add(Me.FrameAuthorize)
        Me.PanelOuterTop.Controls.Add(Me.PictureBox1)
        Me.PanelOuterTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelOuterTop.Name = "PanelOuterTop"
        Me.PanelOuterTop.Size = New System.Drawing.Size(1199, 646)
        Me.PanelOuterTop.TabIndex = 0
        '
        'FrameFinish
        '
        Me.FrameFinish.Controls.Add(Me.LblVESTINCReplay)
        Me.FrameFinish.Controls.Add(Me.LblSupport)
        Me.FrameFinish.Controls.Add(Me.LblLable)
        Me.FrameFinish.Controls.Add(Me.CommandClosePayNow)
        Me.FrameFinish.Location = New System.Drawing.Point(850, 292)
        Me.FrameFinish.Name = "FrameFinish"
        Me.FrameFinish.Size = New System.Drawing.Size(338, 278)
        Me.FrameFinish.TabIndex = 8
        '
        'LblVESTINCReplay
        '
        Me.LblVESTINCReplay.BackColor = System.Drawing.SystemColors.Control
        Me.LblVESTINCReplay.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblVESTINCReplay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.LblVESTINCReplay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblVESTINCReplay.Location = New System.Drawing.Point(12, 167)
        Me.LblVESTINCReplay.Name = "LblVESTINCReplay"
        Me.LblVESTINCReplay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblVESTINCReplay.Size = New System.Drawing.Size(314, 75)
        Me.LblVESTINCReplay.TabIndex = 77
        Me.LblVESTINCReplay.Text = "Northwind, Inc. will email you the authorization code within two working days from the " & _
            "date this activation request is received."
        '
        'LblSupport
        '
        Me.LblSupport.BackColor = System.Drawing.SystemColors.Control
        Me.LblSupport.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblSupport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.LblSupport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblSupport.Location = New System.Drawing.Point(12, 111)
        Me.LblSupport.Name = "LblSupport"
        Me.LblSupport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblSupport.Size = New System.Drawing.Size(314, 46)
        Me.LblSupport.TabIndex = 76
        Me.LblSupport.Text = "Please send this request file to support@northwind.example."
        '
        'LblLable
        '
        Me.LblLable.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.LblLable.Location = New System.Drawing.Point(12, 11)
        Me.LblLable.Name = "LblLable"
        Me.LblLable.Size = New System.Drawing.Size(314, 96)
        Me.LblLable.TabIndex = 78
        Me.LblLable.Text = "The activation request has been created and saved in  "
        '
        'CommandClosePayNow
        '
        Me.CommandClosePayNow.BackColor = System.Drawing.SystemColors.Control
        Me.CommandClosePayNow.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandClosePayNow.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CommandClosePayNow.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandClosePayNow.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandClosePayNow.Location = New System.Drawing.Point(253, 245)
        Me.CommandClosePayNow.Name = "CommandClosePayNow"
        Me.CommandClosePayNow.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandClosePayNow.Size = New System.Drawing.Size(75, 25)
        Me.CommandClosePayNow.TabIndex = 75
        Me.CommandClosePayNow.Text = "Close"
        Me.CommandClosePayNow.UseVisualStyleBackColor = True
        '
        'FrameSendMail
        '
        Me.FrameSendMail.Controls.Add(Me.CommandBackSendMail)
        Me.FrameSendMail.Controls.Add(Me.CommandSendEmail)
        Me.FrameSendMail.Controls.Add(Me.CommandCloseSendMail)
        Me.FrameSendMail.Controls.Add(Me.TextEmailAddress)
        Me.FrameSendMail.Controls.Add(Me.TextPhoneNumber)
        Me.FrameSendMail.Controls.Add(Me.TextCountry)
        Me.FrameSendMail.Controls.Add(Me.TextAddressLine2)
        Me.FrameSendMail.Controls.Add(Me.TextAddressLine1)
        Me.FrameSendMail.Controls.Add(Me.TextName)
        Me.FrameSendMail.Controls.Add(Me.TextCompanyName)
        Me.FrameSendMail.Controls.Add(Me.Label5)
        Me.FrameSendMail.Controls.Add(Me.Label21)
        Me.FrameSendMail.Controls.Add(Me.Label20)
        Me.FrameSendMail.Controls.Add(Me.Label25)
        Me.FrameSendMail.Controls.Add(Me.Label19)
        Me.FrameSendMail.Controls.Add(Me.Label18)
        Me.FrameSendMail.Controls.Add(Me.Label15)
        Me.FrameSendMail.Controls.Add(Me.Label14)
        Me.FrameSendMail.Controls.Add(Me.Label13)
        Me.FrameSendMail.Controls.Add(Me.Label12)
        Me.FrameSendMail.Controls.Add(Me.Label11)
        Me.FrameSendMail.Controls.Add(Me.Label10)
        Me.FrameSendMail.Controls.Add(Me.Label6)
        Me.FrameSendMail.Location = New System.Drawing.Point(505, 292)
        Me.FrameSendMail.Name = "FrameSendMail"
        Me.FrameSendMail.Size = New System.Drawing.Size(341, 278)
        Me.FrameSendMail.TabIndex = 7
        '
        'CommandBackSendMail
        '
        Me.CommandBackSendMail.BackColor = System.Drawing.SystemColors.Control
        Me.CommandBackSendMail.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandBackSendMail.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandBackSendMail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandBackSendMail.Location = New System.Drawing.Point(16, 245)
        Me.CommandBackSendMail.Name = "CommandBackSendMail"
        Me.CommandBackSendMail.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandBackSendMail.Size = New System.Drawing.Size(75, 25)
        Me.CommandBackSendMail.TabIndex = 8
        Me.CommandBackSendMail.Text = "Back"
        Me.CommandBackSendMail.UseVisualStyleBackColor = True
        '
        'CommandSendEmail
        '
        Me.CommandSendEmail.BackColor = System.Drawing.SystemColors.Control
        Me.CommandSendEmail.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandSendEmail.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandSendEmail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandSendEmail.Location = New System.Drawing.Point(142, 245)
        Me.CommandSendEmail.Name = "CommandSendEmail"
        Me.CommandSendEmail.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandSendEmail.Size = New System.Drawing.Size(108, 25)
        Me.CommandSendEmail.TabIndex = 7
        Me.CommandSendEmail.Text = "Create Request"
        Me.CommandSendEmail.UseVisualStyleBackColor = True
        '
        'CommandCloseSendMail
        '
        Me.CommandCloseSendMail.BackColor = System.Drawing.SystemColors.Control
        Me.CommandCloseSendMail.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandCloseSendMail.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CommandCloseSendMail.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandCloseSendMail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandCloseSendMail.Location = New System.Drawing.Point(258, 245)
        Me.CommandCloseSendMail.Name = "CommandCloseSendMail"
        Me.CommandCloseSendMail.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandCloseSendMail.Size = New System.Drawing.Size(75, 25)
        Me.CommandCloseSendMail.TabIndex = 9
        Me.CommandCloseSendMail.Text = "Close"
        Me.CommandCloseSendMail.UseVisualStyleBackColor = True
        '
        'TextEmailAddress
        '
        Me.TextEmailAddress.AcceptsReturn = True
        Me.TextEmailAddress.BackColor = System.Drawing.SystemColors.Window
        Me.TextEmailAddress.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextEmailAddress.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextEmailAddress.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextEmailAddress.Location = New System.Drawing.Point(146, 209)
        Me.TextEmailAddress.MaxLength = 0
        Me.TextEmailAddress.Name = "TextEmailAddress"
        Me.TextEmailAddress.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextEmailAddress.Size = New System.Drawing.Size(187, 20)
        Me.TextEmailAddress.TabIndex = 6
        '
        'TextPhoneNumber
        '
        Me.TextPhoneNumber.AcceptsReturn = True
        Me.TextPhoneNumber.BackColor = System.Drawing.SystemColors.Window
        Me.TextPhoneNumber.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextPhoneNumber.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextPhoneNumber.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextPhoneNumber.Location = New System.Drawing.Point(146, 181)
        Me.TextPhoneNumber.MaxLength = 0
        Me.TextPhoneNumber.Name = "TextPhoneNumber"
        Me.TextPhoneNumber.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextPhoneNumber.Size = New System.Drawing.Size(187, 20)
        Me.TextPhoneNumber.TabIndex = 5
        '
        'TextCountry
        '
        Me.TextCountry.AcceptsReturn = True
        Me.TextCountry.BackColor = System.Drawing.SystemColors.Window
        Me.TextCountry.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextCountry.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextCountry.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextCountry.Location = New System.Drawing.Point(146, 155)
        Me.TextCountry.MaxLength = 0
        Me.TextCountry.Name = "TextCountry"
        Me.TextCountry.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextCountry.Size = New System.Drawing.Size(187, 20)
        Me.TextCountry.TabIndex = 4
        '
        'TextAddressLine2
        '
        Me.TextAddressLine2.AcceptsReturn = True
        Me.TextAddressLine2.BackColor = System.Drawing.SystemColors.Window
        Me.TextAddressLine2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextAddressLine2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextAddressLine2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextAddressLine2.Location = New System.Drawing.Point(146, 129)
        Me.TextAddressLine2.MaxLength = 0
        Me.TextAddressLine2.Name = "TextAddressLine2"
        Me.TextAddressLine2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextAddressLine2.Size = New System.Drawing.Size(187, 20)
        Me.TextAddressLine2.TabIndex = 3
        '
        'TextAddressLine1
        '
        Me.TextAddressLine1.AcceptsReturn = True
        Me.TextAddressLine1.BackColor = System.Drawing.SystemColors.Window
        Me.TextAddressLine1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextAddressLine1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextAddressLine1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextAddressLine1.Location = New System.Drawing.Point(146, 103)
        Me.TextAddressLine1.MaxLength = 0
        Me.TextAddressLine1.Name = "TextAddressLine1"
        Me.TextAddressLine1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextAddressLine1.Size = New System.Drawing.Size(187, 20)
        Me.TextAddressLine1.TabIndex = 2
        '
        'TextName
        '
        Me.TextName.AcceptsReturn = True
        Me.TextName.BackColor = System.Drawing.SystemColors.Window
        Me.TextName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextName.Location = New System.Drawing.Point(146, 51)
        Me.TextName.MaxLength = 0
        Me.TextName.Name = "TextName"
        Me.TextName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextName.Size = New System.Drawing.Size(187, 20)
        Me.TextName.TabIndex = 0
        '
        'TextCompanyName
        '
        Me.TextCompanyName.AcceptsReturn = True
        Me.TextCompanyName.BackColor = System.Drawing.SystemColors.Window
        Me.TextCompanyName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextCompanyName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextCompanyName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextCompanyName.Location = New System.Drawing.Point(146, 77)
        Me.TextCompanyName.MaxLength = 0
        Me.TextCompanyName.Name = "TextCompanyName"
        Me.TextCompanyName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextCompanyName.Size = New System.Drawing.Size(187, 20)
        Me.TextCompanyName.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(9, 11)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(320, 36)
        Me.Label5.TabIndex = 73
        Me.Label5.Text = "Fill out the fields below and click Create Request."
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.BackColor = System.Drawing.SystemColors.Control
        Me.Label21.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label21.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.ForeColor = System.Drawing.Color.Red
        Me.Label21.Location = New System.Drawing.Point(131, 183)
        Me.Label21.Name = "Label21"
        Me.Label21.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label21.Size = New System.Drawing.Size(11, 14)
        Me.Label21.TabIndex = 85
        Me.Label21.Text = "*"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.BackColor = System.Drawing.SystemColors.Control
        Me.Label20.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label20.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.Color.Red
        Me.Label20.Location = New System.Drawing.Point(131, 157)
        Me.Label20.Name = "Label20"
        Me.Label20.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label20.Size = New System.Drawing.Size(11, 14)
        Me.Label20.TabIndex = 84
        Me.Label20.Text = "*"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.BackColor = System.Drawing.SystemColors.Control
        Me.Label25.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label25.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.ForeColor = System.Drawing.Color.Red
        Me.Label25.Location = New System.Drawing.Point(131, 53)
        Me.Label25.Name = "Label25"
        Me.Label25.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label25.Size = New System.Drawing.Size(11, 14)
        Me.Label25.TabIndex = 83
        Me.Label25.Text = "*"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.BackColor = System.Drawing.SystemColors.Control
        Me.Label19.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label19.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.ForeColor = System.Drawing.Color.Red
        Me.Label19.Location = New System.Drawing.Point(131, 79)
        Me.Label19.Name = "Label19"
        Me.Label19.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label19.Size = New System.Drawing.Size(11, 14)
        Me.Label19.TabIndex = 82
        Me.Label19.Text = "*"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.BackColor = System.Drawing.SystemColors.Control
        Me.Label18.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label18.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.Color.Red
        Me.Label18.Location = New System.Drawing.Point(131, 213)
        Me.Label18.Name = "Label18"
        Me.Label18.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label18.Size = New System.Drawing.Size(11, 14)
        Me.Label18.TabIndex = 81
        Me.Label18.Text = "*"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.BackColor = System.Drawing.SystemColors.Control
        Me.Label15.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label15.Location = New System.Drawing.Point(9, 211)
        Me.Label15.Name = "Label15"
        Me.Label15.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label15.Size = New System.Drawing.Size(73, 13)
        Me.Label15.TabIndex = 80
        Me.Label15.Text = "Email Address"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.SystemColors.Control
        Me.Label14.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(9, 183)
        Me.Label14.Name = "Label14"
        Me.Label14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label14.Size = New System.Drawing.Size(78, 13)
        Me.Label14.TabIndex = 79
        Me.Label14.Text = "Phone Number"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.SystemColors.Control
        Me.Label13.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(9, 157)
        Me.Label13.Name = "Label13"
        Me.Label13.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label13.Size = New System.Drawing.Size(43, 13)
        Me.Label13.TabIndex = 78
        Me.Label13.Text = "Country"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.SystemColors.Control
        Me.Label12.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(9, 131)
        Me.Label12.Name = "Label12"
        Me.Label12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label12.Size = New System.Drawing.Size(74, 13)
        Me.Label12.TabIndex = 77
        Me.Label12.Text = "Address Line2"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.SystemColors.Control
        Me.Label11.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(9, 105)
        Me.Label11.Name = "Label11"
        Me.Label11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label11.Size = New System.Drawing.Size(74, 13)
        Me.Label11.TabIndex = 76
        Me.Label11.Text = "Address Line1"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.SystemColors.Control
        Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(9, 54)
        Me.Label10.Name = "Label10"
        Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label10.Size = New System.Drawing.Size(35, 13)
        Me.Label10.TabIndex = 75
        Me.Label10.Text = "Name"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(9, 80)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(82, 13)
        Me.Label6.TabIndex = 74
        Me.Label6.Text = "Company Name"
        '
        'FrameEnterAuthCode
        '
        Me.FrameEnterAuthCode.Controls.Add(Me.CommandBackEnterAuthCode)
        Me.FrameEnterAuthCode.Controls.Add(Me.CommandFinishEnterAuthCode)
        Me.FrameEnterAuthCode.Controls.Add(Me.CommandCloseEnterAuthCode)
        Me.FrameEnterAuthCode.Controls.Add(Me.CommandBrowse)
        Me.FrameEnterAuthCode.Controls.Add(Me.TextLicenseCode)
        Me.FrameEnterAuthCode.Controls.Add(Me.Label4)
        Me.FrameEnterAuthCode.Controls.Add(Me.Label2)
        Me.FrameEnterAuthCode.Location = New System.Drawing.Point(163, 292)
        Me.FrameEnterAuthCode.Name = "FrameEnterAuthCode"
        Me.FrameEnterAuthCode.Size = New System.Drawing.Size(338, 278)
        Me.FrameEnterAuthCode.TabIndex = 6
        '
        'CommandBackEnterAuthCode
        '
        Me.CommandBackEnterAuthCode.BackColor = System.Drawing.SystemColors.Control
        Me.CommandBackEnterAuthCode.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandBackEnterAuthCode.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandBackEnterAuthCode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandBackEnterAuthCode.Location = New System.Drawing.Point(16, 245)
        Me.CommandBackEnterAuthCode.Name = "CommandBackEnterAuthCode"
        Me.CommandBackEnterAuthCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandBackEnterAuthCode.Size = New System.Drawing.Size(75, 25)
        Me.CommandBackEnterAuthCode.TabIndex = 3
        Me.CommandBackEnterAuthCode.Text = "Back"
        Me.CommandBackEnterAuthCode.UseVisualStyleBackColor = True
        '
        'CommandFinishEnterAuthCode
        '
        Me.CommandFinishEnterAuthCode.BackColor = System.Drawing.SystemColors.Control
        Me.CommandFinishEnterAuthCode.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandFinishEnterAuthCode.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandFinishEnterAuthCode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandFinishEnterAuthCode.Location = New System.Drawing.Point(162, 245)
        Me.CommandFinishEnterAuthCode.Name = "CommandFinishEnterAuthCode"
        Me.CommandFinishEnterAuthCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandFinishEnterAuthCode.Size = New System.Drawing.Size(85, 25)
        Me.CommandFinishEnterAuthCode.TabIndex = 2
        Me.CommandFinishEnterAuthCode.Text = "Activate"
        Me.CommandFinishEnterAuthCode.UseVisualStyleBackColor = True
        '
        'CommandCloseEnterAuthCode
        '
        Me.CommandCloseEnterAuthCode.BackColor = System.Drawing.SystemColors.Control
        Me.CommandCloseEnterAuthCode.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandCloseEnterAuthCode.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CommandCloseEnterAuthCode.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandCloseEnterAuthCode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandCloseEnterAuthCode.Location = New System.Drawing.Point(253, 245)
        Me.CommandCloseEnterAuthCode.Name = "CommandCloseEnterAuthCode"
        Me.CommandCloseEnterAuthCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandCloseEnterAuthCode.Size = New System.Drawing.Size(75, 25)
        Me.CommandCloseEnterAuthCode.TabIndex = 4
        Me.CommandCloseEnterAuthCode.Text = "Close"
        Me.CommandCloseEnterAuthCode.UseVisualStyleBackColor = True
        '
        'CommandBrowse
        '
        Me.CommandBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.CommandBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandBrowse.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandBrowse.Location = New System.Drawing.Point(244, 158)
        Me.CommandBrowse.Name = "CommandBrowse"
        Me.CommandBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandBrowse.Size = New System.Drawing.Size(75, 25)
        Me.CommandBrowse.TabIndex = 1
        Me.CommandBrowse.Text = "Browse..."
        Me.CommandBrowse.UseVisualStyleBackColor = True
        '
        'TextLicenseCode
        '
        Me.TextLicenseCode.AcceptsReturn = True
        Me.TextLicenseCode.BackColor = System.Drawing.SystemColors.Window
        Me.TextLicenseCode.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextLicenseCode.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextLicenseCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextLicenseCode.Location = New System.Drawing.Point(6, 132)
        Me.TextLicenseCode.MaxLength = 0
        Me.TextLicenseCode.Name = "TextLicenseCode"
        Me.TextLicenseCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextLicenseCode.Size = New System.Drawing.Size(313, 20)
        Me.TextLicenseCode.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(3, 11)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(306, 87)
        Me.Label4.TabIndex = 47
        Me.Label4.Text = "Click on Browse and select the authorization file which you received from Northwind, I" & _
            "nc."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(3, 113)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(84, 13)
        Me.Label2.TabIndex = 46
        Me.Label2.Text = "Authorization file"
        '
        'FrameSerialNo
        '
        Me.FrameSerialNo.Controls.Add(Me.Label9)
        Me.FrameSerialNo.Controls.Add(Me.Label1)
        Me.FrameSerialNo.Controls.Add(Me.CommandBackSerialNo)
        Me.FrameSerialNo.Controls.Add(Me.CommandNextSerialNo)
        Me.FrameSerialNo.Controls.Add(Me.TextSerialNo3)
        Me.FrameSerialNo.Controls.Add(Me.TextSerialNo2)
        Me.FrameSerialNo.Controls.Add(Me.CommandCloseSerialNo)
        Me.FrameSerialNo.Controls.Add(Me.TextSerialNo1)
        Me.FrameSerialNo.Controls.Add(Me.Label24)
        Me.FrameSerialNo.Controls.Add(Me.Label8)
        Me.FrameSerialNo.Location = New System.Drawing.Point(850, 4)
        Me.FrameSerialNo.Name = "FrameSerialNo"
        Me.FrameSerialNo.Size = New System.Drawing.Size(338, 284)
        Me.FrameSerialNo.TabIndex = 5
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(191, 119)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(11, 13)
        Me.Label9.TabIndex = 76
        Me.Label9.Text = "-"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(92, 119)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(11, 13)
        Me.Label1.TabIndex = 76
        Me.Label1.Text = "-"
        '
        'CommandBackSerialNo
        '
        Me.CommandBackSerialNo.BackColor = System.Drawing.SystemColors.Control
        Me.CommandBackSerialNo.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandBackSerialNo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandBackSerialNo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandBackSerialNo.Location = New System.Drawing.Point(16, 250)
        Me.CommandBackSerialNo.Name = "CommandBackSerialNo"
        Me.CommandBackSerialNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandBackSerialNo.Size = New System.Drawing.Size(75, 25)
        Me.CommandBackSerialNo.TabIndex = 4
        Me.CommandBackSerialNo.Text = "Back"
        Me.CommandBackSerialNo.UseVisualStyleBackColor = True
        '
        'CommandNextSerialNo
        '
        Me.CommandNextSerialNo.BackColor = System.Drawing.SystemColors.Control
        Me.CommandNextSerialNo.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandNextSerialNo.Enabled = False
        Me.CommandNextSerialNo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandNextSerialNo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandNextSerialNo.Location = New System.Drawing.Point(171, 250)
        Me.CommandNextSerialNo.Name = "CommandNextSerialNo"
        Me.CommandNextSerialNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandNextSerialNo.Size = New System.Drawing.Size(75, 25)
        Me.CommandNextSerialNo.TabIndex = 3
        Me.CommandNextSerialNo.Text = "Next"
        Me.CommandNextSerialNo.UseVisualStyleBackColor = True
        '
        'TextSerialNo3
        '
        Me.TextSerialNo3.AcceptsReturn = True
        Me.TextSerialNo3.BackColor = System.Drawing.SystemColors.Window
        Me.TextSerialNo3.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextSerialNo3.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextSerialNo3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextSerialNo3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextSerialNo3.Location = New System.Drawing.Point(208, 116)
        Me.TextSerialNo3.MaxLength = 5
        Me.TextSerialNo3.Name = "TextSerialNo3"
        Me.TextSerialNo3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextSerialNo3.Size = New System.Drawing.Size(71, 20)
        Me.TextSerialNo3.TabIndex = 2
        Me.TextSerialNo3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextSerialNo2
        '
        Me.TextSerialNo2.AcceptsReturn = True
        Me.TextSerialNo2.BackColor = System.Drawing.SystemColors.Window
        Me.TextSerialNo2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextSerialNo2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextSerialNo2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextSerialNo2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextSerialNo2.Location = New System.Drawing.Point(111, 116)
        Me.TextSerialNo2.MaxLength = 5
        Me.TextSerialNo2.Name = "TextSerialNo2"
        Me.TextSerialNo2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextSerialNo2.Size = New System.Drawing.Size(71, 20)
        Me.TextSerialNo2.TabIndex = 1
        Me.TextSerialNo2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'CommandCloseSerialNo
        '
        Me.CommandCloseSerialNo.BackColor = System.Drawing.SystemColors.Control
        Me.CommandCloseSerialNo.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandCloseSerialNo.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CommandCloseSerialNo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandCloseSerialNo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandCloseSerialNo.Location = New System.Drawing.Point(253, 250)
        Me.CommandCloseSerialNo.Name = "CommandCloseSerialNo"
        Me.CommandCloseSerialNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandCloseSerialNo.Size = New System.Drawing.Size(75, 25)
        Me.CommandCloseSerialNo.TabIndex = 5
        Me.CommandCloseSerialNo.Text = "Close"
        Me.CommandCloseSerialNo.UseVisualStyleBackColor = True
        '
        'TextSerialNo1
        '
        Me.TextSerialNo1.AcceptsReturn = True
        Me.TextSerialNo1.BackColor = System.Drawing.SystemColors.Window
        Me.TextSerialNo1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextSerialNo1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextSerialNo1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextSerialNo1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextSerialNo1.Location = New System.Drawing.Point(15, 116)
        Me.TextSerialNo1.MaxLength = 5
        Me.TextSerialNo1.Name = "TextSerialNo1"
        Me.TextSerialNo1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextSerialNo1.Size = New System.Drawing.Size(71, 20)
        Me.TextSerialNo1.TabIndex = 0
        Me.TextSerialNo1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label24
        '
        Me.Label24.BackColor = System.Drawing.SystemColors.Control
        Me.Label24.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label24.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label24.Location = New System.Drawing.Point(12, 20)
        Me.Label24.Name = "Label24"
        Me.Label24.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label24.Size = New System.Drawing.Size(305, 28)
        Me.Label24.TabIndex = 71
        Me.Label24.Text = "Enter License Key."
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(12, 96)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(170, 17)
        Me.Label8.TabIndex = 72
        Me.Label8.Text = "License Key"
        '
        'FrameSubmitAuthorize
        '
        Me.FrameSubmitAuthorize.Controls.Add(Me.CommandBackSubmitAuthorize)
        Me.FrameSubmitAuthorize.Controls.Add(Me.CommandCloseSubmitAuthorize)
        Me.FrameSubmitAuthorize.Controls.Add(Me.CommandNextSubmitAuthorize)
        Me.FrameSubmitAuthorize.Controls.Add(Me.FrameActivationMethods)
        Me.FrameSubmitAuthorize.Controls.Add(Me.Label3)
        Me.FrameSubmitAuthorize.Location = New System.Drawing.Point(505, 4)
        Me.FrameSubmitAuthorize.Name = "FrameSubmitAuthorize"
        Me.FrameSubmitAuthorize.Size = New System.Drawing.Size(341, 284)
        Me.FrameSubmitAuthorize.TabIndex = 4
        '
        'CommandBackSubmitAuthorize
        '
        Me.CommandBackSubmitAuthorize.BackColor = System.Drawing.SystemColors.Control
        Me.CommandBackSubmitAuthorize.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandBackSubmitAuthorize.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandBackSubmitAuthorize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandBackSubmitAuthorize.Location = New System.Drawing.Point(16, 250)
        Me.CommandBackSubmitAuthorize.Name = "CommandBackSubmitAuthorize"
        Me.CommandBackSubmitAuthorize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandBackSubmitAuthorize.Size = New System.Drawing.Size(75, 25)
        Me.CommandBackSubmitAuthorize.TabIndex = 1
        Me.CommandBackSubmitAuthorize.Text = "Back"
        Me.CommandBackSubmitAuthorize.UseVisualStyleBackColor = True
        '
        'CommandCloseSubmitAuthorize
        '
        Me.CommandCloseSubmitAuthorize.BackColor = System.Drawing.SystemColors.Control
        Me.CommandCloseSubmitAuthorize.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandCloseSubmitAuthorize.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CommandCloseSubmitAuthorize.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandCloseSubmitAuthorize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandCloseSubmitAuthorize.Location = New System.Drawing.Point(258, 250)
        Me.CommandCloseSubmitAuthorize.Name = "CommandCloseSubmitAuthorize"
        Me.CommandCloseSubmitAuthorize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandCloseSubmitAuthorize.Size = New System.Drawing.Size(75, 25)
        Me.CommandCloseSubmitAuthorize.TabIndex = 2
        Me.CommandCloseSubmitAuthorize.Text = "Close"
        Me.CommandCloseSubmitAuthorize.UseVisualStyleBackColor = True
        '
        'CommandNextSubmitAuthorize
        '
        Me.CommandNextSubmitAuthorize.BackColor = System.Drawing.SystemColors.Control
        Me.CommandNextSubmitAuthorize.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandNextSubmitAuthorize.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandNextSubmitAuthorize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandNextSubmitAuthorize.Location = New System.Drawing.Point(176, 250)
        Me.CommandNextSubmitAuthorize.Name = "CommandNextSubmitAuthorize"
        Me.CommandNextSubmitAuthorize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandNextSubmitAuthorize.Size = New System.Drawing.Size(75, 25)
        Me.CommandNextSubmitAuthorize.TabIndex = 0
        Me.CommandNextSubmitAuthorize.Text = "Next"
        Me.CommandNextSubmitAuthorize.UseVisualStyleBackColor = True
        '
        'FrameActivationMethods
        '
        Me.FrameActivationMethods.BackColor = System.Drawing.SystemColors.Control
        Me.FrameActivationMethods.Controls.Add(Me.RadEnter)
        Me.FrameActivationMethods.Controls.Add(Me.RadSubmit)
        Me.FrameActivationMethods.Cursor = System.Windows.Forms.Cursors.Default
        Me.FrameActivationMethods.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrameActivationMethods.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FrameActivationMethods.Location = New System.Drawing.Point(16, 65)
        Me.FrameActivationMethods.Name = "FrameActivationMethods"
        Me.FrameActivationMethods.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrameActivationMethods.Size = New System.Drawing.Size(312, 164)
        Me.FrameActivationMethods.TabIndex = 44
        Me.FrameActivationMethods.Text = "Activation Methods"
        '
        'RadEnter
        '
        Me.RadEnter.AutoSize = True
        Me.RadEnter.BackColor = System.Drawing.SystemColors.Control
        Me.RadEnter.Cursor = System.Windows.Forms.Cursors.Default
        Me.RadEnter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.RadEnter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RadEnter.Location = New System.Drawing.Point(14, 88)
        Me.RadEnter.Name = "RadEnter"
        Me.RadEnter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RadEnter.Size = New System.Drawing.Size(130, 17)
        Me.RadEnter.TabIndex = 1
        Me.RadEnter.Text = "Open authorization file"
        Me.RadEnter.UseVisualStyleBackColor = True
        '
        'RadSubmit
        '
        Me.RadSubmit.AutoSize = True
        Me.RadSubmit.BackColor = System.Drawing.SystemColors.Control
        Me.RadSubmit.Checked = True
        Me.RadSubmit.Cursor = System.Windows.Forms.Cursors.Default
        Me.RadSubmit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.RadSubmit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RadSubmit.Location = New System.Drawing.Point(14, 27)
        Me.RadSubmit.Name = "RadSubmit"
        Me.RadSubmit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RadSubmit.Size = New System.Drawing.Size(156, 17)
        Me.RadSubmit.TabIndex = 0
        Me.RadSubmit.TabStop = True
        Me.RadSubmit.Text = "Generate activation request"
        Me.RadSubmit.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(9, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(319, 39)
        Me.Label3.TabIndex = 43
        Me.Label3.Text = "Select the required option and click Next."
        '
        'FrameAuthorize
        '
        Me.FrameAuthorize.Controls.Add(Me.LblLicenseType)
        Me.FrameAuthorize.Controls.Add(Me.AuthorizeHyDraw)
        Me.FrameAuthorize.Controls.Add(Me.RunHyDraw)
        Me.FrameAuthorize.Controls.Add(Me.LabelRunHyDraw)
        Me.FrameAuthorize.Controls.Add(Me.Label17)
        Me.FrameAuthorize.Controls.Add(Me.Label16)
        Me.FrameAuthorize.Controls.Add(Me.LabelDaysLeft)
        Me.FrameAuthorize.Controls.Add(Me.BtnNextFrameServer)
        Me.FrameAuthorize.Controls.Add(Me.BtnCloseServer)
        Me.FrameAuthorize.Location = New System.Drawing.Point(163, 4)
        Me.FrameAuthorize.Name = "FrameAuthorize"
        Me.FrameAuthorize.Size = New System.Drawing.Size(338, 284)
        Me.FrameAuthorize.TabIndex = 3
        '
        'LblLicenseType
        '
        Me.LblLicenseType.Location = New System.Drawing.Point(10, 11)
        Me.LblLicenseType.Name = "LblLicenseType"
        Me.LblLicenseType.Size = New System.Drawing.Size(318, 13)
        Me.LblLicenseType.TabIndex = 79
        Me.LblLicenseType.Text = "License Type :"
        '
        'AuthorizeHyDraw
        '
        Me.AuthorizeHyDraw.AutoSize = True
        Me.AuthorizeHyDraw.BackColor = System.Drawing.SystemColors.Control
        Me.AuthorizeHyDraw.Checked = True
        Me.AuthorizeHyDraw.Cursor = System.Windows.Forms.Cursors.Default
        Me.AuthorizeHyDraw.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AuthorizeHyDraw.Location = New System.Drawing.Point(13, 102)
        Me.AuthorizeHyDraw.Name = "AuthorizeHyDraw"
        Me.AuthorizeHyDraw.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AuthorizeHyDraw.Size = New System.Drawing.Size(153, 17)
        Me.AuthorizeHyDraw.TabIndex = 0
        Me.AuthorizeHyDraw.TabStop = True
        Me.AuthorizeHyDraw.Tag = ""
        Me.AuthorizeHyDraw.Text = "Authorize HyDraw CAD900"
        Me.AuthorizeHyDraw.UseVisualStyleBackColor = False
        '
        'RunHyDraw
        '
        Me.RunHyDraw.AutoSize = True
        Me.RunHyDraw.BackColor = System.Drawing.SystemColors.Control
        Me.RunHyDraw.Cursor = System.Windows.Forms.Cursors.Default
        Me.RunHyDraw.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RunHyDraw.Location = New System.Drawing.Point(13, 194)
        Me.RunHyDraw.Name = "RunHyDraw"
        Me.RunHyDraw.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RunHyDraw.Size = New System.Drawing.Size(124, 17)
        Me.RunHyDraw.TabIndex = 1
        Me.RunHyDraw.Text = "Try HyDraw CAD900"
        Me.RunHyDraw.UseVisualStyleBackColor = False
        '
        'LabelRunHyDraw
        '
        Me.LabelRunHyDraw.BackColor = System.Drawing.SystemColors.Control
        Me.LabelRunHyDraw.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelRunHyDraw.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelRunHyDraw.Location = New System.Drawing.Point(15, 220)
        Me.LabelRunHyDraw.Name = "LabelRunHyDraw"
        Me.LabelRunHyDraw.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelRunHyDraw.Size = New System.Drawing.Size(304, 27)
        Me.LabelRunHyDraw.TabIndex = 78
        Me.LabelRunHyDraw.Text = "Select this option to run this product now."
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.SystemColors.Control
        Me.Label17.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label17.Location = New System.Drawing.Point(15, 129)
        Me.Label17.Name = "Label17"
        Me.Label17.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label17.Size = New System.Drawing.Size(313, 58)
        Me.Label17.TabIndex = 77
        Me.Label17.Text = "Select this option to generate activation request or process the authorization fi" & _
            "le you have received from Northwind, Inc."
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.SystemColors.Control
        Me.Label16.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label16.Location = New System.Drawing.Point(10, 74)
        Me.Label16.Name = "Label16"
        Me.Label16.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label16.Size = New System.Drawing.Size(318, 13)
        Me.Label16.TabIndex = 76
        Me.Label16.Text = "What would you like to do?"
        '
        'LabelDaysLeft
        '
        Me.LabelDaysLeft.AutoSize = True
        Me.LabelDaysLeft.BackColor = System.Drawing.SystemColors.Control
        Me.LabelDaysLeft.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelDaysLeft.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelDaysLeft.Location = New System.Drawing.Point(10, 35)
        Me.LabelDaysLeft.Name = "LabelDaysLeft"
        Me.LabelDaysLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelDaysLeft.Size = New System.Drawing.Size(52, 13)
        Me.LabelDaysLeft.TabIndex = 75
        Me.LabelDaysLeft.Text = "Days Left"
        '
        'BtnNextFrameServer
        '
        Me.BtnNextFrameServer.BackColor = System.Drawing.SystemColors.Control
        Me.BtnNextFrameServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnNextFrameServer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnNextFrameServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnNextFrameServer.Location = New System.Drawing.Point(172, 250)
        Me.BtnNextFrameServer.Name = "BtnNextFrameServer"
        Me.BtnNextFrameServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnNextFrameServer.Size = New System.Drawing.Size(75, 25)
        Me.BtnNextFrameServer.TabIndex = 2
        Me.BtnNextFrameServer.Text = "Next"
        Me.BtnNextFrameServer.UseVisualStyleBackColor = True
        '
        'BtnCloseServer
        '
        Me.BtnCloseServer.BackColor = System.Drawing.SystemColors.Control
        Me.BtnCloseServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnCloseServer.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCloseServer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCloseServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnCloseServer.Location = New System.Drawing.Point(253, 250)
        Me.BtnCloseServer.Name = "BtnCloseServer"
        Me.BtnCloseServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnCloseServer.Size = New System.Drawing.Size(75, 25)
        Me.BtnCloseServer.TabIndex = 3
        Me.BtnCloseServer.Text = "Close"
        Me.BtnCloseServer.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(163, 646)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'CommonDialog1Open
        '
        Me.CommonDialog1Open.FileName = "OpenFileDialog1"
        '
        'LicenseAuthorization
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1192, 571)
        Me.Controls.Add(Me.PanelOuterTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LicenseAuthorization"
        Me.Text = "HyDraw CAD900 Authorization"
        Me.PanelOuterTop.ResumeLayout(False)
        Me.FrameFinish.ResumeLayout(False)
        Me.FrameSendMail.ResumeLayout(False)
        Me.FrameSendMail.PerformLayout()
        Me.FrameEnterAuthCode.ResumeLayout(False)
        Me.FrameEnterAuthCode.PerformLayout()
        Me.FrameSerialNo.ResumeLayout(False)
        Me.FrameSerialNo.PerformLayout()
        Me.FrameSubmitAuthorize.ResumeLayout(False)
        Me.FrameActivationMethods.ResumeLayout(False)
        Me.FrameActivationMethods.PerformLayout()
        Me.FrameAuthorize.ResumeLayout(False)
        Me.FrameAuthorize.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelOuterTop As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents FrameAuthorize As System.Windows.Forms.Panel
    Friend WithEvents FrameSubmitAuthorize As System.Windows.Forms.Panel
    Public WithEvents FrameActivationMethods As System.Windows.Forms.Panel
    Public WithEvents RadEnter As System.Windows.Forms.RadioButton
    Public WithEvents RadSubmit As System.Windows.Forms.RadioButton
    Public WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents FrameSerialNo As System.Windows.Forms.Panel
    Public WithEvents TextSerialNo1 As System.Windows.Forms.TextBox
    Public WithEvents Label24 As System.Windows.Forms.Label
    Public WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents FrameEnterAuthCode As System.Windows.Forms.Panel
    Friend WithEvents FrameSendMail As System.Windows.Forms.Panel
    Public WithEvents CommandBrowse As System.Windows.Forms.Button
    Public WithEvents TextLicenseCode As System.Windows.Forms.TextBox
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents TextEmailAddress As System.Windows.Forms.TextBox
    Public WithEvents TextPhoneNumber As System.Windows.Forms.TextBox
    Public WithEvents TextCountry As System.Windows.Forms.TextBox
    Public WithEvents TextAddressLine2 As System.Windows.Forms.TextBox
    Public WithEvents TextAddressLine1 As System.Windows.Forms.TextBox
    Public WithEvents TextName As System.Windows.Forms.TextBox
    Public WithEvents TextCompanyName As System.Windows.Forms.TextBox
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents Label21 As System.Windows.Forms.Label
    Public WithEvents Label20 As System.Windows.Forms.Label
    Public WithEvents Label25 As System.Windows.Forms.Label
    Public WithEvents Label19 As System.Windows.Forms.Label
    Public WithEvents Label18 As System.Windows.Forms.Label
    Public WithEvents Label15 As System.Windows.Forms.Label
    Public WithEvents Label14 As System.Windows.Forms.Label
    Public WithEvents Label13 As System.Windows.Forms.Label
    Public WithEvents Label12 As System.Windows.Forms.Label
    Public WithEvents Label11 As System.Windows.Forms.Label
    Public WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents FrameFinish As System.Windows.Forms.Panel
    Public WithEvents BtnNextFrameServer As System.Windows.Forms.Button
    Public WithEvents BtnCloseServer As System.Windows.Forms.Button
    Public WithEvents CommandCloseSubmitAuthorize As System.Windows.Forms.Button
    Public WithEvents CommandNextSubmitAuthorize As System.Windows.Forms.Button
    Public WithEvents CommandBackSerialNo As System.Windows.Forms.Button
    Public WithEvents CommandNextSerialNo As System.Windows.Forms.Button
    Public WithEvents CommandCloseSerialNo As System.Windows.Forms.Button
    Public WithEvents CommandBackEnterAuthCode As System.Windows.Forms.Button
    Public WithEvents CommandFinishEnterAuthCode As System.Windows.Forms.Button
    Public WithEvents CommandCloseEnterAuthCode As System.Windows.Forms.Button
    Public WithEvents CommandBackSendMail As System.Windows.Forms.Button
    Public WithEvents CommandSendEmail As System.Windows.Forms.Button
    Public WithEvents CommandCloseSendMail As System.Windows.Forms.Button
    Public WithEvents CommandClosePayNow As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents LblLicenseType As System.Windows.Forms.Label
    Public WithEvents AuthorizeHyDraw As System.Windows.Forms.RadioButton
    Public WithEvents RunHyDraw As System.Windows.Forms.RadioButton
    Public WithEvents LabelRunHyDraw As System.Windows.Forms.Label
    Public WithEvents Label17 As System.Windows.Forms.Label
    Public WithEvents Label16 As System.Windows.Forms.Label
    Public WithEvents LabelDaysLeft As System.Windows.Forms.Label
    Public WithEvents CommandBackSubmitAuthorize As System.Windows.Forms.Button
    Friend WithEvents CommonDialog1Open As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents LblVESTINCReplay As System.Windows.Forms.Label
    Public WithEvents LblSupport As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Public WithEvents TextSerialNo3 As System.Windows.Forms.TextBox
    Public WithEvents TextSerialNo2 As System.Windows.Forms.TextBox
    Friend WithEvents LblLable As System.Windows.Forms.Label
End Class
