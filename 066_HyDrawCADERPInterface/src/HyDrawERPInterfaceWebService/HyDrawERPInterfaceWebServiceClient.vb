Option Strict On
Option Explicit On

Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports System.Data
Imports System.ComponentModel


Namespace HyDrawERPInterfaceWebService
    ''' <summary>
    ''' Data contract for one property entry in the GetPropertiesList reply. Its three data members
    ''' are marked IsRequired, so a reply missing any of them fails to deserialize. The contract
    ''' name and namespace must match what the service sends, or the members stay unset.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="HyDrawERPInterfaceWebService.ERPProperty", [Namespace]:="http://schemas.datacontract.org/2004/07/HyDrawERPInterfaceService"),  _
     System.SerializableAttribute()>  _
    Public Class HyDrawERPInterfaceWebServiceERPProperty
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds any members in the reply that this contract does not declare, so they survive a
        ''' round trip. NonSerialized keeps this field out of binary serialization.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private ColumnNameFieldField As String
        
        Private displayNameFieldField As String
        
        Private internalNameFieldField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property ColumnNameField() As String
            Get
                Return Me.ColumnNameFieldField
            End Get
            Set
                ' Compares by reference, not content: assigning an equal string held in another
                ' instance still raises PropertyChanged, while assigning the same instance, or
                ' Nothing over Nothing, raises nothing. The two setters below follow the same
                ' rule.
                If (Object.ReferenceEquals(Me.ColumnNameFieldField, value) <> true) Then
                    Me.ColumnNameFieldField = value
                    Me.RaisePropertyChanged("ColumnNameField")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property displayNameField() As String
            Get
                Return Me.displayNameFieldField
            End Get
            Set
                If (Object.ReferenceEquals(Me.displayNameFieldField, value) <> true) Then
                    Me.displayNameFieldField = value
                    Me.RaisePropertyChanged("displayNameField")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property internalNameField() As String
            Get
                Return Me.internalNameFieldField
            End Get
            Set
                If (Object.ReferenceEquals(Me.internalNameFieldField, value) <> true) Then
                    Me.internalNameFieldField = value
                    Me.RaisePropertyChanged("internalNameField")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Each setter raises this with its own property name as a literal string, so listeners
        ''' filtering by name must use "ColumnNameField", "displayNameField" or "internalNameField"
        ''' exactly.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' RaiseEvent does nothing when no handler is attached, so the setters work without any
            ' listener.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Typed WCF proxy in which every operation forwards to the channel that ClientBase builds from
    ''' the chosen endpoint. The channel opens on the first call. Once it faults, the instance
    ''' cannot be used again and a new client is needed.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class HyDrawERPInterfaceWebServiceClient
        Inherits System.ServiceModel.ClientBase(Of HyDrawCAD_ERPInterface.HyDrawERPInterfaceWebService.IHyDrawERPInterfaceWebService)
        Implements HyDrawCAD_ERPInterface.HyDrawERPInterfaceWebService.IHyDrawERPInterfaceWebService
        
        ''' <summary>
        ''' Reads the single endpoint in configuration whose contract is
        ''' HyDrawERPInterfaceWebService.IHyDrawERPInterfaceWebService; ClientBase throws if none or
        ''' more than one matches.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Picks the endpoint element with this name from configuration.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Keeps the named endpoint's binding but replaces its address with the given URI string.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client entirely in code, without reading any endpoint configuration.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        Public Function GetProperiesValues(ByVal strModelCodes() As String) As System.Data.DataTable Implements HyDrawCAD_ERPInterface.HyDrawERPInterfaceWebService.IHyDrawERPInterfaceWebService.GetProperiesValues
            ' Sends the whole array of model codes in one call; the rows and columns of the
            ' returned DataTable are set by the service.
            Return MyBase.Channel.GetProperiesValues(strModelCodes)
        End Function
        
        Public Function isValidUser(ByVal password As String) As Boolean Implements HyDrawCAD_ERPInterface.HyDrawERPInterfaceWebService.IHyDrawERPInterfaceWebService.isValidUser
            ' The answer comes entirely from the service; nothing is checked locally.
            Return MyBase.Channel.isValidUser(password)
        End Function
        
        Public Function GetPropertiesList() As HyDrawCAD_ERPInterface.HyDrawERPInterfaceWebService.HyDrawERPInterfaceWebServiceERPProperty() Implements HyDrawCAD_ERPInterface.HyDrawERPInterfaceWebService.IHyDrawERPInterfaceWebService.GetPropertiesList
            ' Each element of the reply deserializes into the
            ' HyDrawERPInterfaceWebServiceERPProperty contract above.
            Return MyBase.Channel.GetPropertiesList
        End Function
        
        Public Function GetMatchingModelCodes(ByVal strModelCodes As String) As System.Data.DataTable Implements HyDrawCAD_ERPInterface.HyDrawERPInterfaceWebService.IHyDrawERPInterfaceWebService.GetMatchingModelCodes
            ' Takes a single string, unlike GetProperiesValues which takes an array; the value is
            ' passed to the service unchanged.
            Return MyBase.Channel.GetMatchingModelCodes(strModelCodes)
        End Function
    End Class
    
End Namespace
