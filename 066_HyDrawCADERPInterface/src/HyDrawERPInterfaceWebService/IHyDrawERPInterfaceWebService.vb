Option Strict On
Option Explicit On

Imports System.Data
Imports System.ServiceModel

Namespace HyDrawERPInterfaceWebService
    ''' <summary>
    ''' ConfigurationName is matched against the contract attribute of endpoint elements in
    ''' configuration, so changing it breaks the proxy's endpoint lookup.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="HyDrawERPInterfaceWebService.IHyDrawERPInterfaceWebService")>  _
    Public Interface IHyDrawERPInterfaceWebService
        
        ''' <summary>
        ''' The Action and ReplyAction strings must match the service's SOAP actions exactly, or the
        ''' service cannot dispatch the message.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IHyDrawERPInterfaceWebService/GetProperiesValues", ReplyAction:="http://tempuri.org/IHyDrawERPInterfaceWebService/GetProperiesValuesResponse")>  _
        Function GetProperiesValues(ByVal strModelCodes() As String) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IHyDrawERPInterfaceWebService/isValidUser", ReplyAction:="http://tempuri.org/IHyDrawERPInterfaceWebService/isValidUserResponse")>  _
        Function isValidUser(ByVal password As String) As Boolean
        
        ''' <summary>
        ''' Returns an array of the ERPProperty data contract rather than a DataTable, so its shape
        ''' is fixed on the client side.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IHyDrawERPInterfaceWebService/GetPropertiesList", ReplyAction:="http://tempuri.org/IHyDrawERPInterfaceWebService/GetPropertiesListResponse")>  _
        Function GetPropertiesList() As HyDrawCAD_ERPInterface.HyDrawERPInterfaceWebService.HyDrawERPInterfaceWebServiceERPProperty()
        
        ''' <summary>
        ''' A DataTable result travels as a serialized table with its schema, so the client gets
        ''' whatever columns the service fills.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IHyDrawERPInterfaceWebService/GetMatchingModelCodes", ReplyAction:="http://tempuri.org/IHyDrawERPInterfaceWebService/GetMatchingModelCodesResponse")>  _
        Function GetMatchingModelCodes(ByVal strModelCodes As String) As System.Data.DataTable
    End Interface
End Namespace
