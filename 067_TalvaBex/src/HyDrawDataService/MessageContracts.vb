' Message contracts of the data-service operations that IHyDrawDataService, IOEMDataService and
' OEMDataServiceClient name, in the generated proxy's form; the fields are those that OEMDataServiceClient
' and HyDrawComponentDataService set and read (the remaining operations are called through no wrapper here).
Namespace HyDrawDataService

    ''' <summary>
    ''' With IsWrapped set to true, the whole message body sits inside one element named by
    ''' WrapperName in the shared namespace. This request has no body members, so it serializes to
    ''' that empty wrapper alone. The WrapperName string is what identifies the operation on the
    ''' wire, so it must match the service exactly, including case.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchDatabaseForModifiedSymbolsAndServerDate", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchDatabaseForModifiedSymbolsAndServerDateRequest
    End Class

    ''' <summary>
    ''' Each response wrapper is named after its operation with "Response" appended. Because this
    ''' class declares no body members, nothing in the reply body is mapped onto it. A caller
    ''' therefore gets back an instance with no data to read.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchDatabaseForModifiedSymbolsAndServerDateResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchDatabaseForModifiedSymbolsAndServerDateResponse
    End Class

    ''' <summary>
    ''' This request has the same empty shape as
    ''' FetchDatabaseForModifiedSymbolsAndServerDateRequest. Only the WrapperName text tells the two
    ''' operations apart, so editing that string would point the call at a different operation or at
    ''' none.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchDatabaseForNewSymbolsAndServerDate", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchDatabaseForNewSymbolsAndServerDateRequest
    End Class

    ''' <summary>
    ''' This response is empty, like its request. A reply element for this operation supplies no
    ''' fields to this object.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchDatabaseForNewSymbolsAndServerDateResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchDatabaseForNewSymbolsAndServerDateResponse
    End Class

    ''' <summary>
    ''' FetchNewVisioFiles and FetchNewVisioFiles_new are two distinct wrappers because their names
    ''' differ. The underscore suffix is part of the element name and must stay as written.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchNewVisioFiles", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchNewVisioFilesRequest
    End Class

    ''' <summary>
    ''' This is the empty reply wrapper for FetchNewVisioFiles. It carries no members, so the caller
    ''' reads nothing from it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchNewVisioFilesResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchNewVisioFilesResponse
    End Class

    ''' <summary>
    ''' This wrapper name ends in "_new" and is therefore a separate element from the
    ''' FetchNewVisioFiles request. It has no body members either.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchNewVisioFiles_new", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchNewVisioFiles_newRequest
    End Class

    ''' <summary>
    ''' This response is empty and is named after the "_new" operation with "Response" appended.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchNewVisioFiles_newResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchNewVisioFiles_newResponse
    End Class

    ''' <summary>
    ''' This is an empty request for FetchUpdatedVisioFiles, and it has the same shape as the
    ''' FetchNewVisioFiles request. Only the wrapper name differs between them.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchUpdatedVisioFiles", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchUpdatedVisioFilesRequest
    End Class

    ''' <summary>
    ''' This empty response pairs with FetchUpdatedVisioFilesRequest.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchUpdatedVisioFilesResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchUpdatedVisioFilesResponse
    End Class

    ''' <summary>
    ''' This is the "_new" counterpart of FetchUpdatedVisioFilesRequest. Being a different wrapper
    ''' element, it reaches a different operation.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchUpdatedVisioFiles_new", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchUpdatedVisioFiles_newRequest
    End Class

    ''' <summary>
    ''' This empty response is named for FetchUpdatedVisioFiles_new.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchUpdatedVisioFiles_newResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchUpdatedVisioFiles_newResponse
    End Class

    ''' <summary>
    ''' This request carries no body members. Any argument FetchUserDetails might take does not
    ''' travel through this contract.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchUserDetails", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchUserDetailsRequest
    End Class

    ''' <summary>
    ''' This empty response holds none of the reply's content.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchUserDetailsResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchUserDetailsResponse
    End Class

    ''' <summary>
    ''' This request has ten body members, serialized in ascending Order from 0 to 9. Each element
    ''' takes its name from the field exactly as spelled. That is why databaseName here, with a
    ''' capital N, is a different element from databasename in
    ''' GetLinkedAccessoryFromCompModelCodeRequest.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetAccessories", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetAccessoriesRequest
        ''' <summary>
        ''' This field is serialized as the element "databaseName". XML names are case-sensitive, so
        ''' making this field's spelling match the other contracts would change what the service
        ''' receives.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public databaseName As String
        ''' <summary>
        ''' ClientCulture is a plain string element at position 1. The client sends it unchanged.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public ClientCulture As String
        ''' <summary>
        ''' ComponentType is sent as text rather than as the integer ComponentTypeId used by the
        ''' family and search requests.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public ComponentType As String
        ''' <summary>
        ''' modelCode is a single string here, whereas GetCompdataAsAccessoryDataWithOEMNameRequest
        ''' takes an array of codes.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public modelCode As String
        ''' <summary>
        ''' SearchCriteria sits at Order 4 and SearchCondition at Order 6, with ApplicationID
        ''' between them at 5. Wire order follows the Order values, not how the names group. A
        ''' member added later must take the Order slot the service expects, or every following
        ''' element shifts.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public SearchCriteria() As String
        ''' <summary>
        ''' Integer is a value type and cannot be Nothing. If the caller never assigns this field, 0
        ''' is sent.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=5)>  _
        Public ApplicationID As Integer
        ''' <summary>
        ''' This array is a separate element from SearchCriteria. The contract itself does not tie
        ''' their lengths together.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=6)>  _
        Public SearchCondition() As String
        ''' <summary>
        ''' Booleans default to False. Both this flag and ByModelCode go out as False unless the
        ''' caller sets them.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=7)>  _
        Public AsComponent As Boolean
        ''' <summary>
        ''' This flag is sent at Order 8, immediately after AsComponent.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=8)>  _
        Public ByModelCode As Boolean
        ''' <summary>
        ''' A Dictionary keeps keys unique, so adding an entry whose key is already present throws
        ''' ArgumentException before any message is built. GetAccessoriesResponse declares a field
        ''' of the same name. The reply therefore carries its own dictionary, which the caller reads
        ''' from the response object rather than from this one.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=9)>  _
        Public UnitConverting As System.Collections.Generic.Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' The reply puts the result table first at Order 0, followed by UnitConverting at Order 1.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetAccessoriesResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetAccessoriesResponse
        ''' <summary>
        ''' The result field is named after the operation with "Result" appended. A DataTable
        ''' serializes together with its column schema, so the table's columns come from the reply
        ''' and are not fixed by this class.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public GetAccessoriesResult As System.Data.DataTable
        ''' <summary>
        ''' This dictionary has the same name as the request's field but occupies a different Order
        ''' slot. Order 9 in the request becomes Order 1 here, because only two members exist in the
        ''' response.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public UnitConverting As System.Collections.Generic.Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' This request takes a manufacturer name, an array of model codes and an array of
    ''' DTOAccessories. It has no database or culture field, unlike
    ''' GetLinkedAccessoryFromCompModelCodeRequest.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetCompdataAsAccessoryDataWithOEMName", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetCompdataAsAccessoryDataWithOEMNameRequest
        ''' <summary>
        ''' OEMName comes first, at Order 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public OEMName As String
        ''' <summary>
        ''' modelCodes is a string array, so several codes can go in one call. This differs from the
        ''' single modelCode string used by the other accessory requests.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public modelCodes() As String
        ''' <summary>
        ''' linkddata, spelled as it stands, appears in both the request at Order 2 and the response
        ''' at Order 1. Its position moves because the response puts the result table ahead of it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public linkddata() As TalvaBex.HyDrawDataService.DTOAccessories
    End Class

    ''' <summary>
    ''' The reply returns a table plus the linkddata array, in that order.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetCompdataAsAccessoryDataWithOEMNameResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetCompdataAsAccessoryDataWithOEMNameResponse
        ''' <summary>
        ''' The result table comes first in the reply body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public GetCompdataAsAccessoryDataWithOEMNameResult As System.Data.DataTable
        ''' <summary>
        ''' This is the response's own copy of linkddata. Callers must read it from the response
        ''' object, because assigning the request's field has no effect on it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public linkddata() As TalvaBex.HyDrawDataService.DTOAccessories
    End Class

    ''' <summary>
    ''' GetData is an empty wrapper in both directions, so no values cross in either message through
    ''' these contracts.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetData", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetDataRequest
    End Class

    ''' <summary>
    ''' This empty reply wrapper pairs with GetDataRequest.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetDataResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetDataResponse
    End Class

    ''' <summary>
    ''' This request has six members, Order 0 to 5. The first element name is lowercase
    ''' databasename, which differs in case from GetAccessoriesRequest's databaseName and must be
    ''' kept as spelled.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetLinkedAccessoryFromCompModelCode", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetLinkedAccessoryFromCompModelCodeRequest
        ''' <summary>
        ''' This field is serialized as the element "databasename", all lowercase.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public databasename As String
        ''' <summary>
        ''' ClientCulture appears at Order 1 here, just as it does in GetAccessoriesRequest.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public ClientCulture As String
        ''' <summary>
        ''' OEMName sits between the culture and the model code, at Order 2.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public OEMName As String
        ''' <summary>
        ''' This is a single model code string.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public modelCode As String
        ''' <summary>
        ''' LinkedAcc is also declared in the response, at Order 1 rather than 4. The reply
        ''' therefore returns an array of DTOAccessories that the caller takes from the response.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public LinkedAcc() As TalvaBex.HyDrawDataService.DTOAccessories
        ''' <summary>
        ''' Like LinkedAcc, UnitConverting is declared in both directions: Order 5 here and Order 2
        ''' in the response.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=5)>  _
        Public UnitConverting As System.Collections.Generic.Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' The reply has three members: the result table, LinkedAcc, and UnitConverting.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetLinkedAccessoryFromCompModelCodeResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetLinkedAccessoryFromCompModelCodeResponse
        ''' <summary>
        ''' The result table is named after the operation with "Result" appended.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public GetLinkedAccessoryFromCompModelCodeResult As System.Data.DataTable
        ''' <summary>
        ''' This is the response's own LinkedAcc array, separate from the one set on the request.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public LinkedAcc() As TalvaBex.HyDrawDataService.DTOAccessories
        ''' <summary>
        ''' This is the reply's own UnitConverting dictionary, at Order 2.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public UnitConverting As System.Collections.Generic.Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' This is the narrower variant, with only OEMName, modelCode and LinkedAcc. There is no
    ''' database name, culture or UnitConverting, so none of those reach this operation.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetLinkedAccessoryFromCompModelCodeOEMName", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetLinkedAccessoryFromCompModelCodeOEMNameRequest
        ''' <summary>
        ''' OEMName leads at Order 0 here, whereas it is third in
        ''' GetLinkedAccessoryFromCompModelCodeRequest.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public OEMName As String
        ''' <summary>
        ''' modelCode is a single string, at Order 1.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public modelCode As String
        ''' <summary>
        ''' LinkedAcc is declared in both directions. It sits at Order 2 here and at Order 1 in the
        ''' response.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public LinkedAcc() As TalvaBex.HyDrawDataService.DTOAccessories
    End Class

    ''' <summary>
    ''' The reply carries a table and LinkedAcc but no UnitConverting element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetLinkedAccessoryFromCompModelCodeOEMNameResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetLinkedAccessoryFromCompModelCodeOEMNameResponse
        ''' <summary>
        ''' This result field's name includes the "OEMName" suffix of the operation.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public GetLinkedAccessoryFromCompModelCodeOEMNameResult As System.Data.DataTable
        ''' <summary>
        ''' This is the returned LinkedAcc array, read from the response object.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public LinkedAcc() As TalvaBex.HyDrawDataService.DTOAccessories
    End Class

    ''' <summary>
    ''' This wrapper is empty in both directions, so this contract passes nothing to
    ''' GetLinkedCompDataNew2020.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetLinkedCompDataNew2020", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetLinkedCompDataNew2020Request
    End Class

    ''' <summary>
    ''' This empty response pairs with GetLinkedCompDataNew2020Request.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetLinkedCompDataNew2020Response", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetLinkedCompDataNew2020Response
    End Class

    ''' <summary>
    ''' This is an empty request. The 2022 variant below is the one that carries search fields.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetLinkedSymbolData2020", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetLinkedSymbolData2020Request
    End Class

    ''' <summary>
    ''' This empty response pairs with GetLinkedSymbolData2020Request.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetLinkedSymbolData2020Response", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetLinkedSymbolData2020Response
    End Class

    ''' <summary>
    ''' This request has twelve members, Order 0 to 11. Scalar, array, enum, dictionary and flag
    ''' fields are mixed together, and the Order values alone fix their sequence on the wire.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetLinkedSymbolData2022", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetLinkedSymbolData2022Request
        ''' <summary>
        ''' HydrawSerialNo is sent as text in first position.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public HydrawSerialNo As String
        ''' <summary>
        ''' manufacturer is an array of strings, so more than one manufacturer can be passed in a
        ''' single call.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public manufacturer() As String
        ''' <summary>
        ''' modelCode and BaseModel are separate string elements at Orders 2 and 3.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public modelCode As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public BaseModel As String
        ''' <summary>
        ''' symbolName is a single string at Order 4.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public symbolName As String
        ''' <summary>
        ''' ModelUnitType is an Integer, so 0 is sent when it is unset. It is distinct from the
        ''' enum-typed UnitType at Order 8.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=5)>  _
        Public ModelUnitType As Integer
        ''' <summary>
        ''' Here SearchCriteria and SearchCondition are adjacent, at Orders 6 and 7. In the
        ''' accessory and family requests they are split by other members.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=6)>  _
        Public SearchCriteria() As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=7)>  _
        Public SearchCondition() As String
        ''' <summary>
        ''' This field's type is written without namespace qualification, unlike the other
        ''' contracts, and resolves through the enclosing namespace. As an enum it cannot be
        ''' Nothing, so its default member is sent when it is unset.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=8)>  _
        Public UnitType As SettingsEnumUnitType
        ''' <summary>
        ''' UnitConverting is also declared in the response, at Order 1, so the reply supplies its
        ''' own dictionary.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=9)>  _
        Public UnitConverting As System.Collections.Generic.Dictionary(Of String, String)
        ''' <summary>
        ''' This Boolean defaults to False when it is not assigned.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=10)>  _
        Public IsMyOnlineData As Boolean
        ''' <summary>
        ''' DiskID comes last at Order 11, after the flag. Appending a field means using Order 12 or
        ''' higher.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=11)>  _
        Public DiskID As String
    End Class

    ''' <summary>
    ''' The reply holds only the result table and UnitConverting.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetLinkedSymbolData2022Response", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetLinkedSymbolData2022Response
        ''' <summary>
        ''' This is the result table for the 2022 symbol lookup.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public GetLinkedSymbolData2022Result As System.Data.DataTable
        ''' <summary>
        ''' This is the returned UnitConverting dictionary, separate from the request's field.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public UnitConverting As System.Collections.Generic.Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' This is the OEM variant, with nine members. It replaces the serial number with database and
    ''' symbollib, and it drops ModelUnitType, UnitType, IsMyOnlineData and DiskID.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetLinkedSymbolData2022OEM", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetLinkedSymbolData2022OEMRequest
        ''' <summary>
        ''' database is the first element, at Order 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public database As String
        ''' <summary>
        ''' symbollib is spelled as it stands and occupies Order 1.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public symbollib As String
        ''' <summary>
        ''' manufacturer is an array of strings, as in the non-OEM request, but it sits at Order 2
        ''' here instead of 1.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public manufacturer() As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public modelCode As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public BaseModel As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=5)>  _
        Public symbolName As String
        ''' <summary>
        ''' SearchCriteria and SearchCondition are adjacent at Orders 6 and 7.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=6)>  _
        Public SearchCriteria() As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=7)>  _
        Public SearchCondition() As String
        ''' <summary>
        ''' UnitConverting is declared in both directions, at Order 8 here and Order 1 in the
        ''' response.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=8)>  _
        Public UnitConverting As System.Collections.Generic.Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' The reply holds the result table and UnitConverting.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetLinkedSymbolData2022OEMResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetLinkedSymbolData2022OEMResponse
        ''' <summary>
        ''' This is the result table for the OEM symbol lookup.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public GetLinkedSymbolData2022OEMResult As System.Data.DataTable
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public UnitConverting As System.Collections.Generic.Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' This request has nine members. linkeddoc, linkedcadfile and LinkedAccssories (spelled as it
    ''' stands) are arrays that are also declared in the response, together with UnitConverting.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetModelDataAndLinkedDocsOEM", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetModelDataAndLinkedDocsOEMRequest
        ''' <summary>
        ''' database is the first element, at Order 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public database As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public OEMName As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public ClientCulture As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public modelCode As String
        ''' <summary>
        ''' UnitType is an enum and is never Nothing. When it is unset, the enum's default value is
        ''' what gets sent.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public UnitType As TalvaBex.HyDrawDataService.SettingsEnumUnitType
        ''' <summary>
        ''' linkeddoc is declared in both the request and the response, at Order 5 here and Order 1
        ''' there.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=5)>  _
        Public linkeddoc() As TalvaBex.HyDrawDataService.LinkedDocument
        ''' <summary>
        ''' linkedcadfile holds LinkedGeometry items, at Order 6 here and Order 2 in the response.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=6)>  _
        Public linkedcadfile() As TalvaBex.HyDrawDataService.LinkedGeometry
        ''' <summary>
        ''' LinkedAccssories keeps its spelling, because the element name must match the service's.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=7)>  _
        Public LinkedAccssories() As TalvaBex.HyDrawDataService.DTOAccessories
        ''' <summary>
        ''' This UnitConverting dictionary is returned at Order 4 of the response.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=8)>  _
        Public UnitConverting As System.Collections.Generic.Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' The reply has five members: the result table followed by the four fields that also appear in
    ''' the request.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetModelDataAndLinkedDocsOEMResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetModelDataAndLinkedDocsOEMResponse
        ''' <summary>
        ''' The result table leads the reply body at Order 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public GetModelDataAndLinkedDocsOEMResult As System.Data.DataTable
        ''' <summary>
        ''' This is the returned linkeddoc array. The caller reads it from the response rather than
        ''' from the request.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public linkeddoc() As TalvaBex.HyDrawDataService.LinkedDocument
        ''' <summary>
        ''' This is the returned LinkedGeometry array.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public linkedcadfile() As TalvaBex.HyDrawDataService.LinkedGeometry
        ''' <summary>
        ''' This is the returned DTOAccessories array.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public LinkedAccssories() As TalvaBex.HyDrawDataService.DTOAccessories
        ''' <summary>
        ''' This is the returned dictionary, at Order 4.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public UnitConverting As System.Collections.Generic.Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' This request uses UnitConverterCollection rather than UnitConverting. That is a different
    ''' element name, so the field cannot be renamed to match the other contracts.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetModelDataNewOEM", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetModelDataNewOEMRequest
        ''' <summary>
        ''' database is the first element, at Order 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public database As String
        ''' <summary>
        ''' modelCode is a single string, at Order 1.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public modelCode As String
        ''' <summary>
        ''' UnitType is an enum value, sent even when unset.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public UnitType As TalvaBex.HyDrawDataService.SettingsEnumUnitType
        ''' <summary>
        ''' This dictionary is also declared in the response, at Order 1.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public UnitConverterCollection As System.Collections.Generic.Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' The reply holds the table and UnitConverterCollection.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetModelDataNewOEMResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetModelDataNewOEMResponse
        ''' <summary>
        ''' This is the result table for GetModelDataNewOEM.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public GetModelDataNewOEMResult As System.Data.DataTable
        ''' <summary>
        ''' This is the response's own UnitConverterCollection.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public UnitConverterCollection As System.Collections.Generic.Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' This is an empty request, so this wrapper carries no family or search arguments.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetModelsLinkedByModelFamilyNew", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetModelsLinkedByModelFamilyNewRequest
    End Class

    ''' <summary>
    ''' This empty response pairs with GetModelsLinkedByModelFamilyNewRequest.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetModelsLinkedByModelFamilyNewResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetModelsLinkedByModelFamilyNewResponse
    End Class

    ''' <summary>
    ''' The 2020 non-OEM wrapper is also empty. The OEM variant below is the one with fields.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetModelsLinkedByModelFamilyNew2020", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetModelsLinkedByModelFamilyNew2020Request
    End Class

    ''' <summary>
    ''' This empty response pairs with GetModelsLinkedByModelFamilyNew2020Request.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetModelsLinkedByModelFamilyNew2020Response", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetModelsLinkedByModelFamilyNew2020Response
    End Class

    ''' <summary>
    ''' This request has twelve members, Order 0 to 11. SearchCriteria at 5 and SearchCondition at 8
    ''' are separated by ApplicationID and UnitType.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetModelsLinkedByModelFamilyNew2020OEM", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetModelsLinkedByModelFamilyNew2020OEMRequest
        ''' <summary>
        ''' database is the first element, at Order 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public database As String
        ''' <summary>
        ''' HydrawSerialNo is sent as text at Order 1.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public HydrawSerialNo As String
        ''' <summary>
        ''' ComponentTypeId is an Integer array, so several type ids can be passed in one call.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public ComponentTypeId() As Integer
        ''' <summary>
        ''' manufacturer is a string array at Order 3.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public manufacturer() As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public BaseModel As String
        ''' <summary>
        ''' SearchCriteria sits at Order 5 here. Its companion SearchCondition comes three slots
        ''' later.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=5)>  _
        Public SearchCriteria() As String
        ''' <summary>
        ''' ApplicationID is an Integer, so 0 is sent when it is not set.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=6)>  _
        Public ApplicationID As Integer
        ''' <summary>
        ''' UnitType is an enum sent at Order 7, between ApplicationID and SearchCondition.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=7)>  _
        Public UnitType As TalvaBex.HyDrawDataService.SettingsEnumUnitType
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=8)>  _
        Public SearchCondition() As String
        ''' <summary>
        ''' MaxData is declared in both directions, at Order 9 here and Order 1 in the response.
        ''' Because it is an Integer, an unset value goes out as 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=9)>  _
        Public MaxData As Integer
        ''' <summary>
        ''' This flag defaults to False.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=10)>  _
        Public IsMyOnlineData As Boolean
        ''' <summary>
        ''' DiskID is last, at Order 11.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=11)>  _
        Public DiskID As String
    End Class

    ''' <summary>
    ''' The reply holds the result table and MaxData.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetModelsLinkedByModelFamilyNew2020OEMResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetModelsLinkedByModelFamilyNew2020OEMResponse
        ''' <summary>
        ''' This is the result table for the OEM family lookup.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public GetModelsLinkedByModelFamilyNew2020OEMResult As System.Data.DataTable
        ''' <summary>
        ''' This is the MaxData value returned in the reply. Callers read it from the response
        ''' object, because the request's field is a separate copy.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public MaxData As Integer
    End Class

    ''' <summary>
    ''' This is an empty request.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetSearchDataBaseModelNew", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetSearchDataBaseModelNewRequest
    End Class

    ''' <summary>
    ''' This empty response pairs with GetSearchDataBaseModelNewRequest.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetSearchDataBaseModelNewResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetSearchDataBaseModelNewResponse
    End Class

    ''' <summary>
    ''' The 2020 search wrapper carries no members in either direction.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetSearchDataBaseModelNew2020", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetSearchDataBaseModelNew2020Request
    End Class

    ''' <summary>
    ''' This empty response pairs with GetSearchDataBaseModelNew2020Request.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetSearchDataBaseModelNew2020Response", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetSearchDataBaseModelNew2020Response
    End Class

    ''' <summary>
    ''' The 2021 non-OEM search wrapper is empty as well.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetSearchDataBaseModelNew2021", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetSearchDataBaseModelNew2021Request
    End Class

    ''' <summary>
    ''' This empty response pairs with GetSearchDataBaseModelNew2021Request.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetSearchDataBaseModelNew2021Response", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetSearchDataBaseModelNew2021Response
    End Class

    ''' <summary>
    ''' This request has thirteen members, Order 0 to 12. SearchBy, MaxData and
    ''' UnitConverterCollection are also declared in the response, where each appears after the
    ''' result table.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetSearchDataBaseModelNew2021OEM", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetSearchDataBaseModelNew2021OEMRequest
        ''' <summary>
        ''' database is the first element, at Order 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public database As String
        ''' <summary>
        ''' HydrawSerialNo is sent as text at Order 1.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public HydrawSerialNo As String
        ''' <summary>
        ''' ComponentTypeId is an Integer array, the same type as in the family request.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public ComponentTypeId() As Integer
        ''' <summary>
        ''' manufacturer is a string array at Order 3.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public manufacturer() As String
        ''' <summary>
        ''' modelCode sits where BaseModel sits in the family request, at Order 4.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public modelCode As String
        ''' <summary>
        ''' SearchCriteria is at Order 5. SearchCondition follows at Order 9.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=5)>  _
        Public SearchCriteria() As String
        ''' <summary>
        ''' SearchBy is a string that is also declared in the response, at Order 6 here and Order 1
        ''' there.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=6)>  _
        Public SearchBy As String
        ''' <summary>
        ''' ApplicationID is an Integer and goes out as 0 when it is unset.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=7)>  _
        Public ApplicationID As Integer
        ''' <summary>
        ''' UnitType is an enum, sent at Order 8.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=8)>  _
        Public UnitType As TalvaBex.HyDrawDataService.SettingsEnumUnitType
        ''' <summary>
        ''' SearchCondition is at Order 9, after UnitType.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=9)>  _
        Public SearchCondition() As String
        ''' <summary>
        ''' MaxData is declared in both directions and defaults to 0 when it is unset.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=10)>  _
        Public MaxData As Integer
        ''' <summary>
        ''' This flag defaults to False.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=11)>  _
        Public IsMyOnlineData As Boolean
        ''' <summary>
        ''' This contract uses the element name UnitConverterCollection, as in GetModelDataNewOEM,
        ''' rather than UnitConverting.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=12)>  _
        Public UnitConverterCollection As System.Collections.Generic.Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' The reply has four members, with the result table first followed by the three fields that
    ''' also appear in the request.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetSearchDataBaseModelNew2021OEMResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetSearchDataBaseModelNew2021OEMResponse
        ''' <summary>
        ''' This is the result table for the 2021 OEM search.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public GetSearchDataBaseModelNew2021OEMResult As System.Data.DataTable
        ''' <summary>
        ''' This is the SearchBy value returned in the reply, read from the response.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public SearchBy As String
        ''' <summary>
        ''' This is the MaxData value returned in the reply, at Order 2.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public MaxData As Integer
        ''' <summary>
        ''' This is the returned dictionary, at Order 3.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public UnitConverterCollection As System.Collections.Generic.Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' This is an empty request.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="Testing", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class TestingRequest
    End Class

    ''' <summary>
    ''' This empty response pairs with TestingRequest.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="TestingResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class TestingResponse
    End Class

    ''' <summary>
    ''' This is an empty request, so no arguments reach TotalUpdatedSymbols through this contract.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="TotalUpdatedSymbols", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class TotalUpdatedSymbolsRequest
    End Class

    ''' <summary>
    ''' This empty response carries no total back to the caller through this contract.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="TotalUpdatedSymbolsResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class TotalUpdatedSymbolsResponse
    End Class

    ''' <summary>
    ''' This request has a single member, the serial number string.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ValidateUserBySerialNumber", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class ValidateUserBySerialNumberRequest
        ''' <summary>
        ''' SerialNumber is the only body element, at Order 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public SerialNumber As String
    End Class

    ''' <summary>
    ''' The reply has five elements at Orders 0 to 4, all value types, so none of these fields can
    ''' be Nothing after the call.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ValidateUserBySerialNumberResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class ValidateUserBySerialNumberResponse
        ''' <summary>
        ''' The result Boolean comes first at Order 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public ValidateUserBySerialNumberResult As Boolean
        ''' <summary>
        ''' IsError is a separate flag from the result, at Order 1.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public IsError As Boolean
        ''' <summary>
        ''' DateTime is a value type, so a caller cannot detect a missing date with a null check on
        ''' this field.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public SubscriptionStartDate As DateTime
        ''' <summary>
        ''' The expiry date follows the start date, at Order 3, and it likewise can never be
        ''' Nothing.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public SubscriptionExpiryDate As DateTime
        ''' <summary>
        ''' SubscriptionExpired is sent as its own Boolean, separate from the two dates.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public SubscriptionExpired As Boolean
    End Class

End Namespace
