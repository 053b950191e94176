Imports System.Runtime.InteropServices

Namespace FlexNet

    ''' <summary>
    ''' Derives directly from System.Exception, so a CommonLibraryException handler does not catch
    ''' it.
    ''' </summary>
    Public Class ActivationReturnException
        Inherits System.Exception
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Parameter constructor for class.
        ''' </summary>
        ''' <param name="Message">Assign value to message property</param>
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class 'ActivationReturnException

    ''' <summary>
    ''' Derives directly from System.Exception rather than CommonLibraryException.
    ''' </summary>
    Public Class ActivationRepairException
        Inherits System.Exception
        ''' <summary>
        ''' Default constructor for class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Parameter constructor for class.
        ''' </summary>
        ''' <param name="Message">Assign value to message property</param>
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class 'ActivationRepairException

    ''' <summary>
    ''' Derives directly from System.Exception rather than CommonLibraryException.
    ''' </summary>
    Public Class ProductLicenseSpecificationNotFound
        Inherits System.Exception
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class 'ProductLicenseSpecificationNotFound

    Public Class CommonLibrary
        Implements IDisposable

        ''' <summary>
        ''' Native calls report failure as 0. Most wrappers below test for equality with FlexFalse,
        ''' so any nonzero result counts as success. CloseHandle instead requires exactly FlexTrue:
        ''' a return of 2 would pass SetActivationServer's check but make CloseHandle throw.
        ''' </summary>
        Friend Const FlexFalse As UInt32 = 0
        Friend Const FlexTrue As UInt32 = 1

#Region "External Functions imported from LmgrAct.dll"
        ''' <summary>
        ''' Every import in this region uses the C calling convention and ANSI string marshaling.
        ''' SetLastError only preserves the Win32 last-error value. The error details reported by
        ''' this class come from flxActCommonHandleGetError and
        ''' flxActCommonHandleGetLastOpsErrorString instead.
        ''' </summary>
        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function flxActCommonLibraryInit(ByVal runtimepath As String) As InitReturnValues
        End Function

        ''' <summary>
        ''' The native side writes the new handle into the ByRef handle argument and fills eerror
        ''' when it returns FlexFalse.
        ''' </summary>
        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function flxActCommonHandleOpen(ByRef handle As IntPtr, ByVal mode As ActivationModes, ByRef eerror As ActivationError) As UInt32
        End Function

        ''' <summary>
        ''' OpenHandle must have produced this handle; CloseHandle and Dispose pass the stored
        ''' Handle here.
        ''' </summary>
        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function flxActCommonHandleClose(ByVal handle As IntPtr) As UInt32
        End Function

        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub flxActCommonLibraryCleanup()
        End Sub

        ''' <summary>
        ''' Fills an ActivationError structure with the last error the native library recorded for
        ''' the given handle; GetLastError and every failing setter depend on it.
        ''' </summary>
        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub flxActCommonHandleGetError(ByVal handle As IntPtr, ByRef eerror As ActivationError)
        End Sub

        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function flxActCommonHandleSetRemoteServer(ByVal handle As IntPtr, ByVal targetServer As String) As UInt32
        End Function

        ''' <summary>
        ''' Returns a pointer to native ANSI text, which GetActivationServer copies into a managed
        ''' string.
        ''' </summary>
        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function flxActCommonHandleGetRemoteServer(ByVal handle As IntPtr) As IntPtr
        End Function

        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function flxActCommonHandleSetCommType(ByVal handle As IntPtr, ByVal communicationType As CommunicationTypes) As UInt32
        End Function

        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function flxActCommonHandleGetCommType(ByVal handle As IntPtr) As CommunicationTypes
        End Function

        ''' <summary>
        ''' Receives a marshaled function pointer built from a StatusCallback delegate plus an
        ''' opaque callerData value that the native side passes back to the callback.
        ''' </summary>
        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function flxActCommonHandleSetStatusCallback(ByVal handle As IntPtr, ByVal callback As StatusCallback, ByVal callerData As IntPtr) As UInt32
        End Function

        ''' <summary>
        ''' The port is declared as a 64-bit unsigned value, so SetProxy's Integer port is widened
        ''' before the call.
        ''' </summary>
        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function flxActCommonHandleSetProxyDetails(ByVal handle As IntPtr, ByVal port As UInt64, ByVal host As String, ByVal userid As String, ByVal password As String) As UInt32
        End Function

        ''' <summary>
        ''' Returns native ANSI text describing the last operation's failure; it is read by
        ''' GetLastOperationsErrorDescription.
        ''' </summary>
        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function flxActCommonHandleGetLastOpsErrorString(ByVal handle As IntPtr) As IntPtr
        End Function

        ''' <summary>
        ''' phTransaction and pErr are written by the native side; the call returns 0 on failure
        ''' like the other handle functions.
        ''' </summary>
        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Public Shared Function flxActTransactionCreate(ByVal handle As IntPtr, ByRef phTransaction As UInt32, ByRef pErr As ActivationError) As UInt32
        End Function

        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Public Shared Function flxActTransactionDestroy(ByVal phTransaction As UInt32) As UInt32
        End Function

        ''' <summary>
        ''' Takes an open activation handle; like the other functions here it returns 0 on failure.
        ''' </summary>
        <DllImport("lmgract.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)> _
        Public Shared Function flxActCommonRepairLocalTrustedStorage(ByVal handle As IntPtr) As UInt32
        End Function

#End Region

#Region "Constructor"
        'This class is intentionally not inheriting from FlexObject - we need to control the special dispose/cleanup calls.
        ''' <summary>
        ''' Create a CommonLibrary instance
        ''' </summary>
        ''' <remarks>
        ''' CommonLibrary is a special case.  Because it is required for all other activation operations it is loaded 
        ''' by calling the InitializeLibrary API rather than being tracked by the appHandle.
        ''' </remarks>
        Public Sub New()

        End Sub
#End Region

#Region "Properties"

        ''' <summary>
        ''' Our handle
        ''' </summary>
        ''' <remarks>Opened by OpenHandle, closed by CloseHandle.</remarks>
        Private _handle As IntPtr = IntPtr.Zero
        ''' <summary>
        ''' Holds the native activation handle. It is IntPtr.Zero until OpenHandle succeeds, and
        ''' every instance method passes it to the native library. Dispose skips closing when it is
        ''' zero.
        ''' </summary>
        Public Property Handle() As System.IntPtr
            Get
                Return _handle
            End Get
            Set(ByVal value As System.IntPtr)
                _handle = value
            End Set
        End Property
#End Region
        ''' <summary>
        ''' Creates a long-lived (application-scope) activation handle - returns activation handle
        ''' </summary>
        ''' <remarks>This routine is tailored to generate an activation handle for use with application level activation operations.</remarks>
        Friend Shared Function CreateApplicationLibrary() As CommonLibrary
            ' The constructor does no native work, so the handle must be opened right after it.
            Dim commonLib As CommonLibrary = New CommonLibrary()
            ' If the open fails, the OpenHandleException propagates and no half-built instance is
            ' returned to the caller.
            commonLib.OpenHandle(ActivationModes.application)
            Return commonLib
        End Function

        ''' --
        ''' Standard Activation Processes
        ''' --
        ''' <summary>
        ''' Initialize the CommonLibrary object
        ''' </summary>
        ''' <remarks>This API will load the lmgrAct library for use in activation processing.</remarks>
        Public Sub InitializeLibrary()
            ' always load lmgrAct.dll and initialize 
            Dim initRes As InitReturnValues = flxActCommonLibraryInit(Nothing)
            ' alreadyLoaded is accepted alongside success, so calling InitializeLibrary again
            ' after the runtime is loaded does not throw.
            If initRes <> InitReturnValues.success And initRes <> InitReturnValues.alreadyLoaded Then
                ' The message is the Description attribute of the InitReturnValues member. If the
                ' value has no named member, the message is "Unknown Error".
                Throw New InitException(GetDescriptionForEnum(initRes))
            End If
        End Sub

        ''' <summary>
        ''' Create an activation handle
        ''' </summary>
        ''' <param name="activationMode">The activation mode to use in opening the handle.</param>
        ''' <remarks>This API will create an activation handle for use in performing subsequent activation processes.</remarks>
        Public Sub OpenHandle(ByVal activationMode As ActivationModes)
            Dim errData As ActivationError
            ' Starts at zero and is only copied into Handle after the native open reports success.
            Dim handleLocal As IntPtr = Nothing
            ' On failure the major error from errData becomes the exception text, and Handle keeps
            ' whatever value it had before.
            If (flxActCommonHandleOpen(handleLocal, activationMode, errData) = FlexFalse) Then
                Throw New OpenHandleException(GetDescriptionForEnum(errData.majorError))
            End If
            ' Set only on success, so a failed open never overwrites a previously opened handle.
            Handle = handleLocal
        End Sub

        ''' <summary>
        ''' Close a given activation handle
        ''' </summary>
        ''' <remarks>This function shuts down communication with the FNP licensing service - if used for a temporary handle, deallocates related storage</remarks>
        Public Sub CloseHandle()
            ' Only an exact FlexTrue counts as success here; any other return, including other
            ' nonzero values, raises CloseHandleException with fixed text.
            If flxActCommonHandleClose(Handle) <> FlexTrue Then
                Throw New CloseHandleException("Failed to close activation handle.")
            End If
        End Sub

        ''' <summary>
        ''' Get the last error generated for this activation handle.
        ''' </summary>
        ''' <returns>ActivationError structure containing error information</returns>
        ''' <remarks>Returns the last activation error that occurred with the given activation handle.</remarks>
        Public Function GetLastError() As ActivationError
            Dim errData As ActivationError
            ' The native call fills errData in place; no return code is checked, so the structure
            ' is returned as the library left it.
            flxActCommonHandleGetError(Handle, errData)
            Return errData
        End Function

        ''' <summary>
        ''' Get a text description to accompany the given error code
        ''' </summary>
        ''' <returns>Description string</returns>
        ''' <remarks>Returns the text, as a string, for the last major error that occurred using the activation handle.</remarks>
        Public Function GetLastErrorDescription() As String
            ' Combines GetLastError with the enum-description lookup. The setters below use it to
            ' turn the handle's last major error into exception text.
            Return GetDescriptionForEnum(GetLastError().majorError)
        End Function

        ''' <summary>
        ''' Returns the last operation's error message as a string.
        ''' </summary>
        ''' <remarks>Returns the last major error message that occurred using the activation handle.</remarks>
        Public Function GetLastOperationsErrorDescription() As String
            ' Unlike GetLastErrorDescription, this takes the library's own operation message
            ' rather than a Description attribute of an enum.
            Dim msgptr As IntPtr = flxActCommonHandleGetLastOpsErrorString(Handle)
            ' Copies the native ANSI text into a managed string; a zero pointer yields Nothing
            ' rather than an empty string.
            Return Marshal.PtrToStringAnsi(msgptr)
        End Function

        ''' <summary>
        ''' Extracts descriptions (Description attributes) from enums of type ActivationError, InitReturnValue 
        ''' </summary>
        ''' <param name="value">Enum value whose description is requested</param>
        ''' <returns>Description text, if defined. The value's name otherwise.</returns>
        Friend Shared Function GetDescriptionForEnum(ByVal value As [Enum]) As String
            ' Looks up the enum member's field by name. For a value with no named member, ToString
            ' yields digits such as "99", so GetField finds nothing.
            Dim fi As Reflection.FieldInfo = value.GetType.GetField(value.ToString)
            ' Example: an InitReturnValues value of 99 with no matching member reaches this line
            ' and returns "Unknown Error".
            If fi Is Nothing Then Return "Unknown Error"
            ' Only the first DescriptionAttribute is used; inherit is False, so only attributes on
            ' the field itself are considered.
            Dim da() As ComponentModel.DescriptionAttribute = fi.GetCustomAttributes(GetType(ComponentModel.DescriptionAttribute), False)
            If (da.Length > 0) Then
                Return da(0).Description
            Else
                ' A named member without a Description attribute falls back to its name; for
                ' example Feature.ReturnValues.jobhandleNull becomes "jobhandleNull".
                Return value.ToString
            End If
        End Function

#Region "Basic Set/Get Activation properties"
        ''' <summary>
        ''' Set the remote activation service host name
        ''' </summary>
        ''' <param name="serverAddress">Server Address string</param>
        ''' <remarks>
        ''' Set the network address of remote activation service to be used.  For connectivity via 
        ''' direct server addressing (eg HR_ODMCN, HE_URL) this sets the address to be used by the 
        ''' operating system for network address resolution.
        ''' </remarks>
        Public Sub SetActivationServer(ByVal serverAddress As String)
            ' Any nonzero result counts as success. On failure the exception text is the handle's
            ' last major error description, not the operation error string.
            If (flxActCommonHandleSetRemoteServer(Handle, serverAddress) = FlexFalse) Then
                Throw New SetServerException(GetLastErrorDescription())
            End If
        End Sub

        ''' <summary>
        ''' Retrieve the remote activation service host name
        ''' </summary>
        ''' <returns>String containing the network address of the remote Activation server.</returns>
        ''' <remarks>
        ''' Get the network address of remote activation service used for this activation handle.  
        ''' For connectivity via direct server addressing (eg HR_ODMCN, HE_URL) this indicates the 
        ''' host name being used by the operating system for network address resolution.
        ''' </remarks>
        Public Function GetActivationServer() As String
            ' Reads the address currently set on this handle, including one applied by
            ' SetActivationServer.
            Dim serverAddr As IntPtr = flxActCommonHandleGetRemoteServer(Handle)
            ' A zero pointer from the native call produces Nothing.
            Return Marshal.PtrToStringAnsi(serverAddr)
        End Function

        ''' <summary>
        ''' Set the communication type
        ''' </summary>
        ''' <param name="communicationType">Communication type to be set. </param>
        ''' <remarks>
        ''' <para>This API will set the method used to carry out communication with the remote activation server.
        ''' At public release of FlexNet Operations 10, FNO is the only option available.
        ''' </para>
        ''' <para>Communications type can be set only for HE_ODMCN Server Protocol Types</para>
        ''' </remarks>
        Public Sub SetCommunicationType(ByVal communicationType As CommunicationTypes)
            ' Failure is reported through SetCommunicationTypeException carrying the last major
            ' error description for the handle.
            If (flxActCommonHandleSetCommType(Handle, communicationType) = FlexFalse) Then
                Throw New SetCommunicationTypeException(GetLastErrorDescription())
            End If
        End Sub

        ''' <summary>
        ''' Get the communication type
        ''' </summary>
        ''' <returns>communication type.</returns>
        ''' <remarks>Get the method used to carry out communication with the remote activation server.</remarks>
        Public Function GetCommunicationType() As CommunicationTypes
            ' Returns the native value directly without checking for an error; an invalid handle
            ' is not detected here.
            Return flxActCommonHandleGetCommType(Handle)
        End Function

        ''' <summary>
        ''' Set the status callback for a given activation handle
        ''' </summary>
        ''' <param name="callback">Pointer to the callback function</param>
        ''' <param name="callerData">private data to be passed to the callback function </param>
        ''' <remarks>
        ''' <para>Some operations (currently borrow), as well as some activation event processing (installation repair) 
        ''' involve a lengthy process which depend on retrieving information from the local system.  To allow for 
        ''' an easy work-around to this issue and to prevent the potential for a connection ultimately to timeout as a 
        ''' result of inactivity on the related socket, the ability to generate a callback for every substantial step
        ''' taken during the operation is provided.  
        ''' </para>
        ''' <para>Callback function has following signature:
        ''' Public Function myLApropgressCallback(ByVal userData As IntPtr, ByVal oldStatus As UInt32, ByVal newStatus As UInt32) As UInt32</para>
        ''' <para>Should an activation handle have been assigned with a callback value and the time between API calls exceed the timeout 
        ''' of the operating system (Windows machines have a default timeout value of 120 seconds), the socket make be timed out by the
        ''' system.  Should this occur the next API call using that handle will fail with the message, "Socket Timeout Error".  This is 
        ''' true regardless of whether a callback is in use.  The only way to prevent this issue when dealing with network timeout issues is
        ''' to lengthen the network timeout period of the operating system... doing so without understanding the impact can potentially result
        ''' in network performance degradation in regards to your specific network, as such, altering the network timeout is not a recommended
        ''' action.
        ''' </para>
        ''' </remarks>
        Public Sub SetStatusCallback(ByVal callback As StatusCallback, ByVal callerData As IntPtr)
            ' The delegate is marshaled to a native function pointer. The caller must keep a
            ' reference to it for as long as the handle may invoke it, because the garbage
            ' collector does not see the native copy.
            If (flxActCommonHandleSetStatusCallback(Handle, callback, callerData) = FlexFalse) Then
                Throw New SetCallbackException(GetLastErrorDescription())
            End If
        End Sub

        ''' <summary>
        ''' The Cdecl attribute makes the marshaled pointer match the calling convention that the C
        ''' library uses to invoke it.
        ''' </summary>
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
        Public Delegate Function StatusCallback(ByVal userData As IntPtr, ByVal oldStatus As UInt32, ByVal newStatus As UInt32) As UInt32


        ''' <summary>
        ''' Set the proxy details for outside network communication.
        ''' </summary>
        ''' <param name="host">Address of proxy</param>
        ''' <param name="port">Port for communication</param>
        ''' <param name="userName">User id for proxy</param>
        ''' <param name="password">Password for proxy</param>
        ''' <remarks>Set proxy details for given communication handle</remarks>
        Public Sub SetProxy(ByVal host As String, ByVal port As Integer, ByVal userName As String, ByVal password As String)
            ' The arguments are reordered to match the native signature (port, host, user,
            ' password), and the Integer port is widened to the 64-bit parameter.
            If (flxActCommonHandleSetProxyDetails(Handle, port, host, userName, password) = FlexFalse) Then
                Throw New SetProxyException(GetLastErrorDescription())
            End If
        End Sub

#End Region

#Region "Support Functions"

        ''' <summary>
        ''' Write an event to system event log file
        ''' </summary>
        ''' <param name="message">Message to be written to the event log</param>
        ''' <remarks>This API writes given event to the system's event entry.</remarks>
        Friend Shared Sub WriteToEventLog(ByVal message As String)
            ' Uses the entry assembly's product name as the event source.
            Dim localApplicationName As String = CommonLibrary.ProductName()
            ' An empty name, for example when there is no entry assembly or no product attribute,
            ' is replaced by a fixed fallback so the event log always gets a source.
            If (String.IsNullOrEmpty(localApplicationName)) Then
                localApplicationName = "Example Software"
            End If
            ' The empty log name and "." bind the entry to the local machine with the chosen
            ' source. WriteEntry registers an unregistered source, which may require
            ' administrative rights.
            Dim log As New System.Diagnostics.EventLog(String.Empty, ".", localApplicationName)
            log.WriteEntry(message)
        End Sub

        ''' <summary>
        ''' Get the Product name of the hosting application
        ''' </summary>
        ''' <returns>return product name as string</returns>
        ''' <remarks>
        '''  This function retrieves the string containing Product Name
        '''  attribute defined in assemblyInfo properties 
        ''' </remarks>
        Friend Shared Function ProductName() As String
            ' The entry assembly is the hosting executable; it can be Nothing when code runs from
            ' an unmanaged host, which the next check handles.
            Dim myAssembly As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly
            ' Retrieve the array of attribute objects from assembly info
            If (myAssembly Is Nothing) Then
                Return String.Empty
            End If
            ' inherit is False, and only the first product attribute is used.
            Dim myAttributes() As Object = myAssembly.GetCustomAttributes(GetType(Reflection.AssemblyProductAttribute), False)
            ' If no attributes are retrieved return string empty
            If (myAttributes Is Nothing Or myAttributes.Length = 0) Then
                ' An empty string signals "no product name", and WriteToEventLog treats it as
                ' such.
                Return String.Empty
            End If
            ' Retrieve the first element of the array and cast it to AssemblyProductAttribute object
            Dim prodAttribute As Reflection.AssemblyProductAttribute = myAttributes(0)
            ' Get the Product in the attribute before returning
            Dim product As String = prodAttribute.Product
            Return product
        End Function

        ''' <summary>
        ''' Get the Company name of the running application
        ''' </summary>
        ''' <returns>return Company name as string</returns>
        ''' <remarks>
        '''  This function retrieves the string containing Company Name
        '''  attribute defined in assemblyInfo properties 
        ''' </remarks>
        Friend Shared Function CompanyName() As String
            ' Unlike ProductName, this reads the assembly containing this code rather than the
            ' entry assembly, so the two can describe different assemblies.
            Dim myAssembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
            ' Retrieve the array of attribute objects from assembly info
            If (myAssembly Is Nothing) Then
                Return String.Empty
            End If
            Dim myAttributes() As Object = myAssembly.GetCustomAttributes(GetType(Reflection.AssemblyCompanyAttribute), False)
            ' If no attributes are retrieved return string empty
            If (myAttributes Is Nothing Or myAttributes.Length = 0) Then
                Return String.Empty
            End If
            ' Retrieve the first element of the array and cast it to AssemblyCompanyAttribute object
            Dim compAttribute As Reflection.AssemblyCompanyAttribute = myAttributes(0)
            ' Get the Company in the attribute before returning
            Dim company As String = compAttribute.Company
            Return company
        End Function

#End Region

#Region "IDisposable Support"

        'This overload is done just to implement IDisposable - there is no managed version of this object
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Releases the native handle through the overload below; GC.SuppressFinalize follows
            ' because the work is already done.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' The native handle is closed only for an explicit Dispose call (disposing True) and only
        ''' when Handle is nonzero.
        ''' </summary>
        Protected Overridable Function Dispose(ByVal disposing As Boolean) As Boolean
            If (disposing) Then
                ' A CloseHandleException from CloseHandle propagates out of Dispose.
                If Handle <> IntPtr.Zero Then
                    CloseHandle()
                End If
            End If
        End Function
#End Region

    End Class 'CommonLibrary

    ''' <summary>
    ''' Base type for every CommonLibrary failure, so callers can catch initialization, handle and
    ''' setter errors with one handler.
    ''' </summary>
    Public Class CommonLibraryException
        Inherits System.Exception
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class 'CommonLibraryException

    ''' <summary>
    ''' Thrown by InitializeLibrary when the init result is neither success nor alreadyLoaded.
    ''' </summary>
    Public Class InitException
        Inherits CommonLibraryException
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class 'InitException

    ''' <summary>
    ''' Thrown by OpenHandle with the major error from the failed open as its message.
    ''' </summary>
    Public Class OpenHandleException
        Inherits CommonLibraryException
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class 'OpenHandleException

    ''' <summary>
    ''' Thrown by CloseHandle when the native close does not return exactly FlexTrue.
    ''' </summary>
    Public Class CloseHandleException
        Inherits CommonLibraryException
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class ' CloseHandleException

    ''' <summary>
    ''' Thrown by SetActivationServer.
    ''' </summary>
    Public Class SetServerException
        Inherits CommonLibraryException
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class 'SetServerException

    ''' <summary>
    ''' Thrown by SetCommunicationType.
    ''' </summary>
    Public Class SetCommunicationTypeException
        Inherits CommonLibraryException
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class 'SetCommunicationTypeException

    ''' <summary>
    ''' Thrown by SetStatusCallback.
    ''' </summary>
    Public Class SetCallbackException
        Inherits CommonLibraryException
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class 'SetCallbackException

    ''' <summary>
    ''' Thrown by SetProxy.
    ''' </summary>
    Public Class SetProxyException
        Inherits CommonLibraryException
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class 'SetProxyException

    ''' <summary>
    ''' Thin shared wrappers over the job-based checkout calls in lmgract.dll. A job handle (IntPtr)
    ''' flows from CreateJob through the attribute, checkout, query and checkin calls, and is
    ''' released by FreeJob.
    ''' </summary>
    Public Class Feature

        ''' <summary>
        ''' Used by the two CheckOut overloads that take no quantity, so they request one license.
        ''' </summary>
        Public Const DefaultQuantity As Integer = 1

        ''' <summary>
        ''' The members take implicit values 0 to 3, so a native return of 2 is read as
        ''' jobhandleNull. Since none has a Description attribute, APIError messages carry the
        ''' member name.
        ''' </summary>
        Public Enum ReturnValues As Int32
            success
            failed
            jobhandleNull
            pointerNull
        End Enum

#Region "Properties"
#End Region

#Region "External References to LmgrAct.dll"

        ''' <summary>
        ''' Declare statements with String parameters marshal them as ANSI by default, matching the
        ''' DllImport declarations in CommonLibrary.
        ''' </summary>
        Private Declare Function FNP_checkout Lib "lmgract.dll" (ByVal oJob As IntPtr, ByVal FeatureName As String, ByVal FeatureVersion As String, ByVal NumberOfLicenses As Integer, ByRef ServerVendorData As IntPtr) As ReturnValues

        Private Declare Function FNP_checkin Lib "lmgract.dll" (ByVal oJob As IntPtr, ByVal FeatureName As String) As ReturnValues

        Private Declare Function FNP_heartbeat Lib "lmgract.dll" (ByVal oJob As IntPtr) As ReturnValues

        Private Declare Function FNP_errstring Lib "lmgract.dll" (ByVal oJob As IntPtr) As IntPtr

        Private Declare Function FNP_perror Lib "lmgract.dll" (ByVal oJob As IntPtr, ByVal szErrStr As String) As ReturnValues

        ''' <summary>
        ''' The native side writes the new handle through the ByRef argument; InitializeHandle
        ''' passes its own ByRef parameter straight through.
        ''' </summary>
        Private Declare Function FNP_InitHandle Lib "lmgract.dll" (ByRef initHandle As IntPtr) As ReturnValues

        Private Declare Function FNP_CreateJob Lib "lmgract.dll" (ByRef oJob As IntPtr) As ReturnValues

        ''' <summary>
        ''' The second argument is a pointer to ANSI text, which SetAttribute(String) builds with
        ''' StringToHGlobalAnsi.
        ''' </summary>
        Private Declare Function FNP_SetAttr Lib "lmgract.dll" (ByVal oJob As IntPtr, ByVal LicPath As IntPtr) As ReturnValues

        ''' <summary>
        ''' Selects between network and local license search for the job; SetAttrForLicenseType
        ''' decides the flag.
        ''' </summary>
        Private Declare Function SetAttrForLicenseSearch Lib "lmgract.dll" (ByVal oJob As IntPtr, ByVal IsNetwork As Boolean) As ReturnValues


        Private Declare Function FNP_CleanupHandle Lib "lmgract.dll" (ByVal initHandle As IntPtr) As ReturnValues

        Private Declare Function FNP_FreeJob Lib "lmgract.dll" (ByVal oJob As IntPtr) As ReturnValues

        Private Declare Function FNP_GetVersion Lib "lmgract.dll" () As ReturnValues

        ''' <summary>
        ''' Returns Boolean with LicenseUsed and TotalLicense written through ByRef.
        ''' </summary>
        Private Declare Function GetLicenseDetailsOfVersion Lib "lmgract.dll" (ByVal oJob As IntPtr, ByVal oFeatureName As String, ByVal oVersion As String, ByRef LicenseUsed As Integer, ByRef TotalLicense As Integer) As Boolean

        ''' <summary>
        ''' Like GetLicenseDetailsOfVersion, but also returns a pointer to ANSI detail text in
        ''' strArry.
        ''' </summary>
        Private Declare Function GetLicenseDetails Lib "lmgract.dll" (ByVal oJob As IntPtr, ByVal oFeatureName As String, ByVal oversion As String, ByRef LicenseUsed As Integer, ByRef TotalLicense As Integer, ByRef strArry As IntPtr) As Boolean

        ''' <summary>
        ''' Takes the feature name as a raw ANSI pointer and returns a pointer to ANSI text.
        ''' </summary>
        Private Declare Function GetUserList Lib "lmgract.dll" (ByVal oJob As IntPtr, ByVal oFeatureName As IntPtr) As IntPtr


#End Region

        ''' <summary>
        ''' Decides whether the job searches network or local licenses. A network request is
        ''' switched to local only when a borrowed product exists and UseBorrowedLicense is True.
        ''' </summary>
        Friend Shared Function SetAttrForLicenseType(ByVal oJob As IntPtr, ByVal IsNetwork As Boolean, ByVal UseBorrowedLicense As Boolean, ByVal ActivationUtilityInst As ActivationUtility)
            If IsNetwork Then
                Dim feature As String = String.Empty
                Dim ProductVersion As String = String.Empty
                Dim SerialNo As String
                ' The borrowed feature, version and serial outputs are not used further; only the
                ' success flag matters here.
                Dim GetBorrowedProductSuccess As Boolean = ActivationUtilityInst.GetBorrowedProduct(feature, ProductVersion, SerialNo)
                ' Example: IsNetwork True, UseBorrowedLicense True, and a borrowed product found
                ' sends False to SetAttrForLicenseSearch. With UseBorrowedLicense False, the
                ' search stays on the network even if a borrow exists.
                If GetBorrowedProductSuccess And UseBorrowedLicense Then
                    IsNetwork = False
                End If
            End If
            Dim ret As ReturnValues = SetAttrForLicenseSearch(oJob, IsNetwork)

            ' Callers always get True, whatever SetAttrForLicenseSearch returned.
            Return True
        End Function


        ''' <summary>
        ''' checks out the given feature.
        ''' </summary>
        ''' <param name="Feature">feature to be checkedout</param>
        ''' <param name="oServerData">will contain data about the feature returned by the server. It may be assigned to 0 if no data is returned.</param>
        ''' <returns>
        ''' if operation succeeded it returns JR_SUCCESS else it returns error code.
        ''' </returns>
        Friend Shared Function CheckOut(ByVal ojob As Object, ByVal feature As String, ByRef oServerData As IntPtr) As Feature.ReturnValues
            'Returned from function
            Return CheckOut(ojob, feature, My.Resources.ProductLicenseVersion, DefaultQuantity, oServerData)
        End Function


        ''' <summary>
        ''' checks out the given feature.
        ''' </summary>
        ''' <param name="feature">feature to be checkedout</param>
        ''' <param name="quantity">the number of licenses to be checked out.</param>
        ''' <param name="oServerData">will contain data about the feature returned by the server. It may be assigned to 0 if no data is returned.</param>
        ''' <returns>if operation succeeded it returns JR_SUCCESS else it returns error code.
        ''' </returns>
        Friend Shared Function CheckOut(ByVal ojob As Object, ByVal feature As String, ByVal quantity As Integer, ByRef oServerData As IntPtr) As Feature.ReturnValues
            ' Supplies the version from My.Resources.ProductLicenseVersion and forwards to the
            ' five-argument overload, as the single-license overload above does.
            Return CheckOut(ojob, feature, My.Resources.ProductLicenseVersion, quantity, oServerData)
        End Function

        ''' <summary>
        ''' Wraps FNP_InitHandle; any result other than success becomes an APIError named after the
        ''' ReturnValues member.
        ''' </summary>
        Friend Shared Sub InitializeHandle(ByRef intHandle As IntPtr)
            Dim ret As ReturnValues = FNP_InitHandle(intHandle)
            ' For example, a native return of 1 throws APIError("failed").
            If (ret <> ReturnValues.success) Then Throw New APIError(CommonLibrary.GetDescriptionForEnum(ret))
        End Sub

        ''' <summary>
        ''' Allocates a new job into ojob; FreeJob is the matching release.
        ''' </summary>
        Friend Shared Sub CreateJob(ByRef ojob As IntPtr)
            Dim ret As ReturnValues = FNP_CreateJob(ojob)
            If (ret <> ReturnValues.success) Then Throw New APIError(CommonLibrary.GetDescriptionForEnum(ret))
        End Sub

        ''' <summary>
        ''' Copies serverAddress into unmanaged ANSI memory and passes that pointer as the job's
        ''' license path attribute.
        ''' </summary>
        Friend Shared Sub SetAttribute(ByVal ojob As IntPtr, ByVal serverAddress As String)
            Dim ret As ReturnValues = FNP_SetAttr(ojob, Marshal.StringToHGlobalAnsi(serverAddress))
            If (ret <> ReturnValues.success) Then Throw New APIError(CommonLibrary.GetDescriptionForEnum(ret))
        End Sub

        Friend Shared Sub SetAttribute(ByVal ojob As IntPtr, ByVal IsNetwork As Boolean)
            Dim ret As ReturnValues = FNP_SetAttr(ojob, IsNetwork)
            If (ret <> ReturnValues.success) Then Throw New APIError(CommonLibrary.GetDescriptionForEnum(ret))
        End Sub

        ''' <summary>
        ''' Returns True only when the native query succeeds and reports at least one license in
        ''' total. VersionDetails is then filled from the native detail text when that text is
        ''' present.
        ''' </summary>
        Friend Shared Function FetchLicenseInfo(ByVal ojob As IntPtr, ByVal oFeature As String, ByVal oversion As String, ByRef LicenseUsed As Integer, ByRef TotalLicense As Integer, ByRef VersionDetails As String) As Boolean
            ' Created before the Try so the error message in the Catch can be localized.
            Dim rm As New VestLocalization.ResManager
            Try
                ' Cleared first so every False return leaves VersionDetails empty rather than
                ' holding a previous value.
                VersionDetails = String.Empty

                Dim LicenseInfo As IntPtr = IntPtr.Zero
                Dim result As Boolean
                ' LicenseUsed and TotalLicense are written by the native call even when it later
                ' leads to a False return.
                result = GetLicenseDetails(ojob, oFeature, oversion, LicenseUsed, TotalLicense, LicenseInfo)
                ' Example: a successful call reporting TotalLicense 0 falls through and returns
                ' False, with the native counts left in the ByRef arguments.
                If result And TotalLicense > 0 Then
                    ' A missing detail pointer still returns True, with VersionDetails empty.
                    If LicenseInfo <> IntPtr.Zero Then
                        VersionDetails = Marshal.PtrToStringAnsi(LicenseInfo)
                    End If
                    Return True
                End If
            Catch ex As Exception
                ' Exceptions, including a missing DLL, are shown to the user in a modal box
                ' instead of propagating.
                MsgBox(rm.GetString("ErrorOccurredWhileFetchingTheLicenseDetails") & Environment.NewLine & Environment.NewLine & ex.Message, MsgBoxStyle.Critical, LicenseAdminMsgboxCaption)
                ' Only the exception path resets the counts to zero before returning False.
                LicenseUsed = 0
                TotalLicense = 0
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Returns the native user-list text for a feature. Any exception yields an empty string,
        ''' while a zero pointer from the native call yields Nothing.
        ''' </summary>
        Friend Shared Function FetchUserList(ByVal ojob As IntPtr, ByVal feature As String) As String
            Dim ret As String
            Try
                ' The feature name is copied to unmanaged ANSI memory because GetUserList takes a
                ' raw pointer.
                Dim userList As IntPtr = GetUserList(ojob, Marshal.StringToHGlobalAnsi(feature))
                Dim userListString As String = Marshal.PtrToStringAnsi(userList)
                ret = userListString
            Catch ex As Exception
                Return String.Empty
            End Try

            Return ret

        End Function

        Friend Shared Function GetVersion() As String
            Dim ret As IntPtr = FNP_GetVersion()
            Dim VersionInfo As String = Marshal.PtrToStringAnsi(ret)

            Return VersionInfo
        End Function

        ''' <summary>
        ''' The native return value is discarded, so a failed release raises nothing.
        ''' </summary>
        Friend Shared Sub FreeJob(ByVal ojob As IntPtr)
            FNP_FreeJob(ojob)
        End Sub

        ''' <summary>
        ''' As with FreeJob, the result is ignored.
        ''' </summary>
        Friend Shared Sub CleanupHandle(ByVal initHandle As IntPtr)
            FNP_CleanupHandle(initHandle)
        End Sub


        ''' <summary>
        ''' checks out the given feature.
        ''' </summary>
        ''' <param name="version">Version of the product from which the feature was purchased.</param>
        ''' <param name="oServerVendorData">will contain data about the feature returned by the server. It may be assigned to 0 if no data is returned.</param>
        ''' <param name="oJob">handle that has successful heartbeat opration performed on it.</param>
        ''' <param name="quantity">the number of licenses to be checked out.</param>
        ''' <param name="feature">Feature to be checkedout.</param>
        ''' <returns>returns JR_SUCCESS if operation succeeded else will return error code.</returns>
        Friend Shared Function CheckOut(ByVal ojob As Object, ByVal feature As String, ByVal version As String, ByVal quantity As Integer, ByRef oServerVendorData As IntPtr) As Feature.ReturnValues
            ' The Object argument is unboxed to IntPtr, so it must hold an IntPtr. The native code
            ' is returned as is, and failures are not thrown, unlike CheckIn.
            Return FNP_checkout(CType(ojob, IntPtr), feature, version, quantity, oServerVendorData)
        End Function


        ''' <summary>
        ''' checks in the given feature.
        ''' </summary>
        ''' <param name="oJob">valid handle that has successful heartbeat opration performed on it.</param>
        ''' <param name="feature">feature to be checked in.</param>
        ''' <remarks>Throws APIError if the operation fails.</remarks>
        Friend Shared Sub CheckIn(ByVal oJob As IntPtr, ByVal feature As String)
            ' Unlike CheckOut, a failed checkin raises APIError instead of returning the code.
            Dim ret As ReturnValues = FNP_checkin(oJob, feature)
            If (ret <> ReturnValues.success) Then Throw New APIError(CommonLibrary.GetDescriptionForEnum(ret))
        End Sub


        ''' <summary>
        ''' This function is used to retrieve the error information for the last failed API call.
        ''' </summary>
        ''' <param name="oJob">the job handle.</param>
        ''' <returns>The function returns the error description.</returns>
        Friend Shared Function GetErrorString(ByVal oJob As IntPtr) As String
            ' Reads the job's error text, mapping a zero pointer to a fixed text and any exception
            ' to an empty string, so it never throws.
            Dim ret As IntPtr
            Try
                ret = FNP_errstring(oJob)
                ' A zero pointer is reported as "Invalid Handle" without consulting anything else.
                If ret = IntPtr.Zero Then
                    Return "Invalid Handle"
                End If
                Return Marshal.PtrToStringAnsi(ret)
            Catch ex As Exception
                ' Any exception during the call or the copy, such as a missing DLL, yields an
                ' empty string.
                Return String.Empty
            End Try
        End Function

    End Class ' Feature

    ''' <summary>
    ''' Thrown by the Feature wrappers with the ReturnValues member name as its message.
    ''' </summary>
    Public Class APIError
        Inherits System.Exception
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class 'APIError

End Namespace
