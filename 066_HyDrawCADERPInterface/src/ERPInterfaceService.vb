Imports System.Net
Imports System.ServiceModel.Channels
Imports System.ServiceModel
Imports System.Windows.Forms
Imports HyDrawCAD_ERPInterface.HyDrawERPInterfaceWebService

''' <summary>
''' Wraps a WCF client for the ERP web service. Each query method calls OpenClient, makes one
''' service call and then calls CloseClient. OpenClient runs ProxyChecking before it builds a fresh
''' client. The shared client field is replaced on every open, and ProxyChecking also replaces it
''' when a password-protected proxy is configured. Errors go to ProcessServiceException. In that
''' case GetMatchingModelCodes and GetPropertiesValues return an empty table. ProxyChecking changes
''' process-wide WebRequest and ServicePointManager settings, so every connection affects all other
''' HTTP traffic.
''' </summary>
Public Class ERPInterfaceService

    Const MsgCaption = "northwind-erp.example ERP Service"
    Private oResManager As New VestLocalization.ResManager
    ''' <summary>
    ''' Every service call and CloseClient go through this field, so they depend on a prior
    ''' successful OpenClient.
    ''' </summary>
    Private client As HyDrawERPInterfaceWebService.HyDrawERPInterfaceWebServiceClient

    ''' <summary>
    ''' Proxy defaults are applied before the client is built. On any failure the error is reported,
    ''' ExceptionOccured is set True and False is returned, and callers here test only the return
    ''' value.
    ''' </summary>
    Public Function OpenClient(ByRef ExceptionOccured As Boolean) As Boolean
        ProxyChecking()
        ExceptionOccured = False
        Try
            client = HyDrawERPServiceClientConfigurator.GetConfiguredClient

            client.ClientCredentials.UserName.UserName = HyDrawERPServiceClientConfigurator.GetAppSetting("ServiceUserName")
            client.ClientCredentials.UserName.Password = HyDrawERPServiceClientConfigurator.GetAppSetting("ServicePassword")

            client.Open()
        Catch ex As Exception
            If client IsNot Nothing Then client.Abort()

            ExceptionOccured = True
            ProcessServiceException(ex)

            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' A client in any other state, such as already Closed, is left alone and still counts as
    ''' success. An exception while closing is reported and gives False.
    ''' </summary>
    Public Function CloseClient() As Boolean

        Try

            'Close communication with Web Server
            If client.State = ServiceModel.CommunicationState.Faulted Then
                client.Abort()
            ElseIf client.State = ServiceModel.CommunicationState.Opened _
            Or client.State = ServiceModel.CommunicationState.Created Then
                client.Close()
            End If

        Catch ex As Exception
            ProcessServiceException(ex)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Any exception, including one from an unopened client, returns False. The caller cannot tell
    ''' it apart from a rejected password, and it is not reported.
    ''' </summary>
    Public Function ValidateUser(ByVal Password As String) As Boolean

        Try

            Return client.isValidUser(Password)

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when the client cannot be opened or the call fails.
    ''' </summary>
    Public Function GetPropertiesList() As HyDrawSystem.PropertySpec()
        Dim oProps As HyDrawSystem.PropertySpec()
        Dim oExceptionOccured As Boolean = False
        oProps = Nothing

        If OpenClient(oExceptionOccured) Then
            Try
                Dim oPropList() As HyDrawCAD_ERPInterface.HyDrawERPInterfaceWebService.HyDrawERPInterfaceWebServiceERPProperty = client.GetPropertiesList()
                Dim iTotalProps As Integer = oPropList.Count

                ' ReDim to Count - 1 sizes the array to exactly Count items. With zero properties this
                ' gives an empty array, not Nothing.
                ReDim oProps(iTotalProps - 1)

                For ii As Integer = 0 To iTotalProps - 1
                    ' Fields are read directly from the generated type. Each pair becomes one
                    ' PropertySpec, kept in the service's order.
                    Dim sInternalName As String = oPropList(ii).internalNameField
                    Dim sDisplayName As String = oPropList(ii).displayNameField

                    oProps(ii) = New HyDrawSystem.PropertySpec(sInternalName, sDisplayName)
                Next
            Catch ex As Exception
                oProps = Nothing
                ProcessServiceException(ex)
            End Try

            CloseClient()
        End If

        Return oProps
    End Function


    ''' <summary>
    ''' If opening or the call fails, the error is reported and an empty table with no columns comes
    ''' back, so callers see no matches.
    ''' </summary>
    Public Function GetMatchingModelCodes(ByVal strModelCode As String) As DataTable
        Dim oExceptionOccured As Boolean = False
        Dim oReturnTable As New DataTable

        If OpenClient(oExceptionOccured) Then

            Try
                oReturnTable = client.GetMatchingModelCodes(strModelCode)

            Catch ex As Exception
                ProcessServiceException(ex)
            End Try
            ' This runs after the Try, so the connection is closed even when the call failed.
            CloseClient()
        End If
        Return oReturnTable
    End Function

    Public Function GetPropertiesValues(ByVal strModelCodes() As String) As DataTable
        Dim oExceptionOccured As Boolean = False
        Dim oReturnTable As New DataTable

        If OpenClient(oExceptionOccured) Then

            Try
                oReturnTable = client.GetProperiesValues(strModelCodes)

            Catch ex As Exception
                ProcessServiceException(ex)

            End Try


            CloseClient()


        End If
        Return oReturnTable
    End Function

    Private Sub ProcessServiceException(ByVal Ex As Exception)
        Dim oExWin As New HyDrawCAD_Exception.HyDrawException

        oExWin.ProcessServiceException(Ex, False)
        oExWin = Nothing
    End Sub

    ''' <summary>
    ''' If reading the stored settings throws, it is treated as no password required. Without a
    ''' password, user credentials are attached to the existing default proxy only when bUseProxy is
    ''' set. With a password, a test open is made, and only a ProtocolException or
    ''' EndpointNotFoundException installs a new default proxy built from the settings.
    ''' </summary>
    Public Sub ProxyChecking()
        Dim strProxyServer As String = ""
        Dim strProxyUrl As String = ""
        Dim strProxyServerIP As String = ""
        Dim strProxyPort As String = ""

        Dim strProxyServerUser As String = ""
        Dim strProxyServerPassword As String = ""
        Dim bRequiresPassword As Boolean = False

        Dim bUseProxy As Boolean = True
        Dim strTmpProxyAddress As String = ""

        Dim bConnectionSuccess As Boolean = False
        Dim bNoSVC As Boolean = False

        Try
            Dim oUtility As New HyDrawCAD2024_Utility.CUtility

            'Read proxy settings
            oUtility.ReadProxySettings(strProxyServerIP, strProxyPort, strProxyServerUser, strProxyServerPassword, bRequiresPassword, bUseProxy)
            oUtility = Nothing

        Catch ex As Exception
            bRequiresPassword = False
        End Try

        If Not bRequiresPassword Then

            If bUseProxy Then
                Dim oCredentials As New NetworkCredential(strProxyServerUser, strProxyServerPassword)
                System.Net.WebRequest.DefaultWebProxy.Credentials = oCredentials
            End If
        Else

            ' The field client is reused for the test open, and OpenClient replaces it afterwards.
            client = HyDrawCAD_ERPInterface.HyDrawERPServiceClientConfigurator.GetConfiguredClient

            Try
                If client Is Nothing Then
                    Application.Exit()
                    Exit Sub
                End If

            Catch ex As NullReferenceException
                Application.Exit()
                Exit Sub
            End Try


            Try

                client.ClientCredentials.UserName.UserName = HyDrawERPServiceClientConfigurator.GetAppSetting("ServiceUserName")
                client.ClientCredentials.UserName.Password = HyDrawERPServiceClientConfigurator.GetAppSetting("ServicePassword")
                client.Open()
                bConnectionSuccess = True

            Catch ex As Exception
                ' The match is by type name, and any other exception is swallowed without setting
                ' bNoSVC.
                If ex.GetType.Name = "ProtocolException" Or ex.GetType.Name = "EndpointNotFoundException" Then
                    ' Probably non existing SVC file
                    bNoSVC = True
                End If

            Finally
                ' A Faulted client is aborted rather than closed here.
                If client.State = ServiceModel.CommunicationState.Created _
                Or client.State = ServiceModel.CommunicationState.Opened Then
                    client.Close()
                ElseIf client.State = ServiceModel.CommunicationState.Faulted Then
                    client.Abort()
                End If

            End Try

            If bNoSVC Then

                ' With the proxy disabled, a proxy is still built below, but with empty
                ' credentials.
                If Not (bUseProxy) Then
                    strProxyServerUser = ""
                    strProxyServerPassword = ""
                End If

                If strProxyServerIP.Contains("http://") Then
                    strTmpProxyAddress = strProxyServerIP & ":" & strProxyPort & "/"
                Else
                    strTmpProxyAddress = "http://" & strProxyServerIP & ":" & strProxyPort & "/"
                End If

                Dim Url As Uri = New Uri(strTmpProxyAddress)
                ' True sets BypassOnLocal, so local addresses skip the proxy.
                Dim myProxy As WebProxy = New WebProxy(Url, True)
                Dim strProxyServerCredentials As New NetworkCredential(strProxyServerUser, strProxyServerPassword)

                'Set My Credentials
                myProxy.Credentials = strProxyServerCredentials

                ' Instruct the System.Net.WebRequest object to use the proxy
                System.Net.WebRequest.DefaultWebProxy = myProxy

            End If

        End If

        ' Runs on every path and turns off Expect: 100-continue for all later HTTP requests in the
        ' process.
        If ServicePointManager.Expect100Continue = True Then
            ServicePointManager.Expect100Continue = False
        End If

    End Sub
End Class
