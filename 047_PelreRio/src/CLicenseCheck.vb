Option Strict Off
Option Explicit On

Imports VestLocalization
Imports System.Runtime.InteropServices
Imports System.Text
Imports PelreRio.FlexNet

''' <summary>
''' Exposes licence checking to COM and Windows Forms callers: it prepares a FlexNet job, checks
''' the product out or in, reports trial state, serial number and entitlement ID, and shows the
''' activation dialog for standalone machines. ClassInitialize creates the job for standalone or
''' license-server mode, depending on oUtility.LockIsStandAlone(). Instances that use the shared
''' job share one job through the static SharedJobHandle, and every public member calls
''' SetJobHandle first so that the job and the ActivationUtility exist even when ClassInitialize
''' was never called. CheckLicense is the main entry: on standalone machines without a permanent
''' licence it runs AuthorizationRequired, then it calls LicenseCheckOut and shows any failure
''' message. ClassUnInitialize frees the job and init handles again.
''' </summary>
<ComClass(CLicenseCheck.ClassId, CLicenseCheck.InterfaceId, CLicenseCheck.EventsId)> _
Public Class CLicenseCheck
    Implements IDisposable

    ''' <summary>
    ''' Together with InterfaceId and EventsId, this fixed GUID is the COM identity of the
    ''' class, so existing COM registrations and clients depend on it staying the same.
    ''' </summary>
    Public Const ClassId As String = "F33F0288-7F1D-418B-AA79-F6DCD0F4F687"
    Public Const InterfaceId As String = "73E0421C-0E1B-4E7A-8EA3-6123B5561957"
    Public Const EventsId As String = "661AD414-BEC9-4681-B722-3857D1E40F95"

#Region "Public members"        'List of public members
    'UC(Public Functions / Sub with return values) + UP(Public Functions / Sub without return values)
    'PC(Public Property with Get and Let/Set) + PP(Public Property with only Get)


    'List(PC)                               
    Public ReadOnly Property IsTrialLicense() As Boolean
        Get
            ' Reading this property can create the job through ClassInitialize if no job
            ' exists yet.
            SetJobHandle()
            Return ActivationUtilityInst.IsTrialLicense
        End Get
    End Property
    ''' <summary>
    ''' Stays IntPtr.Zero until ClassInitialize or SetJobHandle has supplied a job.
    ''' </summary>
    Public ReadOnly Property JobHandle As IntPtr
        Get
            Return mvarJobHandle
        End Get
    End Property
    ''' <summary>
    ''' Static, so all instances in the process see it; the first instance that creates a job
    ''' while UseSharedJob is True publishes it here, and later ones reuse it.
    ''' </summary>
    Public Shared SharedJobHandle As IntPtr = Nothing
    ''' <summary>
    ''' Defaults to True; set it to False before ClassInitialize to give this instance its own
    ''' job.
    ''' </summary>
    Public Property UseSharedJob As Boolean
        Get
            Return mvarUseSharedJob
        End Get
        Set(value As Boolean)
            mvarUseSharedJob = value
        End Set
    End Property

    'List(UC)
    Public Function ClassInitialize() As Boolean
        Try


            ' A new job is created when none is shared yet or when this instance opts out of
            ' sharing; otherwise the shared handle is reused with a fresh ActivationUtility.
            If (SharedJobHandle = IntPtr.Zero) Or mvarUseSharedJob = False Then
                Dim useLicenseServer As Boolean = Not oUtility.LockIsStandAlone()
                ' Any error from InitializeHandle is ignored, so job creation still runs.
                Try
                    FlexNet.Feature.InitializeHandle(mvarInitHandle)
                Catch ex As Exception
                End Try
                FlexNet.Feature.CreateJob(mvarJobHandle)
                ActivationUtilityInst = New FlexNet.ActivationUtility()
                FlexNet.Feature.SetAttrForLicenseType(mvarJobHandle, useLicenseServer, True, ActivationUtilityInst)
                If useLicenseServer Then
                    ActivationUtilityInst.CommunicationType = FlexNet.CommunicationTypes.licenseServer
                    ' The server is given in port@host form: port "27000 " and computer
                    ' "LICSRV" give "27000@LICSRV".
                    FlexNet.Feature.SetAttribute(mvarJobHandle, oUtility.LockServerPort.Trim() + "@" + oUtility.LockComputerName.Trim())
                Else
                    ' Standalone mode passes an empty attribute instead of a server address.
                    FlexNet.Feature.SetAttribute(mvarJobHandle, String.Empty)
                End If

                If (UseSharedJob) Then
                    SharedJobHandle = mvarJobHandle
                End If
            Else
                ActivationUtilityInst = New FlexNet.ActivationUtility()
                mvarJobHandle = SharedJobHandle
            End If
        Catch ex As Exception
            ' A failure at any step returns False and can leave the job handle partly set up.
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Disposes the utility, then frees the job and init handles and zeroes them; an exception
    ''' at any step skips the steps after it and returns False.
    ''' </summary>
    Public Function ClassUnInitialize() As Boolean
        Try
            ActivationUtilityInst.Dispose()
            FlexNet.Feature.FreeJob(mvarJobHandle)
            FlexNet.Feature.CleanupHandle(mvarInitHandle)
            mvarJobHandle = Nothing
            mvarInitHandle = Nothing
            ' The shared handle is cleared only when this instance uses sharing, so that
            ' SetJobHandle in other instances creates a new job instead of reusing the freed
            ' one.
            If (UseSharedJob) Then
                SharedJobHandle = Nothing
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' In server mode it first compares the borrowed fulfillment ID with the one saved in
    ''' settings, then checks out one seat of ProductID and ProductLicenseVersion, building a
    ''' localized message in strMsg either way.
    ''' </summary>
    Private Function LicenseCheckOut(ByRef strMsg As String) As Boolean
        SetJobHandle()
        Dim useLicenseServer As Boolean = Not oUtility.LockIsStandAlone()
        If useLicenseServer Then
            Dim fullfillmentId As String = String.Empty
            Dim ExpirationDate As String = String.Empty
            Dim licenseStatus1 As String = String.Empty

            ' Errors while reading the borrow state are ignored, and the checkout below still
            ' runs.
            Try
                'split into three
                ActivationUtilityInst.GetBorrowedProduct(fullfillmentId, ExpirationDate, licenseStatus1)
                ' When the borrowed ID has changed, for example from a saved empty string to
                ' "FR1", all handles are zeroed so that ClassInitialize builds a new job, and
                ' "FR1" is saved; on the next call the two IDs match and nothing is rebuilt.
                If My.Settings.FullfillmentID <> fullfillmentId Then
                    mvarJobHandle = Nothing
                    mvarInitHandle = Nothing
                    SharedJobHandle = Nothing
                    ClassInitialize()
                    My.Settings.FullfillmentID = fullfillmentId
                    My.Settings.Save()

                End If

            Catch ex As Exception

            End Try


        End If
        Try


            Dim outHandle As IntPtr = IntPtr.Zero
            Dim eRet As Feature.ReturnValues

            eRet = Feature.CheckOut(mvarJobHandle, My.Resources.ProductID, My.Resources.ProductLicenseVersion, LicenseQuantity, outHandle)
            If eRet = Feature.ReturnValues.success Then
                strMsg = My.Resources.ProductID & " " & oResManager.GetString("LicenseCheckedOut")
                Return True
            Else

                ' License not successful, show the errors details
                Dim errorString As String = Feature.GetErrorString(mvarJobHandle)
                strMsg = My.Resources.ProductID & "  " & oResManager.GetString("LicenseCheckoutFailed")
                ' The job's own error text is used when there is any; otherwise the message
                ' falls back to the description of the return value.
                If errorString.Length > 0 Then
                    strMsg = strMsg & Environment.NewLine & oResManager.GetString("Errors") & errorString
                Else
                    strMsg = strMsg & Environment.NewLine & oResManager.GetString("Errors") & CommonLibrary.GetDescriptionForEnum(eRet)
                End If
            End If
        Catch ex As Exception
            strMsg = oResManager.GetString("LicenseCheckoutFailed") & Environment.NewLine & ex.Message
        End Try
        ' Both the failed-checkout branch and the exception branch return False here.
        Return False
    End Function


    ''' <summary>
    ''' Returns True unless CheckIn throws; the value CheckIn returns is not examined.
    ''' </summary>
    Public Function LicenseCheckIn() As Boolean
        Try
            SetJobHandle()
            ''Check it back in
            Feature.CheckIn(mvarJobHandle, My.Resources.ProductID)
        Catch errVal As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' In server mode it checks a seat out and parses the licence string of the form
    ''' type|serial; in standalone mode it returns the vendor data of the permanent standalone
    ''' licence. Every other case and every exception gives an empty string.
    ''' </summary>
    Public Function LicenseSerialNumber() As String
        Dim useLicenseServer As Boolean = Not oUtility.LockIsStandAlone() ' network license
        SetJobHandle()
        Try


            If useLicenseServer Then
                Dim slicense As String
                Dim outHandle As IntPtr = IntPtr.Zero
                ' The checkout is done to obtain the licence string through outHandle;
                ' bSuccess is not read afterwards.
                Dim bSuccess As Boolean = (Feature.CheckOut(mvarJobHandle, My.Resources.ProductID, My.Resources.ProductLicenseVersion, LicenseQuantity, outHandle) <> 0)
                slicense = Marshal.PtrToStringAnsi(outHandle)
                ' Marshal.PtrToStringAnsi gives Nothing for a zero pointer, and VB string
                ' comparison treats Nothing as equal to "", so both cases end here.
                If slicense = "" Then
                    Return String.Empty
                End If

                ' "P|ABC-123" splits into "P" and "ABC-123", and the second field is returned
                ' trimmed.
                Dim aLicense() As String = slicense.Split("|")
                If aLicense.Length > 1 Then
                    Return aLicense(1).Trim()
                Else
                    Return String.Empty
                End If

            Else
                Dim productLicense As ProductLicenseSpecification =
                    ActivationUtilityInst.GetPermanentSALicense()
                If productLicense IsNot Nothing Then
                    ' The vendor data is cached in mvrSerialNo as well as returned.
                    mvrSerialNo = productLicense.GetVendorData()
                    Return mvrSerialNo
                Else
                    Return String.Empty

                End If
            End If


        Catch


        End Try
        Return String.Empty

    End Function

    ''' <summary>
    ''' Checks a seat out and straight back in to read the licence type. The result is False
    ''' only when the string has at least two fields and the first one, trimmed and upper-cased,
    ''' is not "P": "T|X" gives False, " p |X" gives True. An empty string, a single field and
    ''' any exception all give True.
    ''' </summary>
    Friend Function isPermanentNetworkLicense() As Boolean
        SetJobHandle()
        Try
            Dim slicense As String
            Dim outHandle As IntPtr = IntPtr.Zero
            Dim bSuccess As Boolean = (Feature.CheckOut(mvarJobHandle, My.Resources.ProductID, My.Resources.ProductLicenseVersion, LicenseQuantity, outHandle) <> 0)
            Feature.CheckIn(mvarJobHandle, My.Resources.ProductID)
            slicense = Marshal.PtrToStringAnsi(outHandle)
            If slicense <> "" Then
                Dim aLicense() As String = slicense.Split("|")
                If aLicense.Length > 1 Then
                    ' Zero based  0-"Type"   1-"SerialNo"

                    If aLicense(0).Trim().ToUpper() = "P" Then
                        Return True
                    End If
                    Return False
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
    ''' Returns the entitlement ID of the first licence found: the permanent standalone licence,
    ''' then GetProductLicenseSpecification(True), then GetProductLicenseSpecification(False).
    ''' If none is found it returns an empty string.
    ''' </summary>
    Public Function GetDiskID() As String
        Dim productLicense As ProductLicenseSpecification =
              ActivationUtilityInst.GetPermanentSALicense()
        If productLicense Is Nothing Then
            productLicense = ActivationUtilityInst.GetProductLicenseSpecification(True)
        End If
        If productLicense IsNot Nothing Then
            Return productLicense.GetEntitlementId()
        End If

        productLicense = ActivationUtilityInst.GetProductLicenseSpecification(False)
        If productLicense IsNot Nothing Then
            Return productLicense.GetEntitlementId()
        End If

        Return String.Empty

    End Function

    ''' <summary>
    ''' Only standalone machines without a permanent standalone licence go through the
    ''' activation dialog; server mode goes straight to checkout.
    ''' </summary>
    Public Function CheckLicense() As Boolean
        Try
            Dim strMsg As String = String.Empty
            Dim useLicenseServer As Boolean = Not oUtility.LockIsStandAlone()
            If Not useLicenseServer Then
                If Not ActivationUtilityInst.IsPermanentSALicenseExist() Then
                    ' AuthorizationRequired returns True once the licence is valid or
                    ' activation went through, so this branch runs when the user cancelled or
                    ' the dialog failed.
                    If Not AuthorizationRequired(strMsg) Then

                        If strMsg.Trim() <> String.Empty Then
                            MsgBox(strMsg, vbCritical, MsgboxCaption)
                        End If
                        ' This checkout's result and message are discarded, and the method
                        ' returns False regardless.
                        LicenseCheckOut(strMsg)

                        Return False
                    End If
                End If
            End If
            If Not LicenseCheckOut(strMsg) Then
                If strMsg.Trim() <> String.Empty Then
                    MsgBox(strMsg, vbCritical, MsgboxCaption)
                End If
                Return False
            End If

        Catch ex As Exception
            ' Exceptions give False without showing any message.
            Return False    ' if message appears then do not run window
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Always succeeds and leaves strMsg unchanged.
    ''' </summary>
    Public Function CheckLicenseOnCommandRun(ByRef strMsg As String) As Boolean
        ' Note:These is needed only if concept of Timer running on particular windows is used to check for 
        ' validity of the license every so often
        Return True
    End Function

    ''' <summary>
    ''' Returns True without showing the form when a valid permanent licence already exists, and
    ''' True for any dialog result except Cancel. It returns False on Cancel, which is also what
    ''' WinForms reports when a modal form is closed with the close box; any exception returns
    ''' False with its message in strMsg.
    ''' </summary>
    Public Function AuthorizationRequired(ByRef strMsg As String) As Boolean
        Try

            ' Specify the resource manager that is to be used for this project's forms.
            LicenseAuthorization.SetResourceManager(Me.oResManager)


            Dim passedActivity As ActivityModes = ActivityModes.Activation

            Dim mainForm As New LicenseAuthorization(passedActivity, False)
            If (mainForm.HasValidPermanentLicense()) Then
                mainForm = Nothing
                Return True                                             'Do Not display form
            End If

            If (mainForm.ShowDialog() <> Windows.Forms.DialogResult.Cancel) Then
                mainForm = Nothing
                Return True                                             'Do Not display form
            End If

            mainForm = Nothing
            Return False                                                ' If not activated then return false to stop running the command/utility
        Catch ex As Exception
            strMsg = ex.Message
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Replaces ActivationUtilityInst with a fresh instance for the reset, then disposes it
    ''' once the reset is done.
    ''' </summary>
    Public Sub ResetTrialASR()
        ActivationUtilityInst = New FlexNet.ActivationUtility()
        ActivationUtilityInst.ResetTrialASR()
        ActivationUtilityInst.Dispose()
    End Sub

#End Region

#Region "Private members"
    Private MsgboxCaption As String
    ''' <summary>
    ''' Provides the localized message texts and the message box caption.
    ''' </summary>
    Private oResManager As ResManager         ' Localization Resource Manager for the project
    ''' <summary>
    ''' Written by LicenseSerialNumber in standalone mode.
    ''' </summary>
    Private mvrSerialNo As String
    Private CProductVersion As String
    Private NoDays As Integer
    ''' <summary>
    ''' Every checkout in this class asks for one seat.
    ''' </summary>
    Private Const LicenseQuantity As Integer = 1
    ''' <summary>
    ''' Zero until a job is created or copied from SharedJobHandle; SetJobHandle tests for Zero
    ''' to decide whether to initialize.
    ''' </summary>
    Private mvarJobHandle As IntPtr = Nothing
    ''' <summary>
    ''' Filled by Feature.InitializeHandle and released by ClassUnInitialize.
    ''' </summary>
    Private mvarInitHandle As IntPtr = Nothing
    Private ActivationUtilityInst As FlexNet.ActivationUtility
    Private mvarUseSharedJob As Boolean = True


    ''' <summary>
    ''' Loads only the resources and caption; licensing starts with ClassInitialize or with the
    ''' first member that calls SetJobHandle.
    ''' </summary>
    Public Sub New()
        oResManager = New ResManager
        MsgboxCaption = oResManager.GetString("PelreRio")
    End Sub

#End Region

#Region "IDisposable Support"
    ' To detect redundant calls
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only sets the flag; the FlexNet handles are released by ClassUnInitialize, not here.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub
    ''' <summary>
    ''' Initializes lazily: the first instance with no shared job runs ClassInitialize, and a
    ''' later instance copies SharedJobHandle. If initialization fails the handle stays Zero,
    ''' and the next call tries again.
    ''' </summary>
    Private Sub SetJobHandle()
        If mvarJobHandle = IntPtr.Zero Then
            If SharedJobHandle = IntPtr.Zero Then
                ClassInitialize()
            Else
                mvarJobHandle = SharedJobHandle
            End If
        End If
        ' Needed because copying the shared handle does not create the utility that
        ' IsTrialLicense and the serial-number lookup use.
        If ActivationUtilityInst Is Nothing Then
            ActivationUtilityInst = New FlexNet.ActivationUtility
        End If
    End Sub
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Dispose(True) has already run, so the finalizer is not needed.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
