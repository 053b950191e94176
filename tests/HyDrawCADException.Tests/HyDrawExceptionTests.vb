' Checks that HyDrawException opens a dialog matching each kind of service exception.
' DialogShownBy runs a call while a timer polls the open forms, records the type name of the
' newest one and closes it, so that the modal call can return. The theory pairs an exception type
' and two flags with the dialog name it expects. It also checks that only a
' MessageSecurityException makes the call return True.
Imports System.ServiceModel
Imports System.ServiceModel.Security
Imports HyDrawCAD_Exception
Imports Xunit

Public Class HyDrawExceptionTests

    ''' <summary>Runs the call, closes the dialog it opens and returns the dialog's type name.</summary>
    Private Shared Function DialogShownBy(ByVal show As Action) As String
        Dim shown As String = Nothing
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       ' The form opened last is taken as the dialog; if none is
                                       ' open, the next tick tries again.
                                       Dim dialog As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault()
                                       If dialog Is Nothing Then Return
                                       shown = dialog.GetType().Name
                                       dialog.Close()
                                   End Sub
            timer.Start()
            show()
        End Using
        Return shown
    End Function

    <Theory>
    <InlineData(GetType(EndpointNotFoundException), False, False, "WebServiceConnectionErrorMsgBox")>
    <InlineData(GetType(CommunicationException), True, False, "WebServiceConnectionErrorMsgBoxQM")>
    <InlineData(GetType(ProtocolException), True, True, "OEMserviceError")>
    <InlineData(GetType(MessageSecurityException), True, False, "WebServiceMessageSecurityExceptionQM")>
    <InlineData(GetType(MessageSecurityException), False, True, "WebserviceMessageSecurityException")>
    <InlineData(GetType(InvalidOperationException), True, False, "QucikManifolds")>
    <InlineData(GetType(InvalidOperationException), False, True, "CydeVik")>
    Public Sub EachServiceExceptionOpensItsDialog(exceptionType As Type, isQM As Boolean, oemService As Boolean, dialog As String)
        ' Each exception type is built through its String constructor.
        Dim ex As Exception = CType(Activator.CreateInstance(exceptionType, "no service"), Exception)
        Dim messages As New HyDrawException()
        Dim securityAnswered As Boolean
        ' oemService chooses ProcessServiceException; otherwise ProcessServiceExceptioneFAST is
        ' called.
        Assert.Equal(dialog, DialogShownBy(Sub() securityAnswered = If(oemService, messages.ProcessServiceException(ex, isQM), messages.ProcessServiceExceptioneFAST(ex, isQM))))
        Assert.Equal(TypeOf ex Is MessageSecurityException, securityAnswered)
    End Sub

    <Fact>
    Public Sub ShowUserOnlineMessageOpensTheUserOnlineDialog()
        Assert.Equal("UserOnlineMsgBox", DialogShownBy(Sub() Call New HyDrawException().ShowUserOnlineMessage()))
    End Sub

End Class
