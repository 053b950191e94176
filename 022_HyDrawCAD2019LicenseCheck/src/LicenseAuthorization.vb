Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports HyDrawCAD2024_LicenseCheck.FlexNet
Imports HyDrawCAD2024_LicenseCheck.FlextNet
Imports VestLocalization
Imports HyDrawCAD2024_Utility

''' <summary>
''' A wizard-style form built from five panels (FrameAuthorize, FrameSubmitAuthorize, FrameSerialNo,
''' FrameSendMail and FrameFinish), of which the handlers keep one at a time visible and enabled.
''' The constructor reads the current license state, Load picks the activity mode and the starting
''' panel, and the button handlers move between panels and call the activation utility to build
''' request files, apply authorization files, or check out and borrow a license from a server.
''' </summary>
Public Class LicenseAuthorization
    Const MaxLocSels As Short = 10
    ''' <summary>
    ''' (Output) Indicates the number of days left to use the trial version of the product.
    ''' </summary>
    Public DaysLeft As Short
    ''' <summary>
    ''' (Output) Error information.
    ''' </summary>
    Public ErrorMessage As String
    Private LockSelTextChanging As Boolean
    Public IsRunHyDraw As Boolean
    ''' <summary>
    ''' Starts as the mode passed to the constructor, but Load replaces it from the license state,
    ''' so later handlers see Load's choice: RReturn for a valid permanent license, Repair for a
    ''' broken one, Activation for any trial. GenerateRequest picks the request kind from it, and
    ''' ActivateLicense and CommandSendEmail_Click pick their wording from it.
    ''' </summary>
    Private FileMode As MLicenseCheck.ActivityModes = MLicenseCheck.ActivityModes.Activation
    ''' <summary>
    ''' Filled by GetLicenseType in the constructor before Load runs, and it stays None if no
    ''' license specification could be classified.
    ''' </summary>
    Private licType As LicenseType = LicenseType.None
    ''' <summary>
    ''' Filled together with licType by GetLicenseType. The Valid default only holds if that call
    ''' fails before it assigns anything.
    ''' </summary>
    Private IsTrusted As LicenseStatus = LicenseStatus.Valid
    Private mIsLicenseChecked As Boolean = False
    ''' <summary>
    ''' Created in the constructor, before GetLicenseType needs it, and disposed in FormClosed, so
    ''' every handler may assume it exists while the form is open.
    ''' </summary>
    Private ActivationUtilityInst As HyDrawCAD2024_LicenseCheck.FlexNet.ActivationUtility
    ''' <summary>
    ''' Shared by all instances and only set through SetResourceManager. The constructor already
    ''' calls UpdateFromResourceFile on it, so SetResourceManager must run before the first form is
    ''' created or construction fails on a null reference.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    ''' <summary>
    ''' Created lazily by BtnNextFrameServer_Click. BtnApply_Click and LicenseBorrow use its
    ''' JobHandle and isPermanentNetworkLicense, so those paths depend on the user having passed the
    ''' first panel with Next. CommandNextSerialNo_Click releases it and sets it back to Nothing.
    ''' </summary>
    Dim oLicenseCheck As HyDrawCAD2024_LicenseCheck.CLicenseCheck

#Region "Functions"

    ''' <summary>
    ''' Call once before constructing the form, because the constructor and every message box read
    ''' resManager.
    ''' </summary>
    Public Shared Sub SetResourceManager(oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub
    ''' <summary>
    ''' Gets whether the user created a valid permanent lifetime license.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>A valid license is determined using the values of licType and IsTrusted variables.</remarks>
    Friend ReadOnly Property HasValidPermanentLicense As Boolean
        Get
            ' A trial license, a None type, or any Broken or Expired status all give False.
            If licType = LicenseType.Permanent And IsTrusted = LicenseStatus.Valid Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Private Sub LicenseAuthorization_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Releases the utility created in the constructor, so the instance must not be used after
        ' the form closes.
        ActivationUtilityInst.Dispose()
    End Sub

    Private Sub LicenseAuthorization_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Registers the status callback before any utility call made by the panel handlers.
        ActivationUtilityInst.SetStatusCallback(AddressOf MLicenseCheck.MStatusCallback)

        ' The designer spreads the panels across a wide canvas. Docking each one to Fill stacks
        ' them on the same area, so only the Visible and Enabled flags set below decide which step
        ' the user sees.
        Me.FrameAuthorize.Dock = DockStyle.Fill
        Me.FrameSubmitAuthorize.Dock = DockStyle.Fill
        Me.FrameSerialNo.Dock = DockStyle.Fill
        Me.FrameSendMail.Dock = DockStyle.Fill
        Me.FrameFinish.Dock = DockStyle.Fill
        ' Mode and wording follow the license state from GetLicenseType. A permanent license whose
        ' status is neither Valid nor Broken keeps the mode given to the constructor.
        Select Case licType
            Case LicenseType.Permanent
                ' This is for a shrink-wrapped installation
                LblLicenseType.Text += " " + resManager.GetString("PermanentMsg")
                Me.RunHyDraw.Enabled = False
                ' A trusted permanent license can only be transferred, so the dialog switches to
                ' return mode. A broken one is offered a repair request instead.
                If IsTrusted = LicenseStatus.Valid Then
                    FileMode = MLicenseCheck.ActivityModes.RReturn
                ElseIf IsTrusted = LicenseStatus.Broken Then
                    LabelDaysLeft.Text = resManager.GetString("YourLicenseIsBroken")
                    AuthorizeHyDraw.Text = resManager.GetString("ReauthorizeHyDrawCAD2019")
                    FileMode = MLicenseCheck.ActivityModes.Repair
                End If

            Case LicenseType.Trial
                ' This is for both shrink-wrapped and network installations
                LblLicenseType.Text += " " + resManager.GetString("TrialMsg")
                ' Every trial, whether valid, expired or broken, goes through a normal activation
                ' request.
                FileMode = MLicenseCheck.ActivityModes.Activation

                If IsTrusted = LicenseStatus.Expired Then
                    Me.RunHyDraw.Enabled = False
                    LabelDaysLeft.Text = resManager.GetString("YourTrialPeriodHasExpired")
                ElseIf IsTrusted = LicenseStatus.Broken Then
                    Me.RunHyDraw.Enabled = False
                    LabelDaysLeft.Text = resManager.GetString("YourTrialLicenseIsBroken")
                    AuthorizeHyDraw.Text = resManager.GetString("AuthorizeHydrawCAD2019")
                ElseIf IsTrusted = LicenseStatus.Valid Then
                    ' Only a valid trial can still run, so RunHyDraw stays enabled in this branch
                    ' alone.
                    LabelDaysLeft.Text = resManager.GetString("YourLicenseWillExpireOn") + ": " + ActivationUtilityInst.Expiration
                End If

        End Select

        ' Preselects the option that matches the last saved lock mode, so a network user lands on
        ' Network License by default.
        If oUtility.LockIsStandAlone = True Then
            AuthorizeHyDraw.Checked = True
        Else
            AuthorizeNewtowkHyDraw.Checked = True
        End If

        ' Return mode skips the choice panel and opens directly on the request or
        ' authorization-file step. Every other mode starts on FrameAuthorize.
        If FileMode = MLicenseCheck.ActivityModes.RReturn Then
            FrameAuthorize.Visible = False
            FrameAuthorize.Enabled = False
            FrameSubmitAuthorize.Visible = True
            FrameSubmitAuthorize.Enabled = True
            FrameSerialNo.Visible = False
            FrameSerialNo.Enabled = False
            FrameSendMail.Visible = False
            FrameSendMail.Enabled = False
            FrameFinish.Visible = False
            FrameFinish.Enabled = False
        Else
            FrameAuthorize.Visible = True
            FrameAuthorize.Enabled = True
            FrameSubmitAuthorize.Visible = False
            FrameSubmitAuthorize.Enabled = False
            FrameSerialNo.Visible = False
            FrameSerialNo.Enabled = False
            FrameSendMail.Visible = False
            FrameSendMail.Enabled = False
            FrameFinish.Visible = False
            FrameFinish.Enabled = False
        End If
        ' Re-enabled here because return mode disables it again a few lines below.
        PanelLicenseKey.Enabled = True

        If FileMode = MLicenseCheck.ActivityModes.RReturn Then
            RadSubmit.Text = resManager.GetString("GenerateTransferRequest")
            ' LicenseKey must be set by the caller before the form loads in return mode. The three
            ' five-character groups are taken from offsets 1, 7 and 13, which implies one
            ' character before the first group and one separator between groups. A key shorter
            ' than 18 characters makes Substring throw inside Load.
            TextSerialNo1.Text = LicenseKey.ToString().Substring(1, 5)
            TextSerialNo2.Text = LicenseKey.ToString().Substring(7, 5)
            TextSerialNo3.Text = LicenseKey.ToString().Substring(13, 5)
            PanelLicenseKey.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Gets the type of license the user has and whether it is valid.
    ''' This is called only from the constructor.
    ''' </summary>
    ''' <param name="mLicenseType">(Output) Specifies the type of product license.</param>
    ''' <param name="status">(Output) Indicates whether the product license is valid.</param>
    ''' <remarks></remarks>
    Private Sub GetLicenseType(ByRef mLicenseType As LicenseType, ByRef status As LicenseStatus)
        ' Outputs start as None and Valid, and any exception caught below leaves them as far as
        ' they were assigned.
        mLicenseType = LicenseType.None
        status = LicenseStatus.Valid

        ' Exceptions from the utility are swallowed, so a failing read shows as an unclassified or
        ' partly classified license rather than stopping the constructor.
        Try
            ' Nothing here means no license or authorization file exists yet, which leads to the
            ' local trial activation in the Else branch.
            Dim ProdLicSpecs As ProductLicenseSpecification = ActivationUtilityInst.GetProductLicenseSpecification(False)
            If Not ProdLicSpecs Is Nothing Then
                Dim oTrustFlags As TrustFlags = ProdLicSpecs.GetTrustFlags()
                Dim fulfillType As FulfillmentTypes = ProdLicSpecs.GetFulfillmentType()

                ' Trial
                If fulfillType = FulfillmentTypes.trial Then
                    mLicenseType = LicenseType.Trial
                    ' For a trial, broken trust outranks expiry: an untrusted and expired trial
                    ' reports Broken, not Expired.
                    If Not oTrustFlags = TrustFlags.fullyTrusted Then
                        status = LicenseStatus.Broken
                    Else
                        If ProdLicSpecs.IsProductLicenseExpired() Then
                            status = LicenseStatus.Expired
                        End If
                    End If
                ElseIf fulfillType = FulfillmentTypes.publisherActivation Then
                    ' An activated license counts as Permanent. It is only marked Broken when
                    ' trust fails, because no expiry check is made for it.
                    mLicenseType = LicenseType.Permanent
                    If Not oTrustFlags = TrustFlags.fullyTrusted Then
                        status = LicenseStatus.Broken
                    End If
                Else
                    ' Any other fulfillment type is treated as an unusable license.
                    mLicenseType = LicenseType.None
                    status = LicenseStatus.Broken
                End If
            Else
                ' Either the license or authorization file was not found.
                ' Activate a trial locally which will initialize everything.
                Try
                    ' A first run provisions a trial here. If a trial was provisioned before, the
                    ' utility throws ActivateTrialLicException, which is reported as an expired
                    ' trial.
                    ActivationUtilityInst.LocalActivate()
                    ' Activation successful.  A trial license was provisioned.
                    mLicenseType = LicenseType.Trial
                    status = LicenseStatus.Valid
                Catch Trial As ActivateTrialLicException
                    ' Activation failed because a trial has been provisioned
                    mLicenseType = LicenseType.Trial
                    status = LicenseStatus.Expired
                End Try
            End If
        Catch e As Exception
        End Try
    End Sub

    Private Sub BtnNextFrameServer_Click(sender As Object, e As EventArgs) Handles BtnNextFrameServer.Click
        ' Setting DialogResult on a modal dialog closes it, and the caller sees OK meaning "run
        ' the product now".
        If RunHyDraw.Checked = True Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            If AuthorizeHyDraw.Checked = True Then
                ' Hidden Apply button of the server panel, kept disabled on this path.
                CommandNextSerialNo.Enabled = False

                FrameSubmitAuthorize.Visible = False
                FrameSubmitAuthorize.Enabled = False
                FrameSerialNo.Visible = False
                FrameSerialNo.Enabled = False
                FrameSubmitAuthorize.Visible = True
                FrameSubmitAuthorize.Enabled = True
                FrameFinish.Visible = False
                FrameFinish.Enabled = False
                TextSerialNo1.Focus()
                ' The stand-alone choice is recorded as soon as the user moves on, before any
                ' activation succeeds.
                oUtility.LockIsStandAlone = True

            ElseIf AuthorizeNewtowkHyDraw.Checked = True Then
                ' Limits the borrow date to today through today plus 30 days, the same 30-day
                ' limit that LicenseBorrow enforces.
                DateTimePickerBorrow.MinDate = Date.Today
                DateTimePickerBorrow.MaxDate = Date.Today.AddDays(30)

                FrameAuthorize.Visible = False
                FrameAuthorize.Enabled = False
                FrameSerialNo.Visible = True
                FrameSerialNo.Enabled = True
                FrameSendMail.Visible = False
                FrameSendMail.Enabled = False
                FrameFinish.Visible = False
                FrameFinish.Enabled = False
                ' In return mode the license is already on this machine, so the option to open an
                ' authorization file is disabled.
                If FileMode = MLicenseCheck.ActivityModes.RReturn Then
                    RadEnter.Enabled = False
                End If

                ' Prefills the last saved server and port. Changing these boxes fires
                ' CheckValidServer, which sets the Apply button by comparing the text with each
                ' box's Tag.
                TextBoxServerIPAddress.Text = oUtility.LockComputerName.Trim()
                TextBoxServerPort.Text = oUtility.LockServerPort.Trim()
                oUtility.LockIsStandAlone = False
                CommandNextSubmitAuthorize.Focus()

                CommandNextSerialNo.Enabled = False
            End If

            ' Created once per dialog with its own job rather than a shared one, and initialized
            ' before BtnApply_Click uses its JobHandle.
            If oLicenseCheck Is Nothing Then
                oLicenseCheck = New CLicenseCheck()
                oLicenseCheck.UseSharedJob = False
                oLicenseCheck.ClassInitialize()
            End If
        End If
    End Sub

    Private Sub BtnCloseServer_Click(sender As Object, e As EventArgs) Handles BtnCloseServer.Click
        Me.Close()
    End Sub

    Private Sub CommandNextSubmitAuthorize_Click(sender As Object, e As EventArgs) Handles CommandNextSubmitAuthorize.Click

        ' The "generate request" path moves to the contact-details panel. The "open authorization
        ' file" path applies the chosen file at once.
        If RadSubmit.Checked = True Then
            If FileMode <> MLicenseCheck.ActivityModes.Activation Then
                Dim ret As Boolean = True
                ' For repair the flag passed on is False, for return it is True. Activation mode
                ' skips the prefill, so the contact fields start empty.
                If FileMode = MLicenseCheck.ActivityModes.Repair Then
                    ret = False
                End If
                Dim mVendorDictionary As New System.Collections.Generic.Dictionary(Of String, String)
                ' Fills the dictionary with the details stored by the utility, keyed with the same
                ' resource keys that PopulateVendorDictionary writes.
                ActivationUtilityInst.GetVendorDictionary(mVendorDictionary, ret)
                ' Populate the User Details
                PopulateUserDetails(mVendorDictionary, ret)
            End If

            ' Re-checks the key only when the last group has text, so a partial key does not
            ' disable the button from here.
            If Not TextSerialNo3.Text = "" Then
                CommandNextSubmitAuthorize.Enabled = isValidLicenseKey()
            End If
            FrameSubmitAuthorize.Visible = False
            FrameSubmitAuthorize.Enabled = False

            FrameSendMail.Visible = True
            FrameSendMail.Enabled = True
            FrameSerialNo.Visible = False
            FrameSerialNo.Enabled = False
            FrameFinish.Visible = False
            FrameFinish.Enabled = False
            CommandNextSubmitAuthorize.Focus()
            CommandNextSerialNo.Focus()
        ElseIf RadEnter.Checked = True Then
            ' ActivateLicense always ends on FrameFinish, whatever the outcome, and the
            ' stand-alone flag is set right after it regardless of the result.
            ActivateLicense()
            oUtility.LockIsStandAlone = True
        End If

    End Sub

    Private Sub PopulateUserDetails(oVendorDict As Dictionary(Of String, String), ValidOnly As Boolean)
        Try
            ' The dictionary indexer throws on a missing key, and the catch below swallows it, so
            ' the fields before the first missing key are filled and the rest keep their old text.
            TextCompanyName.Text = oVendorDict(My.Resources.Key_CompanyName)
            TextName.Text = oVendorDict(My.Resources.Key_UserName)
            TextAddressLine1.Text = oVendorDict(My.Resources.Key_AddressLine1)
            TextAddressLine2.Text = oVendorDict(My.Resources.Key_AddressLine2)
            TextCountry.Text = oVendorDict(My.Resources.Key_Country)
            TextPhoneNumber.Text = oVendorDict(My.Resources.Key_PhoneNumber)
            TextEmailAddress.Text = oVendorDict(My.Resources.Key_EmailAddress)

            ' The stored key is expected as three parts joined by '-', for example
            ' "12345-AB1CD-A1B2C". Fewer than three parts throws inside the Try after the earlier
            ' boxes are set. Each assignment fires that box's TextChanged validation.
            Dim VendorKey As String = oVendorDict(My.Resources.VendorKey)
            If VendorKey IsNot Nothing And VendorKey <> String.Empty Then
                Dim VendorArr() As String = VendorKey.Split("-"c)
                TextSerialNo1.Text = VendorArr(0)
                TextSerialNo2.Text = VendorArr(1)
                TextSerialNo3.Text = VendorArr(2)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CommandCloseSubmitAuthorize_Click(sender As Object, e As EventArgs) Handles CommandCloseSubmitAuthorize.Click
        Me.Close()
    End Sub

    Private Sub CommandBackSerialNo_Click(sender As Object, e As EventArgs) Handles CommandBackSerialNo.Click
        Me.FrameAuthorize.Visible = True
        Me.FrameAuthorize.Enabled = True
        Me.FrameSubmitAuthorize.Visible = False
        Me.FrameSubmitAuthorize.Enabled = False
        Me.FrameSendMail.Visible = False
        Me.FrameSendMail.Enabled = False
        Me.FrameFinish.Visible = False
        Me.FrameFinish.Enabled = False
        Me.FrameSerialNo.Visible = False
        Me.FrameSerialNo.Enabled = False
        Me.BtnNextFrameServer.Focus()
    End Sub

    Private Sub CommandNextSerialNo_Click(sender As Object, e As EventArgs) Handles CommandNextSerialNo.Click
        ' Saves the server settings and closes without a checkout. This is the only place where
        ' oLicenseCheck is uninitialized and released.
        oUtility.LockIsStandAlone = False
        oUtility.LockComputerName = TextBoxServerIPAddress.Text.Trim()
        oUtility.LockServerPort = TextBoxServerPort.Text.Trim()

        ' The Tags hold the applied values, which SetApplyButton compares against.
        TextBoxServerPort.Tag = TextBoxServerPort.Text
        TextBoxServerIPAddress.Tag = TextBoxServerIPAddress.Text

        oLicenseCheck.ClassUnInitialize()
        oLicenseCheck = Nothing
        Me.Close()
    End Sub

    Private Sub CommandCloseSerialNo_Click(sender As Object, e As EventArgs) Handles CommandCloseSerialNo.Click
        ' IsApply is only True after a successful checkout in BtnApply_Click, so closing after
        ' that reports OK to the caller and closing otherwise leaves the result as Cancel.
        If IsApply Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

        Me.Close()
    End Sub

    Private Sub ActivateLicense()
        ' The path comes from the text box, filled by CommandBrowse_Click or typed in. An empty
        ' path stops here with a message and does not change panels.
        Dim LicenseCodeFileName As String = Trim(Me.TextLicenseCode.Text)
        Dim strmsg As String
        If LicenseCodeFileName = "" Then
            MsgBox(resManager.GetString("InvalidFile"), , Me.Text)
            Exit Sub
        End If

        strmsg = String.Empty
        ' strmsg receives the utility's error text, or an exception message, when the file cannot
        ' be read or applied.
        Dim bActivated As Boolean = ProcessResponse(LicenseCodeFileName, strmsg)

        ' Those labels describe where to send a request file, so they are hidden on the result
        ' screen of the apply path.
        LblSupport.Visible = False
        LblJALRIVIOReplay.Visible = False

        If bActivated Then
            If FileMode = MLicenseCheck.ActivityModes.RReturn Then
                LblLable.Text = vbCrLf + vbCrLf + vbCrLf + resManager.GetString("LicenseTransferCompletedSuccessfully")
            Else
                LblLable.Text = vbCrLf + vbCrLf + vbCrLf + resManager.GetString("YourHydrawInstallationHasBeenAuthorizedSuccessfully")
            End If
        Else
            ' The error text is shown in braces on a new line, for example a read failure message
            ' from StreamReader.
            LblLable.Text = resManager.GetString("FollowingErrorOccurredWhileProcessingTheAuthorizationFile") & vbCrLf & "{" & strmsg & "}"
        End If
        FrameSubmitAuthorize.Visible = False
        FrameSubmitAuthorize.Enabled = False
        FrameSerialNo.Visible = False
        FrameSerialNo.Enabled = False
        FrameSendMail.Visible = False
        FrameSendMail.Enabled = False

        ' FrameAuthorize is left as it was, and FrameFinish is made visible last so it becomes the
        ' active step.
        FrameFinish.Visible = True
        FrameFinish.Enabled = True
    End Sub

    Private Sub CommandCloseEnterAuthCode_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    Private Sub CommandBackSendMail_Click(sender As Object, e As EventArgs) Handles CommandBackSendMail.Click
        Me.FrameSubmitAuthorize.Visible = True
        Me.FrameSubmitAuthorize.Enabled = True
        Me.FrameSerialNo.Visible = False
        Me.FrameSendMail.Enabled = False
        Me.FrameSendMail.Visible = False
        Me.FrameSendMail.Enabled = False
        Me.FrameFinish.Visible = False
        Me.FrameFinish.Enabled = False
        Me.CommandNextSubmitAuthorize.Focus()
    End Sub

    Private Sub CommandSendEmail_Click(sender As Object, e As EventArgs) Handles CommandSendEmail.Click
        Dim strmsg As String = String.Empty
        ' Required fields are checked in this order: name, company, country, phone, email. The
        ' first empty one gets focus and stops the request. Address lines are optional.
        If Trim(Me.TextName.Text) = "" Then
            MsgBox(resManager.GetString("EnterName"), , Me.Text)
            Me.TextName.Focus()
            Exit Sub
        End If
        If Trim(Me.TextCompanyName.Text) = "" Then
            MsgBox(resManager.GetString("EnterCompanyName"), , Me.Text)
            Me.TextCompanyName.Focus()
            Exit Sub
        End If
        If Trim(Me.TextCountry.Text) = "" Then
            MsgBox(resManager.GetString("EnterCountry"), , Me.Text)
            Me.TextCountry.Focus()
            Exit Sub
        End If
        If Trim(Me.TextPhoneNumber.Text) = "" Then
            MsgBox(resManager.GetString("EnterPhoneNumber"), , Me.Text)
            Me.TextPhoneNumber.Focus()
            Exit Sub
        End If
        If Trim(Me.TextEmailAddress.Text) = "" Then
            MsgBox(resManager.GetString("EnterEmailAddress"), , Me.Text)
            Me.TextEmailAddress.Focus()
            Exit Sub
        Else
            ' Only checks that '@' and '.' both appear somewhere, so "a@b" is rejected while
            ' "a.b@c" passes.
            If ((InStr(Trim(Me.TextEmailAddress.Text), "@") > 0 And InStr(Trim(Me.TextEmailAddress.Text), ".") > 0)) Then
            Else
                MsgBox(resManager.GetString("EnterCorrectEmailAddress"), , Me.Text)
                Me.TextEmailAddress.Focus()
                Exit Sub
            End If
        End If

        ' A transfer request disables the license here, so the user must confirm. Answering No
        ' returns to the form with nothing generated.
        If FileMode = MLicenseCheck.ActivityModes.RReturn Then
            If MsgBox(resManager.GetString("YourLicenseWillBeDisabledWhenYouGenerateTransferRequest") + Environment.NewLine + resManager.GetString("AreYouSureYouWantToTransferTheLicense"), vbCritical + vbYesNo, Me.Text) = vbNo Then
                Exit Sub
            End If
        End If

        ' Disable the Other Buttons
        Me.CommandBackSendMail.Enabled = False
        ' All three buttons stay disabled from here on, because the flow always ends on
        ' FrameFinish, whose Close button is the way out.
        Me.CommandSendEmail.Enabled = False
        Me.CommandCloseSendMail.Enabled = False

        'Generate Activation / Repair Request
        Dim RequestFile As String = GenerateRequest(strmsg)
        ' An empty file name means either the save dialog was cancelled or generation threw, and
        ' both cases show the error text.
        If RequestFile <> "" Then
            If FileMode = MLicenseCheck.ActivityModes.RReturn Then
                LblLable.Text = resManager.GetString("TheTransferRequestHasBeenCreatedAndSavedInTheFile") + RequestFile
            Else
                LblLable.Text = resManager.GetString("TheActivationRequestHasBeenCreatedAndSavedInTheFile") + RequestFile + "'"
            End If
            Me.LblLable.Visible = True
        Else
            ' The message is put into LblSupport because LblLable is cleared, and
            ' LblJALRIVIOReplay is hidden since no request was produced.
            LblLable.Text = String.Empty
            LblSupport.Text = resManager.GetString("ErrorOccurredWhileGeneratingTheRequest")
            Me.LblJALRIVIOReplay.Visible = False
            Me.LblSupport.Visible = False
            Me.LblSupport.Visible = True
        End If
        FrameSubmitAuthorize.Visible = False
        FrameSubmitAuthorize.Enabled = False
        FrameSendMail.Visible = False
        FrameSendMail.Enabled = False

        FrameFinish.Visible = True
        FrameFinish.Enabled = True
    End Sub

    ''' <summary>
    ''' Reads the license file and applies the license.
    ''' </summary>
    ''' <param name="strmsg"></param>
    ''' <param name="LicenseCodeFileName">A string containing the name of the license file.</param>
    ''' <returns>True: License file was read successfully.</returns>
    ''' <remarks>Calls the ProcessResponse function of ActivationUtility to apply the license file to the product. </remarks>
    Private Function ProcessResponse(LicenseCodeFileName As String, ByRef strmsg As String) As Boolean
        ' The wait cursor is only reset to default in the empty-name branch. ActivateLicense
        ' already rejects empty names, so that branch is not reached from there.
        Cursor.Current = Cursors.WaitCursor
        If LicenseCodeFileName <> "" Then
            Try
                Dim fileContents As StreamReader
                ' Reads the whole authorization file as text and hands it to the utility. Any I/O
                ' error is caught below and its message is returned through strmsg.
                fileContents = New StreamReader(LicenseCodeFileName)
                Dim licenseResponse = fileContents.ReadToEnd()
                fileContents.Close()
                fileContents = Nothing
                ' Try to apply the permanent license
                Dim bApplyLicense As Boolean = ActivationUtilityInst.ProcessResponse(licenseResponse, strmsg)
                ' Only after the license is applied are the trial and older fulfilment records
                ' removed. A failed apply leaves them in place.
                If bApplyLicense Then
                    ' Perform house-cleaning: remove trial and old version fulfilment records
                    ActivationUtilityInst.DeleteTrialAndOldVersionFulfilmentRecords()
                    ProcessResponse = True
                Else
                    ProcessResponse = False
                End If
            Catch ex As Exception
                strmsg = ex.Message
                ProcessResponse = False
            End Try
        Else
            Cursor.Current = Cursors.Default
            ProcessResponse = True
        End If
    End Function

    Private Sub CommandCloseSendMail_Click(sender As Object, e As EventArgs) Handles CommandCloseSendMail.Click
        Me.Close()
    End Sub

    Private Sub CommandClosePayNow_Click(sender As Object, e As EventArgs) Handles CommandClosePayNow.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns the path the request was saved to, or "" when the dialog was cancelled or an error
    ''' occurred. On error, str receives a localized failure message.
    ''' </summary>
    Private Function GenerateRequest(ByRef str As String) As String
        Cursor.Current = Cursors.WaitCursor
        Dim request As String = String.Empty
        Dim RequestFilename As String = String.Empty
        Dim mVendorDictionary As New System.Collections.Generic.Dictionary(Of String, String)
        Try
            'Create Vendor Dictionary
            Call PopulateVendorDictionary(mVendorDictionary)

            'Get Request based on Activation mode
            Select Case FileMode
                ' Each mode calls its own generator with the same contact and key dictionary built
                ' from the form fields.
                Case MLicenseCheck.ActivityModes.Activation
                    request = ActivationUtilityInst.GenerateActivationRequest(mVendorDictionary)
                Case MLicenseCheck.ActivityModes.Repair
                    request = ActivationUtilityInst.GenerateRepairRequest(mVendorDictionary)
                Case MLicenseCheck.ActivityModes.RReturn
                    request = ActivationUtilityInst.GenerateReturnRequest(mVendorDictionary)
                    ' The fulfilment record is deleted right after the return request is generated
                    ' and before the save dialog opens, so cancelling the dialog does not bring it
                    ' back.
                    ActivationUtilityInst.DeleteFulfilmentRecord()
            End Select

            If request IsNot String.Empty Then
                If FileMode = MLicenseCheck.ActivityModes.RReturn Then
                    SaveFileDialog1.Title = resManager.GetString("SaveTransferRequest")
                    SaveFileDialog1.FileName = "FabrikamTransferRequest.xml"
                Else
                    SaveFileDialog1.Title = resManager.GetString("SaveActivationRequest")
                    SaveFileDialog1.FileName = "FabrikamActivationRequest.xml"
                End If
                SaveFileDialog1.Filter = "Xml Documents (*.xml)|*.xml"
                ' The request text is written only when the user confirms a file name. Its path
                ' becomes the return value, shown on FrameFinish.
                If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    RequestFilename = SaveFileDialog1.FileName
                    System.IO.File.WriteAllText(SaveFileDialog1.FileName, request)
                End If
            End If
        Catch oException As Exception
            ' The exception itself is discarded, and RequestFilename keeps any value already set.
            str = resManager.GetString("RequestGenerationFailed")
        End Try

        Cursor.Current = Cursors.Default
        Return RequestFilename
    End Function

    Private Sub CommandBackSubmitAuthorize_Click(sender As Object, e As EventArgs) Handles CommandBackSubmitAuthorize.Click
        Me.FrameAuthorize.Visible = True
        Me.FrameAuthorize.Enabled = True
        Me.FrameSubmitAuthorize.Visible = False
        Me.FrameSubmitAuthorize.Enabled = False
        Me.FrameSendMail.Visible = False
        Me.FrameSendMail.Enabled = False
        Me.FrameFinish.Visible = False
        Me.FrameFinish.Enabled = False
        Me.BtnNextFrameServer.Focus()
    End Sub

    ''' <summary>
    ''' Lets the user select the authorization file.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CommandBrowse_Click(sender As Object, e As EventArgs) Handles CommandBrowse.Click
        Me.CommonDialog1Open.Title = resManager.GetString("SelectFile")
        Me.CommonDialog1Open.Filter = "Xml Documents (*.xml)|*.xml"
        Me.CommonDialog1Open.FileName = "FabrikamAuthorization.xml"
        Me.CommonDialog1Open.InitialDirectory = "C:\"
        ' Next is enabled only when a file was chosen, but the text box is set below either way.
        ' After a cancel, the dialog's FileName keeps the default name set above.
        If Me.CommonDialog1Open.ShowDialog = Windows.Forms.DialogResult.OK Then
            CommandNextSubmitAuthorize.Enabled = True
        End If

        Me.TextLicenseCode.Text = Trim(Me.CommonDialog1Open.FileName)
    End Sub

    Private Sub TextSerialNo1_TextChanged(sender As Object, e As EventArgs) Handles TextSerialNo1.TextChanged
        ' When the first group is valid, focus moves on and ends on the Next button, which is
        ' enabled only if all three groups pass. Any invalid state disables Next.
        If ValidateProductID() Then
            Me.TextSerialNo2.Focus()
            CommandNextSubmitAuthorize.Enabled = isValidLicenseKey()
            CommandNextSubmitAuthorize.Focus()
        Else
            CommandNextSubmitAuthorize.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The parameter is replaced with a new dictionary, so the caller's variable ends up pointing
    ''' at this one. The keys match the ones PopulateUserDetails reads back.
    ''' </summary>
    Private Sub PopulateVendorDictionary(ByRef oVendorDict As Dictionary(Of String, String))
        oVendorDict = New Dictionary(Of String, String)
        oVendorDict.Clear()
        oVendorDict.Add(My.Resources.Key_CompanyName, Trim(TextCompanyName.Text))
        oVendorDict.Add(My.Resources.Key_UserName, Trim(TextName.Text))
        oVendorDict.Add(My.Resources.Key_AddressLine1, Trim(TextAddressLine1.Text))
        oVendorDict.Add(My.Resources.Key_AddressLine2, Trim(TextAddressLine2.Text))
        oVendorDict.Add(My.Resources.Key_Country, Trim(TextCountry.Text))
        oVendorDict.Add(My.Resources.Key_PhoneNumber, Trim(TextPhoneNumber.Text))
        oVendorDict.Add(My.Resources.Key_EmailAddress, Trim(TextEmailAddress.Text))
        ' Joins the three groups with '-', for example "12345" + "AB1CD" + "A1B2C" gives
        ' "12345-AB1CD-A1B2C".
        Dim SerialNo As String = TextSerialNo1.Text.Trim() + "-" + TextSerialNo2.Text.Trim() + "-" + TextSerialNo3.Text.Trim()
        oVendorDict.Add(My.Resources.VendorKey, SerialNo)
    End Sub

    Private Sub TextSerialNo2_TextChanged(sender As Object, e As EventArgs) Handles TextSerialNo2.TextChanged
        ' Same pattern as the first group, with focus stepping to the third box.
        If ValidateRandomStringPartOne() Then
            Me.TextSerialNo3.Focus()
            CommandNextSubmitAuthorize.Enabled = isValidLicenseKey()
            CommandNextSubmitAuthorize.Focus()
        Else
            CommandNextSubmitAuthorize.Enabled = False
        End If
    End Sub

    Private Sub TextSerialNo3_TextChanged(sender As Object, e As EventArgs) Handles TextSerialNo3.TextChanged
        If ValidateRandomStringPartTwo() Then
            CommandNextSubmitAuthorize.Enabled = isValidLicenseKey()
            CommandNextSubmitAuthorize.Focus()
        Else
            CommandNextSubmitAuthorize.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' True only when all three groups pass their own checks. Each check also resets or reddens its
    ''' box, so calling this updates all three colours.
    ''' </summary>
    Private Function isValidLicenseKey() As Boolean
        If ValidateProductID() = False Then
            Return False
        ElseIf Not TextSerialNo1.Text.Trim = "" And TextSerialNo1.Text.Length < 5 Then
            TextSerialNo1.ForeColor = Drawing.SystemColors.WindowText
            Return False
        End If

        If ValidateRandomStringPartOne() = False Then
            Return False
        End If
        If ValidateRandomStringPartTwo() = False Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The first group must be a complete number. Red marks a definite error, while empty or short
    ''' text keeps the normal colour so typing in progress is not flagged. With MaxLength 5,
    ''' "complete" means exactly five characters.
    ''' </summary>
    Private Function ValidateProductID() As Boolean
        If Not TextSerialNo1.Text.Trim() = "" Then
            If Not IsNumeric(TextSerialNo1.Text.Trim()) Then
                TextSerialNo1.ForeColor = Color.Red
                Return False
            End If
            If TextSerialNo1.Text.Length < 5 Then
                TextSerialNo1.ForeColor = Drawing.SystemColors.WindowText
                Return False
            End If
            ' The exact value 22823 is rejected even though it is a valid five-digit number.
            If CDbl(TextSerialNo1.Text) = 22823 Then
                TextSerialNo1.ForeColor = Color.Red
                Return False
            End If
        Else
            TextSerialNo1.ForeColor = Drawing.SystemColors.WindowText
            Return False
        End If

        TextSerialNo1.ForeColor = Drawing.SystemColors.WindowText
        Return True
    End Function

    ''' <summary>
    ''' The second group must be five characters long with exactly one digit among them. Short or
    ''' empty text returns False without marking it red.
    ''' </summary>
    Private Function ValidateRandomStringPartOne() As Boolean
        If Not TextSerialNo2.Text.Trim() = "" Then
            If TextSerialNo2.Text.Length < 5 Then
                TextSerialNo2.ForeColor = Drawing.SystemColors.WindowText
                Return False
            End If
            ' For example "AB1CD" passes, while "AB12C" has two digits and turns red.
            If Not (CheckforInteger(1, TextSerialNo2.Text) = True) Then
                TextSerialNo2.ForeColor = Color.Red
                Return False
            End If
        Else
            TextSerialNo2.ForeColor = Drawing.SystemColors.WindowText
            Return False
        End If

        TextSerialNo2.ForeColor = Drawing.SystemColors.WindowText
        Return True
    End Function

    Private Function ValidateRandomStringPartTwo() As Boolean
        If Not TextSerialNo3.Text.Trim() = "" Then
            If TextSerialNo3.Text.Length < 5 Then
                TextSerialNo3.ForeColor = Drawing.SystemColors.WindowText
                Return False
            End If
            If Not (CheckforInteger(2, TextSerialNo3.Text) = True) Then
                TextSerialNo3.ForeColor = Color.Red
                Return False
            End If
        Else
            TextSerialNo3.ForeColor = Drawing.SystemColors.WindowText
            Return False
        End If

        TextSerialNo3.ForeColor = Drawing.SystemColors.WindowText
        Return True

    End Function

    ''' <summary>
    ''' Counts the characters for which IsNumeric is true and requires the count to equal NoOfInt
    ''' exactly. "A1B2C" gives 2, so it passes for the third group but fails for the second.
    ''' </summary>
    Private Function CheckforInteger(NoOfInt As Integer, word As String) As Boolean
        Dim k As Integer = 0
        Dim i As Integer
        For i = 0 To word.Length - 1
            If IsNumeric(word.Substring(i, 1)) Then
                k = k + 1
            End If
        Next i
        If k = NoOfInt Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

    ''' <summary>
    ''' Scales a size given at 96 DPI to the form's DPI. A null form returns the value unchanged,
    ''' and an exception returns the default of 0.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(Value As Double, CurrentForm As Form) As Double
        Try
            If CurrentForm IsNot Nothing Then
                ' Graph creation
                Dim CurrentFormGraphic As System.Drawing.Graphics = CurrentForm.CreateGraphics
                ' For example, at 120 DPI the factor is 1.25, so 520 becomes 650.
                Dim ZoomPercentage = CurrentFormGraphic.DpiX / 96 ' eg 1.25
                ChangeDimValueAccordingToDPI = Value * ZoomPercentage
                CurrentFormGraphic.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch e As Exception
        End Try
    End Function

    Public LicenseKey As String = String.Empty
    Private IsApply As Boolean = False

    ''' <summary>
    ''' activity is only the initial mode, because Load may replace it from the license state.
    ''' IsLicenseChecked is stored in mIsLicenseChecked.
    ''' </summary>
    Public Sub New(activity As MLicenseCheck.ActivityModes, IsLicenseChecked As Boolean)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.FileMode = activity
        mIsLicenseChecked = IsLicenseChecked

        Dim oGraphics As System.Drawing.Graphics = Me.CreateGraphics
        ' Applies the DPI-scaled size of 520 by 340, for example 650 by 425 at 120 DPI.
        Me.Width = CInt(ChangeDimValueAccordingToDPI(520, Me))
        Me.Height = CInt(ChangeDimValueAccordingToDPI(340, Me))

        Application.EnableVisualStyles()
        ' The utility must exist before GetLicenseType, which queries it, and before Load, which
        ' registers the callback on it.
        ActivationUtilityInst = New HyDrawCAD2024_LicenseCheck.FlexNet.ActivationUtility()
        ' Fills licType and IsTrusted before Load, which relies on both.
        GetLicenseType(licType, IsTrusted)
        ' The title goes through a local variable so the localization call can hand back a
        ' replaced string, which is then written back to the form.
        Dim InputText As String = Me.Text
        resManager.UpdateFromResourceFile(Me.Controls, InputText)
        Me.Text = InputText
    End Sub

    Private Sub LicenseAuthorization_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Disables the server inputs when the trial is chosen. Choosing the local authorize option
    ''' does not touch them.
    ''' </summary>
    Private Sub RunHyDraw_CheckedChanged(sender As Object, e As EventArgs) Handles RunHyDraw.CheckedChanged
        If RunHyDraw.Checked = True Then
            TextBoxServerIPAddress.Enabled = False
            LabelServerPort.Enabled = False
            TextBoxServerPort.Enabled = False
            BtnApply.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Turns the server inputs back on, undoing RunHyDraw_CheckedChanged.
    ''' </summary>
    Private Sub AuthorizeNewtowkHyDraw_CheckedChanged(sender As Object, e As EventArgs) Handles AuthorizeNewtowkHyDraw.CheckedChanged
        If AuthorizeNewtowkHyDraw.Checked = True Then
            TextBoxServerIPAddress.Enabled = True
            LabelServerPort.Enabled = True
            TextBoxServerPort.Enabled = True
            BtnApply.Enabled = True
        End If
    End Sub

    Private Sub BtnApply_Click(sender As Object, e As EventArgs) Handles BtnApply.Click
        ' Rejects an empty host and an empty or non-numeric port before anything is sent to the
        ' server.
        If TextBoxServerIPAddress.Text = "" Then
            MsgBox(resManager.GetString("EnterServerName"), , Me.Text)
            TextBoxServerIPAddress.Focus()
            Exit Sub
        Else
            Dim port As String = TextBoxServerPort.Text.Trim()
            If port = "" Then
                MsgBox(resManager.GetString("EnterValidPortNumberEG8085"), , Me.Text)
                TextBoxServerPort.Focus()
                Exit Sub
            ElseIf Not IsNumeric(port) Then
                MsgBox(resManager.GetString("EnterValidPortNumberEG8085"), , Me.Text)
                TextBoxServerPort.Focus()
                Exit Sub
            End If
        End If

        ' Points both the utility and the license job at the same server address, in the form
        ' port@host, for example "8085@server1".
        ActivationUtilityInst.CommunicationType = HyDrawCAD2024_LicenseCheck.FlexNet.CommunicationTypes.licenseServer
        FlexNet.Feature.SetAttribute(oLicenseCheck.JobHandle, TextBoxServerPort.Text.Trim() + "@" + TextBoxServerIPAddress.Text.Trim())
        ActivationUtilityInst.ActivationServer = TextBoxServerPort.Text.Trim() + "@" + TextBoxServerIPAddress.Text.Trim()

        Dim msg As String = String.Empty
        Dim ReturnedValue As IntPtr = IntPtr.Zero

        Dim ret As FlexNet.Feature.ReturnValues
        Try
            ' Performing a CheckOut will cause the License Server and/or the Client to hold the license and will not release until CheckIn is called explicitly or CloseJob is called or client itself exited.
            ret = FlexNet.Feature.CheckOut(oLicenseCheck.JobHandle, My.Resources.ProductID, My.Resources.ProductLicenseVersion, 1, ReturnedValue)

        Catch ex As Exception
            ret = FlexNet.Feature.ReturnValues.failed
        End Try

        ' A failed checkout disables borrowing and keeps Apply available for another try.
        If ret <> FlexNet.Feature.ReturnValues.success Then
            BtnBorrow.Enabled = False
            BtnApply.Enabled = True
            DateTimePickerBorrow.Enabled = False
            IsApply = False
            Dim ErrorString As String = FlexNet.Feature.GetErrorString(oLicenseCheck.JobHandle)
            msg = My.Resources.ProductID & "  " + resManager.GetString("LicenseCheckoutFailed")
            ' Prefers the job's own error text, and falls back to the description of the returned
            ' code.
            If ErrorString.Length > 0 Then
                msg += Environment.NewLine + resManager.GetString("Errors") + ErrorString
            Else
                msg += Environment.NewLine + resManager.GetString("Errors") + HyDrawCAD2024_LicenseCheck.FlexNet.CommonLibrary.GetDescriptionForEnum(ret)
            End If
            MsgBox(msg, , Me.Text)
        Else
            ' Success enables borrowing and saves the server settings. IsApply makes a later Close
            ' report OK.
            IsApply = True
            BtnApply.Enabled = False
            BtnBorrow.Enabled = True
            DateTimePickerBorrow.Enabled = True
            oUtility.LockIsStandAlone = False
            oUtility.LockComputerName = TextBoxServerIPAddress.Text.Trim()
            oUtility.LockServerPort = TextBoxServerPort.Text.Trim()

            ' Recording the applied values in the Tags lets SetApplyButton keep Apply disabled
            ' until the host or port text changes.
            TextBoxServerPort.Tag = TextBoxServerPort.Text
            TextBoxServerIPAddress.Tag = TextBoxServerIPAddress.Text
        End If
    End Sub

    Private Sub RadSubmit_CheckedChanged(sender As Object, e As EventArgs) Handles RadSubmit.CheckedChanged
        CheckChange()
    End Sub

    Private Sub RadEnter_CheckedChanged(sender As Object, e As EventArgs) Handles RadEnter.CheckedChanged
        CheckChange()
    End Sub

    ''' <summary>
    ''' Switches between entering a license key and choosing an authorization file. Next is enabled
    ''' by the key's validity in the first case and by a non-empty file path in the second.
    ''' </summary>
    Private Sub CheckChange()
        If RadSubmit.Checked = True Then
            PanelLicenseKey.Enabled = True
            PanelAutorizeFile.Enabled = False
            ' The caption is literal text, not taken from resManager.
            CommandNextSubmitAuthorize.Text = "Next"
            CommandNextSubmitAuthorize.Enabled = isValidLicenseKey()
        Else
            PanelAutorizeFile.Enabled = True
            PanelLicenseKey.Enabled = False
            CommandNextSubmitAuthorize.Text = "Activate"
            If TextLicenseCode.Text.Trim() <> "" Then
                CommandNextSubmitAuthorize.Enabled = True
            Else
                CommandNextSubmitAuthorize.Enabled = False
            End If
        End If
    End Sub

    Private Sub BtnBorrow_Click(sender As Object, e As EventArgs) Handles BtnBorrow.Click
        LicenseBorrow()
    End Sub

    Private Sub LicenseBorrow()
        ' Only a permanent license on the server can be borrowed. A trial stops here with a
        ' message.
        If Not oLicenseCheck.isPermanentNetworkLicense() Then
            MsgBox(resManager.GetString("TrialLicenseIsActivatedOnTheServerYouCannotBorrowATrialLicense"), vbInformation, Me.Text)
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        ' Matches the 30-day MaxDate set on the picker in BtnNextFrameServer_Click.
        Dim maxLeaseDays = 30
        Me.Cursor = Cursors.WaitCursor
        Dim borrowUntil As Date = DateTimePickerBorrow.Value

        ' Dates are compared without their time part. A date before today is refused.
        If borrowUntil >= Now.Date Then
            ' For example, today plus 30 days gives 30 and is allowed, while today plus 31 days
            ' gives 31 and is refused.
            If (borrowUntil - Now.Date).Days <= maxLeaseDays Then
                Dim msg As String = String.Empty
                ' When the server offers a different version than this product's license version,
                ' the user must confirm borrowing that version. Cancel stops without borrowing.
                Dim version As String = oLicenseCheck.GetAvailableVersionForBorrowing()
                If Not version = My.Resources.ProductLicenseVersion Then
                    If MsgBox("HyDraw CAD" + My.Resources.ProductLicenseVersion + " " + resManager.GetString("LicenseIsNotAvailable") + Chr(13) + Chr(10) _
                                        + resManager.GetString("AreYouSureYouWantToBorrowHyDrawCAD") + version + " " + resManager.GetString("LicenseMsg"), vbOKCancel, Me.Text) = vbCancel Then
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    End If
                End If

                ' Borrows until the chosen date for the version found above. Any message from the
                ' utility is returned in msg.
                ActivationUtilityInst.BorrowLicense(borrowUntil.Date, version, msg)
            Else
                MsgBox(resManager.GetString("MaximumBorrowPeriod") + maxLeaseDays.ToString() + " " + resManager.GetString("DaysExceeded"), vbInformation, Me.Text)
            End If
        Else
            MsgBox(resManager.GetString("YouMustSelectAFutureDate"), vbInformation, Me.Text)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub TextBoxServerIPAddress_TextChanged(sender As Object, e As EventArgs) Handles TextBoxServerIPAddress.TextChanged
        CheckValidServer()
    End Sub

    Private Sub TextBoxServerPort_TextChanged(sender As Object, e As EventArgs) Handles TextBoxServerPort.TextChanged
        CheckValidServer()
    End Sub

    ''' <summary>
    ''' Enables the hidden Apply button of the server panel once both fields have text, without ever
    ''' disabling it, then updates BtnApply.
    ''' </summary>
    Private Function CheckValidServer() As Boolean
        Dim port As String = TextBoxServerPort.Text.Trim()
        Dim ipOrHost As String = TextBoxServerIPAddress.Text.Trim()
        If Not (ipOrHost.Trim() = "") And Not (port.Trim() = "") Then
            CommandNextSerialNo.Enabled = True
        End If

        SetApplyButton()
        Return Nothing

    End Function

    Private Sub SetApplyButton()
        ' Apply is enabled whenever the host or port differs from the value recorded in the Tag at
        ' the last successful apply. Before any apply, the Tags are unset, so the comparison is
        ' against Nothing.
        If TextBoxServerIPAddress.Text <> TextBoxServerIPAddress.Tag Then
            BtnApply.Enabled = True
        ElseIf TextBoxServerPort.Text <> TextBoxServerPort.Tag Then
            BtnApply.Enabled = True
        Else
            BtnApply.Enabled = False
        End If
    End Sub

End Class
