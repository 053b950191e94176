Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Globalization

Namespace FlexNet
    Public Class ProductLicenseSpecification
        Inherits FlextNet.FlexObject

        ''' <summary>
        ''' Each native getter returns a pointer into memory the native library owns, so the
        ''' wrappers below only read it with Marshal.PtrToStringAnsi and never free it.
        ''' </summary>
        <DllImport("lmgract.dll", EntryPoint:="flxActCommonProdLicSpcFeatureLineGet", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActCommonProdLicSpcFeatureLineGet(ByVal prodLicenseSpecHandle As IntPtr) As IntPtr
        End Function
        <DllImport("lmgract.dll", EntryPoint:="flxActCommonProdLicSpcFulfillmentIdGet", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActCommonProdLicSpcFulfillmentIdGet(ByVal prodLicenseSpecHandle As IntPtr) As IntPtr
        End Function
        <DllImport("lmgract.dll", EntryPoint:="flxActCommonProdLicSpcTrustFlagsGet", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActCommonProdLicSpcTrustFlagsGet(ByVal prodLicenseSpecHandle As IntPtr) As IntPtr
        End Function
        <DllImport("lmgract.dll", EntryPoint:="flxActCommonProdLicSpcFulfillmentTypeGet", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActCommonProdLicSpcFulfillmentTypeGet(ByVal prodLicenseSpecHandle As IntPtr) As IntPtr
        End Function
        <DllImport("lmgract.dll", EntryPoint:="flxActCommonProdLicSpcProductIdGet", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActCommonProdLicSpcProductIdGet(ByVal prodLicenseSpecHandle As IntPtr) As IntPtr
        End Function
        <DllImport("lmgract.dll", EntryPoint:="flxActCommonProdLicSpcEntitlementIdGet", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActCommonProdLicSpcEntitlementIdGet(ByVal prodLicenseSpecHandle As IntPtr) As IntPtr
        End Function
        <DllImport("lmgract.dll", EntryPoint:="flxActCommonProdLicSpcSuiteIdGet", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActCommonProdLicSpcSuiteIdGet(ByVal prodLicenseSpecHandle As IntPtr) As IntPtr
        End Function
        <DllImport("lmgract.dll", EntryPoint:="flxActCommonProdLicSpcExpDateGet", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActCommonProdLicSpcExpDateGet(ByVal prodLicenseSpecHandle As IntPtr) As IntPtr
        End Function
        <DllImport("lmgract.dll", EntryPoint:="flxActCommonProdLicSpcIsDisabled", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActCommonProdLicSpcIsDisabled(ByVal prodLicenseSpecHandle As IntPtr) As IntPtr
        End Function
        <DllImport("lmgract.dll", EntryPoint:="flxActCommonProdLicSpcVendorDataGetByKey", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActCommonProdLicSpcVendorDataGetByKey(ByVal prodLicenseSpecHandle As IntPtr, ByVal oKey As IntPtr, ByRef Value As IntPtr) As Boolean
        End Function
        <DllImport("lmgract.dll", EntryPoint:="flxActCommonProdLicSpcVendorDataGetByIndex", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActCommonProdLicSpcVendorDataGetByIndex(ByVal prodLicenseSpecHandle As IntPtr, ByVal oIndex As Integer, ByRef oKey As IntPtr, ByRef Value As IntPtr) As Boolean
        End Function
        <DllImport("lmgract.dll", EntryPoint:="flxActCommonProdLicSpcVendorDataGetCount", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActCommonProdLicSpcVendorDataGetCount(ByVal prodLicenseSpecHandle As IntPtr, ByRef oCount As Integer) As Boolean
        End Function


        ''' <summary>
        ''' Wraps an existing native licence-spec handle: the base gets Nothing, and the supplied
        ''' handle is then stored so every getter below passes it to the native calls.
        ''' </summary>
        Public Sub New(ByVal appLibrary As CommonLibrary, ByVal lhandle As IntPtr)
            MyBase.New(appLibrary, Nothing)
            Me.Handle = lhandle
        End Sub

        ''' <summary>
        ''' A null pointer from the native call comes back as Nothing, because PtrToStringAnsi
        ''' returns null for IntPtr.Zero.
        ''' </summary>
        Public Function GetFulfillmentId() As String
            Dim fulfillmentId As IntPtr = flxActCommonProdLicSpcFulfillmentIdGet(Me.Handle)
            Return Marshal.PtrToStringAnsi(fulfillmentId)
        End Function

        ''' <summary>
        ''' Returns the whole raw feature line; GetProductVersionNo reads the same native value and
        ''' keeps one token of it.
        ''' </summary>
        Public Function GetFeatureLines() As String
            Dim fulfillmentId As IntPtr = flxActCommonProdLicSpcFeatureLineGet(Me.Handle)
            Return Marshal.PtrToStringAnsi(fulfillmentId)
        End Function

        ''' <summary>
        ''' The pointer-sized native result is cast straight to the enum, so its bits must match
        ''' TrustFlags for IsProductLicenseBroken and ToString to test them.
        ''' </summary>
        Public Function GetTrustFlags() As TrustFlags
            Return CType(flxActCommonProdLicSpcTrustFlagsGet(Me.Handle), TrustFlags)
        End Function

        Public Function GetFulfillmentType() As FulfillmentTypes
            Return CType(flxActCommonProdLicSpcFulfillmentTypeGet(Me.Handle), FulfillmentTypes)
        End Function

        ''' <summary>
        ''' An empty or missing product id becomes Nothing, so callers only need a single null
        ''' check. ToString relies on this and prints "None" instead.
        ''' </summary>
        Public Function GetProductId() As String
            Dim fulfillmentId As IntPtr = flxActCommonProdLicSpcProductIdGet(Me.Handle)
            Dim ptrToStr As String = Marshal.PtrToStringAnsi(fulfillmentId)
            If String.IsNullOrEmpty(ptrToStr) Then
                Return Nothing
            Else
                Return ptrToStr
            End If
        End Function

        ''' <summary>
        ''' Unlike GetProductId, a null pointer gives String.Empty rather than Nothing, while an
        ''' empty native string is returned as it is.
        ''' </summary>
        Public Function GetEntitlementId() As String
            Dim fulfillmentId As IntPtr = flxActCommonProdLicSpcEntitlementIdGet(Me.Handle)
            If fulfillmentId = IntPtr.Zero Then
                Return String.Empty
            Else
                Return Marshal.PtrToStringAnsi(fulfillmentId)
            End If

        End Function

        ''' <summary>
        ''' Reads only the one vendor-data entry whose key is the trimmed VendorKey resource. A
        ''' failed lookup gives String.Empty, so ToString prints "None".
        ''' </summary>
        Public Function GetVendorData() As String
            Dim oValue As IntPtr
            Dim lRetVal As Boolean = flxActCommonProdLicSpcVendorDataGetByKey(Me.Handle, Marshal.StringToHGlobalAnsi(My.Resources.VendorKey.Trim), oValue)
            If lRetVal = False Then
                Return String.Empty
            Else
                Return Marshal.PtrToStringAnsi(oValue)
            End If
        End Function

        ''' <summary>
        ''' Adds every vendor key/value pair to the caller's dictionary, which must already exist.
        ''' Dictionary.Add throws on a key that is already present. A native failure throws after
        ''' the earlier pairs were added, and a count of zero adds nothing.
        ''' </summary>
        Public Sub GetVendorDataByIndex(ByRef oVEndorDict As Dictionary(Of String, String))
            Dim oCount As Integer
            Dim lRetVal As Boolean = flxActCommonProdLicSpcVendorDataGetCount(Me.Handle, oCount)
            If lRetVal = False Then
                Throw New Exception(AppLibrary.GetLastErrorDescription())
            Else
                For i As Integer = 0 To oCount - 1 Step 1
                    Dim oKey, oValue As IntPtr
                    lRetVal = flxActCommonProdLicSpcVendorDataGetByIndex(Me.Handle, i, oKey, oValue)
                    If lRetVal = False Then
                        Throw New Exception(AppLibrary.GetLastErrorDescription())
                    Else
                        oVEndorDict.Add(Marshal.PtrToStringAnsi(oKey), Marshal.PtrToStringAnsi(oValue))
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Like GetFulfillmentId, a null pointer gives Nothing.
        ''' </summary>
        Public Function GetSuiteId() As String
            Dim fulfillmentId As IntPtr = flxActCommonProdLicSpcSuiteIdGet(Me.Handle)
            Return Marshal.PtrToStringAnsi(fulfillmentId)
        End Function
        ''' <summary>
        ''' Nothing means no dated expiry, either because the native string is empty or because it
        ''' is exactly "permanent". Any other text is parsed with en-US rules, so month/day order
        ''' does not depend on the machine's culture.
        ''' </summary>
        Public Function GetExpirationDate() As Nullable(Of DateTime)
            Dim expDate As IntPtr = flxActCommonProdLicSpcExpDateGet(Me.Handle)
            Dim expDateString As String = Marshal.PtrToStringAnsi(expDate)
            If String.IsNullOrEmpty(expDateString) Or expDateString = "permanent" Then Return Nothing
            Dim prov As DateTimeFormatInfo = New CultureInfo("en-US", False).DateTimeFormat
            Return DateTime.Parse(expDateString, prov)
        End Function
        ''' <summary>
        ''' Expired only when a date exists and is strictly before today, so a licence whose expiry
        ''' date is today still counts as valid.
        ''' </summary>
        Public Function IsProductLicenseExpired() As Boolean
            If GetExpirationDate().HasValue Then
                If GetExpirationDate() < Today Then
                    Return True
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' Any trust state other than exactly fullyTrusted counts as broken, including states where
        ''' only some trust bits are missing.
        ''' </summary>
        Public Function IsProductLicenseBroken() As Boolean
            Dim trustFlagState As TrustFlags = GetTrustFlags()
            If trustFlagState <> TrustFlags.fullyTrusted Then

                Return True

            End If
            Return False
        End Function

        ''' <summary>
        ''' Takes the fourth space-separated token of the feature line as the version. For example,
        ''' "INCREMENT feat vendor 11 ..." gives "11". A line with fewer than four tokens is
        ''' returned whole.
        ''' </summary>
        Public Function GetProductVersionNo() As String
            Dim strVersionNo As String
            Dim fulfillmentId As IntPtr = flxActCommonProdLicSpcFeatureLineGet(Me.Handle)
            strVersionNo = Marshal.PtrToStringAnsi(fulfillmentId)
            Dim strDesc() As String = strVersionNo.Split(" "c)
            If (strDesc.Length >= 4) Then
                strVersionNo = strDesc(3).Trim
            End If
            Return strVersionNo
        End Function

        ''' <summary>
        ''' True only for the exact string "permanent". An empty or null expiry string gives False.
        ''' </summary>
        Public Function IsPermanent() As Boolean
            Dim expDate As IntPtr = flxActCommonProdLicSpcExpDateGet(Me.Handle)
            Dim expDateAsString As String = Marshal.PtrToStringAnsi(expDate)
            Return ((Not String.IsNullOrEmpty(expDateAsString)) And expDateAsString = "permanent")
        End Function
        ''' <summary>
        ''' Disabled only when the native call returns exactly 1. Any other value, zero included,
        ''' counts as not disabled.
        ''' </summary>
        Public Function IsDisabled() As Boolean
            Return (flxActCommonProdLicSpcIsDisabled(Me.Handle) = New IntPtr(1))
        End Function
        ''' <summary>
        ''' Builds six lines in a fixed order: licence type, state, product id, version, expiry and
        ''' vendor data, followed by a blank line. The order matters to anything that reads the text
        ''' by position.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim toStringBuilder As StringBuilder = New StringBuilder
            Dim ft As FulfillmentTypes = Me.GetFulfillmentType()
            ' Fulfillment type values above 7 are treated as unknown, so they fall through to the
            ' "Unknown" line.
            If (ft > 7) Then
                ft = FulfillmentTypes.unknown
            End If
            If ft = FulfillmentTypes.publisherActivation Then
                toStringBuilder.AppendLine("Permanent")
            ElseIf ft = FulfillmentTypes.trial Then
                If Me.IsProductLicenseExpired = True Then
                    toStringBuilder.AppendLine("Trial {Expired}")
                Else
                    toStringBuilder.AppendLine("Trial")
                End If
            Else
                toStringBuilder.AppendLine("Unknown")
            End If
            ' A returned (disabled) licence prints "Returned" and its trust flags are not examined
            ' at all.
            If Me.IsDisabled Then
                toStringBuilder.AppendLine("Returned")
            Else
                Dim ts As TrustFlags = Me.GetTrustFlags()
                If ts = TrustFlags.fullyTrusted Then
                    toStringBuilder.AppendLine("Active")
                Else
                    ' bFirst makes only the first missing trust bit carry the "*Broken*" prefix.
                    ' With all three bits missing the line reads "*Broken* Restore ID, Host ID &
                    ' Time Stamp ID". With only host and time missing it reads "*Broken* Host ID &
                    ' Time Stamp ID".
                    Dim bFirst As Boolean = True
                    If ((ts And TrustFlags.trustRestore) <> TrustFlags.trustRestore) Then
                        toStringBuilder.Append("*Broken* Restore ID")
                        bFirst = False
                    End If
                    If ((ts And TrustFlags.trustHost) <> TrustFlags.trustHost) Then
                        If bFirst = False Then
                            ' The host entry is joined with ", " when a time entry will follow it
                            ' and with " & " when it is the last entry. For example, restore and
                            ' host missing gives "*Broken* Restore ID & Host ID".
                            If ((ts And TrustFlags.trustTime) <> TrustFlags.trustTime) Then
                                toStringBuilder.Append(", Host ID")
                            Else
                                toStringBuilder.Append(" & Host ID")
                            End If
                        Else
                            toStringBuilder.Append("*Broken* Host ID")
                        End If
                        bFirst = False
                    End If
                    If ((ts And TrustFlags.trustTime) <> TrustFlags.trustTime) Then
                        If bFirst = False Then
                            toStringBuilder.Append(" & Time Stamp ID")
                        Else
                            toStringBuilder.Append("*Broken* Time Stamp ID")
                        End If
                        bFirst = False
                    End If
                    ' Ends the trust line. If the state is not fullyTrusted but all three tested
                    ' bits are set, this line is empty.
                    toStringBuilder.AppendLine()
                End If
            End If
            toStringBuilder.AppendLine(If(Not String.IsNullOrEmpty(Me.GetProductId), Me.GetProductId, "None"))
            ' Round-trips the version token through an unsigned integer, so a token such as "011"
            ' is printed as "11".
            toStringBuilder.AppendLine(CStr(CUInt(Me.GetProductVersionNo())))
            ' A permanent licence prints "None" without reading the date. Otherwise the expiry is
            ' printed in the current culture's short date format, or as "None" when
            ' GetExpirationDate returns Nothing.
            If Me.IsPermanent() Then
                toStringBuilder.AppendLine("None")
            Else
                toStringBuilder.AppendLine(If(Not Me.GetExpirationDate().HasValue, "None", Me.GetExpirationDate().Value.ToString("d")))
            End If
            toStringBuilder.AppendLine(If(Not String.IsNullOrEmpty(Me.GetVendorData), Me.GetVendorData, "None"))
            toStringBuilder.AppendLine()
            Return toStringBuilder.ToString()
        End Function
    End Class

End Namespace
