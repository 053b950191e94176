Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Globalization
Imports System.Threading

Imports HyDrawCAD_CompositeTranscation

Namespace FlexNet
''' <summary>
''' Every license object this class builds (LicenseSpecification, TrialLicensing, ActivationBorrow,
''' compTranUtil) is given the one AppLibrary created in the constructor. Each query keeps only
''' records whose product ID equals My.Resources.ProductID, and compares their version against
''' My.Resources.ProductLicenseVersion to tell current, older and newer records apart. Dispose
''' releases AppLibrary together with the GCHandle set up for status callbacks.
''' </summary>
Public Class ActivationUtility : Implements IDisposable


    'if the EntitlementID is passed to the sample, then this value will be ignored.
    Private Const DefaultEntitlementId As String = "ENTL_JalnoVikCAD_900_STA"

    ''' <summary>
    ''' Signature for a caller's progress hook. Returning False makes StatusCallbackMethod report 1
    ''' back to the library, and returning True reports 0.
    ''' </summary>
    Public Delegate Function StatusCallback(ByVal oldStatus As UInteger, ByVal newStatus As UInteger) As Boolean
    ''' <summary>
    ''' Kept in a field so that the delegate passed to AppLibrary in SetCommDetails stays reachable
    ''' for the garbage collector while this object lives.
    ''' </summary>
    Private MyStatusCallback As CommonLibrary.StatusCallback = Nothing
    ''' <summary>
    ''' Caller hook set through SetStatusCallback. It may stay Nothing, and StatusCallbackMethod
    ''' checks for that on every call.
    ''' </summary>
    Private ParentStatusCallback As StatusCallback = Nothing
    ''' <summary>
    ''' Allocated in SetCommDetails and passed to the library as an IntPtr. StaticStatusCallback
    ''' turns it back into this instance, and Dispose frees it if it is allocated.
    ''' </summary>
    Private GCHandleThis As GCHandle

    ''' <summary>
    ''' Backing field for Instance. It stays Nothing until Instance is first read.
    ''' </summary>
    Private Shared _instance As ActivationUtility


    Private AppLibrary As CommonLibrary

    ''' <summary>
    ''' The first read constructs the shared object, which also runs the service install in the
    ''' constructor. Later reads return that same object.
    ''' </summary>
    Public ReadOnly Property Instance As ActivationUtility
        Get
            If _instance Is Nothing Then _instance = New ActivationUtility

            Return _instance
        End Get
    End Property


    ''' <summary>
    ''' Repairs local trusted storage first. Only if the repair returns True does it load the trial
    ''' ASR file and reset it against the records read by PopulateFromTrustedStorage. An exception
    ''' from any step is turned into a message box that shows the exception text.
    ''' </summary>
    Public Sub ResetTrialASR()
        Try
            Dim bRes As Boolean = False

            Dim tl As FlextNet.TrialLicensing = _preLocalActivation()

            ' The repair result is the gate: when it is False, the ASR is neither read nor reset.
            bRes = tl.RepairLocalTrustedStorage(tl.GetHandle())

            Dim sLeftASR As String = "JalnoVikCAD_STA_Trial.asr"
            If (bRes) Then
                Dim sASRBuffer As String
                ' This spec's handle identifies the storage that ResetASRFromBuffer works on, so
                ' it is populated before the call and disposed after it.
                Dim mLicenseSpec As LicenseSpecification = New LicenseSpecification(AppLibrary)
                mLicenseSpec.PopulateFromTrustedStorage()
                sASRBuffer = GetBufferstringFromFile(sLeftASR)

                tl.ResetASRFromBuffer(mLicenseSpec.GetHandle(), sASRBuffer)

                mLicenseSpec.Dispose()
            End If

            tl.Dispose()
            MsgBox("Reset trial ASR successful.")
        Catch ex As Exception
            MsgBox("Reset trial ASR Unsuccessful." + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Shared, so the service can be installed without building an instance and so without creating
    ''' an AppLibrary.
    ''' </summary>
    Friend Shared Sub InstallService()
        ActivationServiceInstaller.Install()
    End Sub

    Public Sub UnInstallService()
        ActivationServiceInstaller.UnInstall()
    End Sub

    ''' <summary>
    ''' Installs the licensing service and then creates the application library. If either step
    ''' throws, the exception is discarded and AppLibrary stays Nothing, so every later method that
    ''' hands AppLibrary to a license object depends on this constructor having succeeded.
    ''' </summary>
    Public Sub New()
        Try

            ActivationServiceInstaller.Install()

            AppLibrary = CommonLibrary.CreateApplicationLibrary()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Builds a text report from all records, trusted or not. For the current version it appends
    ''' every record that is not a served activation, and stops at the first publisher activation.
    ''' For a newer version it appends only a publisher activation, then stops. Older versions are
    ''' never reported. Example: records in the order current trial, current publisher activation,
    ''' newer publisher activation give two lines, because the loop ends at the second record.
    ''' </summary>
    Public Function TrustedStorageContents() As String
        Dim numberOfProducts As UInteger
        Dim tslicenses As LicenseSpecification = GetLicenseSpecifications(False)
        numberOfProducts = tslicenses.GetNumberProducts()
        Dim report As New StringBuilder()
        ' The literal 1 is an Integer, so numberOfProducts - 1 is evaluated as Long. With zero
        ' products the loop runs 0 To -1, and the body never executes.
        For i As Integer = 0 To CInt(numberOfProducts - 1)
            Dim prodSpec As ProductLicenseSpecification = tslicenses.GetProduct(i)
            ' Both version values are strings, so equal, greater and less are string comparisons
            ' made character by character, not numeric ones.
            If (prodSpec.GetProductId() = My.Resources.ProductID) Then
                If (prodSpec.GetProductVersionNo() = My.Resources.ProductLicenseVersion) Then
                    If (prodSpec.GetFulfillmentType() <> FulfillmentTypes.servedActivation) Then
                        report.AppendLine(prodSpec.ToString())
                        If (prodSpec.GetFulfillmentType() = FulfillmentTypes.publisherActivation) Then
                            Exit For
                        End If
                    End If
                ElseIf (prodSpec.GetProductVersionNo() > My.Resources.ProductLicenseVersion) Then
                    If (prodSpec.GetFulfillmentType() = FulfillmentTypes.publisherActivation) Then
                        report.AppendLine(prodSpec.ToString())
                        Exit For
                    End If
                End If
            End If
        Next
        tslicenses.Dispose()

        Return report.ToString()
    End Function

    ''' <summary>
    ''' Looks only at current-version records. A publisher activation without an expiration date
    ''' sets IsPermanent to True and ends the scan, returning the default DateTime. Otherwise the
    ''' result is the latest expiration among trial records. Example: trials expiring at T1 and at a
    ''' later T2 give T2. With no trial and no permanent record, the result is the default DateTime
    ''' and IsPermanent stays False.
    ''' </summary>
    Private Function GetMaxExpirationDateOfSameVersion(ByVal olicenseSpec As LicenseSpecification, ByRef IsPermanent As Boolean) As DateTime
        Dim TrialExpirationDate As DateTime
        TrialExpirationDate = New DateTime
        IsPermanent = False
        Dim bTrial As Boolean = False
        Dim numberOfProducts As UInteger = olicenseSpec.GetNumberProducts()
        For i As Integer = 0 To CInt(numberOfProducts - 1)
            Dim prodSpec As ProductLicenseSpecification = olicenseSpec.GetProduct(i)
            If (prodSpec.GetProductId() = My.Resources.ProductID) And (prodSpec.GetProductVersionNo() = My.Resources.ProductLicenseVersion) Then
                Dim feulfilmentType As FulfillmentTypes = prodSpec.GetFulfillmentType()
                ' A record with no expiration date counts only when it is a publisher activation.
                ' A dated publisher activation is ignored here.
                Dim ExpDate As DateTime? = prodSpec.GetExpirationDate
                If (Not ExpDate.HasValue) Then
                    If (feulfilmentType = FulfillmentTypes.publisherActivation) Then
                        IsPermanent = True
                        ' Assigning Nothing to a DateTime gives its default value, the same as the
                        ' initial value, so callers cannot tell this case from "no trial" except
                        ' by IsPermanent.
                        TrialExpirationDate = Nothing
                        Exit For
                    End If
                Else
                    If (feulfilmentType = FulfillmentTypes.trial) Then
                        ' The first trial found seeds the maximum. Later trials replace it only
                        ' when strictly later, so ties keep the first.
                        If (bTrial = False) Then
                            TrialExpirationDate = prodSpec.GetExpirationDate()
                            bTrial = True
                        Else
                            Dim tempTrialDate As DateTime = prodSpec.GetExpirationDate()
                            If tempTrialDate > TrialExpirationDate Then
                                TrialExpirationDate = tempTrialDate
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Return TrialExpirationDate

    End Function

    ''' <summary>
    ''' Deletes every current-version publisher activation found in all records, trusted or not.
    ''' Trials, served records and other versions are left alone.
    ''' </summary>
    Public Sub DeleteFulfilmentRecord()
        Dim IscurrentVersionPermanetLicExist As Boolean = False
        Dim tslicenses As LicenseSpecification = GetLicenseSpecifications(False)
        Dim numberOfProducts As UInteger = tslicenses.GetNumberProducts()
        For i As Integer = 0 To CInt(numberOfProducts - 1)
            Dim prodSpec As ProductLicenseSpecification = tslicenses.GetProduct(i)
            If (prodSpec.GetProductId() = My.Resources.ProductID) Then
                If (prodSpec.GetProductVersionNo() = My.Resources.ProductLicenseVersion) Then
                    Dim feulfilmentType As FulfillmentTypes = prodSpec.GetFulfillmentType()
                    If (feulfilmentType = FulfillmentTypes.publisherActivation) Then
                        tslicenses.DeleteFulfillmentRecord(prodSpec)
                    End If
                End If

            End If

        Next
        tslicenses.Dispose()

    End Sub

    ''' <summary>
    ''' First computes, over the same record set, whether a current-version permanent exists and the
    ''' latest current-version trial expiry, then deletes. Older-version records are deleted only
    ''' when that permanent exists. Current-version trials are all deleted when it exists; otherwise
    ''' only those expiring strictly before the latest are deleted. Example: trials expiring on days
    ''' 5, 9 and 9 lose the day-5 record and keep both day-9 ones. Newer versions are never deleted.
    ''' </summary>
    Public Sub DeleteTrialAndOldVersionFulfilmentRecords()
        Dim IscurrentVersionPermanetLicExist As Boolean = False
        Dim tslicenses As LicenseSpecification = GetLicenseSpecifications(False)
        Dim numberOfProducts As UInteger = tslicenses.GetNumberProducts()
        Dim MaxExpDate As DateTime = GetMaxExpirationDateOfSameVersion(tslicenses, IscurrentVersionPermanetLicExist)
        For i As Integer = 0 To CInt(numberOfProducts - 1)
            Dim prodSpec As ProductLicenseSpecification = tslicenses.GetProduct(i)
            If (prodSpec.GetProductId() = My.Resources.ProductID) Then
                If (prodSpec.GetProductVersionNo() < My.Resources.ProductLicenseVersion) Then
                    If (IscurrentVersionPermanetLicExist = True) Then
                        tslicenses.DeleteFulfillmentRecord(prodSpec)
                    End If
                ElseIf (prodSpec.GetProductVersionNo() = My.Resources.ProductLicenseVersion) Then
                    Dim feulfilmentType As FulfillmentTypes = prodSpec.GetFulfillmentType()
                    If (feulfilmentType = FulfillmentTypes.trial) Then
                        If (IscurrentVersionPermanetLicExist = True) Then
                            tslicenses.DeleteFulfillmentRecord(prodSpec)
                        Else
                            If (CDate(prodSpec.GetExpirationDate()) < MaxExpDate) Then
                                tslicenses.DeleteFulfillmentRecord(prodSpec)
                            End If
                        End If

                    End If
                End If

            End If

        Next
        tslicenses.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the first current-version record that is not a served activation, whose type matches
    ''' IsTrialLicense (trial or not trial), and whose trust matches validOnly. True requires
    ''' fullyTrusted, but False requires anything other than fullyTrusted, so False finds only
    ''' records that are not fully trusted. Unlike the public overload, a miss throws
    ''' ProductLicenseSpecificationNotFound instead of returning Nothing. Example: IsRepairNeeded
    ''' passes False, False and so finds a non-trial record that is not fully trusted.
    ''' </summary>
    Private Function GetProductLicenseSpecification(validOnly As Boolean, IsTrialLicense As Boolean) As ProductLicenseSpecification
        Dim tslicenses As LicenseSpecification = New LicenseSpecification(AppLibrary)
        tslicenses = GetLicenseSpecifications(validOnly)
        Dim numberOfProducts As UInteger = tslicenses.GetNumberProducts()

        For i As Integer = 0 To CInt(numberOfProducts - 1)
            Dim prodSpec As ProductLicenseSpecification = tslicenses.GetProduct(i)
            Dim feulfilmentType As FulfillmentTypes = prodSpec.GetFulfillmentType()
            If (prodSpec.GetProductId() = My.Resources.ProductID) And (prodSpec.GetProductVersionNo() = My.Resources.ProductLicenseVersion) Then
                If (feulfilmentType <> FulfillmentTypes.servedActivation) Then
                    Dim licid As String = prodSpec.GetFulfillmentId()
                    Dim strFeatureLines As String = prodSpec.GetFeatureLines()
                    Dim prodTrustFlags As TrustFlags = prodSpec.GetTrustFlags()
                    If (feulfilmentType = FulfillmentTypes.trial) Then
                        If IsTrialLicense = False Then
                            Continue For
                        End If
                    Else
                        If IsTrialLicense = True Then
                            Continue For
                        End If
                    End If

                    ' The trust test runs after the type test, so a record of the wrong type is
                    ' skipped whatever its trust flags are.
                    If (validOnly) Then
                        If (prodTrustFlags <> TrustFlags.fullyTrusted) Then
                            Continue For
                        End If
                    ElseIf (prodTrustFlags = TrustFlags.fullyTrusted) Then
                        Continue For
                    End If
                    Return prodSpec
                End If
                Continue For
            End If

        Next
        Throw (New ProductLicenseSpecificationNotFound())
    End Function

    ''' <summary>
    ''' Returns the first current-version record that is not a served activation, with no trial or
    ''' trust filtering beyond how the records were read, or Nothing when there is none. Expiration
    ''' relies on the Nothing result.
    ''' </summary>
    Public Function GetProductLicenseSpecification(validOnly As Boolean) As ProductLicenseSpecification
        Dim tslicenses As LicenseSpecification = GetLicenseSpecifications(validOnly)
        Dim numberOfProducts As UInteger = tslicenses.GetNumberProducts()
        For i As Integer = 0 To CInt(numberOfProducts - 1)
            Dim prodSpec As ProductLicenseSpecification = tslicenses.GetProduct(i)
            If (prodSpec.GetFulfillmentType <> FulfillmentTypes.servedActivation) Then
                If (prodSpec.GetProductId() = My.Resources.ProductID) And (prodSpec.GetProductVersionNo() = My.Resources.ProductLicenseVersion) Then
                    Return prodSpec
                End If
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' True reads through PopulateFromTrustedStorage and False through
    ''' PopulateAllFromTrustedStorage. Each call builds a new LicenseSpecification, which the caller
    ''' disposes.
    ''' </summary>
    Private Function GetLicenseSpecifications(validOnly As Boolean) As LicenseSpecification


        Dim tslicenses As LicenseSpecification = New LicenseSpecification(AppLibrary)
        If validOnly = True Then
            tslicenses.PopulateFromTrustedStorage()
        Else
            tslicenses.PopulateAllFromTrustedStorage()
        End If
        Return tslicenses
    End Function

    ''' <summary>
    ''' Each call returns a new TrialLicensing bound to AppLibrary. LocalActivate and ResetTrialASR
    ''' dispose it when they finish.
    ''' </summary>
    Private Function _preLocalActivation() As FlextNet.TrialLicensing
        Dim tl As FlextNet.TrialLicensing = New FlextNet.TrialLicensing(AppLibrary)

        Return tl
    End Function

    ''' <summary>
    ''' Follows the same repair-then-load steps as ResetTrialASR, but adds the ASR named in
    ''' My.Resources.ASRFileName instead of resetting. There is no Catch, so any exception reaches
    ''' the caller.
    ''' </summary>
    Public Sub LocalActivate()
        Dim bRes As Boolean = False

        Dim tl As FlextNet.TrialLicensing = _preLocalActivation()

        bRes = tl.RepairLocalTrustedStorage(tl.GetHandle())

        Dim sLeftASR As String = My.Resources.ASRFileName
        If (bRes) Then
            Dim sASRBuffer As String
            Dim mLicenseSpec As LicenseSpecification = New LicenseSpecification(AppLibrary)
            mLicenseSpec.PopulateFromTrustedStorage()
            sASRBuffer = GetBufferstringFromFile(sLeftASR)

            tl.AddASRFromBuffer(mLicenseSpec.GetHandle(), sASRBuffer)
            mLicenseSpec.Dispose()
        End If

        tl.Dispose()
    End Sub

    ''' <summary>
    ''' Returns -1 when the first current-version non-trial record that is not fully trusted is a
    ''' publisher activation, and 0 otherwise. When no such record exists, the private overload
    ''' throws and the Catch supplies the 0.
    ''' </summary>
    Public Function IsRepairNeeded() As Integer
        Try
            Dim prodSpec As ProductLicenseSpecification = GetProductLicenseSpecification(False, False)
            If (prodSpec Is Nothing) Then
                Return 0
            Else
                Dim FT As FulfillmentTypes = prodSpec.GetFulfillmentType()
                If (FT = FulfillmentTypes.publisherActivation) Then
                    Return -1
                End If
            End If
        Catch ex As Exception
            Return 0
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' True only when the first fully trusted, current-version, non-trial, non-served record is a
    ''' publisher activation. The overload throws when there is no such record, and that also yields
    ''' False.
    ''' </summary>
    Public Function IsProductActivated() As Boolean
        Try
            Dim prodSpec As ProductLicenseSpecification = GetProductLicenseSpecification(True, False)
            If (prodSpec Is Nothing) Then
                Return False
            Else
                Dim FT As FulfillmentTypes = prodSpec.GetFulfillmentType()
                If (FT = FulfillmentTypes.publisherActivation) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' A fully trusted publisher activation for the current or a newer version takes precedence and
    ''' makes this False. Otherwise it is True when a fully trusted current-version trial exists.
    ''' The overload returns only trial-type records here, so the type check passes whenever a
    ''' record is found.
    ''' </summary>
    Public Function IsTrialLicense() As Boolean
        If IsPermanentSALicenseExist() = True Then
            Return False
        End If
        Try
            Dim prodSpec As ProductLicenseSpecification = GetProductLicenseSpecification(True, True)
            If (prodSpec Is Nothing) Then
                Return False
            Else
                Dim FT As FulfillmentTypes = prodSpec.GetFulfillmentType()
                If (FT = FulfillmentTypes.trial) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Runs every current-version record in the chosen set through GetVendorDataByIndex with the
    ''' caller's dictionary, served activations included, in storage order.
    ''' </summary>
    Public Sub GetVendorDictionary(ByRef oVEndorDict As Dictionary(Of String, String), ByVal ValidOnly As Boolean)

        Dim tslicenses As LicenseSpecification = GetLicenseSpecifications(ValidOnly)
        Dim numberOfProducts As UInteger = tslicenses.GetNumberProducts()
        For i As Integer = 0 To CInt(numberOfProducts - 1)
            Dim prodSpec As ProductLicenseSpecification = tslicenses.GetProduct(i)
            If (prodSpec.GetProductId() = My.Resources.ProductID) _
                And (prodSpec.GetProductVersionNo() = My.Resources.ProductLicenseVersion) Then


                prodSpec.GetVendorDataByIndex(oVEndorDict)

            End If
        Next
        tslicenses.Dispose()

    End Sub

    ''' <summary>
    ''' Returns the vendor data of the first trusted-read current-version record of any fulfillment
    ''' type, or String.Empty when there is none. The spec is disposed on both paths.
    ''' </summary>
    Public Function GetVendorData() As String
        Dim tslicenses As LicenseSpecification = GetLicenseSpecifications(True)
        Dim numberOfProducts As UInteger = tslicenses.GetNumberProducts()
        For i As Integer = 0 To CInt(numberOfProducts - 1)
            Dim prodSpec As ProductLicenseSpecification = tslicenses.GetProduct(i)
            If (prodSpec.GetProductId() = My.Resources.ProductID) _
                And (prodSpec.GetProductVersionNo() = My.Resources.ProductLicenseVersion) Then


                Dim strVendorData As String = prodSpec.GetVendorData()
                tslicenses.Dispose()
                Return strVendorData
            End If
        Next
        tslicenses.Dispose()
        Return String.Empty

    End Function


    ''' <summary>
    ''' Copies the response into unmanaged memory as a null-terminated ANSI string and passes the
    ''' pointer to compTranUtil. Characters outside the system ANSI code page do not survive this
    ''' conversion. The result and ErrMsg come straight from ProcessResponse.
    ''' </summary>
    Public Function ProcessActivationResponse(response As String, ByRef ErrMsg As String) As Boolean
        Dim CompTransUtil = New compTranUtil(AppLibrary.Handle, False)
        Dim responseByteArray As IntPtr = Marshal.StringToHGlobalAnsi(response)
        Return CompTransUtil.ProcessResponse(responseByteArray, ErrMsg)
    End Function

    ''' <summary>
    ''' Performs the same steps as ProcessActivationResponse, for callers that handle responses
    ''' other than activation.
    ''' </summary>
    Public Function ProcessResponse(response As String, ByRef ErrMsg As String) As Boolean
        Dim CompTransUtil = New compTranUtil(AppLibrary.Handle, False)
        Dim responseByteArray As IntPtr = Marshal.StringToHGlobalAnsi(response)
        Return CompTransUtil.ProcessResponse(responseByteArray, ErrMsg)

    End Function


    ''' <summary>
    ''' Uses GetProductFulfilmentID(False), so the request carries the ID of a non-trial record that
    ''' is not fully trusted. When there is none, the ID is String.Empty.
    ''' </summary>
    Public Function GenerateRepairRequest(oVendorDict As Dictionary(Of String, String)) As String
        Dim sFRId As String = GetProductFulfilmentID(False)
        Dim CompTransUtil = New compTranUtil(oVendorDict, AppLibrary.Handle, False)
        Dim compTranActionInt32 As HyDrawCAD_CompositeTranscation.Action = HyDrawCAD_CompositeTranscation.Action.Repair
        Dim response As String = CompTransUtil.GenerateRequest(compTranActionInt32, sFRId, String.Empty, String.Empty)
        Return response
    End Function

    ''' <summary>
    ''' Uses the ID of a fully trusted non-trial record, or String.Empty when none exists, with the
    ''' Fulfill action.
    ''' </summary>
    Public Function GenerateActivationRequest(oVendorDict As Dictionary(Of String, String)) As String
        Dim sFRId As String = GetProductFulfilmentID(True)
        Dim CompTransUtil = New compTranUtil(oVendorDict, AppLibrary.Handle, False)
        Dim compTranActionInt32 As HyDrawCAD_CompositeTranscation.Action = HyDrawCAD_CompositeTranscation.Action.Fulfill
        Dim _response As String = CompTransUtil.GenerateRequest(compTranActionInt32, sFRId, String.Empty, String.Empty)
        CompTransUtil = Nothing
        Return _response
    End Function

    ''' <summary>
    ''' Pairs the fully trusted record's ID with the CureonTrustedDevice action. Apart from the
    ''' action, it is built the same way as the activation request.
    ''' </summary>
    Public Function GenerateReturnRequest(oVendorDict As Dictionary(Of String, String)) As String
        Dim sFRId As String = GetProductFulfilmentID(True)
        Dim CompTransUtil = New compTranUtil(oVendorDict, AppLibrary.Handle, False)
        Dim compTranActionInt32 As HyDrawCAD_CompositeTranscation.Action = HyDrawCAD_CompositeTranscation.Action.CureonTrustedDevice
        Dim sRequest As String = CompTransUtil.GenerateRequest(compTranActionInt32, sFRId, String.Empty, String.Empty)
        Return sRequest
    End Function

    ''' <summary>
    ''' Any failure, including the overload's not-found exception, becomes String.Empty, so request
    ''' builders always receive a string. The version check here compares trimmed values.
    ''' </summary>
    Private Function GetProductFulfilmentID(ByVal ValidOnly As Boolean) As String
        Try
            Dim prodSpec As ProductLicenseSpecification = GetProductLicenseSpecification(ValidOnly, False)
            If (prodSpec.GetProductId() = My.Resources.ProductID) AndAlso (prodSpec.GetProductVersionNo().Trim() = My.Resources.ProductLicenseVersion.Trim()) Then
                Dim sFRId As String = prodSpec.GetFulfillmentId()
                Return sFRId
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
        Return String.Empty
    End Function


    ''' <summary>
    ''' Switches the thread to en-US before formatting, because ToString("dd-MMM-yyyy") uses the
    ''' current culture. That gives an English three-letter month such as Mar, whatever the user's
    ''' locale. The borrow goes to ActivationServer, which must be set beforehand. On an exception,
    ''' errMessage receives the message and the result is False.
    ''' </summary>
    Public Function BorrowLicense(ExpireDate As DateTime, licenseVersion As String, ByRef errMessage As String) As Boolean
        Try
            Dim USCulture = New CultureInfo("en-US")
            Dim oldCulture As CultureInfo = Nothing
            Dim oldUICulture As CultureInfo = Nothing
            oldCulture = Thread.CurrentThread.CurrentCulture
            oldUICulture = Thread.CurrentThread.CurrentUICulture
            Thread.CurrentThread.CurrentCulture = USCulture
            Thread.CurrentThread.CurrentUICulture = USCulture
            Dim expdate As String = ExpireDate.ToString("dd-MMM-yyyy")
            Dim borrow = New FlextNet.ActivationBorrow(AppLibrary)
            borrow.DoBorrow(expdate, licenseVersion, Me.ActivationServer)
            borrow.Dispose()
            Thread.CurrentThread.CurrentCulture = oldCulture
            Thread.CurrentThread.CurrentUICulture = oldUICulture
        Catch ex As Exception
            errMessage = ex.Message
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Reads all records and reports the first served activation for the current or a newer version
    ''' that IsProductLicenseExpired does not flag. ExpDate is the short date in the current
    ''' culture, with " (*Broken*)" appended when the record is not fully trusted. FulfilID and
    ''' ProductVersion are written only when a record is found, while ExpDate is always reset. An
    ''' exception makes the result False with ExpDate empty.
    ''' </summary>
    Public Function GetBorrowedProduct(ByRef FulfilID As String, ByRef ExpDate As String, ByRef ProductVersion As String) As Boolean
        Dim found As Boolean = False
        ExpDate = String.Empty
        Try
            Dim asls As LicenseSpecification = GetLicenseSpecifications(False)
            Dim numberOfProducts = asls.GetNumberProducts()
            For i As Integer = 0 To CInt(numberOfProducts - 1)
                Dim prodSpec As ProductLicenseSpecification = asls.GetProduct(i)
                If (prodSpec.GetFulfillmentType() = FulfillmentTypes.servedActivation) _
                    AndAlso ((prodSpec.GetProductId() = My.Resources.ProductID) And (prodSpec.GetProductVersionNo() >= My.Resources.ProductLicenseVersion)) Then
                    If prodSpec.IsProductLicenseExpired() Then
                        Continue For
                    End If

                    FulfilID = prodSpec.GetFulfillmentId()
                    Dim tempdate As DateTime = prodSpec.GetExpirationDate()
                    ExpDate = tempdate.ToString("d")
                    If (prodSpec.GetTrustFlags() <> TrustFlags.fullyTrusted) Then
                        ExpDate = ExpDate & " (*Broken*)"
                    End If

                    ProductVersion = prodSpec.GetProductVersionNo()

                    found = True
                    Exit For
                End If
            Next
            asls.Dispose()

        Catch ex As Exception
            found = False
            ExpDate = String.Empty
        End Try
        Return found
    End Function

    ''' <summary>
    ''' Returns the served license with the given ID to ActivationServer. On failure strErr holds
    ''' the exception message; on success it is set to String.Empty. The early False return at the
    ''' top leaves strErr unchanged.
    ''' </summary>
    Public Function ReturnBorrowLicense(g_pszFRId As String, ByRef strErr As String) As Boolean
        Try
            If (g_pszFRId Is String.Empty) Then Return False
            Dim borrow = New FlextNet.ActivationBorrow(AppLibrary)
            borrow.ReturnBorrow(g_pszFRId, Me.ActivationServer)
            borrow.Dispose()
        Catch ex As Exception
            strErr = ex.Message
            Return False
        End Try

        strErr = String.Empty
        Return True
    End Function


#Region "Properties"

    Private _activationId As String
    ''' <summary>
    ''' Precedence for the getter: a non-empty set value wins, then a non-empty ENTITLEMENT_ID
    ''' environment variable, then the trimmed default constant. Example: with nothing set and the
    ''' variable undefined, the result is DefaultEntitlementId.
    ''' </summary>
    Public Property ActivationId As String
        Get
            If String.IsNullOrEmpty(_activationId) Then
                'Check if there is ENTITLMENT id as environmental variable
                Dim mlEntID As String = Environment.GetEnvironmentVariable("ENTITLEMENT_ID")

                If (Not (String.IsNullOrEmpty(mlEntID))) Then
                    Return mlEntID
                End If
            Else
                Return _activationId
            End If
            Return DefaultEntitlementId.Trim()
        End Get
        Set(ByVal value As String)
            _activationId = value
        End Set
    End Property

    ''' <summary>
    ''' The expiry of the first non-served current-version record read through the trusted path,
    ''' formatted as a short date in the current culture, or String.Empty when there is none.
    ''' </summary>
    Public ReadOnly Property Expiration As String
        Get
            Dim expDate As DateTime
            Dim prodSpec As ProductLicenseSpecification = GetProductLicenseSpecification(True)
            If (prodSpec Is Nothing) Then
                Return String.Empty
            End If
            expDate = prodSpec.GetExpirationDate()
            Return expDate.ToString("d")
        End Get
    End Property


    Private _expirationDate As DateTime? = Nothing
    Public WriteOnly Property ExpirationDate As DateTime?
        Set(value As DateTime?)
            _expirationDate = value
        End Set
    End Property

    Private _activationServer As String
    ''' <summary>
    ''' Read by BorrowLicense, ReturnBorrowLicense and SetCommDetails. It has no default, so it
    ''' stays Nothing until it is set.
    ''' </summary>
    Public Property ActivationServer As String
        Get
            Return _activationServer
        End Get
        Set(ByVal value As String)
            _activationServer = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as operationsServer. SetCommDetails uses this value to decide whether the status
    ''' callback and the proxy are installed.
    ''' </summary>
    Private _communicationType As CommunicationTypes = CommunicationTypes.operationsServer
    Public Property CommunicationType As CommunicationTypes
        Get
            Return _communicationType
        End Get
        Set(value As CommunicationTypes)
            _communicationType = value
        End Set
    End Property

    ''' <summary>
    ''' Initialised from My.Resources.VendorKey when the object is built. The setter can replace it.
    ''' </summary>
    Private _vendorDataKey As String = My.Resources.VendorKey

    Public Property sVendorDataKey() As String
        Get
            Return _vendorDataKey
        End Get
        Set(value As String)
            _vendorDataKey = value
        End Set
    End Property

    Private _vendorDataValue As String = String.Empty

    Public Property sVendorDataValue() As String
        Get
            Return _vendorDataValue
        End Get
        Set(value As String)
            _vendorDataValue = value
        End Set
    End Property

    ''' <summary>
    ''' The proxy is applied only by SetCommDetails, and only when this is non-empty and the
    ''' communication type is operationsServer.
    ''' </summary>
    Private _proxyHost As String
    Public Property ProxyHost As String
        Get
            Return _proxyHost
        End Get
        Set(value As String)
            _proxyHost = value
        End Set
    End Property

    Private _proxyPort As Integer
    Public Property ProxyPort As Integer
        Get
            Return _proxyPort
        End Get
        Set(value As Integer)
            _proxyPort = value
        End Set
    End Property

    Private _proxyUserName As String
    Public Property ProxyUserName As String
        Get
            Return _proxyUserName
        End Get
        Set(value As String)
            _proxyUserName = value
        End Set
    End Property

    Private _proxyPassword As String
    Public Property ProxyPassword As String
        Get
            Return _proxyPassword
        End Get
        Set(value As String)
            _proxyPassword = value
        End Set
    End Property



#End Region


#Region "Status Callback Support"

    ''' <summary>
    ''' Sends ActivationServer to the library. For operationsServer it also registers
    ''' StaticStatusCallback, passing a GCHandle to this instance as user data, and sets the proxy
    ''' when ProxyHost is non-empty. Any other communication type is sent as licenseServer, with no
    ''' callback and no proxy.
    ''' </summary>
    Private Sub SetCommDetails()
        AppLibrary.SetActivationServer(Me.ActivationServer)

        If (Me.CommunicationType = CommunicationTypes.operationsServer) Then
            AppLibrary.SetCommunicationType(Me.CommunicationType)

            'Set the Status callback method
            MyStatusCallback = New CommonLibrary.StatusCallback(AddressOf StaticStatusCallback)
            ' The handle keeps this instance reachable and gives the native side a stable IntPtr
            ' that StaticStatusCallback can turn back into this object.
            GCHandleThis = GCHandle.Alloc(Me)
            AppLibrary.SetStatusCallback(MyStatusCallback, GCHandle.ToIntPtr(GCHandleThis))
            If (Not String.IsNullOrEmpty(ProxyHost)) Then
                AppLibrary.SetProxy(ProxyHost, ProxyPort, ProxyUserName, ProxyPassword)
            End If
        Else
            AppLibrary.SetCommunicationType(CommunicationTypes.licenseServer)
        End If

    End Sub

    ''' <summary>
    ''' StatusCallbackMethod reads the field on every call, so a hook set later still takes effect
    ''' for later status changes.
    ''' </summary>
    Public Sub SetStatusCallback(callback As StatusCallback)
        ParentStatusCallback = callback
    End Sub

    Public Function HasStatusCallback() As Boolean
        Return Not (ParentStatusCallback Is Nothing)
    End Function

    ''' <summary>
    ''' Converts the caller's Boolean to the library's UInteger. Example: a hook that returns False
    ''' gives 1, while a hook that returns True, or no hook at all, gives 0.
    ''' </summary>
    Private Function StatusCallbackMethod(oldStatus As UInteger, newStatus As UInteger) As UInteger
        If ParentStatusCallback IsNot Nothing AndAlso Not ParentStatusCallback(oldStatus, newStatus) Then
            Return 1
        End If
        Return 0
    End Function


    ''' <summary>
    ''' Shared, because the library calls it as a plain function together with userData. It recovers
    ''' the instance from the GCHandle pointer, so the call is valid only while that handle is still
    ''' allocated, which Dispose ends.
    ''' </summary>
    Friend Shared Function StaticStatusCallback(userData As IntPtr, oldStatus As UInteger, newStatus As UInteger) As UInteger
        Dim _SampleUI As ActivationUtility = DirectCast(GCHandle.FromIntPtr(userData).Target, ActivationUtility)
        Return _SampleUI.StatusCallbackMethod(oldStatus, newStatus)
    End Function

#End Region

#Region "IDisposable Support"


    ''' <summary>
    ''' Only the disposing path releases anything; with disposing False nothing is freed. The flag
    ''' makes a second call do nothing.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Not AppLibrary Is Nothing Then
                    AppLibrary.Dispose()
                End If
                If (GCHandleThis.IsAllocated) Then
                    GCHandleThis.Free()
                End If
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region


#Region "Private Libraries Methods "

    ''' <summary>
    ''' Returns the first fully trusted publisher activation for the current or a newer version,
    ''' read through the trusted path, or Nothing when there is none.
    ''' </summary>
    Public Function GetPermanentSALicense() As ProductLicenseSpecification
        Dim olicenseSpecs As LicenseSpecification = New LicenseSpecification(AppLibrary)
        olicenseSpecs = GetLicenseSpecifications(True)
        Dim numberOfProducts As UInteger = olicenseSpecs.GetNumberProducts()
        If (numberOfProducts > 0) Then
            For i As Integer = 0 To CInt(numberOfProducts - 1)
                Dim prodSpec As ProductLicenseSpecification = olicenseSpecs.GetProduct(i)
                Dim feulfilmentType As FulfillmentTypes = prodSpec.GetFulfillmentType()
                If (prodSpec.GetProductId() = My.Resources.ProductID) And (prodSpec.GetProductVersionNo() >= My.Resources.ProductLicenseVersion) Then
                    If (feulfilmentType = FulfillmentTypes.publisherActivation) Then
                        If (prodSpec.GetTrustFlags() = TrustFlags.fullyTrusted) Then
                            Return prodSpec
                        End If
                    End If
                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Applies the same test as GetPermanentSALicense but returns only whether a match exists, and
    ''' disposes the spec. IsTrialLicense calls it so that a permanent license takes precedence over
    ''' a trial.
    ''' </summary>
    Public Function IsPermanentSALicenseExist() As Boolean
        Dim ols As LicenseSpecification = New LicenseSpecification(AppLibrary)
        ols = GetLicenseSpecifications(True)
        Dim bSALicExist As Boolean = False
        Dim numberOfProducts As UInteger = ols.GetNumberProducts()
        If (numberOfProducts > 0) Then
            For i As Integer = 0 To CInt(numberOfProducts - 1)
                Dim prodSpec As ProductLicenseSpecification = ols.GetProduct(i)
                Dim feulfilmentType As FulfillmentTypes = prodSpec.GetFulfillmentType()
                If (prodSpec.GetProductId() = My.Resources.ProductID) And (prodSpec.GetProductVersionNo() >= My.Resources.ProductLicenseVersion) Then
                    If (feulfilmentType = FulfillmentTypes.publisherActivation) Then
                        If (prodSpec.GetTrustFlags() = TrustFlags.fullyTrusted) Then
                            bSALicExist = True
                            Exit For
                        End If
                    End If
                End If
            Next
        End If
        ols.Dispose()
        Return bSALicExist
    End Function

    ''' <summary>
    ''' True when a publisher activation for a strictly newer version is among the records read
    ''' through the trusted path. Unlike the two methods above, it does not check the trust flags.
    ''' </summary>
    Public Function IsNewerVersionSALicense() As Boolean
        Dim ols As LicenseSpecification = New LicenseSpecification(AppLibrary)
        ols = GetLicenseSpecifications(True)
        Dim bSALicExist As Boolean = False
        Dim numberOfProducts As UInteger = ols.GetNumberProducts()
        If (numberOfProducts > 0) Then
            For i As Integer = 0 To CInt(numberOfProducts - 1)
                Dim prodSpec As ProductLicenseSpecification = ols.GetProduct(i)
                Dim feulfilmentType As FulfillmentTypes = prodSpec.GetFulfillmentType()
                If (prodSpec.GetProductId() = My.Resources.ProductID) And (prodSpec.GetProductVersionNo() > My.Resources.ProductLicenseVersion) Then
                    If (feulfilmentType = FulfillmentTypes.publisherActivation) Then
                        bSALicExist = True
                        Exit For
                    End If
                End If
            Next
        End If
        ols.Dispose()
        Return bSALicExist
    End Function

#End Region

End Class
End Namespace
