Imports TalvaBex.HyDrawDataService
Imports System.ServiceModel
Imports System.Configuration
Imports System.ServiceModel.Configuration
Imports System.IdentityModel.Selectors
Imports System.IdentityModel.Policy
Imports System.Net.Security
Imports System.ServiceModel.Description


''' <summary>
''' This class is used to generate threadsafe DataService proxy Client dyncamically.
''' </summary>
''' <remarks></remarks>
Public Class HyDrawDataServiceClientConfigurator
    ''' <summary>
    ''' Holds the parsed system.serviceModel section group. It stays Nothing until
    ''' ReadConfigurationFile finds the config file. The client factories then index into its
    ''' bindings, client endpoints and endpoint behaviors by position, so the order of entries in
    ''' the config file matters.
    ''' </summary>
    Private Shared serviceModelGroup As ServiceModelSectionGroup
    Private Const MsgCaption As String = "SampleVendor.example Data Service"
    ''' <summary>
    ''' Set to True only after a successful read and never reset, so the section group is loaded
    ''' once per process and later edits to the config file are not seen. While the file is missing
    ''' it stays False, and each factory call tries the read again.
    ''' </summary>
    Private Shared configurationFileRead As Boolean = False 'Flag variable to prevent unnecessary repeated reads of the configuration file

    ''' <summary>
    ''' Reads the service configuration from the config file.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub ReadConfigurationFile()
        Dim rm As New VestLocalization.ResManager
        'read the local config file into a string
        Dim strConfig As String = ""
        ' Opens the configuration belonging to the executing assembly rather than the host
        ' process, so settings come from the add-in's own ".config" file beside its DLL. The
        ' existence check below decides whether this object is used at all.
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(System.Reflection.Assembly.GetExecutingAssembly.Location)

        ' Gets the path of the configuration file.
        strConfig = System.Reflection.Assembly.GetExecutingAssembly.Location + ".config"

        'Check if the configurationfile is available
        If System.IO.File.Exists(strConfig) = False Then
            ' Shown on every attempt while the file is absent, because the flag stays False and
            ' each factory call repeats the read. For example, three calls to GetConfiguredClient
            ' give three message boxes and three Nothing results.
            MsgBox(rm.GetString("ConfigurationFileNotFound"), MsgBoxStyle.OkOnly, MsgCaption)
            ' Leaves serviceModelGroup unset; callers detect this through the still-False flag
            ' rather than through a return value.
            Exit Sub

        Else
            'Assign the ServiceModel group from the config file
            serviceModelGroup = CType(config.GetSectionGroup("system.serviceModel"), ServiceModelSectionGroup)

            'Prevent unnecessary repeated reads of the config file
            configurationFileRead = True
        End If
    End Sub

    ''' <summary>
    ''' Manually read the Binding configuration given a binding index
    ''' </summary>
    ''' <param name="BindingIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetConfiguredBinding1(ByVal BindingIndex As Integer) As WSHttpBinding
        'Get the binding
        Dim bindingConfiguration As WSHttpBindingElement = serviceModelGroup.Bindings.WSHttpBinding.Bindings(BindingIndex)
        Dim bind As New WSHttpBinding
        ' BindingIndex is a zero-based position in the configured wsHttpBinding list, and an index
        ' past its end throws. Index 1 selects the second entry and starts from an unsecured
        ' binding with reliable sessions on. The security mode and reliable-session flag copied
        ' from the configuration further down replace these constructor values.
        If BindingIndex = 1 Then
            bind = New WSHttpBinding(SecurityMode.None, True)
        Else
            bind = New WSHttpBinding()
        End If

        ' Each setting is copied by hand because the binding is built in code rather than looked
        ' up by configuration name. Any setting not copied here keeps the WSHttpBinding default.
        bind.CloseTimeout = bindingConfiguration.CloseTimeout
        bind.OpenTimeout = bindingConfiguration.OpenTimeout
        bind.ReceiveTimeout = bindingConfiguration.ReceiveTimeout
        bind.SendTimeout = bindingConfiguration.SendTimeout
        bind.BypassProxyOnLocal = bindingConfiguration.BypassProxyOnLocal
        bind.TransactionFlow = bindingConfiguration.TransactionFlow
        bind.HostNameComparisonMode = bindingConfiguration.HostNameComparisonMode
        bind.MaxBufferPoolSize = bindingConfiguration.MaxBufferPoolSize
        bind.MaxReceivedMessageSize = bindingConfiguration.MaxReceivedMessageSize
        bind.MessageEncoding = bindingConfiguration.MessageEncoding
        bind.TextEncoding = bindingConfiguration.TextEncoding
        bind.UseDefaultWebProxy = bindingConfiguration.UseDefaultWebProxy
        bind.AllowCookies = bindingConfiguration.AllowCookies
        bind.ReaderQuotas.MaxDepth = bindingConfiguration.ReaderQuotas.MaxDepth
        bind.ReaderQuotas.MaxStringContentLength = bindingConfiguration.ReaderQuotas.MaxStringContentLength
        bind.ReaderQuotas.MaxArrayLength = bindingConfiguration.ReaderQuotas.MaxArrayLength
        bind.ReaderQuotas.MaxBytesPerRead = bindingConfiguration.ReaderQuotas.MaxBytesPerRead
        bind.ReaderQuotas.MaxNameTableCharCount = bindingConfiguration.ReaderQuotas.MaxNameTableCharCount

        ' Unlike GetConfiguredBinding, this method does not copy Ordered, so it keeps the value of
        ' the constructed binding.
        bind.ReliableSession.InactivityTimeout = bindingConfiguration.ReliableSession.InactivityTimeout
        bind.ReliableSession.Enabled = bindingConfiguration.ReliableSession.Enabled

        ' Mode is assigned before the transport and message details, which only take effect for
        ' the modes that use them; for example, message settings play no part under Transport
        ' mode.
        bind.Security.Mode = bindingConfiguration.Security.Mode
        bind.Security.Transport.ClientCredentialType = bindingConfiguration.Security.Transport.ClientCredentialType
        bind.Security.Transport.ProxyCredentialType = bindingConfiguration.Security.Transport.ProxyCredentialType
        bind.Security.Transport.Realm = bindingConfiguration.Security.Transport.Realm
        bind.Security.Message.ClientCredentialType = bindingConfiguration.Security.Message.ClientCredentialType
        bind.Security.Message.NegotiateServiceCredential = bindingConfiguration.Security.Message.NegotiateServiceCredential
        bind.Security.Message.AlgorithmSuite = bindingConfiguration.Security.Message.AlgorithmSuite
        bind.Security.Message.EstablishSecurityContext = bindingConfiguration.Security.Message.EstablishSecurityContext
        Return bind

    End Function

    ''' <summary>
    ''' Get a proxy client dynamically using the first client endpoint
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetConfiguredClient() As HyDrawDataServiceClient
        'Make sure the file is read only once
        If configurationFileRead = False Then
            ' Loads the configuration on first use, so callers need no separate initialisation
            ' call.
            ReadConfigurationFile()
        End If

        ' Checked again because the read can fail when the file is missing. Callers then get
        ' Nothing and must test for it before using the client; the user has already seen the
        ' warning.
        If configurationFileRead = False Then
            Return Nothing
        End If

        'Get the binding
        Dim binding As WSHttpBinding = GetConfiguredBinding()

        'Get the endpoint
        Dim endpoint As EndpointAddress = New EndpointAddress(serviceModelGroup.Client.Endpoints(0).Address, New AddressHeader() {})

        'Create the client using our configuration elements in code
        Dim client As New HyDrawDataServiceClient(binding, endpoint)

        'Create the Defalt Credentials (Credential Behaviour)
        Dim defaultClientCredentialBehaviour As New ClientCredentials()

        'Add the service certificate from the configuration file (assume only one behavior appears in the config file !)
        Dim x509RecipientCertificateClientElement As X509RecipientCertificateClientElement = _
            CType(serviceModelGroup.Behaviors.EndpointBehaviors(0).Item(0).ElementInformation.Properties.Item("serviceCertificate").Value, X509RecipientCertificateClientElement)

        'Assign the Validation Mode
        defaultClientCredentialBehaviour.ServiceCertificate.Authentication.CertificateValidationMode = x509RecipientCertificateClientElement.Authentication.CertificateValidationMode

        'Assign a Custom Certificate Validator (X509CertificateValidator)
        Dim customClientValidatorType As Type = Type.GetType(x509RecipientCertificateClientElement.Authentication.CustomCertificateValidatorType)
        ' Type.GetType resolves the name from the config. A type in another assembly needs an
        ' assembly-qualified name; otherwise only the calling assembly and mscorlib are searched
        ' and Nothing comes back, which makes CreateInstance throw. The type needs a public
        ' parameterless constructor and must derive from X509CertificateValidator for the implicit
        ' conversion to succeed. WCF consults it only when the validation mode is Custom, so only
        ' then is it made; other modes name no type.
        If x509RecipientCertificateClientElement.Authentication.CertificateValidationMode = Security.X509CertificateValidationMode.Custom Then defaultClientCredentialBehaviour.ServiceCertificate.Authentication.CustomCertificateValidator = Activator.CreateInstance(customClientValidatorType)

        'Remove Existing ServiceCredentials (If Found one)
        For i As Integer = client.ChannelFactory.Endpoint.Behaviors.Count - 1 To 0 Step -1
            '--- remove the existing finding
            If TypeOf client.ChannelFactory.Endpoint.Behaviors(i) Is ClientCredentials Then

                ' The endpoint's behavior collection is keyed by type and rejects a second
                ' ClientCredentials. The one the client constructor added must therefore be gone
                ' before the configured one is added below.
                client.ChannelFactory.Endpoint.Behaviors.RemoveAt(i)
            End If
        Next

        'Assign the Credentials to the Endpoint(assume that only one endpoint is assigned !)
        client.ChannelFactory.Endpoint.Behaviors.Add(defaultClientCredentialBehaviour)

        'Return the created client
        Return client
    End Function

    ''' <summary>
    ''' Retrieves Binding Elements From the Configuration
    ''' Creates a Binding from These Elements
    ''' Returns the created Binding
    ''' </summary>
    ''' <returns>Created Binding</returns>
    ''' <remarks></remarks>
    Private Shared Function GetConfiguredBinding() As WSHttpBinding
        '1. Get the binding
        Dim bindingConfiguration As WSHttpBindingElement = serviceModelGroup.Bindings.WSHttpBinding.Bindings(0)

        '2. Create the Prototype Binding
        Dim bind As New WSHttpBinding

        '3. Configure the Binding based on the values from the Configuration
        bind.CloseTimeout = bindingConfiguration.CloseTimeout
        ' Always reads the first configured wsHttpBinding, so both public factories share one
        ' binding definition regardless of which endpoint they target.
        bind.OpenTimeout = bindingConfiguration.OpenTimeout
        bind.ReceiveTimeout = bindingConfiguration.ReceiveTimeout
        bind.SendTimeout = bindingConfiguration.SendTimeout
        bind.BypassProxyOnLocal = bindingConfiguration.BypassProxyOnLocal
        bind.TransactionFlow = bindingConfiguration.TransactionFlow
        bind.HostNameComparisonMode = bindingConfiguration.HostNameComparisonMode
        bind.MaxBufferPoolSize = bindingConfiguration.MaxBufferPoolSize
        bind.MaxReceivedMessageSize = bindingConfiguration.MaxReceivedMessageSize
        bind.MessageEncoding = bindingConfiguration.MessageEncoding
        bind.TextEncoding = bindingConfiguration.TextEncoding
        bind.UseDefaultWebProxy = bindingConfiguration.UseDefaultWebProxy
        bind.AllowCookies = bindingConfiguration.AllowCookies
        bind.ReaderQuotas.MaxDepth = bindingConfiguration.ReaderQuotas.MaxDepth
        bind.ReaderQuotas.MaxStringContentLength = bindingConfiguration.ReaderQuotas.MaxStringContentLength
        bind.ReaderQuotas.MaxArrayLength = bindingConfiguration.ReaderQuotas.MaxArrayLength
        bind.ReaderQuotas.MaxBytesPerRead = bindingConfiguration.ReaderQuotas.MaxBytesPerRead
        bind.ReaderQuotas.MaxNameTableCharCount = bindingConfiguration.ReaderQuotas.MaxNameTableCharCount
        ' Ordered is copied here, so in-order delivery follows the configuration whenever reliable
        ' sessions are enabled.
        bind.ReliableSession.Ordered = bindingConfiguration.ReliableSession.Ordered

        bind.ReliableSession.InactivityTimeout = bindingConfiguration.ReliableSession.InactivityTimeout
        bind.ReliableSession.Enabled = bindingConfiguration.ReliableSession.Enabled

        bind.Security.Mode = bindingConfiguration.Security.Mode
        bind.Security.Transport.ClientCredentialType = bindingConfiguration.Security.Transport.ClientCredentialType
        bind.Security.Transport.ProxyCredentialType = bindingConfiguration.Security.Transport.ProxyCredentialType
        bind.Security.Transport.Realm = bindingConfiguration.Security.Transport.Realm
        bind.Security.Message.ClientCredentialType = bindingConfiguration.Security.Message.ClientCredentialType
        bind.Security.Message.NegotiateServiceCredential = bindingConfiguration.Security.Message.NegotiateServiceCredential
        bind.Security.Message.AlgorithmSuite = bindingConfiguration.Security.Message.AlgorithmSuite
        bind.Security.Message.EstablishSecurityContext = bindingConfiguration.Security.Message.EstablishSecurityContext

        '4. Return the created Binding
        Return bind
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object and callers get a late-bound client. It
    ''' is built the same way as GetConfiguredClient but targets the third configured client
    ''' endpoint, index 2, while still using binding 0 and endpoint behavior 0. The config must list
    ''' at least three client endpoints, or the endpoint lookup throws.
    ''' </summary>
    Public Shared Function GetConfigureTestClient()
        If configurationFileRead = False Then
            ReadConfigurationFile()
        End If

        ' Same guard as in GetConfiguredClient: Nothing is returned when the config file could not
        ' be read.
        If configurationFileRead = False Then
            Return Nothing
        End If

        'Get the binding
        Dim binding As WSHttpBinding = GetConfiguredBinding()

        'Get the endpoint
        Dim endpoint As EndpointAddress = New EndpointAddress(serviceModelGroup.Client.Endpoints(2).Address, New AddressHeader() {})

        'Create the client using our configuration elements in code
        Dim client As Object = New HyDrawDataServiceClient(binding, endpoint)

        'Create the Defalt Credentials (Credential Behaviour)
        Dim defaultClientCredentialBehaviour As New ClientCredentials()

        'Add the service certificate from the configuration file (assume only one behavior appears in the config file !)
        Dim x509RecipientCertificateClientElement As X509RecipientCertificateClientElement = _
            CType(serviceModelGroup.Behaviors.EndpointBehaviors(0).Item(0).ElementInformation.Properties.Item("serviceCertificate").Value, X509RecipientCertificateClientElement)

        'Assign the Validation Mode
        defaultClientCredentialBehaviour.ServiceCertificate.Authentication.CertificateValidationMode = x509RecipientCertificateClientElement.Authentication.CertificateValidationMode

        'Assign a Custom Certificate Validator (X509CertificateValidator)
        Dim customClientValidatorType As Type = Type.GetType(x509RecipientCertificateClientElement.Authentication.CustomCertificateValidatorType)
        ' Subject to the same requirements as in GetConfiguredClient: a resolvable type name, a
        ' public parameterless constructor and derivation from X509CertificateValidator, made only
        ' for the Custom validation mode.
        If x509RecipientCertificateClientElement.Authentication.CertificateValidationMode = Security.X509CertificateValidationMode.Custom Then defaultClientCredentialBehaviour.ServiceCertificate.Authentication.CustomCertificateValidator = Activator.CreateInstance(customClientValidatorType)

        'Remove Existing ServiceCredentials (If Found one)
        For i As Integer = client.ChannelFactory.Endpoint.Behaviors.Count - 1 To 0 Step -1
            '--- remove the existing finding
            If TypeOf client.ChannelFactory.Endpoint.Behaviors(i) Is ClientCredentials Then
                ' Because client is declared As Object, these ChannelFactory calls are resolved at
                ' run time. Removal is still required, because the type-keyed behavior collection
                ' would reject the new ClientCredentials added below.
                client.ChannelFactory.Endpoint.Behaviors.RemoveAt(i)
            End If
        Next

        'Assign the Credentials to the Endpoint(assume that only one endpoint is assigned !)
        client.ChannelFactory.Endpoint.Behaviors.Add(defaultClientCredentialBehaviour)

        'Return the created client
        Return client
    End Function
End Class
