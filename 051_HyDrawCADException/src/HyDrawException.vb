Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' Maps a failed service call to the matching localized dialog by comparing the exception's runtime
''' type name, then shows that dialog modally through AutoCAD. Each dialog class keeps a shared
''' resource manager, so every branch first hands it this instance's manager and only then
''' constructs the dialog, whose constructor reads it. Endpoint, protocol and communication failures
''' get a connection dialog, security failures a separate dialog, timeouts a plain message box, and
''' anything else a general error dialog. The IsQM flag picks which set of dialogs and texts is
''' used.
''' </summary>
Public Class HyDrawException
    ''' <summary>
    ''' Created once per instance in New and passed to every dialog, so all text shown from here
    ''' comes from the same localization source.
    ''' </summary>
    Private oresManager As VestLocalization.ResManager
    ''' <summary>
    ''' Fixed caption for the timeout message boxes; unlike the dialog texts it is not read from
    ''' resources.
    ''' </summary>
    Private msgboxCaption As String

    ''' <summary>
    ''' Returns True only when a message-security dialog was shown; every other branch falls off the
    ''' end, so the result is False, the default of a Boolean function. With IsQM set, the three
    ''' connection types show WebServiceConnectionErrorMsgBoxQM and unlisted errors show
    ''' QucikManifolds; otherwise the non-QM dialogs are used.
    ''' </summary>
    Public Function ProcessServiceExceptioneFAST(ByVal Ex As Exception, ByVal IsQM As Boolean) As Boolean
        If IsQM Then
            ' Only the simple type name is compared, so a subclass with a different name goes to
            ' the final Else branch, while a same-named type from any namespace matches.
            If Ex.GetType().Name = "EndpointNotFoundException" Then
                ' Must come before New, because the dialog constructor reads the shared resource
                ' manager.
                WebServiceConnectionErrorMsgBoxQM.SetResourceManager(oresManager)
                Dim SericeErrorMsgBox As New WebServiceConnectionErrorMsgBoxQM(Ex)
                ' Blocks until the user closes the dialog, with AutoCAD's main window as owner.
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(SericeErrorMsgBox)
            ElseIf (Ex.GetType().Name = "ProtocolException") Then
                WebServiceConnectionErrorMsgBoxQM.SetResourceManager(oresManager)
                Dim SericeErrorMsgBox As New WebServiceConnectionErrorMsgBoxQM(Ex)
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(SericeErrorMsgBox)
            ElseIf (Ex.GetType().Name = "CommunicationException") Then
                WebServiceConnectionErrorMsgBoxQM.SetResourceManager(oresManager)
                Dim SericeErrorMsgBox As New WebServiceConnectionErrorMsgBoxQM(Ex)
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(SericeErrorMsgBox)
            ElseIf (Ex.GetType().Name = "MessageSecurityException") Then
                WebServiceMessageSecurityExceptionQM.SetResourceManager(oresManager)
                Dim securityException As New WebServiceMessageSecurityExceptionQM
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(securityException)
                Return True
            ElseIf (Ex.GetType().Name = "TimeoutException") Then
                ' Both parts of the text and the caption come from resources here, joined as first
                ' message, line break, a space, then the timeout note.
                MsgBox(oresManager.GetString("UnableToConnectToQuickManifoldsServer") & Environment.NewLine & " " & oresManager.GetString("ConnectionTimeout"), , oresManager.GetString("Quickmanifolds"))
            Else
                ' Reached for every type name not listed above, including subclasses of the listed
                ' types.
                QucikManifolds.SetResourceManager(oresManager)
                Dim QMError As New QucikManifolds(Ex)
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(QMError)
            End If
        Else
            If Ex.GetType().Name = "EndpointNotFoundException" Then
                WebServiceConnectionErrorMsgBox.SetResourceManager(oresManager)
                Dim SericeErrorMsgBox As New WebServiceConnectionErrorMsgBox(Ex)
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(SericeErrorMsgBox)
            ElseIf (Ex.GetType().Name = "ProtocolException") Then
                WebServiceConnectionErrorMsgBox.SetResourceManager(oresManager)
                Dim SericeErrorMsgBox As New WebServiceConnectionErrorMsgBox(Ex)
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(SericeErrorMsgBox)
            ElseIf (Ex.GetType().Name = "CommunicationException") Then
                WebServiceConnectionErrorMsgBox.SetResourceManager(oresManager)
                Dim SericeErrorMsgBox As New WebServiceConnectionErrorMsgBox(Ex)
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(SericeErrorMsgBox)
            ElseIf (Ex.GetType().Name = "MessageSecurityException") Then
                WebserviceMessageSecurityException.SetResourceManager(oresManager)
                Dim securityException As New WebserviceMessageSecurityException
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(securityException)
                Return True
            ElseIf (Ex.GetType().Name = "TimeoutException") Then
                ' The caption here is the fixed msgboxCaption rather than a localized string.
                MsgBox(oresManager.GetString("UnableToConnectToCydevikServer") & Environment.NewLine & " " & oresManager.GetString("ConnectionTimeout"), , msgboxCaption)
            Else
                CydeVik.SetResourceManager(oresManager)
                Dim securityException As New CydeVik(Ex)
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(securityException)
            End If
        End If
    End Function

    ''' <summary>
    ''' Same contract as ProcessServiceExceptioneFAST: True only after the security dialog. With
    ''' IsQM set, the three connection types show OEMserviceError, while security, timeout and other
    ''' errors use the same dialogs and texts as the non-QM path; with IsQM clear the branches match
    ''' the other method's non-QM branch exactly.
    ''' </summary>
    Public Function ProcessServiceException(ByVal Ex As Exception, ByVal IsQM As Boolean) As Boolean
        If IsQM Then
            If Ex.GetType().Name = "EndpointNotFoundException" Then
                OEMserviceError.SetResourceManager(oresManager)
                Dim SericeErrorMsgBox As New OEMserviceError(Ex)
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(SericeErrorMsgBox)
            ElseIf (Ex.GetType().Name = "ProtocolException") Then
                OEMserviceError.SetResourceManager(oresManager)
                Dim SericeErrorMsgBox As New OEMserviceError(Ex)
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(SericeErrorMsgBox)
            ElseIf (Ex.GetType().Name = "CommunicationException") Then
                OEMserviceError.SetResourceManager(oresManager)
                Dim SericeErrorMsgBox As New OEMserviceError(Ex)
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(SericeErrorMsgBox)
            ElseIf (Ex.GetType().Name = "MessageSecurityException") Then
                WebserviceMessageSecurityException.SetResourceManager(oresManager)
                Dim securityException As New WebserviceMessageSecurityException
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(securityException)
                Return True
            ElseIf (Ex.GetType().Name = "TimeoutException") Then
                ' Uses the same server text as the non-QM timeout, not the QM-specific text used
                ' by the other method.
                MsgBox(oresManager.GetString("UnableToConnectToCydevikServer") & Environment.NewLine & " " & oresManager.GetString("ConnectionTimeout"), , msgboxCaption)
            Else
                CydeVik.SetResourceManager(oresManager)
                Dim securityException As New CydeVik(Ex)
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(securityException)
            End If
        Else
            If Ex.GetType().Name = "EndpointNotFoundException" Then
                WebServiceConnectionErrorMsgBox.SetResourceManager(oresManager)
                Dim SericeErrorMsgBox As New WebServiceConnectionErrorMsgBox(Ex)
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(SericeErrorMsgBox)
            ElseIf (Ex.GetType().Name = "ProtocolException") Then
                WebServiceConnectionErrorMsgBox.SetResourceManager(oresManager)
                Dim SericeErrorMsgBox As New WebServiceConnectionErrorMsgBox(Ex)
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(SericeErrorMsgBox)
            ElseIf (Ex.GetType().Name = "CommunicationException") Then
                WebServiceConnectionErrorMsgBox.SetResourceManager(oresManager)
                Dim SericeErrorMsgBox As New WebServiceConnectionErrorMsgBox(Ex)
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(SericeErrorMsgBox)
            ElseIf (Ex.GetType().Name = "MessageSecurityException") Then
                WebserviceMessageSecurityException.SetResourceManager(oresManager)
                Dim securityException As New WebserviceMessageSecurityException
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(securityException)
                Return True
            ElseIf (Ex.GetType().Name = "TimeoutException") Then
                MsgBox(oresManager.GetString("UnableToConnectToCydevikServer") & Environment.NewLine & " " & oresManager.GetString("ConnectionTimeout"), , msgboxCaption)
            Else
                CydeVik.SetResourceManager(oresManager)
                Dim securityException As New CydeVik(Ex)
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(securityException)
            End If
        End If
    End Function

    ''' <summary>
    ''' Puts the caller's text into the dialog's description box after construction, so that text is
    ''' what the box shows. There is no Return, so the result is always False.
    ''' </summary>
    Public Function ShowHyDrawMessage(ByVal Description As String) As Boolean
        HyDrawMessage.SetResourceManager(oresManager)
        Dim SericeErrorMsgBox As New HyDrawMessage
        SericeErrorMsgBox.TxtDescription.Text = Description
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(SericeErrorMsgBox)
        SericeErrorMsgBox = Nothing
    End Function

    ''' <summary>
    ''' Shows the information dialog with only its localized content.
    ''' </summary>
    Public Sub ShowHyDrawInformation()
        HyDrawInformation.SetResourceManager(oresManager)
        Dim SericeErrorMsgBox As New HyDrawInformation
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(SericeErrorMsgBox)
        SericeErrorMsgBox = Nothing
    End Sub

    Public Sub ShowUserOnlineMessage()
        UserOnlineMsgBox.SetResourceManager(oresManager)
        Dim SericeErrorMsgBox As New UserOnlineMsgBox(String.Empty)
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(SericeErrorMsgBox)
        SericeErrorMsgBox = Nothing
    End Sub

    ''' <summary>
    ''' Every instance builds its own ResManager, which each Show or Process call installs into the
    ''' dialog's shared field before building that dialog.
    ''' </summary>
    Public Sub New()
        msgboxCaption = "PartsPortal.example"
        oresManager = New VestLocalization.ResManager()
    End Sub
End Class
