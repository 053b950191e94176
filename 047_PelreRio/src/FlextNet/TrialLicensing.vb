Imports System.Runtime.InteropServices

Namespace FlextNet
    Public Class TrialLicensing
        Inherits FlexObject
        ''' <summary>
        ''' Each native call returns 0 on failure. The wrappers below then turn the library's last
        ''' major error into an ActivateTrialLicException.
        ''' </summary>
        <DllImport("lmgract.dll", EntryPoint:="flxActCommonLicSpcAddASRFromBuffer", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActCommonLicSpcAddASRFromBuffer(ByVal handle As IntPtr, ByVal ASRString As String) As UInt32
        End Function
        <DllImport("lmgract.dll", EntryPoint:="flxActCommonLicSpcAddASRs", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActCommonLicSpcAddASRs(ByVal handle As IntPtr, ByVal ASRPath As String) As UInt32
        End Function
        <DllImport("lmgract.dll", EntryPoint:="flxActCommonRepairLocalTrustedStorage", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function flxActCommonRepairLocalTrustedStorage(ByVal handle As IntPtr) As UInt32
        End Function
        <DllImport("lmgract.dll", EntryPoint:="flxActCommonResetTrialASRFromBuffer", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function flxActCommonResetTrialASRFromBuffer(ByVal handle As IntPtr, ByVal ASRString As String) As UInt32
        End Function

        ''' <summary>
        ''' Stores the library's own handle as this object's handle, but the methods below use the
        ''' handle passed to them as a parameter instead.
        ''' </summary>
        Public Sub New(ByVal appLibrary As FlexNet.CommonLibrary)
            MyBase.New(appLibrary, Nothing)
            Me.Handle = appLibrary.Handle
        End Sub
        ''' <summary>
        ''' The Handle parameter shadows Me.Handle, so the native call uses whatever handle the
        ''' caller supplies. The method never returns False, because a zero result throws instead.
        ''' </summary>
        Public Function RepairLocalTrustedStorage(ByVal Handle As IntPtr) As Boolean
            Dim result As UInt32 = TrialLicensing.flxActCommonRepairLocalTrustedStorage(Handle)
            If result = 0 Then
                Throw New ActivateTrialLicException(FlexNet.CommonLibrary.GetDescriptionForEnum(AppLibrary.GetLastError.majorError))
            Else
                Return True
            End If
        End Function
        ''' <summary>
        ''' Activate ASR's
        ''' </summary>
        Public Sub AddASRFromBuffer(ByVal Handle As IntPtr, ByVal ASRString As String)
            ' The ASR content itself is passed as an ANSI string, unlike AddASR, which passes a
            ' file path.
            Dim result As UInt32 = TrialLicensing.flxActCommonLicSpcAddASRFromBuffer(Handle, ASRString)
            If result = 0 Then
                Throw New ActivateTrialLicException(FlexNet.CommonLibrary.GetDescriptionForEnum(AppLibrary.GetLastError.majorError))
            End If
        End Sub
        Public Sub ResetASRFromBuffer(ByVal Handle As IntPtr, ByVal ASRString As String)
            ' Same contract as AddASRFromBuffer, but it calls the native trial-reset entry point
            ' on the buffer's content.
            Dim result As UInt32 = TrialLicensing.flxActCommonResetTrialASRFromBuffer(Handle, ASRString)
            If result = 0 Then
                Throw New ActivateTrialLicException(FlexNet.CommonLibrary.GetDescriptionForEnum(AppLibrary.GetLastError.majorError))
            End If
        End Sub
        ''' <summary>
        ''' Activate ASR's
        ''' </summary>
        Public Sub AddASR(ByVal Handle As IntPtr, ByVal ASRPath As String)
            ' ASRPath is passed to the native call as a path, and any zero result throws with the
            ' last major error's description.
            Dim result As UInt32 = TrialLicensing.flxActCommonLicSpcAddASRs(Handle, ASRPath)
            If result = 0 Then
                Throw New ActivateTrialLicException(FlexNet.CommonLibrary.GetDescriptionForEnum(AppLibrary.GetLastError.majorError))
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Raised by every TrialLicensing method when its native call returns 0, with the message taken
    ''' from the library's error description.
    ''' </summary>
    Public Class ActivateTrialLicException
        Inherits Exception
        Sub New()
            MyBase.New()
        End Sub
        Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
