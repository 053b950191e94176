Imports System.Runtime.InteropServices
Namespace FlexNet
    ''' <summary>
    ''' Wraps a native license-specification handle created from the shared activation handle. It
    ''' reads fulfillment records from trusted storage, hands out per-product wrappers and deletes
    ''' records; every failure is reported with the shared handle's last error.
    ''' </summary>
    Friend Class LicenseSpecification
        Inherits FlextNet.FlexObject

#Region "External functions imported from lmgrAct.dll"
        ''' <summary>
        ''' Creates the specification from an open activation handle and writes the new handle
        ''' through the ByRef argument.
        ''' </summary>
        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function flxActCommonLicSpcCreate(ByVal handle As IntPtr, ByRef licenseSpecHandle As IntPtr) As UInt32
        End Function

        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub flxActCommonLicSpcDelete(ByVal licenseSpecHandle As IntPtr)
        End Sub

        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function flxActCommonLicSpcPopulateFromTS(ByVal licenseSpecHandle As IntPtr) As UInt32
        End Function

        ''' <summary>
        ''' Differs from flxActCommonLicSpcPopulateFromTS in reading all records for the system
        ''' rather than only those for the handle's product.
        ''' </summary>
        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function flxActCommonLicSpcPopulateAllFromTS(ByVal licenseSpecHandle As IntPtr) As UInt32
        End Function

        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function flxActCommonLicSpcGetNumberProducts(ByVal licenseSpecHandle As IntPtr) As UInt32
        End Function

        ''' <summary>
        ''' Returns a zero pointer on failure, which GetProduct turns into an exception.
        ''' </summary>
        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function flxActCommonLicSpcGet(ByVal licenseSpecHandle As IntPtr, ByVal index As Integer) As IntPtr
        End Function

        ''' <summary>
        ''' The Boolean result is marshaled as a 4-byte Win32 BOOL by default.
        ''' </summary>
        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function flxActCommonLicSpcProductDelete(ByVal prodLicenseSpecHandle As IntPtr, ByVal prodLicenseSpec As IntPtr) As Boolean
        End Function
#End Region

#Region "Constructor"

        Private appHandle As IntPtr

        ' Create an Activation record - returns Activation record
        Public Sub New(ByVal appLibrary As CommonLibrary)
            ' Call our parent's constructor without a cleanup delegate
            MyBase.New(appLibrary, Nothing)

            'Create a LicenceSpecification object
            If (flxActCommonLicSpcCreate(appLibrary.Handle, Handle) = CommonLibrary.FlexFalse) Then
                ' The native call writes straight into the inherited Handle field. Because no
                ' cleanup delegate was given, FlexObject.Dispose never frees it.
                Throw New CreateLicenseSpecException(appLibrary.GetLastErrorDescription())
            End If
        End Sub
#End Region

#Region "Methods Common between APPLICATION and PUBLISHER software"

#Region "Basic Activation Processes"

#Region "Populate License Specification related"
        ''' <summary>
        ''' Populates the license specification from the trusted storage related to the product activation handle.
        ''' </summary>
        ''' <remarks>the trusted storage is the storage where data related to the activations that are completed
        ''' on the machine is maintained. 
        ''' </remarks>
        Public Sub PopulateFromTrustedStorage()
            ' The error text comes from the shared CommonLibrary handle, not from this
            ' specification handle.
            If flxActCommonLicSpcPopulateFromTS(Handle) = CommonLibrary.FlexFalse Then
                Throw New LicenseSpecPopulateFromTSException(AppLibrary.GetLastErrorDescription())
            End If
        End Sub

        ''' <summary>
        ''' Reads all of the activation records for this system from trusted storage (the activation database).
        ''' </summary>
        ''' <remarks>the trusted storage is the storage where data related to the activations that are completed
        ''' on the machine is maintained. 
        ''' </remarks>
        Public Sub PopulateAllFromTrustedStorage()
            ' Failure is reported the same way as PopulateFromTrustedStorage, through the shared
            ' activation handle's last major error.
            If flxActCommonLicSpcPopulateAllFromTS(Handle) = CommonLibrary.FlexFalse Then
                Throw New LicenseSpecPopulateAllFromTSException(AppLibrary.GetLastErrorDescription())
            End If
        End Sub

#End Region

#Region "Get Specified related"
        ''' <summary>
        ''' Get the number of product license specifications in a licensing specification instance
        ''' </summary>
        ''' <returns>number of product specifications</returns>
        Public Function GetNumberProducts() As UInt32
            ' Returned as is from the native library with no error check.
            Return flxActCommonLicSpcGetNumberProducts(Handle)
        End Function

        ''' <summary>
        ''' Get a specific product license specification from license spec.
        ''' </summary>
        ''' <param name="index">Index number</param>
        ''' <remarks>the method returns a object of type ProductLicenseSpecification that specifies the ith piece
        ''' of product information.</remarks>
        Public Function GetProduct(ByVal index As Integer) As ProductLicenseSpecification
            Dim prodLicSpecHandle As IntPtr = flxActCommonLicSpcGet(Handle, index)
            ' A zero pointer, for example from an index the native side rejects, raises
            ' LicenseSpecGetException instead of returning a wrapper.
            If prodLicSpecHandle = 0 Then
                Throw New LicenseSpecGetException(AppLibrary.GetLastErrorDescription())
            End If

            ' The returned wrapper shares this object's AppLibrary and holds the native product
            ' handle taken from this specification.
            Dim prodLicenseSpec As ProductLicenseSpecification = New ProductLicenseSpecification(AppLibrary, prodLicSpecHandle)
            Return prodLicenseSpec
        End Function
#End Region

#End Region

#Region "Additional Activation Processes"

#Region "Delete Specified related"
        ''' <summary>
        ''' Delete an activation process from the trusted storage 
        ''' </summary>
        ''' <param name="prodLicenseSpec"> product Activation object.</param>
        ''' <remarks>assumes that the given record exists in the handle.
        ''' </remarks>
        Public Sub DeleteFulfillmentRecord(ByVal prodLicenseSpec As ProductLicenseSpecification)
            ' Passes both this specification's handle and the product wrapper's handle obtained
            ' through FlexObject.GetHandle.
            If Not flxActCommonLicSpcProductDelete(Handle, prodLicenseSpec.GetHandle()) Then
                Throw New LicenseSpecDeleteException(AppLibrary.GetLastErrorDescription())
            End If
        End Sub
#End Region

#End Region

#End Region

    End Class ' End LicenseSpecification

#Region "Exceptions"

    ''' <summary>
    ''' Create license specification - exception raised for failure to create the license specification
    ''' </summary>
    ''' <remarks>Exception defined to be thrown in class LicenseSpecification</remarks>
    Public Class CreateLicenseSpecException
        Inherits System.Exception
        ''' <summary>
        ''' Thrown by the LicenseSpecification constructor; it derives from System.Exception, not
        ''' CommonLibraryException.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' Populate from Trusted storage - exception raised for failure to populate from Trusted storage
    ''' </summary>
    ''' <remarks>Exception defined to be thrown in class LicenseSpecification</remarks>
    Public Class LicenseSpecPopulateFromTSException
        Inherits System.Exception
        ''' <summary>
        ''' Thrown by PopulateFromTrustedStorage.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' Populate all from Trusted storage - exception raised for failure to populate all from Trusted storage
    ''' </summary>
    ''' <remarks>Exception defined to be thrown in class LicenseSpecification</remarks>
    Public Class LicenseSpecPopulateAllFromTSException
        Inherits System.Exception
        ''' <summary>
        ''' Thrown by PopulateAllFromTrustedStorage.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' Get product from license spec - exception raised for failure to get product from licence spec
    ''' </summary>
    ''' <remarks>Exception defined to be thrown in class LicenseSpecification</remarks>
    Public Class LicenseSpecGetException
        Inherits System.Exception
        ''' <summary>
        ''' Thrown by GetProduct when the native call returns a zero handle.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class


#End Region

End Namespace
