Imports System.Windows.Forms
Imports HyDrawCAD2024_LicenseCheck.FlexNet
Imports VestLocalization
''' <summary>
''' Windows Forms dialog that edits licence settings. The Load handler reads the current lock
''' settings and builds one ActivationUtility. The radio buttons switch between a standalone layout,
''' with the activation button and the License Details tab, and a network layout, with the server
''' fields and the License Borrowing tab. Borrow, Return, Apply and OK all work through that utility
''' instance and the shared MLicenseCheck.oUtility settings.
''' </summary>
Public Class FLicenseSettings
    Private oLicenseCheck As New CLicenseCheck
    Private oError As String = String.Empty
    ''' <summary>
    ''' Identifier of the current borrowed licence, filled by GetBorrowedProduct; Return does
    ''' nothing while it is empty.
    ''' </summary>
    Private BorrowedFULID As String = String.Empty
    ''' <summary>
    ''' Seats in use and seats in total, as left by the last FetchLicenseInfo call; they stay 0
    ''' until a network fetch succeeds, so the Borrow checks that compare them see no free seat in
    ''' standalone mode.
    ''' </summary>
    Private LicenseUsed As Integer = 0
    Private TotalLicense As Integer = 0
    ''' <summary>
    ''' Chosen by CheckedActivation and read by BtnActivate_Click to decide which
    ''' LicenseAuthorization mode to open.
    ''' </summary>
    Private SelectedActivity As MLicenseCheck.ActivityModes = MLicenseCheck.ActivityModes.Activation
    ''' <summary>
    ''' Raw per-version data from FetchLicenseInfo: segments separated by "~", each with at least
    ''' three "|" fields, the first being a version string; parsed by GetVersionCount and
    ''' GetAvailableVersionForBorrowing.
    ''' </summary>
    Private LicenseVersionsDetails As String = String.Empty
    ''' <summary>
    ''' Created once in Load; every later handler assumes it exists, so none of them may run before
    ''' Load.
    ''' </summary>
    Private ActivationUtilityInst As FlexNet.ActivationUtility

    ''' <summary>
    ''' Upper limit in days for a borrow, checked in BtnBorrow_Click and
    ''' DateTimePickerBorrow_ValueChanged; Load sets the picker's MaxDate to the same 30 days.
    ''' </summary>
    Private Const MaxBorrowPeriod As Integer = 30

    ''' <summary>
    ''' Shared by every instance of this dialog and handed to LicenseAuthorization before each
    ''' activation dialog opens, so both forms read strings from the same resource manager.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager = New VestLocalization.ResManager()

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Visual styles are enabled after the controls are created, and the localisation below
        ' runs last so it sees the final control tree and title.
        System.Windows.Forms.Application.EnableVisualStyles()

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub

    Private Sub FLicenseSettings_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Persists application settings whenever the dialog closes, whether through OK, Cancel or
        ' the title bar.
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Sizes the form, starts the licence job, loads the saved server settings into the fields,
    ''' then sets the activation button and the Apply button state.
    ''' </summary>
    Private Sub FormLicenseSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim graphicsType As Graphics
        Dim LicenseType As Boolean
        graphicsType = Me.CreateGraphics()
        ' Fixed window sizes: the larger one is used only at exactly 120 DPI, and any other DPI
        ' gets the 96 DPI design size.
        If graphicsType.DpiX = 120.0 Then
            Me.Width = 775
            Me.Height = 565
        Else
            Me.Width = 625
            Me.Height = 460
        End If

        ' This must be set before ClassInitialize runs, because ClassInitialize is called right
        ' after it on the same object.
        Me.oLicenseCheck.UseSharedJob = False
        oLicenseCheck.ClassInitialize()
        ActivationUtilityInst = New FlexNet.ActivationUtility

        LicenseType = Not (MLicenseCheck.oUtility.LockIsStandAlone)
        If LicenseType = True Then
            Me.TextBoxServerIPAddress.Text = MLicenseCheck.oUtility.LockComputerName.Trim
            Me.TextBoxServerIPAddress.Tag = Me.TextBoxServerIPAddress.Text
            ' A stored port of "0" is shown as an empty field, so the OK and Apply validation
            ' forces the user to enter a real port.
            If MLicenseCheck.oUtility.LockServerPort.Trim() <> "0" Then
                Me.TextBoxServerPort.Text = MLicenseCheck.oUtility.LockServerPort.Trim
            Else
                Me.TextBoxServerPort.Text = String.Empty
            End If
            ' Tag keeps the last applied value; SetApplyButton enables Apply only while the text
            ' differs from it.
            Me.TextBoxServerPort.Tag = Me.TextBoxServerPort.Text
            ' The server address is built as port@host, e.g. port 27000 and host srv1 give
            ' "27000@srv1".
            ActivationUtilityInst.ActivationServer = Me.TextBoxServerPort.Text & "@" & Me.TextBoxServerIPAddress.Text
            ActivationUtilityInst.CommunicationType = FlexNet.CommunicationTypes.licenseServer
            ' Checking a radio button raises CheckedChanged, which runs SetLicenseOptions and
            ' swaps the tabs to match the mode.
            Me.RadioButtonNetwork.Checked = True

            ' The borrowed grid is filled before the available grid because PopulateAvailableGrid
            ' shows nothing while a borrowed row exists.
            PopulateBorrowedProduct()
            PopulateAvailableGrid()
        Else
            ActivationUtilityInst.CommunicationType = FlexNet.CommunicationTypes.none
            Me.RadioButtonStandAlone.Checked = True
        End If


        ' The picker allows today up to today plus 30 days. For example, from 1 March the last
        ' allowed date is 31 March, which gives Days = 30, still within MaxBorrowPeriod.
        Me.DateTimePickerBorrow.MinDate = System.DateTime.Today
        Me.DateTimePickerBorrow.MaxDate = System.DateTime.Today.AddDays(30)
        CheckedActivation()

        SetApplyButton()

        If Me.TotalLicense > Me.LicenseUsed Then
            Me.BtnBorrow.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Switching modes raises CheckedChanged on both radio buttons, so SetLicenseOptions runs
    ''' twice; it reads only the current Checked state, so both runs give the same result.
    ''' </summary>
    Private Sub RadioButtonStandAlone_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonStandAlone.CheckedChanged
        SetLicenseOptions()
    End Sub

    Private Sub RadioButtonNetwork_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonNetwork.CheckedChanged
        SetLicenseOptions()
    End Sub


    ''' <summary>
    ''' Shows or hides the controls and tabs for the selected mode and sets the licence-type
    ''' attribute on the job handle. The standalone branch writes LockIsStandAlone = True at once.
    ''' The network branch leaves that flag for Apply or OK, which validate the server first.
    ''' </summary>
    Public Sub SetLicenseOptions()
        If Me.RadioButtonStandAlone.Checked = True Then
            Me.LabelServerIPAddress.Enabled = False
            Me.TextBoxServerIPAddress.Enabled = False
            Me.LabelServerPort.Enabled = False
            Me.TextBoxServerPort.Enabled = False
            Me.BtnActivate.Enabled = True
            Me.BtnApply.Enabled = False
            FlexNet.Feature.SetAttrForLicenseType(Me.oLicenseCheck.JobHandle, False, False, ActivationUtilityInst)
            MLicenseCheck.oUtility.LockIsStandAlone = True
            ' Only one of the License Details and License Borrowing tabs is present at a time, so
            ' tab index 1 refers to whichever one this mode added;
            ' TabLicenseOption_SelectedIndexChanged relies on this.
            If TabLicenseOption.TabPages.Contains(TabPageLicenseStorage) = False Then
                TabLicenseOption.TabPages.Add(TabPageLicenseStorage)
            End If
            If TabLicenseOption.TabPages.Contains(TabPageBorrow) = True Then
                TabLicenseOption.TabPages.Remove(TabPageBorrow)
            End If
            TabLicenseOption.Refresh()
            ' The standalone branch then sets the activation button label and mode and fills the
            ' details fields. The network branch does neither.
            CheckedActivation()
            PopulateTS()
        Else
            Me.LabelServerIPAddress.Enabled = True
            Me.TextBoxServerIPAddress.Enabled = True
            Me.LabelServerPort.Enabled = True
            Me.TextBoxServerPort.Enabled = True
            Me.BtnActivate.Enabled = False
            FlexNet.Feature.SetAttrForLicenseType(Me.oLicenseCheck.JobHandle, True, False, ActivationUtilityInst)

            If TabLicenseOption.TabPages.Contains(TabPageBorrow) = False Then
                TabLicenseOption.TabPages.Add(TabPageBorrow)
            End If
            If TabLicenseOption.TabPages.Contains(TabPageLicenseStorage) = True Then
                TabLicenseOption.TabPages.Remove(TabPageLicenseStorage)
            End If
            TabLicenseOption.Refresh()


        End If
    End Sub

    ''' <summary>
    ''' Picks the activation button label and mode in a fixed order. A trial licence gives Activate.
    ''' A newer-version standalone licence disables the button and keeps the previous mode. A repair
    ''' result of -1 gives ReActivate with Repair mode. An already activated product gives Transfer
    ''' with RReturn mode. Anything else gives Activate.
    ''' </summary>
    Private Sub CheckedActivation()

        If ActivationUtilityInst.IsTrialLicense Then
            Me.BtnActivate.Text = resManager.GetString("ActivateAction")
            SelectedActivity = MLicenseCheck.ActivityModes.Activation
        ElseIf ActivationUtilityInst.IsNewerVersionSALicense Then
            Me.BtnActivate.Text = resManager.GetString("ActivateAction")
            Me.BtnActivate.Enabled = False
        ElseIf ActivationUtilityInst.IsRepairNeeded() = -1 Then
            Me.BtnActivate.Text = resManager.GetString("ReActivate")
            SelectedActivity = MLicenseCheck.ActivityModes.Repair
        ElseIf ActivationUtilityInst.IsProductActivated() Then
            Me.BtnActivate.Text = resManager.GetString("Transfer")
            SelectedActivity = MLicenseCheck.ActivityModes.RReturn
        Else
            Me.BtnActivate.Text = resManager.GetString("ActivateAction")
            SelectedActivity = MLicenseCheck.ActivityModes.Activation
        End If

    End Sub

    Private Sub PopulateBorrowedProduct()
        ' The borrowed grid is queried only when both the server name and the port are filled in;
        ' otherwise the grid keeps its current rows.
        If Me.TextBoxServerIPAddress.Text <> String.Empty = True And Me.TextBoxServerPort.Text <> String.Empty = True Then
            Dim LicExpirationDate As String = String.Empty
            Dim LicBorrowedVersion As String
            Me.DGVBorrowedLicense.Rows.Clear()
            ' The licence identifier is written to BorrowedFULID; the other two values go to
            ' PopulateReturnGridView only when the call returns True, and the grid has already
            ' been cleared at that point.
            If ActivationUtilityInst.GetBorrowedProduct(BorrowedFULID, LicExpirationDate, LicBorrowedVersion) Then
                PopulateReturnGridView(LicExpirationDate, LicBorrowedVersion)
            End If
        End If
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' In network mode the settings are validated and saved only if the server name is not empty
    ''' and the port is non-empty and numeric. On any failure the method returns without closing and
    ''' puts focus on the field that failed.
    ''' </summary>
    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click

        If Me.RadioButtonStandAlone.Checked Then
            MLicenseCheck.oUtility.LockIsStandAlone = True
        Else
            If Me.TextBoxServerIPAddress.Text = "" Then
                MsgBox(resManager.GetString("EnterServerName"), MsgBoxStyle.OkOnly, Me.Text)
                Me.TextBoxServerIPAddress.Focus()
                Return
            End If

            Dim PortNumber As String = Me.TextBoxServerPort.Text.Trim
            ' The port text is trimmed before these checks and before it is stored, so " 8085 " is
            ' saved as "8085".
            If PortNumber = "" Then
                MsgBox(resManager.GetString("EnterValidPortNumberEG8085"), MsgBoxStyle.OkOnly, Me.Text)
                Me.TextBoxServerPort.Focus()
                Return
            ElseIf Not IsNumeric(PortNumber) Then
                MsgBox(resManager.GetString("EnterValidPortNumberEG8085"), MsgBoxStyle.OkOnly, Me.Text)
                Me.TextBoxServerPort.Focus()
                Return
            End If

            MLicenseCheck.oUtility.LockIsStandAlone = False
            MLicenseCheck.oUtility.LockComputerName = Me.TextBoxServerIPAddress.Text.Trim
            MLicenseCheck.oUtility.LockServerPort = PortNumber

        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' All three cases open the same authorization dialog modally and differ only in the mode
    ''' passed. Afterwards CheckedActivation runs again, so the button label reflects the licence
    ''' state after the dialog has closed.
    ''' </summary>
    Private Sub BtnActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnActivate.Click
        Dim frmLicenseAuth As LicenseAuthorization
        Select Case SelectedActivity
            Case MLicenseCheck.ActivityModes.Activation
                LicenseAuthorization.SetResourceManager(resManager)
                frmLicenseAuth = New LicenseAuthorization(MLicenseCheck.ActivityModes.Activation, True)
                frmLicenseAuth.ShowDialog()
                frmLicenseAuth = Nothing
            Case MLicenseCheck.ActivityModes.Repair
                LicenseAuthorization.SetResourceManager(resManager)
                frmLicenseAuth = New LicenseAuthorization(MLicenseCheck.ActivityModes.Repair, True)
                frmLicenseAuth.ShowDialog()
                frmLicenseAuth = Nothing
            Case MLicenseCheck.ActivityModes.RReturn
                LicenseAuthorization.SetResourceManager(resManager)
                frmLicenseAuth = New LicenseAuthorization(MLicenseCheck.ActivityModes.RReturn, True)
                frmLicenseAuth.ShowDialog()
                frmLicenseAuth = Nothing
        End Select


        CheckedActivation()
    End Sub

    Private Sub BtnRefreshTS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRefreshTS.Click
        PopulateTS()
    End Sub

    Private Sub PopulateTS()
        Dim TSContent As String
        Dim Details() As String

        Try
            TSContent = ActivationUtilityInst.TrustedStorageContents

            Details = TSContent.Split(Environment.NewLine)
            If Not TSContent = "" Then

                Me.TxtLineType.Text = Details(0).ToString
                Me.TxtLicenseStatus.Text = Details(1).ToString
                Me.TxtProductName.Text = MLicenseCheck.GetProductDisplayName(Details(2).ToString)
                Me.TxtProductVersion.Text = Details(3).ToString
                Me.TxtExpireDate.Text = Details(4).ToString
                Me.TxtLicenseKey.Text = Details(5).ToString
            Else
                Me.TxtLineType.Text = String.Empty
                Me.TxtLicenseStatus.Text = String.Empty
                Me.TxtProductName.Text = String.Empty
                Me.TxtProductVersion.Text = String.Empty
                Me.TxtExpireDate.Text = String.Empty
                Me.TxtLicenseKey.Text = String.Empty
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub TabLicenseOption_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabLicenseOption.SelectedIndexChanged

        ' Index 1 is the second tab that SetLicenseOptions left in place: License Borrowing in
        ' network mode and License Details in standalone mode.
        If Me.TabLicenseOption.SelectedIndex = 1 Then       'Second tab
            If Me.RadioButtonNetwork.Checked = True Then
                ActivationUtilityInst.CommunicationType = FlexNet.CommunicationTypes.licenseServer
                ' The server address is rebuilt from the current text boxes, including edits not
                ' yet applied, before the grids are queried again.
                ActivationUtilityInst.ActivationServer = Me.TextBoxServerPort.Text & "@" & Me.TextBoxServerIPAddress.Text
                PopulateBorrowedProduct()
                PopulateAvailableGrid()
            Else
                ActivationUtilityInst.CommunicationType = FlexNet.CommunicationTypes.none
                PopulateTS()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Uses the same server and port validation as OK but keeps the dialog open. It saves the lock
    ''' settings, moves the Tags to the new values, passes the server to the job handle and then
    ''' reloads both grids.
    ''' </summary>
    Private Sub BtnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnApply.Click
        Dim PortNumber As String


        If Me.TextBoxServerIPAddress.Text = "" Then
            MsgBox(resManager.GetString("EnterServerName"), MsgBoxStyle.OkOnly, Me.Text)
            Me.TextBoxServerIPAddress.Focus()
            Return
        End If

        PortNumber = Me.TextBoxServerPort.Text.Trim
        If PortNumber = "" Then
            MsgBox(resManager.GetString("EnterValidPortNumberEG8085"), MsgBoxStyle.OkOnly, Me.Text)
            Me.TextBoxServerPort.Focus()
            Return
        ElseIf Not IsNumeric(PortNumber) Then
            MsgBox(resManager.GetString("EnterValidPortNumberEG8085"), MsgBoxStyle.OkOnly, Me.Text)
            Me.TextBoxServerPort.Focus()
            Return
        End If
        ActivationUtilityInst.ActivationServer = Me.TextBoxServerPort.Text.Trim & "@" & Me.TextBoxServerIPAddress.Text.Trim
        ActivationUtilityInst.CommunicationType = FlexNet.CommunicationTypes.licenseServer

        MLicenseCheck.oUtility.LockIsStandAlone = False
        MLicenseCheck.oUtility.LockComputerName = Me.TextBoxServerIPAddress.Text.Trim
        MLicenseCheck.oUtility.LockServerPort = Me.TextBoxServerPort.Text.Trim

        ' Updating the Tags marks the current text as applied, so later edits are compared against
        ' these values.
        Me.TextBoxServerPort.Tag = Me.TextBoxServerPort.Text
        Me.TextBoxServerIPAddress.Tag = Me.TextBoxServerIPAddress.Text

        ' The server attribute is set on the job handle before PopulateAvailableGrid, which
        ' queries through the same handle.
        Feature.SetAttribute(Me.oLicenseCheck.JobHandle, ActivationUtilityInst.ActivationServer)

        PopulateAvailableGrid()
        PopulateBorrowedProduct()
        ' Apply is disabled only when the server returned an available-licence row; if the server
        ' query fails, the button stays enabled so the user can try again.
        If Me.DGVAvailableLicense.RowCount > 0 Then
            Me.BtnApply.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the single available-licence row, but only when no borrowed row is shown. The fetch
    ''' updates LicenseUsed, TotalLicense and LicenseVersionsDetails, which the borrow checks and
    ''' version helpers read later.
    ''' </summary>
    Private Sub PopulateAvailableGrid()
        Dim tmpVersion As String
        Dim tmpProduct As String

        Me.DGVAvailableLicense.Rows.Clear()
        If Me.DGVBorrowedLicense.RowCount = 0 Then
            Dim VersionString As String = String.Empty

            tmpProduct = My.Resources.ProductID
            tmpVersion = My.Resources.ProductLicenseVersion.Trim

            If FlexNet.Feature.FetchLicenseInfo(Me.oLicenseCheck.JobHandle, tmpProduct, tmpVersion, Me.LicenseUsed, Me.TotalLicense, LicenseVersionsDetails) Then

                Me.DGVAvailableLicense.Rows.Add()
                ' With more than one licensed version only the product name is shown; with a
                ' single version the resource version string is appended, e.g. the display name
                ' followed by "9.0".
                If GetVersionCount() > 1 Then
                    Me.DGVAvailableLicense.Rows(0).Cells(0).Value = MLicenseCheck.GetProductDisplayName(tmpProduct)
                Else
                    Me.DGVAvailableLicense.Rows(0).Cells(0).Value = MLicenseCheck.GetProductDisplayName(tmpProduct) & tmpVersion
                End If

                Me.DGVAvailableLicense.Rows(0).Cells(1).Value = Me.TotalLicense
                Me.DGVAvailableLicense.Rows(0).Cells(2).Value = Me.LicenseUsed

            End If
        End If
    End Sub


    ''' <summary>
    ''' Refuses to borrow unless the server licence is permanent. It then checks that the chosen
    ''' date lies between today and MaxBorrowPeriod days ahead and picks a version to borrow. If
    ''' that version differs from the product's own version, the user must confirm. On success it
    ''' refreshes both grids and disables Borrow.
    ''' </summary>
    Private Sub BtnBorrow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnBorrow.Click

        If (oLicenseCheck.isPermanentNetworkLicense() = False) Then
            MsgBox(resManager.GetString("TrialLicenseIsActivatedOnTheServerYouCannotBorrowATrialLicense"), MsgBoxStyle.Information, Me.Text)
            Me.Cursor = Cursors.Default
            Exit Sub
        Else

            Me.Cursor = Cursors.WaitCursor
            Dim BorrowDate As System.DateTime
            Dim tmpReason As String
            Dim tmpVersion As String
            Dim BorrowedVersion As String
            Dim BorrowedDate As String

            BorrowDate = Me.DateTimePickerBorrow.Value
            If BorrowDate >= Now.Date Then
                ' Days counts whole days from today's midnight, so choosing today gives 0 and the
                ' date 30 days ahead gives 30; both are accepted.
                Dim Days As Integer = (BorrowDate - Now.Date).Days
                If Days <= MaxBorrowPeriod Then

                    tmpReason = String.Empty

                    tmpVersion = GetAvailableVersionForBorrowing()

                    ' GetAvailableVersionForBorrowing returns the product version unless the
                    ' version data points to another one, and only then is the confirmation shown;
                    ' Cancel leaves without borrowing.
                    If tmpVersion <> My.Resources.ProductLicenseVersion Then

                        If MsgBox("HyDraw CAD" & My.Resources.ProductLicenseVersion & " " & resManager.GetString("LicenseIsNotAvailable") & vbNewLine & resManager.GetString("AreYouSureYouWantToBorrowHyDrawCAD") & tmpVersion & " " & resManager.GetString("LicenseMsg"), MsgBoxStyle.OkCancel, Me.Text) = MsgBoxResult.Cancel Then
                            Me.Cursor = Cursors.Default
                            Exit Sub
                        End If
                    End If

                    If ActivationUtilityInst.BorrowLicense(BorrowDate.Date, tmpVersion, tmpReason) Then
                        ' The available grid is refreshed before the borrowed row is added, so it
                        ' still passes the empty-borrowed-grid check and shows the updated seat
                        ' counts.
                        PopulateAvailableGrid()
                        BorrowedVersion = String.Empty
                        BorrowedDate = String.Empty
                        If ActivationUtilityInst.GetBorrowedProduct(Me.BorrowedFULID, BorrowedVersion, BorrowedDate) Then
                            PopulateReturnGridView(BorrowedVersion, BorrowedDate)
                        End If
                        Me.BtnBorrow.Enabled = False
                    Else
                        MsgBox(resManager.GetString("Errors") & Environment.NewLine & tmpReason, MsgBoxStyle.Critical, Me.Text)
                    End If

                Else
                    MsgBox(resManager.GetString("MaximumBorrowPeriod") & MaxBorrowPeriod & " " & resManager.GetString("DaysExceeded"), MsgBoxStyle.Information, Me.Text)
                End If
            Else
                MsgBox(resManager.GetString("YouMustSelectAFutureDate"), MsgBoxStyle.Information, Me.Text)
            End If
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns the licence named by BorrowedFULID. On success it clears the borrowed grid, unlocks
    ''' the mode and server controls that PopulateReturnGridView locked, and reloads the available
    ''' grid. On failure it shows the reason, or a generic message when no reason is given.
    ''' </summary>
    Private Sub BtnReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnReturn.Click
        Me.Cursor = Cursors.WaitCursor
        Me.BtnReturn.Enabled = True
        Dim tmpReason As String

        If Me.BorrowedFULID <> "" Then
            tmpReason = String.Empty
            If ActivationUtilityInst.ReturnBorrowLicense(Me.BorrowedFULID, tmpReason) Then
                Me.BtnReturn.Enabled = False
                Me.DGVBorrowedLicense.Rows.Clear()
                Me.RadioButtonStandAlone.Enabled = True
                Me.TextBoxServerIPAddress.Enabled = True
                Me.TextBoxServerPort.Enabled = True
                PopulateAvailableGrid()
            Else
                If tmpReason <> String.Empty Then
                    MsgBox(resManager.GetString("Error") & " " & tmpReason, MsgBoxStyle.Critical, Me.Text)
                Else
                    MsgBox(resManager.GetString("ErrorOccurredWhileReturningTheLicense"), MsgBoxStyle.Critical, Me.Text)
                End If
            End If
        End If
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Shows at most one borrowed row, with the second argument appended to the product name and
    ''' the first in the second column. Return is enabled only when the first argument is not empty.
    ''' </summary>
    Private Sub PopulateReturnGridView(ByVal BorrowedDate As String, ByVal BorrowedVersion As String)
        Me.DGVBorrowedLicense.Rows.Clear()
        Me.BtnReturn.Enabled = False
        If BorrowedDate <> String.Empty Then
            Me.BtnReturn.Enabled = True
            Me.DGVBorrowedLicense.Rows.Add()
            Me.DGVBorrowedLicense.Rows(0).Cells(0).Value = MLicenseCheck.GetProductDisplayName(My.Resources.ProductID) & BorrowedVersion
            Me.DGVBorrowedLicense.Rows(0).Cells(1).Value = BorrowedDate
        End If

        ' While a borrowed row exists, the user cannot switch to standalone or edit the server;
        ' only a successful Return unlocks these controls.
        If Me.DGVBorrowedLicense.RowCount > 0 Then
            RadioButtonStandAlone.Enabled = False
            TextBoxServerIPAddress.Enabled = False
            TextBoxServerPort.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Keeps the Borrow button in step with the picked date. More than MaxBorrowPeriod days shows a
    ''' message and disables it. Otherwise free seats enable it and a full server disables it. An
    ''' existing borrowed row always disables it last.
    ''' </summary>
    Private Sub DateTimePickerBorrow_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimePickerBorrow.ValueChanged
        Dim BorrowDate As System.DateTime


        BorrowDate = Me.DateTimePickerBorrow.Value


        Dim Days As Integer = (BorrowDate - Now.Date).Days
        If Days > MaxBorrowPeriod Then
            MsgBox(resManager.GetString("MaximumBorrowPeriod") & MaxBorrowPeriod & " " & resManager.GetString("DaysExceeded"), MsgBoxStyle.Information, Me.Text)
            Me.BtnBorrow.Enabled = False

        Else
            ' When LicenseUsed exceeds TotalLicense, neither branch runs and the button keeps its
            ' previous state.
            If TotalLicense > LicenseUsed Then
                Me.BtnBorrow.Enabled = True
            ElseIf TotalLicense = LicenseUsed Then
                Me.BtnBorrow.Enabled = False
            End If
        End If

        If Me.DGVBorrowedLicense.RowCount > 0 Then
            Me.BtnBorrow.Enabled = False
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub BtnBorrowRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnBorrowRefresh.Click
        PopulateAvailableGrid()
        PopulateBorrowedProduct()
    End Sub

    Private Sub TextBoxServerIPAddress_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxServerIPAddress.TextChanged
        SetApplyButton()
    End Sub

    ''' <summary>
    ''' Enables Apply when either server field differs from its Tag, that is from the last loaded or
    ''' applied value; typing a value back to the original disables it again.
    ''' </summary>
    Private Sub SetApplyButton()
        If Me.TextBoxServerIPAddress.Text <> Me.TextBoxServerIPAddress.Tag Then
            Me.BtnApply.Enabled = True
        ElseIf Me.TextBoxServerPort.Text <> Me.TextBoxServerPort.Tag Then
            Me.BtnApply.Enabled = True
        Else
            Me.BtnApply.Enabled = False
        End If
    End Sub

    Private Sub TextBoxServerPort_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxServerPort.TextChanged
        SetApplyButton()
    End Sub
    ''' <summary>
    ''' Counts the "~" segments of the version data, leaving out the last one when it has fewer than
    ''' three "|" fields. For example, "9.0|5|2~8.0|3|3" gives 2, and "9.0|5|2~" gives 1 because the
    ''' trailing segment is empty. With no data it returns 1.
    ''' </summary>
    Private Function GetVersionCount() As String
        If Not LicenseVersionsDetails Is String.Empty Then
            Dim Values() As String
            Dim VersionValue() As String
            Values = LicenseVersionsDetails.Split("~")
            Dim LicenseValue As String = Values(Values.Length - 1)
            VersionValue = LicenseValue.Split("|")
            If VersionValue.Length >= 3 Then
                Return Values.Length
            Else
                Return (Values.Length - 1)
            End If
        End If
        Return 1
    End Function

    ''' <summary>
    ''' Starts from the product's own licence version. It looks at segments with at least three
    ''' fields whose second field is greater than the third as integers, and returns the smallest
    ''' version string among them. For example, "9.0|5|5~8.0|4|2" returns "8.0", because only the
    ''' 8.0 segment has 4 &gt; 2.
    ''' </summary>
    Private Function GetAvailableVersionForBorrowing() As String
        Dim tmpVersion As String
        Dim Index As Integer
        Dim Values() As String
        Dim VerValues() As String

        tmpVersion = My.Resources.ProductLicenseVersion
        Dim VersionFound As Boolean = True
        If Not LicenseVersionsDetails Is String.Empty Then
            Values = LicenseVersionsDetails.Split("~")
            For Index = 0 To Values.Length - 1
                If Not Values(Index) Is String.Empty Then
                    VerValues = Values(Index).Split("|")
                    If VerValues.Length >= 3 Then
                        If CInt(VerValues(1)) > CInt(VerValues(2)) Then
                            If VersionFound Then
                                tmpVersion = VerValues(0)
                                VersionFound = False
                            Else
                                ' Versions are compared as strings, not as numbers, so "10.0"
                                ' sorts before "9.0".
                                If tmpVersion > VerValues(0) Then
                                    tmpVersion = VerValues(0)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If
        Return tmpVersion
    End Function

    Private Sub FLicenseSettings_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Positions the dialog only once it is shown, after Load has already fixed its size.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub PanelBottom_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PanelBottom.MouseDown
    End Sub

    Private Sub PanelBottom_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PanelBottom.Paint

    End Sub

    Private Sub GLReturn_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GLReturn.Load

    End Sub
End Class
