Imports System.Runtime.InteropServices
Imports HyDrawCAD2024_LicenseCheck.FlexNet

Namespace FlextNet
    ''' <summary>
    ''' Borrows a server seat of the product, returns a borrowed seat, and finds the seat currently
    ''' borrowed on this machine, all through the native library lmgract.dll. DoBorrow and
    ''' ReturnBorrow copy each string argument to unmanaged ANSI memory, call the native borrow or
    ''' return entry point, and raise an ActivationBorrowException when the status is non-zero.
    ''' GetBorrowedProductDetails opens a borrow status view, walks its records by index, and hands
    ''' back the fulfillment ID and expiration of a record for this product that has not yet
    ''' expired. The class works on the CommonLibrary handle it is constructed with.
    ''' </summary>
    Public Class ActivationBorrow
        Inherits FlexObject

        ''' <summary>
        ''' Calls  flxActBorrowActivate perfrom borrow activate request
        ''' </summary>
        ''' <param name="pszEntitlementId">entitlement</param>
        ''' <param name="pszProductId">productId</param>
        ''' <param name="pszExpiration">date expiration</param>
        ''' <param name="pszServer">server name</param>
        ''' <param name="pszFulfillmentId">fulfillment ID</param>
        ''' <param name="length">number of days</param>
        ''' <param name="pError">error codes</param>
        <DllImport("lmgract.dll", EntryPoint:="flxActBorrowActivate", CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActBorrowActivate(pszEntitlementId As IntPtr, pszProductId As IntPtr, pszExpiration As IntPtr, pszServer As IntPtr, pszFulfillmentId As IntPtr, length As Integer, ByRef pError As ActivationError) As Integer
        End Function

        ''' <summary>
        ''' cancels an existing borrow.
        ''' </summary>
        ''' <param name="pszFulfillmentId">Fulfillment ID</param>
        ''' <param name="pszServer">Server information in form port@host or colon-delimited license file information in the form service=port@host or service=port@host:service=port@host: etc.</param>
        ''' <param name="pError">Latest error information from the activation library.</param>
        <DllImport("lmgract.dll", EntryPoint:="flxActBorrowReturn", CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActBorrowReturn(pszFulfillmentId As IntPtr, pszServer As IntPtr, ByRef pError As ActivationError) As Integer
        End Function

        ''' <summary>
        ''' Opens the borrow status view: it fills pContext with the view handle and
        ''' pFulfillmentCount with the number of records, which are then read by index from 0 to
        ''' count minus 1.
        ''' </summary>
        Private Declare Ansi Function flxActBorrowTSViewCreate Lib "lmgract.dll" (ByRef pContext As IntPtr, ByRef pFulfillmentCount As Integer) As Integer

        ''' <summary>
        ''' Reads one attribute of the record at index into a buffer pointer and returns its length
        ''' through plen.
        ''' </summary>
        Private Declare Ansi Function flxActBorrowTSViewFRAttributeGet Lib "lmgract.dll" (pContext As IntPtr, index As Integer, attribute As FlxActBorrowStatusAttribute, ByRef pszBuffer As IntPtr, ByRef plen As Integer) As Integer

        ''' <summary>
        ''' Releases a view context opened by flxActBorrowTSViewCreate.
        ''' </summary>
        Private Declare Ansi Function flxActBorrowTSViewDelete Lib "lmgract.dll" (pContext As IntPtr) As Integer

        Private Declare Ansi Function GetBorrowedDetails Lib "lmgract.dll" (ProductID As IntPtr) As IntPtr
        ''' <summary>
        ''' Returns the requested attribute of record index as a pointer to an ANSI string, with its
        ''' length in plen, so callers turn the result into a String with Marshal.PtrToStringAnsi.
        ''' </summary>
        Private Declare Ansi Function BorrowFRAttributeGet Lib "lmgract.dll" (pContext As IntPtr, index As Integer,
        attribute As FlxActBorrowStatusAttribute, ByRef plen As Integer) As IntPtr
        ''' <summary>
        ''' The base class receives Nothing as its second argument.
        ''' </summary>
        Public Sub New(appLibrary As HyDrawCAD2024_LicenseCheck.FlexNet.CommonLibrary)
            MyBase.New(appLibrary, Nothing)
            ' Reuses the CommonLibrary's handle instead of opening a separate one, so borrow calls
            ' run in the same library session.
            Me.Handle = appLibrary.Handle
        End Sub


        Public Sub DoBorrow(g_pszExpiration As String, licenseVersion As String, g_pszCommServer As String)
            Dim pError As ActivationError
            ' The fulfillment ID sent with a new borrow is always the empty string.
            Dim g_pszFRId As String = String.Empty
            Try
                ' The entitlement ID is a fixed prefix plus the trimmed version: " 9.0 " becomes
                ' "ENTL_HyDrawCAD_SVR_9.0". The length argument is always 255, whatever
                ' g_pszExpiration holds.
                If flxActBorrowActivate(Marshal.StringToHGlobalAnsi("ENTL_HyDrawCAD_SVR_" & licenseVersion.Trim()), Marshal.StringToHGlobalAnsi(My.Resources.ProductID), Marshal.StringToHGlobalAnsi(g_pszExpiration), Marshal.StringToHGlobalAnsi(g_pszCommServer), Marshal.StringToHGlobalAnsi(g_pszFRId), 255, pError) <> 0 Then
                    ' The message is the description of the major error code that the native call
                    ' wrote into pError.
                    Throw New ActivationBorrowException(CommonLibrary.GetDescriptionForEnum(pError.majorError))
                End If
            Catch
            End Try
        End Sub

        Public Sub ReturnBorrow(g_pszFRId As String, g_pszCommServer As String)
            Dim pError As ActivationError
            Try
                ' The server string can take the forms given for pszServer above, such as
                ' port@host.
                If flxActBorrowReturn(Marshal.StringToHGlobalAnsi(g_pszFRId), Marshal.StringToHGlobalAnsi(g_pszCommServer), pError) <> 0 Then
                    Throw New ActivationBorrowException(CommonLibrary.GetDescriptionForEnum(pError.majorError))
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Searches the borrow records for this product. It returns True with fulfillment ID and
        ''' expiration filled in for an unexpired match, and False when the view can't be opened,
        ''' when there are no records, or when the search ends without an unexpired match.
        ''' </summary>
        Public Function GetBorrowedProductDetails(ByRef psz_fullfillmentID As String, ByRef expirationDate As String, ByRef ProductID As String) As Boolean

            Dim pContext As IntPtr
            Dim pBuffer As String
            Dim ptrPbuffer As IntPtr
            Dim index As Integer
            ' Filled in by flxActBorrowTSViewCreate; if it stays 0 the loop never runs and the
            ' function returns False.
            Dim pFulfillmentCount As Integer = 0 ' No states allocated yet.
            ' Only a starting value: each BorrowFRAttributeGet call overwrites it, and the test
            ' below uses the length returned for the product ID.
            Dim Len As Integer = 1024
            Dim pError As ActivationError
            ' A non-zero status means no view was opened, so nothing is read and the ByRef outputs
            ' are left unchanged.
            If flxActBorrowTSViewCreate(pContext, pFulfillmentCount) <> 0 Then
                pError = AppLibrary.GetLastError()
                Return False
            End If

            For index = 0 To CInt(pFulfillmentCount) - 1
                ptrPbuffer = BorrowFRAttributeGet(pContext, index, FlxActBorrowStatusAttribute.kActBorrowStatusAttributeProductId, Len)
                pBuffer = Marshal.PtrToStringAnsi(ptrPbuffer)
                ' The record must have a non-empty product ID equal to My.Resources.ProductID. The
                ' first record that fails this test ends the search with False, and later records
                ' are not examined.
                If Len <> 0 And pBuffer = My.Resources.ProductID Then
                    ptrPbuffer = BorrowFRAttributeGet(pContext, index, FlxActBorrowStatusAttribute.kActBorrowStatusAttributeFulfillmentId, Len)
                    psz_fullfillmentID = Marshal.PtrToStringAnsi(ptrPbuffer)
                    ptrPbuffer = BorrowFRAttributeGet(pContext, index, FlxActBorrowStatusAttribute.kActBorrowStatusAttributeExpiration, Len)
                    expirationDate = Marshal.PtrToStringAnsi(ptrPbuffer)
                    ' The test is strictly later than today, so a seat whose expiration is today
                    ' counts as expired: its two outputs are cleared and the loop moves on to the
                    ' next record.
                    If CDate(expirationDate) > Today() Then
                        Return True
                    Else
                        psz_fullfillmentID = String.Empty
                        expirationDate = String.Empty
                    End If
                Else
                    pError = AppLibrary.GetLastError()
                    Return False
                End If
            Next index

            ' Reached when every matching record had expired or there were no records.
            Return False

        End Function

    End Class

    ''' <summary>
    ''' Carries the description of a failed borrow or return call.
    ''' </summary>
    Public Class ActivationBorrowException
        Inherits Exception
        ''' <summary>
        ''' Builds the exception with the default message.
        ''' </summary>
        Sub New()

        End Sub
        ''' <summary>
        ''' Builds the exception with the given error description as its message.
        ''' </summary>
        Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
