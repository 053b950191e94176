Option Strict On
Option Explicit On


Namespace HyDrawDataService
    
    ''' <summary>
    ''' Declares the service contract that client proxies and channel factories are built from.
    ''' ConfigurationName is the key that the client endpoint's contract setting must match. If it
    ''' changes without a matching configuration change, the proxy cannot find an endpoint. Every
    ''' operation appears twice: a blocking method and a Task-returning method with the same Action
    ''' and ReplyAction, which WCF binds to one operation, so both send identical messages.
    ''' Parameter names become element names in the request body, so each parameter must keep its
    ''' name exactly as written or the service stops receiving that value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="HyDrawDataService.IOEMDataService")>  _
    Public Interface IOEMDataService
        
        ''' <summary>
        ''' A blocking call waits for the reply or for the binding's send timeout, and channel
        ''' faults and timeouts arrive as exceptions rather than as an empty result. The only
        ''' argument is a database name string. The reply is materialised as a DataTable whose
        ''' columns come with the returned schema, not from this contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetPageDataOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetPageDataOEMResponse")>  _
        Function GetPageDataOEM(ByVal database As String) As System.Data.DataTable
        
        ''' <summary>
        ''' The Async twin repeats the Action of the blocking method so that WCF treats the two as
        ''' one operation. Awaiting the task yields the same DataTable, and failures surface through
        ''' the task instead of a thrown exception at the call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetPageDataOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetPageDataOEMResponse")>  _
        Function GetPageDataOEMAsync(ByVal database As String) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' Takes no arguments, so the request body is empty and the reply depends only on the
        ''' service. Unlike most operations here, no database name selects the source.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetAllManufacturesOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetAllManufacturesOEMResponse")>  _
        Function GetAllManufacturesOEM() As System.Data.DataTable
        
        ''' <summary>
        ''' The task form of the parameterless lookup; because the message is identical, switching
        ''' between the two forms changes only how the caller waits.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetAllManufacturesOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetAllManufacturesOEMResponse")>  _
        Function GetAllManufacturesOEMAsync() As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' Five positional arguments. The two Boolean flags are independent fields on the wire, so
        ''' the contract allows both true, both false or either one alone. ClientCulture is a free
        ''' string whose format the contract does not check. Swapping database and ClientCulture
        ''' compiles without complaint because both are String.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetComponentTypeGroupOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetComponentTypeGroupOEMResponse")>  _
        Function GetComponentTypeGroupOEM(ByVal database As String, ByVal ClientCulture As String, ByVal ApplicationId As Integer, ByVal IsAccessory As Boolean, ByVal IsSubSystem As Boolean) As System.Data.DataTable
        
        ''' <summary>
        ''' The async form must keep the same five parameters, in the same order and with the same
        ''' names, as the blocking form for the pair to describe one operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetComponentTypeGroupOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetComponentTypeGroupOEMResponse")>  _
        Function GetComponentTypeGroupOEMAsync(ByVal database As String, ByVal ClientCulture As String, ByVal ApplicationId As Integer, ByVal IsAccessory As Boolean, ByVal IsSubSystem As Boolean) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' Sends the same database and culture pair as the group lookup above but no application ID
        ''' and no flags, so no filter beyond those two strings reaches the service.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetComponentTypeTableOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetComponentTypeTableOEMResponse")>  _
        Function GetComponentTypeTableOEM(ByVal database As String, ByVal ClientCulture As String) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetComponentTypeTableOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetComponentTypeTableOEMResponse")>  _
        Function GetComponentTypeTableOEMAsync(ByVal database As String, ByVal ClientCulture As String) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' Uses the message-object form. The caller builds one request object whose members carry
        ''' the arguments and gets back a response object whose members hold the results, instead of
        ''' passing parameters and receiving a return value. The Action still names the operation,
        ''' while the request and response types decide the body layout.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetSearchDataBaseModelNew2021OEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetSearchDataBaseModelNew2021OEMResponse")>  _
        Function GetSearchDataBaseModelNew2021OEM(ByVal request As TalvaBex.HyDrawDataService.GetSearchDataBaseModelNew2021OEMRequest) As TalvaBex.HyDrawDataService.GetSearchDataBaseModelNew2021OEMResponse
        
        ''' <summary>
        ''' The task resolves to the whole response object, so results are read from its members
        ''' after awaiting, just as with the blocking form.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetSearchDataBaseModelNew2021OEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetSearchDataBaseModelNew2021OEMResponse")>  _
        Function GetSearchDataBaseModelNew2021OEMAsync(ByVal request As TalvaBex.HyDrawDataService.GetSearchDataBaseModelNew2021OEMRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetSearchDataBaseModelNew2021OEMResponse)
        
        ''' <summary>
        ''' Same request and response object form as the search above. Arguments are set as members
        ''' of the request object rather than passed positionally, so their order cannot be mixed up
        ''' at the call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetModelsLinkedByModelFamilyNew2020OEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetModelsLinkedByModelFamilyNew2020OEMResponse")>  _
        Function GetModelsLinkedByModelFamilyNew2020OEM(ByVal request As TalvaBex.HyDrawDataService.GetModelsLinkedByModelFamilyNew2020OEMRequest) As TalvaBex.HyDrawDataService.GetModelsLinkedByModelFamilyNew2020OEMResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetModelsLinkedByModelFamilyNew2020OEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetModelsLinkedByModelFamilyNew2020OEMResponse")>  _
        Function GetModelsLinkedByModelFamilyNew2020OEMAsync(ByVal request As TalvaBex.HyDrawDataService.GetModelsLinkedByModelFamilyNew2020OEMRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetModelsLinkedByModelFamilyNew2020OEMResponse)
        
        ''' <summary>
        ''' The ReplyAction is written as two string constants joined with &amp;, which the language
        ''' folds into a single constant as attributes require. The split carries no meaning, and
        ''' any character added at the break changes the reply action. CompTypeID is an Integer
        ''' array, and Nothing and an empty array serialize differently. The seven positional
        ''' arguments include three adjacent Strings (database, HydrawSerialNo, Manfacturer), so
        ''' swapping two of them compiles cleanly and only shows in the reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetSymbolsLinkedToBaseModelManufacturerNCompTypeIDOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetSymbolsLinkedToBaseModelManufacturerNCompTypeIDOEMResp" & _
            "onse")>  _
        Function GetSymbolsLinkedToBaseModelManufacturerNCompTypeIDOEM(ByVal database As String, ByVal HydrawSerialNo As String, ByVal Manfacturer As String, ByVal LibraryID As Integer, ByVal CompTypeID() As Integer, ByVal baseModel As String, ByVal IsMyOnlineData As Boolean) As System.Data.DataTable
        
        ''' <summary>
        ''' The async form repeats the same split reply action. Both attribute copies must stay
        ''' identical for the pair to bind to one operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetSymbolsLinkedToBaseModelManufacturerNCompTypeIDOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetSymbolsLinkedToBaseModelManufacturerNCompTypeIDOEMResp" & _
            "onse")>  _
        Function GetSymbolsLinkedToBaseModelManufacturerNCompTypeIDOEMAsync(ByVal database As String, ByVal HydrawSerialNo As String, ByVal Manfacturer As String, ByVal LibraryID As Integer, ByVal CompTypeID() As Integer, ByVal baseModel As String, ByVal IsMyOnlineData As Boolean) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' ModelCode and HydrawSerialNo sit next to each other and are both String, and DiskID is
        ''' another String after the Boolean. Named arguments in Visual Basic avoid a mix-up without
        ''' changing the message.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetSymbolNamesFromModelCodeNewOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetSymbolNamesFromModelCodeNewOEMResponse")>  _
        Function GetSymbolNamesFromModelCodeNewOEM(ByVal database As String, ByVal ModelCode As String, ByVal HydrawSerialNo As String, ByVal IsMyOnlineData As Boolean, ByVal DiskID As String) As System.Data.DataTable
        
        ''' <summary>
        ''' Resolves to the same DataTable as the blocking form. IsMyOnlineData is sent as a plain
        ''' Boolean field whichever form is used.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetSymbolNamesFromModelCodeNewOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetSymbolNamesFromModelCodeNewOEMResponse")>  _
        Function GetSymbolNamesFromModelCodeNewOEMAsync(ByVal database As String, ByVal ModelCode As String, ByVal HydrawSerialNo As String, ByVal IsMyOnlineData As Boolean, ByVal DiskID As String) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' Same single-argument shape as GetPageDataOEM; the two differ only in the operation their
        ''' Action names.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetMenuDataOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetMenuDataOEMResponse")>  _
        Function GetMenuDataOEM(ByVal database As String) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetMenuDataOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetMenuDataOEMResponse")>  _
        Function GetMenuDataOEMAsync(ByVal database As String) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' Returns a scalar String instead of a table: an Integer ID and a culture string go in,
        ''' and one String comes back. Its signature mirrors GetCompTypeIDFromCompTypeOEM, but that
        ''' one also sends an ApplicationId, so a round trip through both does not pass the same
        ''' inputs each way.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetCompTypeFromCompTypeIDOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetCompTypeFromCompTypeIDOEMResponse")>  _
        Function GetCompTypeFromCompTypeIDOEM(ByVal database As String, ByVal compID As Integer, ByVal oculture As String) As String
        
        ''' <summary>
        ''' The task yields a String, which can be Nothing if the reply carries a nil value. Callers
        ''' should test it before use.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetCompTypeFromCompTypeIDOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetCompTypeFromCompTypeIDOEMResponse")>  _
        Function GetCompTypeFromCompTypeIDOEMAsync(ByVal database As String, ByVal compID As Integer, ByVal oculture As String) As System.Threading.Tasks.Task(Of String)
        
        ''' <summary>
        ''' Message-object form again; the request object is the only argument and the response
        ''' object the only result.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetModelDataNewOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetModelDataNewOEMResponse")>  _
        Function GetModelDataNewOEM(ByVal request As TalvaBex.HyDrawDataService.GetModelDataNewOEMRequest) As TalvaBex.HyDrawDataService.GetModelDataNewOEMResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetModelDataNewOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetModelDataNewOEMResponse")>  _
        Function GetModelDataNewOEMAsync(ByVal request As TalvaBex.HyDrawDataService.GetModelDataNewOEMRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetModelDataNewOEMResponse)
        
        ''' <summary>
        ''' symbolName, LibraryID and Manufacture are sent as the selection. Callers that read
        ''' returned columns by name depend on the schema the service sends, not on anything fixed
        ''' here.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetModelDataLinkedToSymbolOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetModelDataLinkedToSymbolOEMResponse")>  _
        Function GetModelDataLinkedToSymbolOEM(ByVal database As String, ByVal symbolName As String, ByVal LibraryID As Integer, ByVal Manufacture As String) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetModelDataLinkedToSymbolOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetModelDataLinkedToSymbolOEMResponse")>  _
        Function GetModelDataLinkedToSymbolOEMAsync(ByVal database As String, ByVal symbolName As String, ByVal LibraryID As Integer, ByVal Manufacture As String) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' Four positional arguments: database, SerialNumber and modelCode are all String, followed
        ''' by IsMyOnlineData. The Boolean must stay last, matching the element order of the request
        ''' body.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetLinkDocsNewOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetLinkDocsNewOEMResponse")>  _
        Function GetLinkDocsNewOEM(ByVal database As String, ByVal SerialNumber As String, ByVal modelCode As String, ByVal IsMyOnlineData As Boolean) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetLinkDocsNewOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetLinkDocsNewOEMResponse")>  _
        Function GetLinkDocsNewOEMAsync(ByVal database As String, ByVal SerialNumber As String, ByVal modelCode As String, ByVal IsMyOnlineData As Boolean) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' The reply is a dictionary from Integer key to an ImageData array, so one key can map to
        ''' several images or to an empty array. Indexing a missing key throws KeyNotFoundException,
        ''' so callers should use TryGetValue or ContainsKey. nodelist is an Integer array sent as a
        ''' sequence. The two database names travel as separate arguments.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/FetchGIFImagesOEM", ReplyAction:="http://tempuri.org/IOEMDataService/FetchGIFImagesOEMResponse")>  _
        Function FetchGIFImagesOEM(ByVal databasename As String, ByVal Genericdatabasename As String, ByVal symbolpath As String, ByVal nodelist() As Integer, ByVal applicationId As Integer, ByVal oculture As String) As System.Collections.Generic.Dictionary(Of Integer, ImageData())
        
        ''' <summary>
        ''' The dictionary is rebuilt from the reply on deserialization, so each completed task
        ''' gives the caller a fresh instance.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/FetchGIFImagesOEM", ReplyAction:="http://tempuri.org/IOEMDataService/FetchGIFImagesOEMResponse")>  _
        Function FetchGIFImagesOEMAsync(ByVal databasename As String, ByVal Genericdatabasename As String, ByVal symbolpath As String, ByVal nodelist() As Integer, ByVal applicationId As Integer, ByVal oculture As String) As System.Threading.Tasks.Task(Of System.Collections.Generic.Dictionary(Of Integer, ImageData()))
        
        ''' <summary>
        ''' Returns an array of VisioFilesData for one request, addressed by SymbolLib, DrawingPath,
        ''' DrawingName and a single nodeid. Both an empty array and Nothing are possible reply
        ''' shapes, so callers should test for both before reading an element.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/FetchDWGFileOEM", ReplyAction:="http://tempuri.org/IOEMDataService/FetchDWGFileOEMResponse")>  _
        Function FetchDWGFileOEM(ByVal SymbolLib As String, ByVal DrawingPath As String, ByVal DrawingName As String, ByVal nodeid As Integer) As VisioFilesData()
        
        ''' <summary>
        ''' The task form yields the same array. The three String arguments are positional, so their
        ''' order must match the blocking form.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/FetchDWGFileOEM", ReplyAction:="http://tempuri.org/IOEMDataService/FetchDWGFileOEMResponse")>  _
        Function FetchDWGFileOEMAsync(ByVal SymbolLib As String, ByVal DrawingPath As String, ByVal DrawingName As String, ByVal nodeid As Integer) As System.Threading.Tasks.Task(Of VisioFilesData())
        
        ''' <summary>
        ''' String in, Integer out, with culture and ApplicationId sent alongside the type name.
        ''' Because the reply is an Integer, it can never be Nothing, and a missing match has to be
        ''' expressed as some number. Callers must interpret that number from the service's
        ''' behaviour.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetCompTypeIDFromCompTypeOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetCompTypeIDFromCompTypeOEMResponse")>  _
        Function GetCompTypeIDFromCompTypeOEM(ByVal databasename As String, ByVal Comptype As String, ByVal ApplicationId As Integer, ByVal oCulture As String) As Integer
        
        ''' <summary>
        ''' Resolves to an Integer, so awaiting never yields Nothing; a failed call faults the task
        ''' instead.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetCompTypeIDFromCompTypeOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetCompTypeIDFromCompTypeOEMResponse")>  _
        Function GetCompTypeIDFromCompTypeOEMAsync(ByVal databasename As String, ByVal Comptype As String, ByVal ApplicationId As Integer, ByVal oCulture As String) As System.Threading.Tasks.Task(Of Integer)
        
        ''' <summary>
        ''' Takes only a database name and returns a table.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetPropertyTypeAndInternalNameOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetPropertyTypeAndInternalNameOEMResponse")>  _
        Function GetPropertyTypeAndInternalNameOEM(ByVal databasename As String) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetPropertyTypeAndInternalNameOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetPropertyTypeAndInternalNameOEMResponse")>  _
        Function GetPropertyTypeAndInternalNameOEMAsync(ByVal databasename As String) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' The reply is keyed by String rather than Integer. A deserialized Dictionary uses the
        ''' default ordinal comparer, so lookups must match each key's case exactly. SymbolName is
        ''' an array, so many symbols travel in one round trip instead of one call each.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/FetchGIFImagesForLinlkedSymbolOEM", ReplyAction:="http://tempuri.org/IOEMDataService/FetchGIFImagesForLinlkedSymbolOEMResponse")>  _
        Function FetchGIFImagesForLinlkedSymbolOEM(ByVal databasename As String, ByVal genericdatabasename As String, ByVal SymbolName() As String, ByVal SymbolLib As String, ByVal applicationid As Integer, ByVal oculture As String) As System.Collections.Generic.Dictionary(Of String, ImageData())
        
        ''' <summary>
        ''' The async form returns the same String-keyed dictionary, with the same case-sensitive
        ''' lookups.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/FetchGIFImagesForLinlkedSymbolOEM", ReplyAction:="http://tempuri.org/IOEMDataService/FetchGIFImagesForLinlkedSymbolOEMResponse")>  _
        Function FetchGIFImagesForLinlkedSymbolOEMAsync(ByVal databasename As String, ByVal genericdatabasename As String, ByVal SymbolName() As String, ByVal SymbolLib As String, ByVal applicationid As Integer, ByVal oculture As String) As System.Threading.Tasks.Task(Of System.Collections.Generic.Dictionary(Of String, ImageData()))
        
        ''' <summary>
        ''' Same shape as the symbol-name image fetch, but the String array is sent as ModelCode.
        ''' The returned String keys are compared case-sensitively in the same way.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/FetchGIFImagesForLinlkedSymbolbyModelCodeOEM", ReplyAction:="http://tempuri.org/IOEMDataService/FetchGIFImagesForLinlkedSymbolbyModelCodeOEMResponse")>  _
        Function FetchGIFImagesForLinlkedSymbolbyModelCodeOEM(ByVal databasename As String, ByVal GenericdatabaseName As String, ByVal ModelCode() As String, ByVal SymbolLib As String, ByVal applicationid As Integer, ByVal oculture As String) As System.Collections.Generic.Dictionary(Of String, ImageData())
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/FetchGIFImagesForLinlkedSymbolbyModelCodeOEM", ReplyAction:="http://tempuri.org/IOEMDataService/FetchGIFImagesForLinlkedSymbolbyModelCodeOEMResponse")>  _
        Function FetchGIFImagesForLinlkedSymbolbyModelCodeOEMAsync(ByVal databasename As String, ByVal GenericdatabaseName As String, ByVal ModelCode() As String, ByVal SymbolLib As String, ByVal applicationid As Integer, ByVal oculture As String) As System.Threading.Tasks.Task(Of System.Collections.Generic.Dictionary(Of String, ImageData()))
        
        ''' <summary>
        ''' Two arrays, CompTypeID and baseModel, are sent as separate sequences. Nothing in the
        ''' contract ties their lengths or positions together, so any pairing rule between them
        ''' belongs to the service. Manfacturer is a single String beside them, and SymbolLib,
        ''' applicationid and oculture follow in fixed order.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/FetchGIFImagesForLinlkedSymbolbyModelFamilyOEM", ReplyAction:="http://tempuri.org/IOEMDataService/FetchGIFImagesForLinlkedSymbolbyModelFamilyOEMResponse")>  _
        Function FetchGIFImagesForLinlkedSymbolbyModelFamilyOEM(ByVal databasename As String, ByVal GenericdatabaseName As String, ByVal Manfacturer As String, ByVal CompTypeID() As Integer, ByVal baseModel() As String, ByVal SymbolLib As String, ByVal applicationid As Integer, ByVal oculture As String) As System.Collections.Generic.Dictionary(Of String, ImageData())
        
        ''' <summary>
        ''' The eight parameters must match the blocking form exactly in order and name, since both
        ''' describe one message.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/FetchGIFImagesForLinlkedSymbolbyModelFamilyOEM", ReplyAction:="http://tempuri.org/IOEMDataService/FetchGIFImagesForLinlkedSymbolbyModelFamilyOEMResponse")>  _
        Function FetchGIFImagesForLinlkedSymbolbyModelFamilyOEMAsync(ByVal databasename As String, ByVal GenericdatabaseName As String, ByVal Manfacturer As String, ByVal CompTypeID() As Integer, ByVal baseModel() As String, ByVal SymbolLib As String, ByVal applicationid As Integer, ByVal oculture As String) As System.Threading.Tasks.Task(Of System.Collections.Generic.Dictionary(Of String, ImageData()))
        
        ''' <summary>
        ''' Message-object form; the response object carries both kinds of result as members of one
        ''' reply rather than through two calls.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetModelDataAndLinkedDocsOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetModelDataAndLinkedDocsOEMResponse")>  _
        Function GetModelDataAndLinkedDocsOEM(ByVal request As TalvaBex.HyDrawDataService.GetModelDataAndLinkedDocsOEMRequest) As TalvaBex.HyDrawDataService.GetModelDataAndLinkedDocsOEMResponse
        
        ''' <summary>
        ''' Awaiting yields the whole response object; the caller reads each part from its members.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetModelDataAndLinkedDocsOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetModelDataAndLinkedDocsOEMResponse")>  _
        Function GetModelDataAndLinkedDocsOEMAsync(ByVal request As TalvaBex.HyDrawDataService.GetModelDataAndLinkedDocsOEMRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetModelDataAndLinkedDocsOEMResponse)
        
        ''' <summary>
        ''' Message-object form. The request object's members, not positional parameters, carry the
        ''' arguments.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetLinkedSymbolData2022OEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetLinkedSymbolData2022OEMResponse")>  _
        Function GetLinkedSymbolData2022OEM(ByVal request As TalvaBex.HyDrawDataService.GetLinkedSymbolData2022OEMRequest) As TalvaBex.HyDrawDataService.GetLinkedSymbolData2022OEMResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetLinkedSymbolData2022OEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetLinkedSymbolData2022OEMResponse")>  _
        Function GetLinkedSymbolData2022OEMAsync(ByVal request As TalvaBex.HyDrawDataService.GetLinkedSymbolData2022OEMRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetLinkedSymbolData2022OEMResponse)
        
        ''' <summary>
        ''' Five positional arguments, with two database names and a culture string ahead of
        ''' ApplicationId. PartialCompType is sent as typed, since the contract does not trim or
        ''' validate it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetMenuDataWithPartialName", ReplyAction:="http://tempuri.org/IOEMDataService/GetMenuDataWithPartialNameResponse")>  _
        Function GetMenuDataWithPartialName(ByVal databaseName As String, ByVal GenericdatabaseName As String, ByVal ClientCulture As String, ByVal ApplicationId As Integer, ByVal PartialCompType As String) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetMenuDataWithPartialName", ReplyAction:="http://tempuri.org/IOEMDataService/GetMenuDataWithPartialNameResponse")>  _
        Function GetMenuDataWithPartialNameAsync(ByVal databaseName As String, ByVal GenericdatabaseName As String, ByVal ClientCulture As String, ByVal ApplicationId As Integer, ByVal PartialCompType As String) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' Takes the two database names, the same pair the image fetches send, and no other filter.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetPagedataWithComptypeOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetPagedataWithComptypeOEMResponse")>  _
        Function GetPagedataWithComptypeOEM(ByVal databaseName As String, ByVal GenericdatabaseName As String) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetPagedataWithComptypeOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetPagedataWithComptypeOEMResponse")>  _
        Function GetPagedataWithComptypeOEMAsync(ByVal databaseName As String, ByVal GenericdatabaseName As String) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' Three String arguments in a row (databaseName, CompType, TableName), all positional.
        ''' TableName is an ordinary string field in the message, with no restriction on its value
        ''' in the contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetMasterTableByComponentTypeOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetMasterTableByComponentTypeOEMResponse")>  _
        Function GetMasterTableByComponentTypeOEM(ByVal databaseName As String, ByVal CompType As String, ByVal TableName As String) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetMasterTableByComponentTypeOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetMasterTableByComponentTypeOEMResponse")>  _
        Function GetMasterTableByComponentTypeOEMAsync(ByVal databaseName As String, ByVal CompType As String, ByVal TableName As String) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' Takes no arguments and returns a String array. From here on, most lookups take an OEM
        ''' name instead of a database name. Those names presumably come from this list, though the
        ''' contract does not enforce that.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetOEMList", ReplyAction:="http://tempuri.org/IOEMDataService/GetOEMListResponse")>  _
        Function GetOEMList() As String()
        
        ''' <summary>
        ''' The task yields the same String array; an empty array and Nothing remain distinct
        ''' outcomes.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetOEMList", ReplyAction:="http://tempuri.org/IOEMDataService/GetOEMListResponse")>  _
        Function GetOEMListAsync() As System.Threading.Tasks.Task(Of String())
        
        ''' <summary>
        ''' A single cavity name in, a String array out, the same reply shape as the unfiltered
        ''' list.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetOEMListByCavityname", ReplyAction:="http://tempuri.org/IOEMDataService/GetOEMListByCavitynameResponse")>  _
        Function GetOEMListByCavityname(ByVal cavityname As String) As String()
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetOEMListByCavityname", ReplyAction:="http://tempuri.org/IOEMDataService/GetOEMListByCavitynameResponse")>  _
        Function GetOEMListByCavitynameAsync(ByVal cavityname As String) As System.Threading.Tasks.Task(Of String())
        
        ''' <summary>
        ''' OEMName comes before cavityName, and both are String. Reversing them compiles and sends
        ''' the wrong values under each element.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetValveTypeByCavityName", ReplyAction:="http://tempuri.org/IOEMDataService/GetValveTypeByCavityNameResponse")>  _
        Function GetValveTypeByCavityName(ByVal OEMName As String, ByVal cavityName As String) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetValveTypeByCavityName", ReplyAction:="http://tempuri.org/IOEMDataService/GetValveTypeByCavityNameResponse")>  _
        Function GetValveTypeByCavityNameAsync(ByVal OEMName As String, ByVal cavityName As String) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' Adds CompGroupType as a third String after the OEM and cavity names.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetModelFamilyByCavity", ReplyAction:="http://tempuri.org/IOEMDataService/GetModelFamilyByCavityResponse")>  _
        Function GetModelFamilyByCavity(ByVal OEMName As String, ByVal cavityName As String, ByVal CompGroupType As String) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetModelFamilyByCavity", ReplyAction:="http://tempuri.org/IOEMDataService/GetModelFamilyByCavityResponse")>  _
        Function GetModelFamilyByCavityAsync(ByVal OEMName As String, ByVal cavityName As String, ByVal CompGroupType As String) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' Returns an array of DTOModelCodeAndCAD objects instead of a DataTable. Callers read
        ''' typed members rather than columns by name, so a member-name change on the service side
        ''' shows up as a deserialization difference, not a missing column. The argument order is
        ''' OEMName, basemodel, then cavityname, unlike the two calls above where the cavity name
        ''' comes second.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetModelCodeByModelFamily", ReplyAction:="http://tempuri.org/IOEMDataService/GetModelCodeByModelFamilyResponse")>  _
        Function GetModelCodeByModelFamily(ByVal OEMName As String, ByVal basemodel As String, ByVal cavityname As String) As TalvaBex.HyDrawDataService.DTOModelCodeAndCAD()
        
        ''' <summary>
        ''' The task yields the typed array, which may be empty or Nothing.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetModelCodeByModelFamily", ReplyAction:="http://tempuri.org/IOEMDataService/GetModelCodeByModelFamilyResponse")>  _
        Function GetModelCodeByModelFamilyAsync(ByVal OEMName As String, ByVal basemodel As String, ByVal cavityname As String) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.DTOModelCodeAndCAD())
        
        ''' <summary>
        ''' No arguments and a single String reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetCADFilesURL", ReplyAction:="http://tempuri.org/IOEMDataService/GetCADFilesURLResponse")>  _
        Function GetCADFilesURL() As String
        
        ''' <summary>
        ''' The task yields a String that should be checked for Nothing or empty before use.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetCADFilesURL", ReplyAction:="http://tempuri.org/IOEMDataService/GetCADFilesURLResponse")>  _
        Function GetCADFilesURLAsync() As System.Threading.Tasks.Task(Of String)
        
        ''' <summary>
        ''' Message-object form; the request object carries the arguments as members.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryFromCompModelCodeOEMName", ReplyAction:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryFromCompModelCodeOEMNameResponse")>  _
        Function GetLinkedAccessoryFromCompModelCodeOEMName(ByVal request As TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeOEMNameRequest) As TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeOEMNameResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryFromCompModelCodeOEMName", ReplyAction:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryFromCompModelCodeOEMNameResponse")>  _
        Function GetLinkedAccessoryFromCompModelCodeOEMNameAsync(ByVal request As TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeOEMNameRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeOEMNameResponse)
        
        ''' <summary>
        ''' Two Strings, OEMName then modelCode, returning a table. GetLinkedAccessoryData below has
        ''' the same shape but takes a database name first.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryDataFromModelCode", ReplyAction:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryDataFromModelCodeResponse")>  _
        Function GetLinkedAccessoryDataFromModelCode(ByVal OEMName As String, ByVal modelCode As String) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryDataFromModelCode", ReplyAction:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryDataFromModelCodeResponse")>  _
        Function GetLinkedAccessoryDataFromModelCodeAsync(ByVal OEMName As String, ByVal modelCode As String) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' Five positional arguments; CompAsAcc is a Boolean sent last. ComponentType and modelCode
        ''' are adjacent Strings, so a swap compiles silently.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetAccessoriesByOEMName", ReplyAction:="http://tempuri.org/IOEMDataService/GetAccessoriesByOEMNameResponse")>  _
        Function GetAccessoriesByOEMName(ByVal OEMName As String, ByVal ComponentType As String, ByVal modelCode As String, ByVal ApplicationID As Integer, ByVal CompAsAcc As Boolean) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetAccessoriesByOEMName", ReplyAction:="http://tempuri.org/IOEMDataService/GetAccessoriesByOEMNameResponse")>  _
        Function GetAccessoriesByOEMNameAsync(ByVal OEMName As String, ByVal ComponentType As String, ByVal modelCode As String, ByVal ApplicationID As Integer, ByVal CompAsAcc As Boolean) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' Message-object form; the request object carries the OEM name alongside the other
        ''' arguments.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetCompdataAsAccessoryDataWithOEMName", ReplyAction:="http://tempuri.org/IOEMDataService/GetCompdataAsAccessoryDataWithOEMNameResponse")>  _
        Function GetCompdataAsAccessoryDataWithOEMName(ByVal request As TalvaBex.HyDrawDataService.GetCompdataAsAccessoryDataWithOEMNameRequest) As TalvaBex.HyDrawDataService.GetCompdataAsAccessoryDataWithOEMNameResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetCompdataAsAccessoryDataWithOEMName", ReplyAction:="http://tempuri.org/IOEMDataService/GetCompdataAsAccessoryDataWithOEMNameResponse")>  _
        Function GetCompdataAsAccessoryDataWithOEMNameAsync(ByVal request As TalvaBex.HyDrawDataService.GetCompdataAsAccessoryDataWithOEMNameRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetCompdataAsAccessoryDataWithOEMNameResponse)
        
        ''' <summary>
        ''' Message-object form without an OEM name, unlike the similarly named operation above. The
        ''' two use separate request types, so one request object cannot be passed to the other
        ''' operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryFromCompModelCode", ReplyAction:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryFromCompModelCodeResponse")>  _
        Function GetLinkedAccessoryFromCompModelCode(ByVal request As TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeRequest) As TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryFromCompModelCode", ReplyAction:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryFromCompModelCodeResponse")>  _
        Function GetLinkedAccessoryFromCompModelCodeAsync(ByVal request As TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeResponse)
        
        ''' <summary>
        ''' Message-object form; results are read from the response object's members.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetAccessories", ReplyAction:="http://tempuri.org/IOEMDataService/GetAccessoriesResponse")>  _
        Function GetAccessories(ByVal request As TalvaBex.HyDrawDataService.GetAccessoriesRequest) As TalvaBex.HyDrawDataService.GetAccessoriesResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetAccessories", ReplyAction:="http://tempuri.org/IOEMDataService/GetAccessoriesResponse")>  _
        Function GetAccessoriesAsync(ByVal request As TalvaBex.HyDrawDataService.GetAccessoriesRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetAccessoriesResponse)
        
        ''' <summary>
        ''' Takes databasename and modelCode, the database-name counterpart of the OEM-name
        ''' accessory lookup above.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryData", ReplyAction:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryDataResponse")>  _
        Function GetLinkedAccessoryData(ByVal databasename As String, ByVal modelCode As String) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryData", ReplyAction:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryDataResponse")>  _
        Function GetLinkedAccessoryDataAsync(ByVal databasename As String, ByVal modelCode As String) As System.Threading.Tasks.Task(Of System.Data.DataTable)
        
        ''' <summary>
        ''' Message-object form, the last operation in the contract. Its async twin below must keep
        ''' the same Action and reply action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetCompdataAsAccessory", ReplyAction:="http://tempuri.org/IOEMDataService/GetCompdataAsAccessoryResponse")>  _
        Function GetCompdataAsAccessory(ByVal request As TalvaBex.HyDrawDataService.GetCompdataAsAccessoryRequest) As TalvaBex.HyDrawDataService.GetCompdataAsAccessoryResponse
        
        ''' <summary>
        ''' Resolves to the response object. As with every task form here, exceptions surface on
        ''' await.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOEMDataService/GetCompdataAsAccessory", ReplyAction:="http://tempuri.org/IOEMDataService/GetCompdataAsAccessoryResponse")>  _
        Function GetCompdataAsAccessoryAsync(ByVal request As TalvaBex.HyDrawDataService.GetCompdataAsAccessoryRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetCompdataAsAccessoryResponse)
    End Interface
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Settings.EnumUnitType", [Namespace]:="http://schemas.datacontract.org/2004/07/HyDrawUtility")>  _
    Public Enum SettingsEnumUnitType
        
        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        kMetric = 0
        
        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        kImperial = 1
    End Enum
    
End Namespace
