Namespace FlextNet
    ''' <summary>
    ''' Base for wrappers that own one native handle. Derived classes fill Handle, and Dispose
    ''' releases it through an optional cleanup delegate supplied to the constructor.
    ''' </summary>
    Public MustInherit Class FlexObject
        Implements IDisposable

        ' Cleanup delegate definition:
        <Runtime.InteropServices.UnmanagedFunctionPointer(Runtime.InteropServices.CallingConvention.Cdecl)> _
        Public Delegate Sub CleanupDelegate(handle As System.IntPtr)

        ' Common variables for all objects:
        Protected Handle As IntPtr = IntPtr.Zero ' The common handle of the managed object
        ''' <summary>
        ''' Shared activation library passed in by the derived class; it is only referenced here and
        ''' never disposed by this object.
        ''' </summary>
        Protected AppLibrary As HyDrawCAD2024_LicenseCheck.FlexNet.CommonLibrary ' Intialized commonly for every class inheriting class (Set at the constructor) 
        ''' <summary>
        ''' Set once Dispose has run, so later calls return immediately.
        ''' </summary>
        Protected Disposed As Boolean

        ' Initialize the common variables within the class constructor
        Public Sub New(ByVal oappLibrary As HyDrawCAD2024_LicenseCheck.FlexNet.CommonLibrary, ByVal ocleanup As CleanupDelegate)
            AppLibrary = oappLibrary
            ' May be Nothing, in which case Dispose releases nothing native.
            HandleDelete = ocleanup
        End Sub

        Public Function GetHandle() As IntPtr
            Return Handle
        End Function
#Region "IDisposable Support"

        ' A (possibly null) delegate that handles the cleanup of the underlying handle
        Protected HandleDelete As CleanupDelegate = Nothing

        ' Calls the Dispose(true) function and suppresses finalization
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ' Releases the unmanaged handle through the cleanup delegate and marks the object as disposed.
        Protected Overridable Function Dispose(disposing As Boolean) As Boolean
            ' Don't dispose twice
            If Disposed Then
                ' A second Dispose returns at once, so the cleanup delegate never sees the same
                ' handle twice.
                Return True
            End If
            ' Delete unmanaged handle with the functor to be provided by the derived implementation class
            If (Handle <> Nothing _
            And (Not (HandleDelete Is Nothing))) Then
                Try
                    ' Exceptions from the cleanup delegate are swallowed, so the handle is still
                    ' cleared and the object marked disposed.
                    HandleDelete(Handle)
                Catch
                End Try
                ' Cleared so no later code passes the released handle again.
                Handle = Nothing
            End If
            ' Set even when there was no handle or no delegate.
            Disposed = True
        End Function
#End Region

    End Class

End Namespace
