' Builds a WCF client for the manufacturer data service from the service-model settings in the
' executing assembly's own .config file, and loads the manufacturer library list that service
' returns. GetConfiguredClient reads that file once into shared state. It then rebuilds a
' WSHttpBinding from the second configured binding and points it at the second configured
' endpoint. It also replaces the client's credentials behavior with one built from the first
' endpoint behavior's service-certificate settings. OEMLibraryList queries the component service
' in its constructor, keeps each row's four columns in parallel lists read back by index, and
' records an empty or failed result in two flags.
#Region "Imports"

Imports System.ServiceModel
Imports System.ServiceModel.Configuration
Imports System.Configuration
Imports System.Collections.ObjectModel
Imports System.ServiceModel.Description
Imports System.IdentityModel.Selectors
Imports System.Reflection
Imports System.IO
Imports TalvaBex.HyDrawDataService

#End Region

#Region "Classes"
Public Class OEMDataServiceClientConfigurator

#Region "Method"

    ''' <summary>
    ''' Shared across all callers and set True only after a successful read, so a missing config
    ''' file leaves it False and every later GetConfiguredClient call retries the read and shows the
    ''' message again.
    ''' </summary>
    Private Shared configurationFileRead As Boolean = False
    ''' <summary>
    ''' The system.serviceModel group read from the config file; GetConfiguredClient and
    ''' GetConfiguredBinding both index into it, so they can only run after ReadConfigurationFile
    ''' has set it.
    ''' </summary>
    Private Shared serviceModelGroup As ServiceModelSectionGroup
    Private Const MsgCaption As String = "Manufacturer Certified Data Service"


    Private Shared Sub ReadConfigurationFile()
        Dim LocResManager As New VestLocalization.ResManager
        Dim sOEMConfigFilePath As String = ""
        Dim config As System.Configuration.Configuration
        Dim sModuleName As String

        ' OpenExeConfiguration with the assembly path opens that path plus ".config", the settings
        ' file beside this library rather than the host program's.
        config = ConfigurationManager.OpenExeConfiguration(System.Reflection.Assembly.GetExecutingAssembly.Location)
        sModuleName = System.Reflection.Assembly.GetExecutingAssembly.Location
        sOEMConfigFilePath = sModuleName + ".config"
        ' When the file is absent, a localized message is shown and the method returns with the
        ' flag still False, which makes GetConfiguredClient return Nothing.
        If File.Exists(sOEMConfigFilePath) = False Then
            MsgBox(LocResManager.GetString("ConfigurationFileNotFound"), vbOKOnly, MsgCaption)
            Exit Sub
        End If
        serviceModelGroup = CType(config.GetSectionGroup("system.serviceModel"), ServiceModelSectionGroup)
        configurationFileRead = True
    End Sub

    ''' <summary>
    ''' Returns a ready client, or Nothing when the config file could not be found, so callers must
    ''' check for Nothing before use.
    ''' </summary>
    Public Shared Function GetConfiguredClient() As OEMDataServiceClient
        If configurationFileRead = False Then
            ReadConfigurationFile()
        End If
        If configurationFileRead = False Then
            Return Nothing
        Else
            Dim client As OEMDataServiceClient
            Dim clientBinding As WSHttpBinding = GetConfiguredBinding()
            ' Index 1 is the second client endpoint, so the config must list at least two
            ' endpoints. Only its address is used; the binding and behaviors are built separately.
            Dim clientEndpoint As System.ServiceModel.Configuration.ChannelEndpointElement = serviceModelGroup.Client.Endpoints(1)
            Dim endpointAddress As EndpointAddress = New EndpointAddress(clientEndpoint.Address)
            client = New OEMDataServiceClient(clientBinding, endpointAddress)
            Dim clientCredentials As ClientCredentials = New ClientCredentials()
            Dim serviceCertificate As X509RecipientCertificateClientElement
            ' Reads the serviceCertificate property of the first element in the first endpoint
            ' behavior, so that element must be a clientCredentials element for the conversion to
            ' X509RecipientCertificateClientElement to succeed.
            serviceCertificate = serviceModelGroup.Behaviors.EndpointBehaviors(0).Item(0).ElementInformation.Properties("serviceCertificate").Value
            clientCredentials.ServiceCertificate.Authentication.CertificateValidationMode = serviceCertificate.Authentication.CertificateValidationMode
            ' Type.GetType returns Nothing for a name it cannot resolve. The type is only
            ' instantiated when the mode is Custom, and then it needs a public parameterless
            ' constructor and must derive from X509CertificateValidator.
            Dim validatorType As Type = Type.GetType(serviceCertificate.Authentication.CustomCertificateValidatorType)
            If serviceCertificate.Authentication.CertificateValidationMode = Security.X509CertificateValidationMode.Custom Then clientCredentials.ServiceCertificate.Authentication.CustomCertificateValidator = CType(Activator.CreateInstance(validatorType), X509CertificateValidator)

            ' Endpoint behaviors are keyed by type, so any ClientCredentials already on the
            ' endpoint must be removed before the new one is added. Walking down from the last
            ' index keeps RemoveAt from shifting entries not yet checked: with three behaviors,
            ' removing index 2 leaves indices 0 and 1 in place.
            For k As Integer = client.ChannelFactory.Endpoint.Behaviors.Count - 1 To 0 Step -1
                If (TypeOf ((CType(client.ChannelFactory.Endpoint.Behaviors, System.Collections.ObjectModel.Collection(Of System.ServiceModel.Description.IEndpointBehavior)))(k)) Is ClientCredentials) Then
                    client.ChannelFactory.Endpoint.Behaviors.RemoveAt(k)
                End If
            Next

            client.ChannelFactory.Endpoint.Behaviors.Add(clientCredentials)
            Return client
        End If
    End Function

    ''' <summary>
    ''' Copies the second configured wsHttpBinding element onto a new WSHttpBinding, one property at
    ''' a time; any setting not copied here keeps the WSHttpBinding default. It relies on
    ''' serviceModelGroup, so it is only called after a successful read.
    ''' </summary>
    Private Shared Function GetConfiguredBinding() As WSHttpBinding
        Dim bindingElement As WSHttpBindingElement
        ' Index 1 again selects the second entry, so the config needs at least two wsHttpBinding
        ' elements.
        bindingElement = serviceModelGroup.Bindings.WSHttpBinding.Bindings(1)
        Dim binding As WSHttpBinding = New WSHttpBinding()
        binding.CloseTimeout = bindingElement.CloseTimeout
        binding.OpenTimeout = bindingElement.OpenTimeout
        binding.ReceiveTimeout = bindingElement.ReceiveTimeout
        binding.SendTimeout = bindingElement.SendTimeout
        binding.BypassProxyOnLocal = bindingElement.BypassProxyOnLocal
        binding.TransactionFlow = bindingElement.TransactionFlow
        binding.HostNameComparisonMode = bindingElement.HostNameComparisonMode
        binding.MaxBufferPoolSize = bindingElement.MaxBufferPoolSize
        binding.MaxReceivedMessageSize = bindingElement.MaxReceivedMessageSize
        binding.MessageEncoding = bindingElement.MessageEncoding
        binding.TextEncoding = bindingElement.TextEncoding
        binding.UseDefaultWebProxy = bindingElement.UseDefaultWebProxy
        binding.AllowCookies = bindingElement.AllowCookies
        binding.ReaderQuotas.MaxDepth = bindingElement.ReaderQuotas.MaxDepth
        binding.ReaderQuotas.MaxStringContentLength = bindingElement.ReaderQuotas.MaxStringContentLength
        binding.ReaderQuotas.MaxArrayLength = bindingElement.ReaderQuotas.MaxArrayLength
        binding.ReaderQuotas.MaxBytesPerRead = bindingElement.ReaderQuotas.MaxBytesPerRead
        binding.ReaderQuotas.MaxNameTableCharCount = bindingElement.ReaderQuotas.MaxNameTableCharCount
        binding.ReliableSession.Ordered = bindingElement.ReliableSession.Ordered
        binding.ReliableSession.InactivityTimeout = bindingElement.ReliableSession.InactivityTimeout
        binding.ReliableSession.Enabled = bindingElement.ReliableSession.Enabled
        binding.Security.Mode = bindingElement.Security.Mode
        binding.Security.Transport.ClientCredentialType = bindingElement.Security.Transport.ClientCredentialType
        binding.Security.Transport.ProxyCredentialType = bindingElement.Security.Transport.ProxyCredentialType
        binding.Security.Transport.Realm = bindingElement.Security.Transport.Realm
        binding.Security.Message.ClientCredentialType = bindingElement.Security.Message.ClientCredentialType
        binding.Security.Message.NegotiateServiceCredential = bindingElement.Security.Message.NegotiateServiceCredential
        binding.Security.Message.AlgorithmSuite = bindingElement.Security.Message.AlgorithmSuite
        binding.Security.Message.EstablishSecurityContext = bindingElement.Security.Message.EstablishSecurityContext
        Return binding
    End Function

#End Region

End Class
'OEMLibraryList is a class used to maintain a list of OEM manufacturer's name, OEM database name, OEM symbol data and OEM symbol library on server side.
Public Class OEMLibraryList
#Region "Variables"

    ''' <summary>
    ''' Set True when the service returned no rows, returned Nothing, or threw; callers should check
    ''' it before reading the lists.
    ''' </summary>
    Public Property ServiceNotAvailable As Boolean = False
    ''' <summary>
    ''' Set True only when the result was Nothing or an exception was raised, which separates a
    ''' failure from a service that simply has no manufacturers.
    ''' </summary>
    Public Property ExceptionInService As Boolean = False

    ''' <summary>
    ''' The four lists are filled from the same rows in the same order, so one index addresses the
    ''' same manufacturer across all four getters.
    ''' </summary>
    Private LOEMManufacturerName As List(Of String) = New List(Of String)
    Private LOEMDatabaseName As List(Of String) = New List(Of String)
    Private LOEMSymbolData As List(Of String) = New List(Of String)
    Private LOEMSymbolLibrary As List(Of String) = New List(Of String)

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Loads the data at construction, so a new instance is already filled or flagged; the flag is
    ''' passed ByRef on to the service call.
    ''' </summary>
    Public Sub New(Optional ByRef ShowOEMCustomErrorInException As Boolean = False)
        GetOEMLibraryData(ShowOEMCustomErrorInException)
    End Sub

    Private Sub GetOEMLibraryData(ByRef ShowOEMCustomErrorInException As Boolean)
        Dim dtGetAllOEMSupportedSymbols As DataTable

        Dim componentOEM As OEMComponentDataService = Nothing

        Try
            componentOEM = New OEMComponentDataService()
            dtGetAllOEMSupportedSymbols = componentOEM.GetAllManufacturesOEM(ShowOEMCustomErrorInException)
            If dtGetAllOEMSupportedSymbols IsNot Nothing Then
                ' An empty table sets only ServiceNotAvailable, leaving ExceptionInService False
                ' and the lists empty.
                If (dtGetAllOEMSupportedSymbols.Rows.Count() = 0) Then
                    ServiceNotAvailable = True
                    Exit Sub
                Else
                    For iIndex As Integer = 0 To dtGetAllOEMSupportedSymbols.Rows.Count() - 1
                        ' Each column value is converted to String as it is added; if a conversion
                        ' throws, the Catch sets both flags and any values already added stay in
                        ' the lists.
                        LOEMManufacturerName.Add(dtGetAllOEMSupportedSymbols.Rows(iIndex)("Manufacturer"))
                        LOEMDatabaseName.Add(dtGetAllOEMSupportedSymbols.Rows(iIndex)("DatabaseName"))
                        LOEMSymbolLibrary.Add(dtGetAllOEMSupportedSymbols.Rows(iIndex)("SymbolLibrary"))
                        LOEMSymbolData.Add(dtGetAllOEMSupportedSymbols.Rows(iIndex)("SymbolData"))
                    Next
                End If
            ElseIf dtGetAllOEMSupportedSymbols Is Nothing Then
                ExceptionInService = True
                ServiceNotAvailable = True
            End If

        Catch
            ServiceNotAvailable = True
            ExceptionInService = True
        Finally
            If componentOEM IsNot Nothing Then
                componentOEM = Nothing
            End If
            dtGetAllOEMSupportedSymbols = Nothing
        End Try
    End Sub

    ' Various get methods
    Public Function GetOEMManufactureName(ByVal Index As Short) As String
        ' An index outside 0 to Count - 1 skips this branch and reaches the same lookup below,
        ' which throws ArgumentOutOfRangeException; index 5 on a three-item list, for example,
        ' throws.
        If Index >= 0 AndAlso Index < LOEMManufacturerName.Count Then
            Return LOEMManufacturerName(Index)
        End If

        Return LOEMManufacturerName(Index)

    End Function

    Public Function GetOEMDatabaseName(ByVal Index As Short) As String
        If Index >= 0 AndAlso Index < LOEMDatabaseName.Count Then
            Return LOEMDatabaseName(Index)
        End If

        Return LOEMDatabaseName(Index)

    End Function

    Public Function GetOEMSymbolData(ByVal Index As Short) As String
        If Index >= 0 AndAlso Index < LOEMSymbolData.Count Then
            Return LOEMSymbolData(Index)
        End If

        Return LOEMSymbolData(Index)

    End Function

    Public Function GetOEMSymbolLibrary(ByVal Index As Short) As String
        If Index >= 0 AndAlso Index < LOEMSymbolLibrary.Count Then
            Return LOEMSymbolLibrary(Index)
        End If

        Return LOEMSymbolLibrary(Index)

    End Function

    ''' <summary>
    ''' Counts the manufacturer list, which equals the other three counts after a complete load.
    ''' </summary>
    Public Function GetCount() As Integer
        Return LOEMManufacturerName.Count
    End Function

    'This method getting list of all OEM manufactures.
    Public Function GetAllManufacturers() As List(Of String)

        ' Returns the class's own list object, so changes the caller makes to it also change what
        ' GetOEMManufactureName returns.
        Return LOEMManufacturerName
    End Function

#End Region


End Class
#End Region
