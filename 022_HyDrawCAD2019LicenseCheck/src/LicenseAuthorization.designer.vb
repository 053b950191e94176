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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LicenseAuthorization))
        Me.PanelOuterTop = New System.Windows.Forms.Panel()
        Me.FrameFinish = New System.Windows.Forms.Panel()
        Me.LblJALRIVIOReplay = New System.Windows.Forms.Label()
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
        Me.FrameSerialNo = New System.Windows.Forms.Panel()
        Me.CommandBackSerialNo = New System.Windows.Forms.Button()
        Me.CommandNextSerialNo = New System.Windows.Forms.Button()
        Me.NetworkLicense = New System.Windows.Forms.Panel()
        Me.GroupLine2 = New HyDrawControls.GroupLine()
        Me.GroupLine1 = New HyDrawControls.GroupLine()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.DateTimePickerBorrow = New System.Windows.Forms.DateTimePicker()
        Me.BtnBorrow = New System.Windows.Forms.Button()
        Me.LabelServerIPAddress = New System.Windows.Forms.Label()
        Me.BtnApply = New System.Windows.Forms.Button()
        Me.LabelServerPort = New System.Windows.Forms.Label()
        Me.TextBoxServerPort = New System.Windows.Forms.TextBox()
        Me.TextBoxServerIPAddress = New System.Windows.Forms.TextBox()
        Me.CommandCloseSerialNo = New System.Windows.Forms.Button()
        Me.FrameSubmitAuthorize = New System.Windows.Forms.Panel()
        Me.CommandBackSubmitAuthorize = New System.Windows.Forms.Button()
        Me.CommandCloseSubmitAuthorize = New System.Windows.Forms.Button()
        Me.CommandNextSubmitAuthorize = New System.Windows.Forms.Button()
        Me.FrameActivationMethods = New System.Windows.Forms.Panel()
        Me.PanelAutorizeFile = New System.Windows.Forms.Panel()
        Me.TextLicenseCode = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CommandBrowse = New System.Windows.Forms.Button()
        Me.PanelLicenseKey = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TextSerialNo1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextSerialNo2 = New System.Windows.Forms.TextBox()
        Me.TextSerialNo3 = New System.Windows.Forms.TextBox()
        Me.RadEnter = New System.Windows.Forms.RadioButton()
        Me.RadSubmit = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.FrameAuthorize = New System.Windows.Forms.Panel()
        Me.AuthorizeHyDraw = New System.Windows.Forms.RadioButton()
        Me.LabelNetwork = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.LblLicenseType = New System.Windows.Forms.Label()
        Me.AuthorizeNewtowkHyDraw = New System.Windows.Forms.RadioButton()
        Me.RunHyDraw = New System.Windows.Forms.RadioButton()
        Me.LabelRunHyDraw = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.LabelDaysLeft = New System.Windows.Forms.Label()
        Me.BtnNextFrameServer = New System.Windows.Forms.Button()
        Me.BtnCloseServer = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelOuterTop.SuspendLayout()
        Me.FrameFinish.SuspendLayout()
        Me.FrameSendMail.SuspendLayout()
        Me.FrameSerialNo.SuspendLayout()
        Me.NetworkLicense.SuspendLayout()
        Me.FrameSubmitAuthorize.SuspendLayout()
        Me.FrameActivationMethods.SuspendLayout()
        Me.PanelAutorizeFile.SuspendLayout()
        Me.PanelLicenseKey.SuspendLayout()
        Me.FrameAuthorize.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelOuterTop
        '
        Me.PanelOuterTop.Controls.Add(Me.FrameFinish)
        Me.PanelOuterTop.Controls.Add(Me.FrameSendMail)
        Me.PanelOuterTop.Controls.Add(Me.FrameSerialNo)
        Me.PanelOuterTop.Controls.Add(Me.FrameSubmitAuthorize)
        Me.PanelOuterTop.Controls.Add(Me.FrameAuthorize)
        Me.PanelOuterTop.Controls.Add(Me.PictureBox1)
        Me.PanelOuterTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelOuterTop.Name = "PanelOuterTop"
        Me.PanelOuterTop.Size = New System.Drawing.Size(1213, 605)
        Me.PanelOuterTop.TabIndex = 0
        '
        'FrameFinish
        '
        Me.FrameFinish.Controls.Add(Me.LblJALRIVIOReplay)
        Me.FrameFinish.Controls.Add(Me.LblSupport)
        Me.FrameFinish.Controls.Add(Me.LblLable)
        Me.FrameFinish.Controls.Add(Me.CommandClosePayNow)
        Me.FrameFinish.Location = New System.Drawing.Point(516, 302)
        Me.FrameFinish.Name = "FrameFinish"
        Me.FrameFinish.Size = New System.Drawing.Size(344, 286)
        Me.FrameFinish.TabIndex = 8
        '
        'LblJALRIVIOReplay
        '
        Me.LblJALRIVIOReplay.BackColor = System.Drawing.SystemColors.Control
        Me.LblJALRIVIOReplay.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblJALRIVIOReplay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.LblJALRIVIOReplay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblJALRIVIOReplay.Location = New System.Drawing.Point(12, 167)
        Me.LblJALRIVIOReplay.Name = "LblJALRIVIOReplay"
        Me.LblJALRIVIOReplay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblJALRIVIOReplay.Size = New System.Drawing.Size(314, 75)
        Me.LblJALRIVIOReplay.TabIndex = 77
        Me.LblJALRIVIOReplay.Text = "Fabrikam Ltd. will email you the authorization code within two working days from the" & _
    " date this activation request is received."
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
        Me.LblSupport.Text = "Please send this request file to support@fabrikam.example."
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
        Me.CommandClosePayNow.Location = New System.Drawing.Point(248, 249)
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
        Me.FrameSendMail.Location = New System.Drawing.Point(169, 302)
        Me.FrameSendMail.Name = "FrameSendMail"
        Me.FrameSendMail.Size = New System.Drawing.Size(344, 286)
        Me.FrameSendMail.TabIndex = 7
        '
        'CommandBackSendMail
        '
        Me.CommandBackSendMail.BackColor = System.Drawing.SystemColors.Control
        Me.CommandBackSendMail.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandBackSendMail.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandBackSendMail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandBackSendMail.Location = New System.Drawing.Point(17, 249)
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
        Me.CommandSendEmail.Location = New System.Drawing.Point(143, 249)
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
        Me.CommandCloseSendMail.Location = New System.Drawing.Point(259, 249)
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
        'FrameSerialNo
        '
        Me.FrameSerialNo.Controls.Add(Me.CommandBackSerialNo)
        Me.FrameSerialNo.Controls.Add(Me.CommandNextSerialNo)
        Me.FrameSerialNo.Controls.Add(Me.NetworkLicense)
        Me.FrameSerialNo.Controls.Add(Me.CommandCloseSerialNo)
        Me.FrameSerialNo.Location = New System.Drawing.Point(859, 4)
        Me.FrameSerialNo.Name = "FrameSerialNo"
        Me.FrameSerialNo.Size = New System.Drawing.Size(344, 292)
        Me.FrameSerialNo.TabIndex = 5
        '
        'CommandBackSerialNo
        '
        Me.CommandBackSerialNo.BackColor = System.Drawing.SystemColors.Control
        Me.CommandBackSerialNo.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandBackSerialNo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandBackSerialNo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandBackSerialNo.Location = New System.Drawing.Point(15, 257)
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
        Me.CommandNextSerialNo.Location = New System.Drawing.Point(177, 257)
        Me.CommandNextSerialNo.Name = "CommandNextSerialNo"
        Me.CommandNextSerialNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandNextSerialNo.Size = New System.Drawing.Size(75, 25)
        Me.CommandNextSerialNo.TabIndex = 3
        Me.CommandNextSerialNo.Text = "Apply"
        Me.CommandNextSerialNo.UseVisualStyleBackColor = True
        Me.CommandNextSerialNo.Visible = False
        '
        'NetworkLicense
        '
        Me.NetworkLicense.Controls.Add(Me.GroupLine2)
        Me.NetworkLicense.Controls.Add(Me.GroupLine1)
        Me.NetworkLicense.Controls.Add(Me.Label7)
        Me.NetworkLicense.Controls.Add(Me.DateTimePickerBorrow)
        Me.NetworkLicense.Controls.Add(Me.BtnBorrow)
        Me.NetworkLicense.Controls.Add(Me.LabelServerIPAddress)
        Me.NetworkLicense.Controls.Add(Me.BtnApply)
        Me.NetworkLicense.Controls.Add(Me.LabelServerPort)
        Me.NetworkLicense.Controls.Add(Me.TextBoxServerPort)
        Me.NetworkLicense.Controls.Add(Me.TextBoxServerIPAddress)
        Me.NetworkLicense.Location = New System.Drawing.Point(12, 8)
        Me.NetworkLicense.Name = "NetworkLicense"
        Me.NetworkLicense.Size = New System.Drawing.Size(329, 243)
        Me.NetworkLicense.TabIndex = 85
        '
        'GroupLine2
        '
        Me.GroupLine2.Caption = "License Borrow"
        Me.GroupLine2.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine2.Location = New System.Drawing.Point(3, 136)
        Me.GroupLine2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine2.Name = "GroupLine2"
        Me.GroupLine2.Size = New System.Drawing.Size(308, 17)
        Me.GroupLine2.TabIndex = 88
        Me.GroupLine2.TextColor = System.Drawing.Color.Blue
        '
        'GroupLine1
        '
        Me.GroupLine1.Caption = "License server"
        Me.GroupLine1.LineColor = System.Drawing.Color.DarkGray
        Me.GroupLine1.Location = New System.Drawing.Point(3, 3)
        Me.GroupLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupLine1.Name = "GroupLine1"
        Me.GroupLine1.Size = New System.Drawing.Size(308, 17)
        Me.GroupLine1.TabIndex = 88
        Me.GroupLine1.TextColor = System.Drawing.Color.Blue
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 163)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label7.Size = New System.Drawing.Size(62, 13)
        Me.Label7.TabIndex = 87
        Me.Label7.Text = "Borrow until"
        '
        'DateTimePickerBorrow
        '
        Me.DateTimePickerBorrow.CustomFormat = "DD-MMM-YYYY"
        Me.DateTimePickerBorrow.Location = New System.Drawing.Point(12, 183)
        Me.DateTimePickerBorrow.Margin = New System.Windows.Forms.Padding(2)
        Me.DateTimePickerBorrow.MinDate = New Date(2017, 12, 11, 0, 0, 0, 0)
        Me.DateTimePickerBorrow.Name = "DateTimePickerBorrow"
        Me.DateTimePickerBorrow.Size = New System.Drawing.Size(310, 20)
        Me.DateTimePickerBorrow.TabIndex = 86
        Me.DateTimePickerBorrow.Value = New Date(2017, 12, 11, 0, 0, 0, 0)
        '
        'BtnBorrow
        '
        Me.BtnBorrow.Location = New System.Drawing.Point(209, 206)
        Me.BtnBorrow.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnBorrow.Name = "BtnBorrow"
        Me.BtnBorrow.Size = New System.Drawing.Size(113, 23)
        Me.BtnBorrow.TabIndex = 85
        Me.BtnBorrow.Text = "Borrow"
        '
        'LabelServerIPAddress
        '
        Me.LabelServerIPAddress.AutoSize = True
        Me.LabelServerIPAddress.Location = New System.Drawing.Point(8, 32)
        Me.LabelServerIPAddress.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelServerIPAddress.Name = "LabelServerIPAddress"
        Me.LabelServerIPAddress.Size = New System.Drawing.Size(97, 13)
        Me.LabelServerIPAddress.TabIndex = 80
        Me.LabelServerIPAddress.Text = "Name / IP Address"
        '
        'BtnApply
        '
        Me.BtnApply.Location = New System.Drawing.Point(239, 88)
        Me.BtnApply.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnApply.Name = "BtnApply"
        Me.BtnApply.Size = New System.Drawing.Size(72, 23)
        Me.BtnApply.TabIndex = 84
        Me.BtnApply.Text = "Apply"
        Me.BtnApply.UseVisualStyleBackColor = True
        '
        'LabelServerPort
        '
        Me.LabelServerPort.AutoSize = True
        Me.LabelServerPort.Location = New System.Drawing.Point(8, 76)
        Me.LabelServerPort.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelServerPort.Name = "LabelServerPort"
        Me.LabelServerPort.Size = New System.Drawing.Size(64, 13)
        Me.LabelServerPort.TabIndex = 82
        Me.LabelServerPort.Text = "Port number"
        '
        'TextBoxServerPort
        '
        Me.TextBoxServerPort.Location = New System.Drawing.Point(9, 93)
        Me.TextBoxServerPort.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBoxServerPort.MaxLength = 8
        Me.TextBoxServerPort.Name = "TextBoxServerPort"
        Me.TextBoxServerPort.Size = New System.Drawing.Size(77, 20)
        Me.TextBoxServerPort.TabIndex = 83
        '
        'TextBoxServerIPAddress
        '
        Me.TextBoxServerIPAddress.Location = New System.Drawing.Point(9, 52)
        Me.TextBoxServerIPAddress.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBoxServerIPAddress.Name = "TextBoxServerIPAddress"
        Me.TextBoxServerIPAddress.Size = New System.Drawing.Size(302, 20)
        Me.TextBoxServerIPAddress.TabIndex = 81
        '
        'CommandCloseSerialNo
        '
        Me.CommandCloseSerialNo.BackColor = System.Drawing.SystemColors.Control
        Me.CommandCloseSerialNo.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandCloseSerialNo.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CommandCloseSerialNo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandCloseSerialNo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandCloseSerialNo.Location = New System.Drawing.Point(259, 257)
        Me.CommandCloseSerialNo.Name = "CommandCloseSerialNo"
        Me.CommandCloseSerialNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandCloseSerialNo.Size = New System.Drawing.Size(75, 25)
        Me.CommandCloseSerialNo.TabIndex = 5
        Me.CommandCloseSerialNo.Text = "Close"
        Me.CommandCloseSerialNo.UseVisualStyleBackColor = True
        '
        'FrameSubmitAuthorize
        '
        Me.FrameSubmitAuthorize.Controls.Add(Me.CommandBackSubmitAuthorize)
        Me.FrameSubmitAuthorize.Controls.Add(Me.CommandCloseSubmitAuthorize)
        Me.FrameSubmitAuthorize.Controls.Add(Me.CommandNextSubmitAuthorize)
        Me.FrameSubmitAuthorize.Controls.Add(Me.FrameActivationMethods)
        Me.FrameSubmitAuthorize.Controls.Add(Me.Label3)
        Me.FrameSubmitAuthorize.Location = New System.Drawing.Point(512, 4)
        Me.FrameSubmitAuthorize.Name = "FrameSubmitAuthorize"
        Me.FrameSubmitAuthorize.Size = New System.Drawing.Size(344, 292)
        Me.FrameSubmitAuthorize.TabIndex = 4
        '
        'CommandBackSubmitAuthorize
        '
        Me.CommandBackSubmitAuthorize.BackColor = System.Drawing.SystemColors.Control
        Me.CommandBackSubmitAuthorize.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandBackSubmitAuthorize.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandBackSubmitAuthorize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandBackSubmitAuthorize.Location = New System.Drawing.Point(17, 257)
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
        Me.CommandCloseSubmitAuthorize.Location = New System.Drawing.Point(258, 257)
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
        Me.CommandNextSubmitAuthorize.Location = New System.Drawing.Point(176, 257)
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
        Me.FrameActivationMethods.Controls.Add(Me.PanelAutorizeFile)
        Me.FrameActivationMethods.Controls.Add(Me.PanelLicenseKey)
        Me.FrameActivationMethods.Controls.Add(Me.RadEnter)
        Me.FrameActivationMethods.Controls.Add(Me.RadSubmit)
        Me.FrameActivationMethods.Cursor = System.Windows.Forms.Cursors.Default
        Me.FrameActivationMethods.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrameActivationMethods.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FrameActivationMethods.Location = New System.Drawing.Point(3, 32)
        Me.FrameActivationMethods.Name = "FrameActivationMethods"
        Me.FrameActivationMethods.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrameActivationMethods.Size = New System.Drawing.Size(330, 219)
        Me.FrameActivationMethods.TabIndex = 44
        Me.FrameActivationMethods.Text = "Activation Methods"
        '
        'PanelAutorizeFile
        '
        Me.PanelAutorizeFile.Controls.Add(Me.TextLicenseCode)
        Me.PanelAutorizeFile.Controls.Add(Me.Label2)
        Me.PanelAutorizeFile.Controls.Add(Me.CommandBrowse)
        Me.PanelAutorizeFile.Location = New System.Drawing.Point(35, 132)
        Me.PanelAutorizeFile.Name = "PanelAutorizeFile"
        Me.PanelAutorizeFile.Size = New System.Drawing.Size(295, 82)
        Me.PanelAutorizeFile.TabIndex = 48
        '
        'TextLicenseCode
        '
        Me.TextLicenseCode.AcceptsReturn = True
        Me.TextLicenseCode.BackColor = System.Drawing.SystemColors.Window
        Me.TextLicenseCode.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextLicenseCode.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextLicenseCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextLicenseCode.Location = New System.Drawing.Point(6, 24)
        Me.TextLicenseCode.MaxLength = 0
        Me.TextLicenseCode.Name = "TextLicenseCode"
        Me.TextLicenseCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextLicenseCode.Size = New System.Drawing.Size(275, 20)
        Me.TextLicenseCode.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(3, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(84, 13)
        Me.Label2.TabIndex = 46
        Me.Label2.Text = "Authorization file"
        '
        'CommandBrowse
        '
        Me.CommandBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.CommandBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandBrowse.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandBrowse.Location = New System.Drawing.Point(211, 50)
        Me.CommandBrowse.Name = "CommandBrowse"
        Me.CommandBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandBrowse.Size = New System.Drawing.Size(75, 25)
        Me.CommandBrowse.TabIndex = 1
        Me.CommandBrowse.Text = "Browse..."
        Me.CommandBrowse.UseVisualStyleBackColor = True
        '
        'PanelLicenseKey
        '
        Me.PanelLicenseKey.Controls.Add(Me.Label8)
        Me.PanelLicenseKey.Controls.Add(Me.Label9)
        Me.PanelLicenseKey.Controls.Add(Me.TextSerialNo1)
        Me.PanelLicenseKey.Controls.Add(Me.Label1)
        Me.PanelLicenseKey.Controls.Add(Me.TextSerialNo2)
        Me.PanelLicenseKey.Controls.Add(Me.TextSerialNo3)
        Me.PanelLicenseKey.Location = New System.Drawing.Point(35, 37)
        Me.PanelLicenseKey.Name = "PanelLicenseKey"
        Me.PanelLicenseKey.Size = New System.Drawing.Size(292, 66)
        Me.PanelLicenseKey.TabIndex = 77
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(15, 10)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(170, 17)
        Me.Label8.TabIndex = 72
        Me.Label8.Text = "License Key"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(194, 33)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(11, 13)
        Me.Label9.TabIndex = 76
        Me.Label9.Text = "-"
        '
        'TextSerialNo1
        '
        Me.TextSerialNo1.AcceptsReturn = True
        Me.TextSerialNo1.BackColor = System.Drawing.SystemColors.Window
        Me.TextSerialNo1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextSerialNo1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextSerialNo1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextSerialNo1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextSerialNo1.Location = New System.Drawing.Point(18, 30)
        Me.TextSerialNo1.MaxLength = 5
        Me.TextSerialNo1.Name = "TextSerialNo1"
        Me.TextSerialNo1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextSerialNo1.Size = New System.Drawing.Size(71, 20)
        Me.TextSerialNo1.TabIndex = 0
        Me.TextSerialNo1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(96, 33)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(11, 13)
        Me.Label1.TabIndex = 76
        Me.Label1.Text = "-"
        '
        'TextSerialNo2
        '
        Me.TextSerialNo2.AcceptsReturn = True
        Me.TextSerialNo2.BackColor = System.Drawing.SystemColors.Window
        Me.TextSerialNo2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextSerialNo2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextSerialNo2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextSerialNo2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextSerialNo2.Location = New System.Drawing.Point(112, 30)
        Me.TextSerialNo2.MaxLength = 5
        Me.TextSerialNo2.Name = "TextSerialNo2"
        Me.TextSerialNo2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextSerialNo2.Size = New System.Drawing.Size(71, 20)
        Me.TextSerialNo2.TabIndex = 1
        Me.TextSerialNo2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextSerialNo3
        '
        Me.TextSerialNo3.AcceptsReturn = True
        Me.TextSerialNo3.BackColor = System.Drawing.SystemColors.Window
        Me.TextSerialNo3.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextSerialNo3.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextSerialNo3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextSerialNo3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextSerialNo3.Location = New System.Drawing.Point(215, 30)
        Me.TextSerialNo3.MaxLength = 5
        Me.TextSerialNo3.Name = "TextSerialNo3"
        Me.TextSerialNo3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextSerialNo3.Size = New System.Drawing.Size(71, 20)
        Me.TextSerialNo3.TabIndex = 2
        Me.TextSerialNo3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'RadEnter
        '
        Me.RadEnter.AutoSize = True
        Me.RadEnter.BackColor = System.Drawing.SystemColors.Control
        Me.RadEnter.Cursor = System.Windows.Forms.Cursors.Default
        Me.RadEnter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.RadEnter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RadEnter.Location = New System.Drawing.Point(14, 109)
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
        Me.RadSubmit.Location = New System.Drawing.Point(14, 18)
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
        Me.Label3.Location = New System.Drawing.Point(1, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(318, 21)
        Me.Label3.TabIndex = 43
        Me.Label3.Text = "Select the required option and click Next."
        '
        'FrameAuthorize
        '
        Me.FrameAuthorize.Controls.Add(Me.AuthorizeHyDraw)
        Me.FrameAuthorize.Controls.Add(Me.LabelNetwork)
        Me.FrameAuthorize.Controls.Add(Me.Label17)
        Me.FrameAuthorize.Controls.Add(Me.LblLicenseType)
        Me.FrameAuthorize.Controls.Add(Me.AuthorizeNewtowkHyDraw)
        Me.FrameAuthorize.Controls.Add(Me.RunHyDraw)
        Me.FrameAuthorize.Controls.Add(Me.LabelRunHyDraw)
        Me.FrameAuthorize.Controls.Add(Me.Label16)
        Me.FrameAuthorize.Controls.Add(Me.LabelDaysLeft)
        Me.FrameAuthorize.Controls.Add(Me.BtnNextFrameServer)
        Me.FrameAuthorize.Controls.Add(Me.BtnCloseServer)
        Me.FrameAuthorize.Location = New System.Drawing.Point(163, 4)
        Me.FrameAuthorize.Name = "FrameAuthorize"
        Me.FrameAuthorize.Size = New System.Drawing.Size(344, 292)
        Me.FrameAuthorize.TabIndex = 3
        '
        'AuthorizeHyDraw
        '
        Me.AuthorizeHyDraw.AutoSize = True
        Me.AuthorizeHyDraw.BackColor = System.Drawing.SystemColors.Control
        Me.AuthorizeHyDraw.Checked = True
        Me.AuthorizeHyDraw.Cursor = System.Windows.Forms.Cursors.Default
        Me.AuthorizeHyDraw.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AuthorizeHyDraw.Location = New System.Drawing.Point(16, 132)
        Me.AuthorizeHyDraw.Name = "AuthorizeHyDraw"
        Me.AuthorizeHyDraw.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AuthorizeHyDraw.Size = New System.Drawing.Size(162, 17)
        Me.AuthorizeHyDraw.TabIndex = 86
        Me.AuthorizeHyDraw.TabStop = True
        Me.AuthorizeHyDraw.Tag = ""
        Me.AuthorizeHyDraw.Text = "Authorize HyDraw CAD 2019"
        Me.AuthorizeHyDraw.UseVisualStyleBackColor = False
        '
        'LabelNetwork
        '
        Me.LabelNetwork.BackColor = System.Drawing.SystemColors.Control
        Me.LabelNetwork.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelNetwork.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelNetwork.Location = New System.Drawing.Point(35, 214)
        Me.LabelNetwork.Name = "LabelNetwork"
        Me.LabelNetwork.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelNetwork.Size = New System.Drawing.Size(308, 32)
        Me.LabelNetwork.TabIndex = 87
        Me.LabelNetwork.Text = "Select this option to take the license from license server."
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.SystemColors.Control
        Me.Label17.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label17.Location = New System.Drawing.Point(32, 153)
        Me.Label17.Name = "Label17"
        Me.Label17.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label17.Size = New System.Drawing.Size(308, 39)
        Me.Label17.TabIndex = 87
        Me.Label17.Text = "Select this option to generate activation request or process the authorization fi" & _
    "le you have received from Fabrikam Ltd."
        '
        'LblLicenseType
        '
        Me.LblLicenseType.Location = New System.Drawing.Point(10, 11)
        Me.LblLicenseType.Name = "LblLicenseType"
        Me.LblLicenseType.Size = New System.Drawing.Size(318, 13)
        Me.LblLicenseType.TabIndex = 79
        Me.LblLicenseType.Text = "License Type :"
        '
        'AuthorizeNewtowkHyDraw
        '
        Me.AuthorizeNewtowkHyDraw.AutoSize = True
        Me.AuthorizeNewtowkHyDraw.BackColor = System.Drawing.SystemColors.Control
        Me.AuthorizeNewtowkHyDraw.Cursor = System.Windows.Forms.Cursors.Default
        Me.AuthorizeNewtowkHyDraw.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AuthorizeNewtowkHyDraw.Location = New System.Drawing.Point(16, 195)
        Me.AuthorizeNewtowkHyDraw.Name = "AuthorizeNewtowkHyDraw"
        Me.AuthorizeNewtowkHyDraw.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AuthorizeNewtowkHyDraw.Size = New System.Drawing.Size(105, 17)
        Me.AuthorizeNewtowkHyDraw.TabIndex = 0
        Me.AuthorizeNewtowkHyDraw.Tag = ""
        Me.AuthorizeNewtowkHyDraw.Text = "Network License"
        Me.AuthorizeNewtowkHyDraw.UseVisualStyleBackColor = False
        '
        'RunHyDraw
        '
        Me.RunHyDraw.AutoSize = True
        Me.RunHyDraw.BackColor = System.Drawing.SystemColors.Control
        Me.RunHyDraw.Cursor = System.Windows.Forms.Cursors.Default
        Me.RunHyDraw.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RunHyDraw.Location = New System.Drawing.Point(16, 84)
        Me.RunHyDraw.Name = "RunHyDraw"
        Me.RunHyDraw.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RunHyDraw.Size = New System.Drawing.Size(133, 17)
        Me.RunHyDraw.TabIndex = 1
        Me.RunHyDraw.Text = "Try HyDraw CAD 2019"
        Me.RunHyDraw.UseVisualStyleBackColor = False
        '
        'LabelRunHyDraw
        '
        Me.LabelRunHyDraw.BackColor = System.Drawing.SystemColors.Control
        Me.LabelRunHyDraw.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelRunHyDraw.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelRunHyDraw.Location = New System.Drawing.Point(32, 105)
        Me.LabelRunHyDraw.Name = "LabelRunHyDraw"
        Me.LabelRunHyDraw.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelRunHyDraw.Size = New System.Drawing.Size(302, 27)
        Me.LabelRunHyDraw.TabIndex = 78
        Me.LabelRunHyDraw.Text = "Select this option to run this product now."
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.SystemColors.Control
        Me.Label16.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label16.Location = New System.Drawing.Point(16, 59)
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
        Me.LabelDaysLeft.Location = New System.Drawing.Point(10, 32)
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
        Me.BtnNextFrameServer.Location = New System.Drawing.Point(174, 257)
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
        Me.BtnCloseServer.Location = New System.Drawing.Point(259, 257)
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
        Me.PictureBox1.Size = New System.Drawing.Size(163, 605)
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
        Me.ClientSize = New System.Drawing.Size(1225, 609)
        Me.Controls.Add(Me.PanelOuterTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LicenseAuthorization"
        Me.Text = "HyDraw CAD 2019 Authorization"
        Me.PanelOuterTop.ResumeLayout(False)
        Me.FrameFinish.ResumeLayout(False)
        Me.FrameSendMail.ResumeLayout(False)
        Me.FrameSendMail.PerformLayout()
        Me.FrameSerialNo.ResumeLayout(False)
        Me.NetworkLicense.ResumeLayout(False)
        Me.NetworkLicense.PerformLayout()
        Me.FrameSubmitAuthorize.ResumeLayout(False)
        Me.FrameActivationMethods.ResumeLayout(False)
        Me.FrameActivationMethods.PerformLayout()
        Me.PanelAutorizeFile.ResumeLayout(False)
        Me.PanelAutorizeFile.PerformLayout()
        Me.PanelLicenseKey.ResumeLayout(False)
        Me.PanelLicenseKey.PerformLayout()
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
    Public WithEvents RadEnter As RadioButton
    Public WithEvents RadSubmit As RadioButton
    Public WithEvents Label3 As Label
    Friend WithEvents FrameSerialNo As System.Windows.Forms.Panel
    Public WithEvents TextSerialNo1 As TextBox
    Public WithEvents Label8 As Label
    Friend WithEvents FrameSendMail As System.Windows.Forms.Panel
    Public WithEvents CommandBrowse As Button
    Public WithEvents TextLicenseCode As TextBox
    Public WithEvents Label2 As Label
    Public WithEvents TextEmailAddress As TextBox
    Public WithEvents TextPhoneNumber As TextBox
    Public WithEvents TextCountry As TextBox
    Public WithEvents TextAddressLine2 As TextBox
    Public WithEvents TextAddressLine1 As TextBox
    Public WithEvents TextName As TextBox
    Public WithEvents TextCompanyName As TextBox
    Public WithEvents Label5 As Label
    Public WithEvents Label21 As Label
    Public WithEvents Label20 As Label
    Public WithEvents Label25 As Label
    Public WithEvents Label19 As Label
    Public WithEvents Label18 As Label
    Public WithEvents Label15 As Label
    Public WithEvents Label14 As Label
    Public WithEvents Label13 As Label
    Public WithEvents Label12 As Label
    Public WithEvents Label11 As Label
    Public WithEvents Label10 As Label
    Public WithEvents Label6 As Label
    Friend WithEvents FrameFinish As System.Windows.Forms.Panel
    Public WithEvents BtnNextFrameServer As Button
    Public WithEvents BtnCloseServer As Button
    Public WithEvents CommandCloseSubmitAuthorize As Button
    Public WithEvents CommandNextSubmitAuthorize As Button
    Public WithEvents CommandBackSerialNo As Button
    Public WithEvents CommandNextSerialNo As Button
    Public WithEvents CommandCloseSerialNo As Button
    Public WithEvents CommandBackSendMail As Button
    Public WithEvents CommandSendEmail As Button
    Public WithEvents CommandCloseSendMail As Button
    Public WithEvents CommandClosePayNow As Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents LblLicenseType As System.Windows.Forms.Label
    Public WithEvents AuthorizeNewtowkHyDraw As System.Windows.Forms.RadioButton
    Public WithEvents RunHyDraw As System.Windows.Forms.RadioButton
    Public WithEvents LabelRunHyDraw As System.Windows.Forms.Label
    Public WithEvents Label16 As System.Windows.Forms.Label
    Public WithEvents LabelDaysLeft As System.Windows.Forms.Label
    Public WithEvents CommandBackSubmitAuthorize As System.Windows.Forms.Button
    Friend WithEvents CommonDialog1Open As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents LblJALRIVIOReplay As Label
    Public WithEvents LblSupport As Label
    Friend WithEvents Label9 As Label
    Public WithEvents TextSerialNo3 As TextBox
    Public WithEvents TextSerialNo2 As TextBox
    Friend WithEvents LblLable As Label
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents NetworkLicense As System.Windows.Forms.Panel
    Friend WithEvents LabelServerIPAddress As System.Windows.Forms.Label
    Friend WithEvents BtnApply As System.Windows.Forms.Button
    Friend WithEvents LabelServerPort As System.Windows.Forms.Label
    Friend WithEvents TextBoxServerPort As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxServerIPAddress As System.Windows.Forms.TextBox
    Public WithEvents AuthorizeHyDraw As System.Windows.Forms.RadioButton
    Public WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents PanelAutorizeFile As System.Windows.Forms.Panel
    Friend WithEvents PanelLicenseKey As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents DateTimePickerBorrow As System.Windows.Forms.DateTimePicker
    Friend WithEvents BtnBorrow As System.Windows.Forms.Button
    Friend WithEvents GroupLine2 As HyDrawControls.GroupLine
    Friend WithEvents GroupLine1 As HyDrawControls.GroupLine
    Public WithEvents LabelNetwork As Label
End Class
