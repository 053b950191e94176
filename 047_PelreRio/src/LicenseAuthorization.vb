Option Strict Off
Option Explicit On
Imports VestLocalization
Imports System.IO
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports PelreRio.FlexNet


''' <summary>
''' Runs a Windows Forms wizard that reports the local licence state and lets the user build an
''' activation, repair or transfer request file, or apply an authorization file. The constructor
''' asks ActivationUtilityInst for the licence specification through GetLicenseType, which fills
''' licType and IsTrusted; Load reads those, plus FileMode and mIsLicenseChecked, to pick the first
''' page and its texts. Six docked panels act as pages, and each navigation handler toggles Visible
''' and Enabled so that only the target page shows. Request generation runs CommandSendEmail_Click,
''' then GenerateRequest, then PopulateVendorDictionary and a save dialog; authorization runs
''' CommandFinishEnterAuthCode_Click, then ProcessResponse. SetResourceManager must run before any
''' instance is built, because the constructor already uses the shared resManager.
''' </summary>
Public Class LicenseAuthorization
    Inherits System.Windows.Forms.Form

    Const MaxLocSels As Short = 10
    Public DaysLeft As Short
    Public ErrorMessage As String
    Dim LockSelTextChanging As Boolean
    Public IsRunHyDraw As Boolean
    ''' <summary>
    ''' Chooses which request GenerateRequest builds and which pages Next and Back lead to. It is
    ''' set from the constructor argument, and Load switches it to Repair for a broken permanent
    ''' licence.
    ''' </summary>
    Private FileMode As ActivityModes = ActivityModes.Activation
    ''' <summary>
    ''' Filled by GetLicenseType in the constructor together with IsTrusted, and read by Load and
    ''' HasValidPermanentLicense.
    ''' </summary>
    Private licType As LicenseType = LicenseType.None
    Private IsTrusted As LicenseStatus = LicenseStatus.Valid
    ''' <summary>
    ''' When True, Load skips the status page and opens at the request/authorization choice with
    ''' Back hidden.
    ''' </summary>
    Private mIsLicenseChecked As Boolean = False
    ''' <summary>
    ''' Created in the constructor and disposed in FormClosed; every licensing call on this form
    ''' goes through this one instance.
    ''' </summary>
    Dim ActivationUtilityInst As ActivationUtility
    ''' <summary>
    ''' Shared across all instances, so one SetResourceManager call serves every form; the
    ''' constructor already uses it, so it must be set first.
    ''' </summary>
    Private Shared resManager As ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub
    ''' <summary>
    ''' True only when GetLicenseType found a publisher-activated licence that is fully trusted;
    ''' Load closes the form with OK in the same case.
    ''' </summary>
    Friend ReadOnly Property HasValidPermanentLicense() As Boolean
        Get
            If licType = LicenseType.Permanent And IsTrusted = LicenseStatus.Valid Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Private Sub LicenseAuthorization_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' The instance always exists here because the constructor creates it before the form can
        ' be shown.
        ActivationUtilityInst.Dispose()
    End Sub

    Private Sub LicenseAuthorization_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Status messages from the licensing layer go to MLicenseCheck.MStatusCallback for as long
        ' as this form is open.
        ActivationUtilityInst.SetStatusCallback(AddressOf MLicenseCheck.MStatusCallback)
        ' All pages are docked to fill their parent, so the designer positions are ignored at run
        ' time and the pages overlap; only Visible decides which one the user sees.
        FrameAuthorize.Dock = DockStyle.Fill
        FrameSubmitAuthorize.Dock = DockStyle.Fill
        FrameSerialNo.Dock = DockStyle.Fill
        FrameEnterAuthCode.Dock = DockStyle.Fill
        FrameSendMail.Dock = DockStyle.Fill
        FrameFinish.Dock = DockStyle.Fill

        ' Normal entry: show the status page with texts chosen by licence type and state. A
        ' permanent licence in Expired state, or licType None, falls through with the designer
        ' texts unchanged.
        If Not mIsLicenseChecked Then
            Select Case licType
                Case LicenseType.Permanent
                    LblLicenseType.Text = LblLicenseType.Text + " " + resManager.GetString("PermanentMsg")
                    RunHyDraw.Enabled = False
                    If IsTrusted = LicenseStatus.Valid Then

                        ' A valid permanent licence needs no wizard: the form closes with OK
                        ' during Load, before it is ever shown.
                        Me.DialogResult = System.Windows.Forms.DialogResult.OK
                        Me.Close()
                    ElseIf IsTrusted = LicenseStatus.Broken Then
                        LabelDaysLeft.Text = resManager.GetString("YourLicenseIsBroken")
                        AuthorizeHyDraw.Text = resManager.GetString("ReauthorizeLanneTo")
                        ' Broken permanent licence: the later steps must build a repair request
                        ' instead of an activation request.
                        FileMode = ActivityModes.Repair

                    End If
                Case LicenseType.Trial
                    LblLicenseType.Text = LblLicenseType.Text + " " + resManager.GetString("TrialMsg")
                    ' Trial licences always take the activation path, overriding whatever mode the
                    ' constructor received.
                    FileMode = ActivityModes.Activation
                    If IsTrusted = LicenseStatus.Expired Then
                        RunHyDraw.Enabled = False
                        LabelDaysLeft.Text = resManager.GetString("YourTrialPeriodHasExpired")

                    ElseIf IsTrusted = LicenseStatus.Broken Then
                        RunHyDraw.Enabled = False
                        LabelDaysLeft.Text = resManager.GetString("YourTrialLicenseIsBroken")
                        AuthorizeHyDraw.Text = resManager.GetString("AuthorizeLanneTo")
                    ElseIf IsTrusted = LicenseStatus.Valid Then

                        ' Only a valid trial leaves RunHyDraw enabled, so only then can the user
                        ' choose to run the product instead of authorizing it.
                        LabelDaysLeft.Text = resManager.GetString("YourLicenseWillExpireOn") & ": " & ActivationUtilityInst.Expiration
                    End If

            End Select
            FrameAuthorize.Visible = True
            FrameSubmitAuthorize.Visible = False
            FrameSerialNo.Visible = False
            FrameEnterAuthCode.Visible = False
            FrameSendMail.Visible = False
            FrameFinish.Visible = False
            CommandBackSubmitAuthorize.Visible = True
        Else
            ' Called with the licence already checked: start at the choice page and hide Back,
            ' since there is no status page to return to.
            FrameAuthorize.Visible = False
            FrameSubmitAuthorize.Visible = True
            FrameSerialNo.Visible = False
            FrameEnterAuthCode.Visible = False
            FrameSendMail.Visible = False
            FrameFinish.Visible = False
            CommandBackSubmitAuthorize.Visible = False
            ' In transfer mode only the submit option is relabelled; the rest of the page is
            ' shared with activation.
            If FileMode = ActivityModes.RReturn Then
                RadSubmit.Text = resManager.GetString("GenerateTransferRequest")
            End If

        End If


    End Sub

    ''' <summary>
    ''' Classifies the current licence from the product licence specification and reports it through
    ''' the two ByRef arguments. A trial is Broken when not fully trusted, Expired when past its
    ''' date, and Valid otherwise. Publisher activation is Permanent, and Broken unless fully
    ''' trusted. Any other fulfilment type is None and Broken. Without a specification it tries a
    ''' local trial activation, and any unexpected exception yields Broken.
    ''' </summary>
    Private Sub GetLicenseType(ByRef mLicenseType As LicenseType, ByRef status As LicenseStatus)
        Dim licTrustFlags As TrustFlags
        Dim fulfillmentType As FulfillmentTypes
        Dim licSpec As ProductLicenseSpecification
        mLicenseType = LicenseType.None
        status = LicenseStatus.Valid
        Try

            licSpec = ActivationUtilityInst.GetProductLicenseSpecification(False)
            If licSpec IsNot Nothing Then
                licTrustFlags = licSpec.GetTrustFlags()
                fulfillmentType = licSpec.GetFulfillmentType()
                ' Every trial branch exits, so the checks below only see fulfilment types other
                ' than trial.
                If fulfillmentType = FulfillmentTypes.trial Then
                    mLicenseType = LicenseType.Trial
                    If licTrustFlags <> TrustFlags.fullyTrusted Then
                        status = LicenseStatus.Broken
                        Exit Sub
                    Else
                        If licSpec.IsProductLicenseExpired Then
                            status = LicenseStatus.Expired
                            Exit Sub
                        Else
                            Exit Sub
                        End If
                    End If

                End If
                If fulfillmentType = FulfillmentTypes.publisherActivation Then
                    mLicenseType = LicenseType.Permanent
                    If licTrustFlags <> TrustFlags.fullyTrusted Then
                        status = LicenseStatus.Broken
                        Exit Sub
                    End If

                Else
                    mLicenseType = LicenseType.None
                    status = LicenseStatus.Broken
                    Exit Sub
                End If

            Else
                ' No licence yet: local activation starts a trial, and an
                ' ActivateTrialLicException from the licensing layer is reported as an expired
                ' trial.
                Try

                    ActivationUtilityInst.LocalActivate()
                    mLicenseType = LicenseType.Trial
                    status = LicenseStatus.Valid
                Catch ex As FlextNet.ActivateTrialLicException
                    mLicenseType = LicenseType.Trial
                    status = LicenseStatus.Expired
                End Try

            End If
        Catch ex As Exception
            ' mLicenseType keeps whatever was set before the failure, so an exception after
            ' classification can report Trial or Permanent together with Broken.
            status = LicenseStatus.Broken
        End Try

    End Sub

    Private Sub BtnNextFrameServer_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnNextFrameServer.Click
        ' Choosing to run the product ends the dialog with OK, because setting DialogResult on a
        ' modal form closes it.
        If RunHyDraw.Checked Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Exit Sub
        End If
        FrameAuthorize.Visible = False
        FrameAuthorize.Enabled = False
        FrameSubmitAuthorize.Visible = True
        FrameSubmitAuthorize.Enabled = True
        FrameSendMail.Visible = False
        FrameSendMail.Enabled = False
        FrameEnterAuthCode.Visible = False
        FrameEnterAuthCode.Enabled = False
        FrameFinish.Visible = False
        FrameFinish.Enabled = False
        CommandNextSubmitAuthorize.Focus()

    End Sub

    Private Sub BtnCloseServer_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCloseServer.Click

        Me.Close()

    End Sub

    Private Sub CommandNextSubmitAuthorize_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandNextSubmitAuthorize.Click
        If RadSubmit.Checked Then
            ' Repair and transfer skip the licence-key page: contact details and key are prefilled
            ' from stored vendor data, and the user goes straight to the contact page.
            If FileMode <> ActivityModes.Activation Then
                Dim ValidOnly As Boolean = True
                If FileMode = ActivityModes.Repair Then
                    ValidOnly = False
                End If
                Dim dict As New Dictionary(Of String, String)
                ActivationUtilityInst.GetVendorDictionary(dict, ValidOnly)
                Me.PopulateUserDetails(dict, ValidOnly)
                CommandNextSerialNo.Enabled = False
                FrameSubmitAuthorize.Visible = False
                FrameSubmitAuthorize.Enabled = False
                FrameSerialNo.Visible = False
                FrameSerialNo.Enabled = False
                FrameSendMail.Visible = True
                FrameSendMail.Enabled = True
                FrameEnterAuthCode.Visible = False
                FrameEnterAuthCode.Enabled = False
                FrameFinish.Visible = False
                FrameFinish.Enabled = False

                TextSerialNo1.Focus()

            Else
                CommandNextSerialNo.Enabled = False
                FrameSubmitAuthorize.Visible = False
                FrameSubmitAuthorize.Enabled = False
                FrameSerialNo.Visible = True
                FrameSerialNo.Enabled = True
                FrameSendMail.Visible = False
                FrameSendMail.Enabled = False
                FrameEnterAuthCode.Visible = False
                FrameEnterAuthCode.Enabled = False
                FrameFinish.Visible = False
                FrameFinish.Enabled = False

                TextSerialNo1.Focus()
            End If
            ' A key that is already present, whether typed earlier or prefilled, re-enables Next
            ' here, because the TextChanged handlers do not fire again.
            If TextSerialNo3.Text <> "" Then
                CommandNextSerialNo.Enabled = isValidLicenseKey()
            End If
        ElseIf RadEnter.Checked Then
            FrameSubmitAuthorize.Visible = False
            FrameSubmitAuthorize.Enabled = False
            FrameSerialNo.Visible = False
            FrameSerialNo.Enabled = False
            FrameSendMail.Visible = False
            FrameSendMail.Enabled = False
            FrameEnterAuthCode.Visible = True
            FrameEnterAuthCode.Enabled = True
            FrameFinish.Visible = False
            FrameFinish.Enabled = False
            CommandBackEnterAuthCode.Focus()
            FrameEnterAuthCode.Show()
        End If

    End Sub
    ''' <summary>
    ''' Copies vendor data into the contact and key boxes. A missing dictionary key or a licence key
    ''' with fewer than three '-' parts throws, and the empty catch swallows it. Boxes filled before
    ''' the failure keep their new values and the rest keep their old ones.
    ''' </summary>
    Private Sub PopulateUserDetails(ByVal oVendorDict As Dictionary(Of String, String), ByVal ValidOnly As Boolean)
        Try
            TextCompanyName.Text = oVendorDict(My.Resources.Key_CompanyName)
            TextName.Text = oVendorDict(My.Resources.Key_UserName)
            TextAddressLine1.Text = oVendorDict(My.Resources.Key_AddressLine1)
            TextAddressLine2.Text = oVendorDict(My.Resources.Key_AddressLine2)
            TextCountry.Text = oVendorDict(My.Resources.Key_Country)
            TextPhoneNumber.Text = oVendorDict(My.Resources.Key_PhoneNumber)
            TextEmailAddress.Text = oVendorDict(My.Resources.Key_EmailAddress)
            Dim KeyString As String = oVendorDict(My.Resources.VendorKey)
            If Not KeyString Is Nothing And Not KeyString = String.Empty Then
                ' Reverses the join in PopulateVendorDictionary: '12345-ABC1D-AB12C' fills the
                ' boxes with '12345', 'ABC1D' and 'AB12C'. Each assignment raises that box's
                ' TextChanged validation.
                Dim licToken As String() = KeyString.Split("-"c)
                TextSerialNo1.Text = licToken(0)
                TextSerialNo2.Text = licToken(1)
                TextSerialNo3.Text = licToken(2)
            End If

        Catch ex As Exception
        End Try

    End Sub

    Private Sub CommandCloseSubmitAuthorize_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandCloseSubmitAuthorize.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' Back from the key page returns to the choice page.
    ''' </summary>
    Private Sub CommandBackSerialNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandBackSerialNo.Click
        FrameSubmitAuthorize.Visible = True
        FrameSubmitAuthorize.Enabled = True
        FrameSerialNo.Visible = False
        FrameSendMail.Enabled = False
        FrameSendMail.Visible = False
        FrameSendMail.Enabled = False
        FrameEnterAuthCode.Visible = False
        FrameEnterAuthCode.Enabled = False
        FrameFinish.Visible = False
        FrameFinish.Enabled = False
        CommandNextSubmitAuthorize.Focus()
    End Sub

    ''' <summary>
    ''' Key accepted: move on to the contact page. The key stays in its boxes and is read later by
    ''' PopulateVendorDictionary.
    ''' </summary>
    Private Sub CommandNextSerialNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandNextSerialNo.Click
        FrameSubmitAuthorize.Visible = False
        FrameSubmitAuthorize.Enabled = False

        FrameSendMail.Visible = True
        FrameSendMail.Enabled = True
        FrameSerialNo.Visible = False
        FrameSerialNo.Enabled = False
        FrameEnterAuthCode.Visible = False
        FrameEnterAuthCode.Enabled = False
        FrameFinish.Visible = False
        FrameFinish.Enabled = False
        CommandNextSubmitAuthorize.Focus()

    End Sub

    Private Sub CommandCloseSerialNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandCloseSerialNo.Click

        Me.Close()

    End Sub

    Private Sub CommandFinishEnterAuthCode_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandFinishEnterAuthCode.Click

        Dim LicenseFileName As String
        ' The path comes from typing or from CommandBrowse_Click. Only an empty path is caught
        ' here; an unreadable file surfaces as the error text from ProcessResponse.
        LicenseFileName = Trim(TextLicenseCode.Text)
        If LicenseFileName = "" Then
            MsgBox(resManager.GetString("InvalidFile"), , Me.Text)
            Exit Sub
        End If
        Dim ret As Boolean
        Dim strmsg As String = String.Empty
        ret = Me.ProcessResponse(LicenseFileName, strmsg)

        LblSupport.Visible = False
        LblVESTINCReplay.Visible = False
        ' Both outcomes end on the finish page; only the label differs, and an error message is
        ' shown inside braces.
        If ret = True Then
            If FileMode = ActivityModes.RReturn Then
                LblLable.Text = ControlChars.CrLf + ControlChars.CrLf + ControlChars.CrLf + resManager.GetString("LicenseTransferCompletedSuccessfully")
            Else
                LblLable.Text = ControlChars.CrLf + ControlChars.CrLf + ControlChars.CrLf + resManager.GetString("YourHydrawInstallationHasBeenAuthorizedSuccessfully")
            End If
        Else
            LblLable.Text = resManager.GetString("FollowingErrorOccurredWhileProcessingTheAuthorizationFile") + ControlChars.CrLf + "{" & strmsg & "}"
        End If

        FrameSubmitAuthorize.Visible = False
        FrameSubmitAuthorize.Enabled = False
        FrameSerialNo.Visible = False
        FrameSerialNo.Enabled = False
        FrameSendMail.Visible = False
        FrameSendMail.Enabled = False
        FrameEnterAuthCode.Visible = False
        FrameEnterAuthCode.Enabled = False
        FrameFinish.Visible = True
        FrameFinish.Enabled = True

    End Sub

    Private Sub CommandBackEnterAuthCode_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandBackEnterAuthCode.Click
        FrameSubmitAuthorize.Visible = True
        FrameSubmitAuthorize.Enabled = True
        FrameSerialNo.Visible = False
        FrameSerialNo.Enabled = False
        FrameSendMail.Visible = False
        FrameSendMail.Enabled = False
        FrameEnterAuthCode.Visible = False
        FrameEnterAuthCode.Enabled = False
        FrameFinish.Visible = False
        FrameFinish.Enabled = False
        CommandNextSubmitAuthorize.Focus()

    End Sub

    Private Sub CommandCloseEnterAuthCode_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandCloseEnterAuthCode.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' Back must mirror the forward route: activation came through the key page, while repair and
    ''' transfer came straight from the choice page.
    ''' </summary>
    Private Sub CommandBackSendMail_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandBackSendMail.Click
        If FileMode = ActivityModes.Activation Then
            FrameSerialNo.Visible = True
            FrameSerialNo.Enabled = True
        Else
            FrameSubmitAuthorize.Visible = True
            FrameSubmitAuthorize.Enabled = True
        End If
        FrameSendMail.Visible = False
        FrameSendMail.Enabled = False
        FrameEnterAuthCode.Visible = False
        FrameEnterAuthCode.Enabled = False
        FrameFinish.Visible = False
        FrameFinish.Enabled = False

    End Sub

    ''' <summary>
    ''' Validates the contact page, confirms a transfer, then builds and saves the request and shows
    ''' the finish page.
    ''' </summary>
    Private Sub CommandSendEmail_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandSendEmail.Click
        Dim mailTo As String = String.Empty
        ' Name, company, country, phone and email are required, while the address lines may be
        ' empty. Each failure focuses the offending box and stops.
        If Trim(TextName.Text) = "" Then
            MsgBox(resManager.GetString("EnterName"), , Me.Text)
            TextName.Focus()
            Exit Sub
        End If
        If Trim(TextCompanyName.Text) = "" Then
            MsgBox(resManager.GetString("EnterCompanyName"), , Me.Text)
            TextCompanyName.Focus()
            Exit Sub
        End If
        If Trim(TextCountry.Text) = "" Then
            MsgBox(resManager.GetString("EnterCountry"), , Me.Text)
            TextCountry.Focus()
            Exit Sub
        End If
        If Trim(TextPhoneNumber.Text) = "" Then
            MsgBox(resManager.GetString("EnterPhoneNumber"), , Me.Text)
            TextPhoneNumber.Focus()
            Exit Sub
        End If
        If Trim(TextEmailAddress.Text) = "" Then
            MsgBox(resManager.GetString("EnterEmailAddress"), , Me.Text)
            TextEmailAddress.Focus()
            Exit Sub
        Else
            ' The check is loose: the trimmed address only needs an '@' and a '.' somewhere, so
            ' 'a.b@c' passes and 'ab@c' is refused.
            If InStr(Trim(TextEmailAddress.Text), "@") > 0 And InStr(Trim(TextEmailAddress.Text), ".") > 0 Then

            Else
                MsgBox(resManager.GetString("EnterCorrectEmailAddress"), , Me.Text)
                TextEmailAddress.Focus()
                Exit Sub
            End If

        End If
        If FileMode = ActivityModes.RReturn Then
            ' A transfer disables the local licence, so it goes ahead only after the user answers
            ' Yes.
            If MsgBox(resManager.GetString("YourLicenseWillBeDisabledWhenYouGenerateTransferRequest") & Environment.NewLine & resManager.GetString("AreYouSureYouWantToTransferTheLicense"), _
                      MsgBoxStyle.YesNo + MsgBoxStyle.Critical, Me.Text) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If
        ' These buttons are not re-enabled anywhere in this form; after this step the user leaves
        ' through the finish page.
        Me.CommandBackSendMail.Enabled = False
        Me.CommandSendEmail.Enabled = False
        Me.CommandCloseSendMail.Enabled = False

        Dim str As String = String.Empty
        Dim retstr As String = GenerateRequest(str)

        ' GenerateRequest returns the saved path, or an empty string when generation threw or the
        ' save dialog was cancelled; both empty cases show the same error.
        If retstr <> "" Then

            If FileMode = ActivityModes.RReturn Then
                Me.LblLable.Text = resManager.GetString("TheTransferRequestHasBeenCreatedAndSavedInTheFile") & retstr
            Else
                Me.LblLable.Text = resManager.GetString("TheActivationRequestHasBeenCreatedAndSavedInTheFile") & retstr & "'"
            End If
            LblLable.Visible = True
        Else
            LblLable.Text = String.Empty
            LblSupport.Text = resManager.GetString("ErrorOccurredWhileGeneratingTheRequest")
            LblVESTINCReplay.Visible = False
            LblSupport.Visible = False
            LblSupport.Visible = True

        End If
        FrameSubmitAuthorize.Visible = False
        FrameSubmitAuthorize.Enabled = False
        FrameSendMail.Visible = False
        FrameSendMail.Enabled = False
        FrameEnterAuthCode.Visible = False
        FrameEnterAuthCode.Enabled = False
        FrameFinish.Visible = True
        FrameFinish.Enabled = True

    End Sub


    ''' <summary>
    ''' Reads the whole authorization file and hands its text to
    ''' ActivationUtilityInst.ProcessResponse, which fills strmsg on failure. On success the trial
    ''' and older fulfilment records are deleted. File or processing exceptions become False, with
    ''' the exception message in strmsg.
    ''' </summary>
    Private Function ProcessResponse(ByVal LicenseCodeFileName As String, ByRef strmsg As String) As Boolean
        Cursor.Current = Cursors.WaitCursor
        If LicenseCodeFileName <> "" Then
            Try
                Dim objReader As New System.IO.StreamReader(LicenseCodeFileName) ' Open the text file
                Dim slicRespnse As String
                slicRespnse = objReader.ReadToEnd() ' Read the entire file.
                objReader.Close()
                objReader = Nothing
                Dim retVal As Boolean = ActivationUtilityInst.ProcessResponse(slicRespnse, strmsg)
                If retVal Then
                    ActivationUtilityInst.DeleteTrialAndOldVersionFulfilmentRecords()
                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception
                strmsg = ex.Message
                Return False
            End Try
        End If
        Cursor.Current = Cursors.Default

        Return True
    End Function
    Private Sub CommandCloseSendMail_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandCloseSendMail.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Overrides the designer's Cancel result, so the caller receives OK after the finish page
    ''' whatever the outcome was.
    ''' </summary>
    Private Sub CommandClosePayNow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandClosePayNow.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    ''' <summary>
    ''' Builds the request XML for the current FileMode from the contact page, lets the user choose
    ''' where to save it and returns the chosen path. An empty string means the dialog was cancelled
    ''' or something threw; on an exception, str also carries a failure message.
    ''' </summary>
    Private Function GenerateRequest(ByRef str As String) As String
        Cursor.Current = Cursors.WaitCursor
        Dim strSelPt As String = String.Empty
        Dim retstr As String = String.Empty
        Dim VendorDict As New Dictionary(Of String, String)
        Try
            Me.PopulateVendorDictionary(VendorDict)
            Select Case FileMode
                Case ActivityModes.Activation
                    strSelPt = ActivationUtilityInst.GenerateActivationRequest(VendorDict)

                Case ActivityModes.Repair
                    strSelPt = ActivationUtilityInst.GenerateRepairRequest(VendorDict)
                ' The fulfilment record is deleted as soon as the return request text exists,
                ' before and independently of the save dialog below.
                Case ActivityModes.RReturn
                    strSelPt = ActivationUtilityInst.GenerateReturnRequest(VendorDict)
                    ActivationUtilityInst.DeleteFulfilmentRecord()
            End Select

            If strSelPt IsNot String.Empty Then
                If FileMode = ActivityModes.RReturn Then
                    SaveFileDialog1.Title = resManager.GetString("SaveTransferRequest")
                    SaveFileDialog1.FileName = "NorthwindTransferRequest.xml"
                Else
                    SaveFileDialog1.Title = resManager.GetString("SaveActivationRequest")
                    SaveFileDialog1.FileName = "NorthwindActivationRequest.xml"
                End If

                SaveFileDialog1.Filter = "Xml Documents (*.xml)|*.xml"
                ' Only an OK from the dialog writes the file and sets the returned path.
                If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    retstr = SaveFileDialog1.FileName
                    System.IO.File.WriteAllText(SaveFileDialog1.FileName, strSelPt)

                End If
            End If


        Catch ex As Exception
            str = resManager.GetString("RequestGenerationFailed")
        End Try
        Cursor.Current = Cursors.Default
        Return retstr
    End Function
    Private Sub CommandBackSubmitAuthorize_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandBackSubmitAuthorize.Click
        FrameAuthorize.Visible = True
        FrameAuthorize.Enabled = True
        FrameSubmitAuthorize.Visible = False
        FrameSubmitAuthorize.Enabled = False
        FrameSendMail.Visible = False
        FrameSendMail.Enabled = False
        FrameEnterAuthCode.Visible = False
        FrameEnterAuthCode.Enabled = False
        FrameFinish.Visible = False
        FrameFinish.Enabled = False
        BtnNextFrameServer.Focus()


    End Sub

    ''' <summary>
    ''' The dialog result is not checked: on cancel, FileName keeps the preset default name, and
    ''' that name lands in the text box.
    ''' </summary>
    Private Sub CommandBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandBrowse.Click
        CommonDialog1Open.Title = resManager.GetString("SelectFile")
        CommonDialog1Open.Filter = "Xml Documents (*.xml)|*.xml"
        CommonDialog1Open.FileName = "HyDrawAuthorization.xml"
        CommonDialog1Open.ShowDialog()
        TextLicenseCode.Text = Trim(CommonDialog1Open.FileName)


    End Sub
    ''' <summary>
    ''' Each key box revalidates on every keystroke. Once this part is complete, focus jumps to the
    ''' next box. Next is enabled only when all three parts pass, and focusing a disabled button has
    ''' no effect, so focus lands on Next only for a complete key.
    ''' </summary>
    Private Sub TextSerialNo1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextSerialNo1.TextChanged
        If ValidateProductID() Then
            TextSerialNo2.Focus()
            CommandNextSerialNo.Enabled = isValidLicenseKey()
            CommandNextSerialNo.Focus()
        Else
            CommandNextSerialNo.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Builds the dictionary sent with every request. Because the parameter is ByRef, the caller's
    ''' dictionary is replaced by a new one rather than filled. Values are trimmed, and the key is
    ''' rebuilt from the three boxes joined with '-', for example '12345-ABC1D-AB12C'.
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
        Dim licKey As String = TextSerialNo1.Text.Trim & "-" & TextSerialNo2.Text.Trim & "-" & TextSerialNo3.Text.Trim

        oVendorDict.Add(My.Resources.VendorKey, licKey)
    End Sub

    ''' <summary>
    ''' Same pattern as the first box: a complete second part moves focus to the third box and
    ''' rechecks the whole key.
    ''' </summary>
    Private Sub TextSerialNo2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextSerialNo2.TextChanged
        If ValidateRandomStringPartOne() Then
            TextSerialNo3.Focus()
            CommandNextSerialNo.Enabled = isValidLicenseKey()
            CommandNextSerialNo.Focus()
        Else
            CommandNextSerialNo.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The last part has no next box, so only Next is re-enabled and focused.
    ''' </summary>
    Private Sub TextSerialNo3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextSerialNo3.TextChanged
        If ValidateRandomStringPartTwo() Then
            CommandNextSerialNo.Enabled = isValidLicenseKey()
            CommandNextSerialNo.Focus()


        Else
            CommandNextSerialNo.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' True only when all three parts pass. It re-runs the validators in order and stops at the
    ''' first failure, so it also refreshes the colours of the boxes it reaches.
    ''' </summary>
    Private Function isValidLicenseKey() As Boolean
        If ValidateProductID() Then
            If TextSerialNo1.Text.Trim <> "" And TextSerialNo1.Text.Length < 5 Then
                Me.TextSerialNo1.ForeColor = SystemColors.WindowText
                Return False
            End If
            If ValidateRandomStringPartOne() Then

                If ValidateRandomStringPartTwo() Then
                    Return True

                Else
                    Return False
                End If

            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' The first part must be numeric and five characters long; MaxLength is 5, so exactly five.
    ''' Red marks a definite error, while an empty or short entry counts as still being typed and
    ''' keeps the normal colour. For example, '12A45' turns red, and '1234' stays normal and returns
    ''' False.
    ''' </summary>
    Private Function ValidateProductID() As Boolean
        If TextSerialNo1.Text.Trim <> "" Then
            If Not IsNumeric(Me.TextSerialNo1.Text.Trim) Then
                Me.TextSerialNo1.ForeColor = Color.Red
                Return False
            End If

            If TextSerialNo1.Text.Length < 5 Then
                Me.TextSerialNo1.ForeColor = SystemColors.WindowText
                Return False
            End If
            ' One specific value is refused and marked red, like a non-numeric entry.
            If CDbl(TextSerialNo1.Text) = 22823 Then
                Me.TextSerialNo1.ForeColor = Color.Red
                Return False
            End If


        Else
            Me.TextSerialNo1.ForeColor = SystemColors.WindowText
            Return False

        End If
        Me.TextSerialNo1.ForeColor = SystemColors.WindowText
        Return True

    End Function
    ''' <summary>
    ''' The second part needs five characters, exactly one of them a digit: 'ABC1D' passes, while
    ''' 'AB12C' and 'ABCDE' turn red. Length is measured before trimming, so spaces count toward the
    ''' five.
    ''' </summary>
    Private Function ValidateRandomStringPartOne() As Boolean
        If TextSerialNo2.Text.Trim <> "" Then
            If TextSerialNo2.Text.Length < 5 Then
                Me.TextSerialNo2.ForeColor = SystemColors.WindowText
                Return False
            End If

            If Not CheckforInteger(1, TextSerialNo2.Text) Then
                Me.TextSerialNo2.ForeColor = Color.Red
                Return False
            End If

        Else
            Me.TextSerialNo2.ForeColor = SystemColors.WindowText
            Return False

        End If
        Me.TextSerialNo2.ForeColor = SystemColors.WindowText
        Return True

    End Function
    ''' <summary>
    ''' The third part needs exactly two digits among five characters: 'AB12C' passes and 'ABC1D'
    ''' turns red.
    ''' </summary>
    Private Function ValidateRandomStringPartTwo() As Boolean
        If TextSerialNo3.Text.Trim <> "" Then
            If TextSerialNo3.Text.Length < 5 Then
                Me.TextSerialNo3.ForeColor = SystemColors.WindowText
                Return False
            End If
            If Not CheckforInteger(2, TextSerialNo3.Text) Then
                Me.TextSerialNo3.ForeColor = Color.Red
                Return False
            End If
        Else
            Me.TextSerialNo3.ForeColor = SystemColors.WindowText
            Return False
        End If
        Me.TextSerialNo3.ForeColor = SystemColors.WindowText
        Return True

    End Function

    ''' <summary>
    ''' Counts the characters IsNumeric accepts one at a time and requires an exact match, not a
    ''' minimum. For 'A1B2C' the count is 2, so it passes with NoOfInt 2 and fails with 1. An empty
    ''' word counts 0.
    ''' </summary>
    Private Function CheckforInteger(ByVal NoOfInt As Integer, ByVal word As String) As Boolean
        Dim index As Integer
        Dim IntegerCount As Integer = 0
        For index = 0 To word.Length - 1
            If IsNumeric(word.Substring(index, 1)) Then
                IntegerCount = IntegerCount + 1
            End If
        Next

        If IntegerCount = NoOfInt Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Order matters: the mode and checked flag are stored first, then the licence is classified,
    ''' and the shared resManager must already be set because it relocalizes the controls at the
    ''' end.
    ''' </summary>
    Public Sub New(ByVal activity As ActivityModes, ByVal IsLicenseChecked As Boolean)
        InitializeComponent()
        FileMode = activity
        mIsLicenseChecked = IsLicenseChecked
        Dim gr As Graphics = Me.CreateGraphics
        ' At 120 DPI the form is sized 640 by 395, otherwise 520 by 330; either size replaces the
        ' designer's client size.
        If gr.DpiX = 120.0F Then
            Me.Width = 640
            Me.Height = 395
        Else
            Me.Width = 520
            Me.Height = 330
        End If


        Application.EnableVisualStyles()


        ActivationUtilityInst = New ActivationUtility
        ' Must follow the creation of ActivationUtilityInst, which it queries.
        GetLicenseType(licType, IsTrusted)
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub


    Private Sub LicenseAuthorization_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        LanneTo_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub FrameEnterAuthCode_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles FrameEnterAuthCode.Paint

    End Sub
End Class
