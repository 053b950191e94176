Imports System.ServiceModel
Imports System.Xml.Serialization

Namespace HyDrawDataService
    
    ''' <summary>
    ''' Wraps the five body members in one GetCompdataAsAccessory element in the tempuri.org
    ''' namespace, so field names, namespaces and Order values together fix the XML the service
    ''' expects; renaming or reordering any of them changes the wire format.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetCompdataAsAccessory", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetCompdataAsAccessoryRequest
        
        ''' <summary>
        ''' The Order values 0 to 4 set the sequence of elements inside the wrapper, independent of
        ''' the order the fields are declared in.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
        Public databasename As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)>  _
        Public OEMName As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)>  _
        Public modelCodes() As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3)>  _
        Public linkddata() As DTOAccessories
        
        ''' <summary>
        ''' Keys and values are plain strings; their meaning is decided by the service, not by this
        ''' contract.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4)>  _
        Public UnitConverting As Global.System.Collections.Generic.Dictionary(Of String, String)
        
        ''' <summary>
        ''' Leaves every member Nothing; the serializer uses this constructor before filling the
        ''' fields from the message.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores the caller's array and dictionary references without copying them, so any later
        ''' edits the caller makes to them show up when the message is sent.
        ''' </summary>
        Public Sub New(ByVal databasename As String, ByVal OEMName As String, ByVal modelCodes() As String, ByVal linkddata() As DTOAccessories, ByVal UnitConverting As Global.System.Collections.Generic.Dictionary(Of String, String))
            MyBase.New
            Me.databasename = databasename
            Me.OEMName = OEMName
            Me.modelCodes = modelCodes
            Me.linkddata = linkddata
            Me.UnitConverting = UnitConverting
        End Sub
    End Class
    
    ''' <summary>
    ''' Mirrors the request wrapper under the element name GetCompdataAsAccessoryResponse.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetCompdataAsAccessoryResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetCompdataAsAccessoryResponse
        
        ''' <summary>
        ''' Order 0 puts the table first in the wrapper, ahead of the returned accessory links.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
        Public GetCompdataAsAccessoryResult As System.Data.DataTable
        
        ''' <summary>
        ''' Carries linkddata and UnitConverting back under the same names as the request, so the
        ''' returned values arrive in this object, separate from the request's fields.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)>  _
        Public linkddata() As DTOAccessories
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)>  _
        Public UnitConverting As Global.System.Collections.Generic.Dictionary(Of String, String)
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetCompdataAsAccessoryResult As System.Data.DataTable, ByVal linkddata() As DTOAccessories, ByVal UnitConverting As Global.System.Collections.Generic.Dictionary(Of String, String))
            MyBase.New
            Me.GetCompdataAsAccessoryResult = GetCompdataAsAccessoryResult
            Me.linkddata = linkddata
            Me.UnitConverting = UnitConverting
        End Sub
    End Class
End Namespace
