' Wraps a native licensing library for COM clients. Each instance holds a job handle and an
' ActivationUtility, created by ClassInitialize or lazily by SetJobHandle, and instances can share
' one job handle through the static SharedJobHandle. Network or standalone mode comes from
' MLicenseCheck.oUtility.LockIsStandAlone and decides whether the job points at a "port@computer"
' server string or at an empty one. CheckLicense and CheckLicenseOnCommandRun drive checkout and
' fall back to the authorization dialog, while DoBorrow and DoReturn manage borrowed licenses.
' Native handles are freed only by ClassUnInitialize, because Dispose just sets a flag.
Imports VestLocalization
Imports HyDrawCAD2024_LicenseCheck.FlexNet
Imports System.Runtime.InteropServices


''' <summary>
''' The three GUID constants below register this class, its interface and its events with COM, so
''' changing any of them breaks existing COM clients.
''' </summary>
<ComClass(CLicenseCheck.ClassId, CLicenseCheck.InterfaceId, CLicenseCheck.EventsId)>
Public Class CLicenseCheck
    Implements IDisposable

    ''' <summary>
    ''' The GUID for this class type, as referenced by natives.
    ''' </summary>
    Public Const ClassId As String = "b0b7c42c-8116-4e6c-8a7e-2ea5c18023d7"
    ''' <summary>
    ''' The GUID for this interface type, as referenced by natives.
    ''' </summary>
    Public Const InterfaceId As String = "94328065-7458-4fa3-bda8-a8872b7f88b2"
    Public Const EventsId As String = "6510c17d-0587-47c7-8fc9-138afcf93513"
    Private MsgboxCaption As String
    Private CProductVersion As String
    Private NoDays As Integer
    ''' <summary>
    ''' Each checkout in this class requests exactly one unit of the product feature.
    ''' </summary>
    Const LicenseQuantity = 1
    ''' <summary>
    ''' Shared by every instance in the process. ClassInitialize publishes its new job here when
    ''' UseSharedJob is set, and later instances and SetJobHandle reuse it instead of creating
    ''' another job.
    ''' </summary>
    Public Shared SharedJobHandle As IntPtr = Nothing
    Private mvarJobHandle As IntPtr = Nothing
    Private mvarInitHandle As IntPtr = Nothing
    Private ActivationUtilityInst As FlexNet.ActivationUtility
    ''' <summary>
    ''' Defaults to True, so a new instance joins the shared job unless a caller clears this before
    ''' ClassInitialize runs.
    ''' </summary>
    Private mvarUseSharedJob As Boolean = True
    Private oResManager As ResManager
    Private disposedValue As Boolean = False
    ''' <summary>
    ''' Reading this property can trigger ClassInitialize through SetJobHandle when no job handle
    ''' exists yet.
    ''' </summary>
    Public ReadOnly Property IsTrialLicense() As Boolean
        Get
            SetJobHandle()
            IsTrialLicense = ActivationUtilityInst.IsTrialLicense()
        End Get
    End Property
    Public ReadOnly Property JobHandle() As IntPtr
        Get
            JobHandle = mvarJobHandle
        End Get
    End Property
    Public Property UseSharedJob() As Boolean
        Get
            UseSharedJob = mvarUseSharedJob
        End Get
        Set(ByVal value As Boolean)
            mvarUseSharedJob = value
        End Set
    End Property
    ''' <summary>
    ''' Builds a private job only when no shared job exists or sharing is turned off. Otherwise it
    ''' reuses SharedJobHandle with a fresh ActivationUtility and leaves mvarInitHandle at zero.
    ''' Returns False on any exception after InitializeHandle.
    ''' </summary>
    Public Function ClassInitialize() As Boolean
        Try

            If SharedJobHandle = IntPtr.Zero Or Not mvarUseSharedJob Then
                Dim IsNetwork As Boolean = Not MLicenseCheck.oUtility.LockIsStandAlone
                Try
                    ' Errors from initializing the library handle are ignored, so job creation is
                    ' still attempted.
                    FlexNet.Feature.InitializeHandle(mvarInitHandle)
                Catch ex As Exception
                End Try

                FlexNet.Feature.CreateJob(mvarJobHandle)

                ActivationUtilityInst = New FlexNet.ActivationUtility
                FlexNet.Feature.SetAttrForLicenseType(mvarJobHandle, IsNetwork, True, ActivationUtilityInst)

                If IsNetwork Then
                    ActivationUtilityInst.CommunicationType = CommunicationTypes.licenseServer
                    ' The server is addressed as trimmed port, "@" and trimmed computer name. For
                    ' example, port "27000 " and computer " srv1" give "27000@srv1".
                    FlexNet.Feature.SetAttribute(mvarJobHandle, MLicenseCheck.oUtility.LockServerPort.Trim() & "@" & MLicenseCheck.oUtility.LockComputerName.Trim())
                Else
                    ' In standalone mode the server attribute is set to an empty string.
                    FlexNet.Feature.SetAttribute(mvarJobHandle, String.Empty)
                End If

                If UseSharedJob Then
                    SharedJobHandle = mvarJobHandle
                End If
            Else
                ActivationUtilityInst = New ActivationUtility
                mvarJobHandle = SharedJobHandle
            End If

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Disposes the utility, then frees the job and the init handle. It also clears the shared
    ''' handle when sharing is on, so the next SetJobHandle in any instance creates a new job. Any
    ''' exception, such as calling this before initialization, returns False.
    ''' </summary>
    Public Function ClassUnInitialize() As Boolean
        Try
            ActivationUtilityInst.Dispose()
            FlexNet.Feature.FreeJob(mvarJobHandle)
            FlexNet.Feature.CleanupHandle(mvarInitHandle)
            mvarJobHandle = Nothing
            mvarInitHandle = Nothing
            If UseSharedJob Then
                SharedJobHandle = Nothing
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Returns True only on a successful checkout. strMsg always receives a user-facing message,
    ''' either success or failure with error text.
    ''' </summary>
    Private Function LicenseCheckOut(ByRef strMsg As String) As Boolean

        SetJobHandle()

        Dim IsNetwork As Boolean = Not MLicenseCheck.oUtility.LockIsStandAlone
        Dim lsError As FlexNet.Feature.ReturnValues

        If IsNetwork Then
            Dim OrderNo As String = String.Empty
            Dim VersionNo As String = String.Empty
            Dim IssueDate As String = String.Empty

            ' A utility left in operations-server mode is switched back to license-server mode,
            ' and the job is pointed at the server again before checkout.
            If ActivationUtilityInst.CommunicationType = CommunicationTypes.operationsServer Then
                ActivationUtilityInst.CommunicationType = CommunicationTypes.licenseServer
                FlexNet.Feature.SetAttrForLicenseType(Me.JobHandle, True, True, ActivationUtilityInst)
                FlexNet.Feature.SetAttribute(Me.JobHandle, MLicenseCheck.oUtility.LockServerPort & "@" & MLicenseCheck.oUtility.LockComputerName)
            End If

            Try
                ActivationUtilityInst.GetBorrowedProduct(OrderNo, VersionNo, IssueDate)
                ' A borrowed order number different from the saved FullfillmentID forces a new
                ' job: all handles are cleared, ClassInitialize runs again, and the new ID is
                ' persisted. Any error here is swallowed, so checkout still proceeds.
                If My.Settings.FullfillmentID <> OrderNo Then
                    mvarJobHandle = Nothing
                    mvarInitHandle = Nothing
                    SharedJobHandle = Nothing
                    ClassInitialize()

                    My.Settings.FullfillmentID = OrderNo
                    My.Settings.Save()
                End If
            Catch ex As Exception

            End Try


        Else
            FlexNet.Feature.SetAttrForLicenseType(Me.JobHandle, False, True, ActivationUtilityInst)
        End If

        Try
            Dim strlicense = IntPtr.Zero
            lsError = HyDrawCAD2024_LicenseCheck.FlexNet.Feature.CheckOut(mvarJobHandle, My.Resources.ProductID, My.Resources.ProductLicenseVersion, LicenseQuantity, strlicense)
            If lsError = FlexNet.Feature.ReturnValues.success Then
                strMsg = My.Resources.ProductID & " " & oResManager.GetString("LicenseCheckedOut")
                Return True
            Else
                ' The job's own error text is preferred. The enum description of the return value
                ' is used only when that text is empty.
                Dim ErrorMsg As String = HyDrawCAD2024_LicenseCheck.FlexNet.Feature.GetErrorString(mvarJobHandle)
                strMsg = My.Resources.ProductID & "  " & oResManager.GetString("LicenseCheckoutFailed")
                If (ErrorMsg.Length > 0) Then
                    strMsg = strMsg & Environment.NewLine & oResManager.GetString("Errors") & ErrorMsg
                Else
                    strMsg = strMsg & Environment.NewLine & oResManager.GetString("Errors") & FlexNet.CommonLibrary.GetDescriptionForEnum(lsError)
                End If
            End If
        Catch ex As Exception
            ' Exceptions from the checkout call are turned into a message, and the method returns
            ' False.
            strMsg = oResManager.GetString("LicenseCheckoutFailed") & Environment.NewLine & ex.Message
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Checks in the product after making sure a job handle exists. Returns False only if an
    ''' exception is thrown.
    ''' </summary>
    Public Function LicenseCheckIn() As Boolean
        Try
            SetJobHandle()
            HyDrawCAD2024_LicenseCheck.FlexNet.Feature.CheckIn(mvarJobHandle, My.Resources.ProductID)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Checks in on the current handle directly, without lazy initialization or exception handling,
    ''' unlike LicenseCheckIn.
    ''' </summary>
    Public Function LCheckIn()
        HyDrawCAD2024_LicenseCheck.FlexNet.Feature.CheckIn(mvarJobHandle, My.Resources.ProductID)
    End Function
    ''' <summary>
    ''' Network mode checks out the feature and returns the second "|"-separated field of the
    ''' license string, trimmed. For example, "P|AB12 " gives "AB12". Standalone mode returns the
    ''' vendor data of the permanent standalone license. Every other path, including an exception,
    ''' returns an empty string.
    ''' </summary>
    Function LicenseSerialNumber() As String
        Dim IsNetwork As Boolean = Not MLicenseCheck.oUtility.LockIsStandAlone

        SetJobHandle()
        Try
            If IsNetwork Then
                Dim strlicense = IntPtr.Zero
                Dim bl As Boolean = CBool(HyDrawCAD2024_LicenseCheck.FlexNet.Feature.CheckOut(mvarJobHandle, My.Resources.ProductID, My.Resources.ProductLicenseVersion, LicenseQuantity, strlicense))
                ' A zero pointer gives Nothing, which equals "" in VB comparison, so the method
                ' falls through to the empty result.
                Dim c As String = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(strlicense)
                If c <> "" Then
                    Dim data() As String = c.Split("|")
                    If data.Length > 1 Then
                        Return data(1).Trim()
                    Else
                        Return String.Empty
                    End If
                End If
            Else
                Dim sVendorData As String = String.Empty
                Dim PermSALic As ProductLicenseSpecification = ActivationUtilityInst.GetPermanentSALicense()
                If PermSALic IsNot Nothing Then
                    sVendorData = PermSALic.GetVendorData()
                End If
                Return sVendorData
            End If
        Catch ex As Exception

        End Try
        Return String.Empty
    End Function
    ''' <summary>
    ''' Checks the feature out and immediately back in, then reads the first field of the license
    ''' string. For example, "P|x" gives True and "T|x" gives False. An empty string, a string
    ''' without "|", or an exception all give True.
    ''' </summary>
    Friend Function isPermanentNetworkLicense() As Boolean
        SetJobHandle()
        Try
            Dim strlicense = IntPtr.Zero
            Dim bl As Boolean = CBool(HyDrawCAD2024_LicenseCheck.FlexNet.Feature.CheckOut(mvarJobHandle, My.Resources.ProductID, My.Resources.ProductLicenseVersion, LicenseQuantity, strlicense))
            HyDrawCAD2024_LicenseCheck.FlexNet.Feature.CheckIn(mvarJobHandle, My.Resources.ProductID)

            Dim c As String = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(strlicense)
            If c <> "" Then
                Dim data() As String = c.Split("|")
                If data.Length > 1 Then
                    If data(0).Trim().ToUpper() = "P" Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function
    ''' <summary>
    ''' Uses ActivationUtilityInst without SetJobHandle, so an earlier initialization must have
    ''' created it. It tries the permanent standalone license first, then
    ''' GetProductLicenseSpecification(True), then (False), and returns the first entitlement id it
    ''' finds.
    ''' </summary>
    Function GetDiskID() As String
        Dim permSA As ProductLicenseSpecification = ActivationUtilityInst.GetPermanentSALicense()
        If (permSA Is Nothing) Then
            permSA = ActivationUtilityInst.GetProductLicenseSpecification(True)
        End If
        If permSA IsNot Nothing Then
            Return permSA.GetEntitlementId()
        Else
            permSA = ActivationUtilityInst.GetProductLicenseSpecification(False)
            If (permSA IsNot Nothing) Then
                Return permSA.GetEntitlementId()
            End If
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Standalone with a permanent license and network mode both try checkout first and open the
    ''' authorization dialog only on failure. A successful authorization then counts as licensed
    ''' without another checkout.
    ''' </summary>
    Function CheckLicense() As Boolean
        Try
            Dim strMsg As String = String.Empty
            Dim IsNetwork As Boolean = Not MLicenseCheck.oUtility.LockIsStandAlone
            If IsNetwork = False Then
                Dim PermSALic As Boolean = ActivationUtilityInst.IsPermanentSALicenseExist()
                If PermSALic Then
                    If LicenseCheckOut(strMsg) = False Then
                        If AuthorizationRequired(strMsg) = False Then
                            If strMsg.Trim() <> String.Empty Then
                                MsgBox(strMsg, MsgBoxStyle.Critical, MsgboxCaption)
                            End If
                            CheckLicense = False
                            Exit Function
                        End If
                    End If
                Else
                    ' Standalone without a permanent license goes straight to authorization. On
                    ' failure it shows the message, still attempts a checkout, and returns False
                    ' whatever that checkout does.
                    If AuthorizationRequired(strMsg) = False Then
                        If strMsg.Trim() <> String.Empty Then
                            MsgBox(strMsg, MsgBoxStyle.Critical, MsgboxCaption)
                        End If
                        LicenseCheckOut(strMsg)
                        Return False
                    Else
                        Return True
                    End If
                End If
            Else
                If LicenseCheckOut(strMsg) = False Then
                    If AuthorizationRequired(strMsg) = False Then
                        If strMsg.Trim() <> String.Empty Then
                            MsgBox(strMsg, MsgBoxStyle.Critical, MsgboxCaption)
                        End If
                        Return False
                    End If
                End If
            End If

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Unlike CheckLicense, a failed checkout here neither shows a dialog nor tries authorization.
    ''' The caller gets the message through strMsg.
    ''' </summary>
    Function CheckLicenseOnCommandRun(ByRef strMsg As String) As Boolean
        If LicenseCheckOut(strMsg) = False Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Parses the server details as "~"-separated records of "version|a|b" and returns the smallest
    ''' version string among records whose second field exceeds their third. For
    ''' "2024|5|5~2023|4|1", the first record is skipped and "2023" is returned. If no record
    ''' qualifies, or the fetch fails, the configured version is returned trimmed.
    ''' </summary>
    Function GetAvailableVersionForBorrowing() As String
        Dim productName As String = My.Resources.ProductID
        Dim productVersion As String = My.Resources.ProductLicenseVersion.Trim()
        Dim nTotalLicenseQty As Integer = 0, nLicRemained As Integer = 0, nDetailsOfLic As String = String.Empty
        Dim retval As Boolean = FlexNet.Feature.FetchLicenseInfo(Me.JobHandle, productName, productVersion, nTotalLicenseQty, nLicRemained, nDetailsOfLic)
        If retval Then
            Dim isFirstAvailableLicense As Boolean = True
            If (nDetailsOfLic IsNot String.Empty) Then
                Dim nLicObjects = nDetailsOfLic.Split("~"c)
                For i = 0 To nLicObjects.Length - 1
                    If (nLicObjects(i) IsNot String.Empty) Then
                        Dim licDetail = nLicObjects(i).Split("|"c)
                        If licDetail.Length < 3 OrElse CInt(licDetail(1)) <= CInt(licDetail(2)) Then
                            Continue For
                        Else
                            If (isFirstAvailableLicense) Then
                                productVersion = licDetail(0)
                                isFirstAvailableLicense = False
                            Else
                                ' Versions are compared as strings, not as numbers.
                                If (productVersion > licDetail(0)) Then
                                    productVersion = licDetail(0)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End If

        Return productVersion
    End Function
    ''' <summary>
    ''' Accepts return dates from today up to 30 days ahead. A past date or a date 31 days out only
    ''' shows a message and returns False.
    ''' </summary>
    Function DoBorrow(BorrowDate As Date) As Boolean

        If Not (BorrowDate < Now.Date) Then
            If Not ((BorrowDate - Now.Date).Days > 30) Then
                Dim requestID As String = String.Empty
                Dim productVersion As String = GetAvailableVersionForBorrowing()
                ' When the version available for borrowing differs from the configured one, the
                ' user must confirm borrowing the other version. Cancel aborts.
                If (productVersion <> My.Resources.ProductLicenseVersion) Then
                    If (MsgBox("HyDraw CAD" & My.Resources.ProductLicenseVersion & " " & oResManager.GetString("LicenseIsNotAvailable") & vbNewLine & oResManager.GetString("AreYouSureYouWantToBorrowHyDrawCAD") & productVersion & " " & oResManager.GetString("LicenseMsg"), MsgBoxStyle.OkCancel, MsgboxCaption) = MsgBoxResult.Cancel) Then
                        Return False
                    End If
                End If
                If ActivationUtilityInst.BorrowLicense(BorrowDate.Date, productVersion, requestID) Then
                    Return True
                Else
                    ' On failure, the text returned in requestID is shown as the error detail.
                    MsgBox(oResManager.GetString("Errors") & Environment.NewLine & requestID, MsgBoxStyle.Critical, MsgboxCaption)
                End If
            Else
                MsgBox(oResManager.GetString("MaximumBorrowPeriod") & CStr(30) & " " & oResManager.GetString("DaysExceeded"), MsgBoxStyle.Information, MsgboxCaption)
            End If
        Else
            MsgBox(oResManager.GetString("YouMustSelectAFutureDate"), MsgBoxStyle.Information, MsgboxCaption)
        End If


        Return False
    End Function
    ''' <summary>
    ''' BorrowedProduct is preset to the configured version before the lookup. A return is attempted
    ''' only when the lookup succeeds and yields a non-empty order number. Every failure returns
    ''' False, with a message shown only when the return itself fails.
    ''' </summary>
    Function DoReturn(ByRef BorrowedDate As String, ByRef BorrowedProduct As String) As Boolean
        Dim BorrowedOrder As String = String.Empty
        BorrowedProduct = My.Resources.ProductLicenseVersion
        If ActivationUtilityInst.GetBorrowedProduct(BorrowedOrder, BorrowedDate, BorrowedProduct) Then
            If BorrowedOrder <> "" Then
                Dim sError As String = String.Empty
                If ActivationUtilityInst.ReturnBorrowLicense(BorrowedOrder, sError) Then
                    Return True
                Else
                    If (sError <> String.Empty) Then
                        MsgBox(oResManager.GetString("Error") & " " & sError, MsgBoxStyle.Critical, MsgboxCaption)
                    Else
                        MsgBox(oResManager.GetString("ErrorOccurredWhileReturningTheLicense"), MsgBoxStyle.Critical, MsgboxCaption)
                    End If
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns True when a valid permanent license already exists or the activation dialog closes
    ''' with anything other than Cancel. An exception puts its message in strMsg and returns False.
    ''' </summary>
    Function AuthorizationRequired(ByRef strMsg As String) As Boolean
        Try
            ' The dialog is given this instance's resource manager before it is constructed.
            LicenseAuthorization.SetResourceManager(oResManager)
            Dim Auth As New LicenseAuthorization(ActivityModes.Activation, False)
            If (Auth.HasValidPermanentLicense) Then
                Auth = Nothing
                Return True
            End If
            If Auth.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                Auth = Nothing
                Return True
            Else
                Auth = Nothing
                Return False
            End If
        Catch ex As Exception
            strMsg = ex.Message
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Replaces the instance's utility with a new one, resets the trial, then disposes that same
    ''' instance, which stays in the field.
    ''' </summary>
    Public Sub ResetTrialASR()
        ActivationUtilityInst = New ActivationUtility
        ActivationUtilityInst.ResetTrialASR()
        ActivationUtilityInst.Dispose()
    End Sub

    ''' <summary>
    ''' Only records disposal. No native handle is released here.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Lazily supplies the handles every license call needs. It prefers the shared job, runs
    ''' ClassInitialize only when none exists, and always ensures a utility object is present.
    ''' </summary>
    Private Sub SetJobHandle()

        If (mvarJobHandle = IntPtr.Zero) Then
            If (CLicenseCheck.SharedJobHandle = IntPtr.Zero) Then
                ClassInitialize()
            Else
                mvarJobHandle = CLicenseCheck.SharedJobHandle
            End If
        End If
        If ActivationUtilityInst Is Nothing Then
            ActivationUtilityInst = New ActivationUtility
        End If


    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The resource manager must exist before any method builds a message, because every message
    ''' and the dialog caption come from it.
    ''' </summary>
    Public Sub New()
        oResManager = New ResManager
        MsgboxCaption = oResManager.GetString("HyDrawCAD2018LicenseCheck")
    End Sub

End Class
