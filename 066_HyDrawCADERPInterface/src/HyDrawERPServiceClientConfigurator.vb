Imports System.ServiceModel
Imports System.Configuration
Imports System.ServiceModel.Configuration
Imports System.IO
Imports VestLocalization

''' <summary>
''' Builds WCF clients for the web service from the system.serviceModel section of the executing
''' assembly's own .config file, copying binding settings by hand into objects built in code.
''' </summary>
Public Class HyDrawERPServiceClientConfigurator
    ''' <summary>
    ''' Set only by a successful ReadConfigurationFile; GetConfiguredBinding reads it without
    ''' checking, so it relies on a public function having run the read first.
    ''' </summary>
    Shared serviceModelGroup As ServiceModelSectionGroup

    Private Const MsgCaption As String = "PartsData.example Data Service"
    ''' <summary>
    ''' Stays False after a failed read, so each later call retries the file and shows the message
    ''' again.
    ''' </summary>
    Private Shared configurationFileRead As Boolean = False

    Private Shared Sub ReadConfigurationFile()
        Dim reslocal As New ResManager
        Dim configPath As String = ""
        ' Opens the configuration for the executing assembly's path, which is the same path plus
        ' ".config" that is checked for existence below.
        Dim execonfig As Configuration = ConfigurationManager.OpenExeConfiguration(System.Reflection.Assembly.GetExecutingAssembly().Location)
        configPath = System.Reflection.Assembly.GetExecutingAssembly.Location & ".config"
        If (Not File.Exists(configPath)) Then
            ' Uses its own ResManager instance rather than the one the forms receive.
            MsgBox(reslocal.GetString("ConfigurationFileNotFound"), , MsgCaption)
            Exit Sub
        End If
        serviceModelGroup = execonfig.GetSectionGroup("system.serviceModel")

        configurationFileRead = True
    End Sub

    ''' <summary>
    ''' The service account is kept in the appSettings of the same .config file as the endpoint.
    ''' </summary>
    Friend Shared Function GetAppSetting(ByVal key As String) As String
        Return ConfigurationManager.OpenExeConfiguration(System.Reflection.Assembly.GetExecutingAssembly().Location).AppSettings.Settings(key).Value
    End Function

    Public Shared Function GetConfiguredClient() As HyDrawERPInterfaceWebService.HyDrawERPInterfaceWebServiceClient
        If (Not configurationFileRead) Then
            ReadConfigurationFile()
        End If

        ' Callers get Nothing when the configuration file is missing and must handle it.
        If (Not configurationFileRead) Then
            Return Nothing
        End If

        Dim client1 As HyDrawERPInterfaceWebService.HyDrawERPInterfaceWebServiceClient
        Dim binding1 As WSHttpBinding = GetConfiguredBinding()

        ' Takes only the address of the first client endpoint, with no address headers; the
        ' endpoint's binding name is never consulted, because GetConfiguredBinding always uses the
        ' first wsHttpBinding.
        Dim endpointaddr As EndpointAddress = New EndpointAddress(serviceModelGroup.Client.Endpoints(0).Address, New System.ServiceModel.Channels.AddressHeader() {})
        client1 = New HyDrawERPInterfaceWebService.HyDrawERPInterfaceWebServiceClient(binding1, _
                                                                        endpointaddr)
        ' Walks the behaviors backward so RemoveAt does not shift entries not yet visited; with
        ' behaviors [A, ClientCredentials], index 1 is removed and then index 0 is checked. Only
        ' this client has its ClientCredentials behaviors replaced by a fresh one.
        For i As Integer = client1.ChannelFactory.Endpoint.Behaviors.Count - 1 To 0 Step -1
            If TypeOf client1.ChannelFactory.Endpoint.Behaviors(i) Is System.ServiceModel.Description.ClientCredentials Then
                client1.ChannelFactory.Endpoint.Behaviors.RemoveAt(i)
            End If
        Next i
        client1.ChannelFactory.Endpoint.Behaviors.Add(New System.ServiceModel.Description.ClientCredentials)
        Return client1
    End Function

    Public Shared Function GetConfiguredClientService() As HyDrawERPInterfaceWebService.HyDrawERPInterfaceWebServiceClient
        If (Not configurationFileRead) Then
            ReadConfigurationFile()
        End If

        If (Not configurationFileRead) Then
            Return Nothing
        End If

        Dim client1 As HyDrawERPInterfaceWebService.HyDrawERPInterfaceWebServiceClient
        Dim binding1 As WSHttpBinding = GetConfiguredBinding()

        ' Uses the second client endpoint, so the config needs at least two; this client shares
        ' its binding settings with the other and keeps its ClientCredentials behaviors.
        Dim endpointaddr As EndpointAddress = New EndpointAddress(serviceModelGroup.Client.Endpoints(1).Address, New System.ServiceModel.Channels.AddressHeader() {})
        client1 = New HyDrawERPInterfaceWebService.HyDrawERPInterfaceWebServiceClient(binding1, _
                                                                        endpointaddr)
        Return client1
    End Function

    Private Shared Function GetConfiguredBinding() As WSHttpBinding
        ' Only the first wsHttpBinding element is read, so the config needs at least one.
        Dim bindingElement1 As WSHttpBindingElement = serviceModelGroup.Bindings.WSHttpBinding.Bindings(0)
        ' Properties not copied below keep the WSHttpBinding defaults, so a new attribute in the
        ' config has no effect until a line is added here.
        Dim binding1 As New WSHttpBinding

        binding1.CloseTimeout = bindingElement1.CloseTimeout
        binding1.OpenTimeout = bindingElement1.OpenTimeout
        binding1.ReceiveTimeout = bindingElement1.ReceiveTimeout
        binding1.SendTimeout = bindingElement1.SendTimeout
        binding1.BypassProxyOnLocal = bindingElement1.BypassProxyOnLocal
        binding1.TransactionFlow = bindingElement1.TransactionFlow
        binding1.HostNameComparisonMode = bindingElement1.HostNameComparisonMode
        binding1.MaxBufferPoolSize = bindingElement1.MaxBufferPoolSize
        binding1.MaxReceivedMessageSize = bindingElement1.MaxReceivedMessageSize
        binding1.MessageEncoding = bindingElement1.MessageEncoding
        binding1.TextEncoding = bindingElement1.TextEncoding
        binding1.UseDefaultWebProxy = bindingElement1.UseDefaultWebProxy
        binding1.AllowCookies = bindingElement1.AllowCookies
        binding1.ReaderQuotas.MaxDepth = bindingElement1.ReaderQuotas.MaxDepth
        binding1.ReaderQuotas.MaxStringContentLength = bindingElement1.ReaderQuotas.MaxStringContentLength
        binding1.ReaderQuotas.MaxArrayLength = bindingElement1.ReaderQuotas.MaxArrayLength
        binding1.ReaderQuotas.MaxBytesPerRead = bindingElement1.ReaderQuotas.MaxBytesPerRead
        binding1.ReaderQuotas.MaxNameTableCharCount = bindingElement1.ReaderQuotas.MaxNameTableCharCount
        ' Reliable-session and security settings are copied field by field, so a config security
        ' mode of Message with a Windows client credential type gives the client the same values.
        binding1.ReliableSession.Ordered = bindingElement1.ReliableSession.Ordered
        binding1.ReliableSession.InactivityTimeout = bindingElement1.ReliableSession.InactivityTimeout
        binding1.ReliableSession.Enabled = bindingElement1.ReliableSession.Enabled
        binding1.Security.Mode = bindingElement1.Security.Mode
        binding1.Security.Transport.ClientCredentialType = bindingElement1.Security.Transport.ClientCredentialType
        binding1.Security.Transport.ProxyCredentialType = bindingElement1.Security.Transport.ProxyCredentialType
        binding1.Security.Transport.Realm = bindingElement1.Security.Transport.Realm
        binding1.Security.Message.ClientCredentialType = bindingElement1.Security.Message.ClientCredentialType
        binding1.Security.Message.NegotiateServiceCredential = bindingElement1.Security.Message.NegotiateServiceCredential
        binding1.Security.Message.AlgorithmSuite = bindingElement1.Security.Message.AlgorithmSuite
        binding1.Security.Message.EstablishSecurityContext = bindingElement1.Security.Message.EstablishSecurityContext

        Return binding1
    End Function
End Class
