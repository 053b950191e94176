Imports System.CodeDom.Compiler
Imports System.ServiceModel


Namespace HyDrawDataService
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class OEMDataServiceClient
        Inherits System.ServiceModel.ClientBase(Of TalvaBex.HyDrawDataService.IOEMDataService)
        Implements TalvaBex.HyDrawDataService.IOEMDataService
        
        ''' <summary>
        ''' Forwards each remote catalogue operation over a WCF channel that ClientBase keeps for
        ''' this client instance, and returns DataTables, strings, integers, string arrays, image
        ''' dictionaries or file-data arrays. Every operation has a blocking method and an Async
        ''' method that returns a Task. Operations with in-out values use request and response
        ''' message objects. For those, an overload with plain parameters fills a request, calls the
        ''' interface method of the same name on this instance, which sends it through the channel,
        ''' and then copies the response fields back into its ByRef arguments. The constructors only
        ''' choose how the endpoint is configured, and all calls on one instance share its channel.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Takes the endpoint's binding and address from the application configuration entry with
        ''' this name, and that entry must be for this contract. A name with no matching entry makes
        ''' the base constructor throw, so no call is ever attempted.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Takes the binding from the named configuration entry but sends calls to the given
        ''' address string instead of the configured one, so one configuration entry can serve
        ''' several servers.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string overload, but the address arrives as an EndpointAddress, which can
        ''' carry an identity and headers along with the URI.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration file at all, because the caller supplies both binding and address
        ''' in code. Limits such as message size and timeouts then come only from this binding
        ''' object.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Sends the database name unchanged and blocks the calling thread until the reply arrives
        ''' or the binding's timeout expires. A service fault or transport error surfaces here as an
        ''' exception and not as an empty table.
        ''' </summary>
        Public Function GetPageDataOEM(ByVal database As String) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetPageDataOEM
            Return MyBase.Channel.GetPageDataOEM(database)
        End Function
        
        ''' <summary>
        ''' Returns at once with a Task on the same channel. A failure is raised when the Task is
        ''' awaited or waited on, not when this method returns.
        ''' </summary>
        Public Function GetPageDataOEMAsync(ByVal database As String) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetPageDataOEMAsync
            Return MyBase.Channel.GetPageDataOEMAsync(database)
        End Function
        
        ''' <summary>
        ''' Takes no arguments, so unlike most operations here it is not scoped to a database name.
        ''' </summary>
        Public Function GetAllManufacturesOEM() As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetAllManufacturesOEM
            Return MyBase.Channel.GetAllManufacturesOEM
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the manufacturer list, with the same failure timing as the other
        ''' Task-returning methods.
        ''' </summary>
        Public Function GetAllManufacturesOEMAsync() As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetAllManufacturesOEMAsync
            Return MyBase.Channel.GetAllManufacturesOEMAsync
        End Function
        
        ''' <summary>
        ''' Passes all five arguments in order, with the two flags sent as given. No argument is
        ''' checked here, so an empty culture or a zero application id goes to the service
        ''' unchanged.
        ''' </summary>
        Public Function GetComponentTypeGroupOEM(ByVal database As String, ByVal ClientCulture As String, ByVal ApplicationId As Integer, ByVal IsAccessory As Boolean, ByVal IsSubSystem As Boolean) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetComponentTypeGroupOEM
            Return MyBase.Channel.GetComponentTypeGroupOEM(database, ClientCulture, ApplicationId, IsAccessory, IsSubSystem)
        End Function
        
        ''' <summary>
        ''' Task-returning form of the component type group query, with the same five arguments in
        ''' the same order.
        ''' </summary>
        Public Function GetComponentTypeGroupOEMAsync(ByVal database As String, ByVal ClientCulture As String, ByVal ApplicationId As Integer, ByVal IsAccessory As Boolean, ByVal IsSubSystem As Boolean) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetComponentTypeGroupOEMAsync
            Return MyBase.Channel.GetComponentTypeGroupOEMAsync(database, ClientCulture, ApplicationId, IsAccessory, IsSubSystem)
        End Function
        
        ''' <summary>
        ''' Needs only the database and culture, and returns the result table straight from the
        ''' channel with no post-processing.
        ''' </summary>
        Public Function GetComponentTypeTableOEM(ByVal database As String, ByVal ClientCulture As String) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetComponentTypeTableOEM
            Return MyBase.Channel.GetComponentTypeTableOEM(database, ClientCulture)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the component type table query.
        ''' </summary>
        Public Function GetComponentTypeTableOEMAsync(ByVal database As String, ByVal ClientCulture As String) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetComponentTypeTableOEMAsync
            Return MyBase.Channel.GetComponentTypeTableOEMAsync(database, ClientCulture)
        End Function
        
        ''' <summary>
        ''' Marked Advanced so that editors with advanced members hidden do not list it. It is also
        ''' the target of the CType(Me, IOEMDataService) call in the parameter-list overload below,
        ''' so every synchronous search passes through here and then on to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSearchDataBaseModelNew2021OEM(ByVal request As TalvaBex.HyDrawDataService.GetSearchDataBaseModelNew2021OEMRequest) As TalvaBex.HyDrawDataService.GetSearchDataBaseModelNew2021OEMResponse Implements TalvaBex.HyDrawDataService.IOEMDataService.GetSearchDataBaseModelNew2021OEM
            Return MyBase.Channel.GetSearchDataBaseModelNew2021OEM(request)
        End Function
        
        ''' <summary>
        ''' Builds a request from thirteen values, three of them ByRef: SearchBy, MaxData and
        ''' UnitConverterCollection are sent with their current values and then replaced by the
        ''' values the response carries. A caller that reuses one variable across searches therefore
        ''' sends the previous search's output as the next search's input.
        ''' </summary>
        Public Function GetSearchDataBaseModelNew2021OEM(ByVal database As String, ByVal HydrawSerialNo As String, ByVal ComponentTypeId() As Integer, ByVal manufacturer() As String, ByVal modelCode As String, ByVal SearchCriteria() As String, ByRef SearchBy As String, ByVal ApplicationID As Integer, ByVal UnitType As TalvaBex.HyDrawDataService.SettingsEnumUnitType, ByVal SearchCondition() As String, ByRef MaxData As Integer, ByVal IsMyOnlineData As Boolean, ByRef UnitConverterCollection As System.Collections.Generic.Dictionary(Of String, String)) As System.Data.DataTable
            ' A new request object is made on every call, so concurrent calls on this instance
            ' never share request state.
            Dim inValue As TalvaBex.HyDrawDataService.GetSearchDataBaseModelNew2021OEMRequest = New TalvaBex.HyDrawDataService.GetSearchDataBaseModelNew2021OEMRequest()
            ' No argument is checked or defaulted here. Nothing arrays and empty strings go into
            ' the request as they are.
            inValue.database = database
            inValue.HydrawSerialNo = HydrawSerialNo
            inValue.ComponentTypeId = ComponentTypeId
            inValue.manufacturer = manufacturer
            inValue.modelCode = modelCode
            inValue.SearchCriteria = SearchCriteria
            ' The caller's current SearchBy goes out here and is overwritten after the reply.
            inValue.SearchBy = SearchBy
            inValue.ApplicationID = ApplicationID
            inValue.UnitType = UnitType
            inValue.SearchCondition = SearchCondition
            ' MaxData goes out as input. For example, if the caller passes 50 and the response's
            ' MaxData field holds 1200, the caller's variable is 1200 once this method returns.
            inValue.MaxData = MaxData
            inValue.IsMyOnlineData = IsMyOnlineData
            ' The dictionary reference goes into the request. After the reply the caller's
            ' variable points at the response's dictionary, so other references to the original
            ' dictionary do not see the returned entries.
            inValue.UnitConverterCollection = UnitConverterCollection
            ' Casting to the interface dispatches to the Advanced overload above, not to this
            ' overload, which avoids recursion. If the call throws, the write-back lines below
            ' never run and the caller's ByRef variables keep their input values.
            Dim retVal As TalvaBex.HyDrawDataService.GetSearchDataBaseModelNew2021OEMResponse = CType(Me,TalvaBex.HyDrawDataService.IOEMDataService).GetSearchDataBaseModelNew2021OEM(inValue)
            ' All three outputs come from the same response object, so they always describe one
            ' search and are never mixed with an earlier one.
            SearchBy = retVal.SearchBy
            MaxData = retVal.MaxData
            UnitConverterCollection = retVal.UnitConverterCollection
            ' Only the table is the function's return value. The other response fields reach the
            ' caller only through the ByRef writes above.
            Return retVal.GetSearchDataBaseModelNew2021OEMResult
        End Function
        
        ''' <summary>
        ''' Has no plain-parameter counterpart. Callers build the request themselves and read
        ''' SearchBy, MaxData and UnitConverterCollection from the awaited response, because no
        ''' ByRef write-back happens on this path.
        ''' </summary>
        Public Function GetSearchDataBaseModelNew2021OEMAsync(ByVal request As TalvaBex.HyDrawDataService.GetSearchDataBaseModelNew2021OEMRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetSearchDataBaseModelNew2021OEMResponse) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetSearchDataBaseModelNew2021OEMAsync
            Return MyBase.Channel.GetSearchDataBaseModelNew2021OEMAsync(request)
        End Function
        
        ''' <summary>
        ''' Target of the interface cast in the overload below. It sends the request object straight
        ''' through the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetModelsLinkedByModelFamilyNew2020OEM(ByVal request As TalvaBex.HyDrawDataService.GetModelsLinkedByModelFamilyNew2020OEMRequest) As TalvaBex.HyDrawDataService.GetModelsLinkedByModelFamilyNew2020OEMResponse Implements TalvaBex.HyDrawDataService.IOEMDataService.GetModelsLinkedByModelFamilyNew2020OEM
            Return MyBase.Channel.GetModelsLinkedByModelFamilyNew2020OEM(request)
        End Function
        
        ''' <summary>
        ''' Like the model search, but with BaseModel in place of modelCode, a DiskID value, no
        ''' SearchBy and no unit converter. MaxData is the only value returned through a ByRef
        ''' argument.
        ''' </summary>
        Public Function GetModelsLinkedByModelFamilyNew2020OEM(ByVal database As String, ByVal HydrawSerialNo As String, ByVal ComponentTypeId() As Integer, ByVal manufacturer() As String, ByVal BaseModel As String, ByVal SearchCriteria() As String, ByVal ApplicationID As Integer, ByVal UnitType As TalvaBex.HyDrawDataService.SettingsEnumUnitType, ByVal SearchCondition() As String, ByRef MaxData As Integer, ByVal IsMyOnlineData As Boolean, ByVal DiskID As String) As System.Data.DataTable
            ' A new request is created on each call.
            Dim inValue As TalvaBex.HyDrawDataService.GetModelsLinkedByModelFamilyNew2020OEMRequest = New TalvaBex.HyDrawDataService.GetModelsLinkedByModelFamilyNew2020OEMRequest()
            inValue.database = database
            inValue.HydrawSerialNo = HydrawSerialNo
            inValue.ComponentTypeId = ComponentTypeId
            inValue.manufacturer = manufacturer
            inValue.BaseModel = BaseModel
            inValue.SearchCriteria = SearchCriteria
            inValue.ApplicationID = ApplicationID
            inValue.UnitType = UnitType
            inValue.SearchCondition = SearchCondition
            ' The caller's MaxData is sent as input and overwritten from the response after the
            ' reply, as in the search overload.
            inValue.MaxData = MaxData
            inValue.IsMyOnlineData = IsMyOnlineData
            inValue.DiskID = DiskID
            ' Goes through the interface method on this instance, so an exception skips the
            ' MaxData write-back below.
            Dim retVal As TalvaBex.HyDrawDataService.GetModelsLinkedByModelFamilyNew2020OEMResponse = CType(Me,TalvaBex.HyDrawDataService.IOEMDataService).GetModelsLinkedByModelFamilyNew2020OEM(inValue)
            ' For example, passing 100 and getting back a response whose MaxData is 37 leaves the
            ' caller's variable at 37.
            MaxData = retVal.MaxData
            Return retVal.GetModelsLinkedByModelFamilyNew2020OEMResult
        End Function
        
        ''' <summary>
        ''' Task form that takes and returns message objects. MaxData must be read from the awaited
        ''' response.
        ''' </summary>
        Public Function GetModelsLinkedByModelFamilyNew2020OEMAsync(ByVal request As TalvaBex.HyDrawDataService.GetModelsLinkedByModelFamilyNew2020OEMRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetModelsLinkedByModelFamilyNew2020OEMResponse) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetModelsLinkedByModelFamilyNew2020OEMAsync
            Return MyBase.Channel.GetModelsLinkedByModelFamilyNew2020OEMAsync(request)
        End Function
        
        ''' <summary>
        ''' The seven arguments go to the channel in the order declared, including CompTypeID as an
        ''' array. The Manfacturer parameter name is part of the contract signature and is kept as
        ''' it stands.
        ''' </summary>
        Public Function GetSymbolsLinkedToBaseModelManufacturerNCompTypeIDOEM(ByVal database As String, ByVal HydrawSerialNo As String, ByVal Manfacturer As String, ByVal LibraryID As Integer, ByVal CompTypeID() As Integer, ByVal baseModel As String, ByVal IsMyOnlineData As Boolean) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetSymbolsLinkedToBaseModelManufacturerNCompTypeIDOEM
            Return MyBase.Channel.GetSymbolsLinkedToBaseModelManufacturerNCompTypeIDOEM(database, HydrawSerialNo, Manfacturer, LibraryID, CompTypeID, baseModel, IsMyOnlineData)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the linked-symbol lookup, with the same argument order.
        ''' </summary>
        Public Function GetSymbolsLinkedToBaseModelManufacturerNCompTypeIDOEMAsync(ByVal database As String, ByVal HydrawSerialNo As String, ByVal Manfacturer As String, ByVal LibraryID As Integer, ByVal CompTypeID() As Integer, ByVal baseModel As String, ByVal IsMyOnlineData As Boolean) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetSymbolsLinkedToBaseModelManufacturerNCompTypeIDOEMAsync
            Return MyBase.Channel.GetSymbolsLinkedToBaseModelManufacturerNCompTypeIDOEMAsync(database, HydrawSerialNo, Manfacturer, LibraryID, CompTypeID, baseModel, IsMyOnlineData)
        End Function
        
        ''' <summary>
        ''' The argument order here puts ModelCode before the serial number, unlike the search
        ''' methods. Swapping the two strings would still compile, so callers must keep this order.
        ''' </summary>
        Public Function GetSymbolNamesFromModelCodeNewOEM(ByVal database As String, ByVal ModelCode As String, ByVal HydrawSerialNo As String, ByVal IsMyOnlineData As Boolean, ByVal DiskID As String) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetSymbolNamesFromModelCodeNewOEM
            Return MyBase.Channel.GetSymbolNamesFromModelCodeNewOEM(database, ModelCode, HydrawSerialNo, IsMyOnlineData, DiskID)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the symbol-name lookup, with the same ModelCode-first order.
        ''' </summary>
        Public Function GetSymbolNamesFromModelCodeNewOEMAsync(ByVal database As String, ByVal ModelCode As String, ByVal HydrawSerialNo As String, ByVal IsMyOnlineData As Boolean, ByVal DiskID As String) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetSymbolNamesFromModelCodeNewOEMAsync
            Return MyBase.Channel.GetSymbolNamesFromModelCodeNewOEMAsync(database, ModelCode, HydrawSerialNo, IsMyOnlineData, DiskID)
        End Function
        
        ''' <summary>
        ''' Only the database name is sent. For a filter on a partial component type name, see
        ''' GetMenuDataWithPartialName further down.
        ''' </summary>
        Public Function GetMenuDataOEM(ByVal database As String) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetMenuDataOEM
            Return MyBase.Channel.GetMenuDataOEM(database)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the menu data query.
        ''' </summary>
        Public Function GetMenuDataOEMAsync(ByVal database As String) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetMenuDataOEMAsync
            Return MyBase.Channel.GetMenuDataOEMAsync(database)
        End Function
        
        ''' <summary>
        ''' Maps a numeric component type id to its text for the given culture. The string comes
        ''' back exactly as the service returns it.
        ''' </summary>
        Public Function GetCompTypeFromCompTypeIDOEM(ByVal database As String, ByVal compID As Integer, ByVal oculture As String) As String Implements TalvaBex.HyDrawDataService.IOEMDataService.GetCompTypeFromCompTypeIDOEM
            Return MyBase.Channel.GetCompTypeFromCompTypeIDOEM(database, compID, oculture)
        End Function
        
        ''' <summary>
        ''' Task-returning form of the id-to-name lookup.
        ''' </summary>
        Public Function GetCompTypeFromCompTypeIDOEMAsync(ByVal database As String, ByVal compID As Integer, ByVal oculture As String) As System.Threading.Tasks.Task(Of String) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetCompTypeFromCompTypeIDOEMAsync
            Return MyBase.Channel.GetCompTypeFromCompTypeIDOEMAsync(database, compID, oculture)
        End Function
        
        ''' <summary>
        ''' Message-object form of the model data call, reached through the interface cast in the
        ''' overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetModelDataNewOEM(ByVal request As TalvaBex.HyDrawDataService.GetModelDataNewOEMRequest) As TalvaBex.HyDrawDataService.GetModelDataNewOEMResponse Implements TalvaBex.HyDrawDataService.IOEMDataService.GetModelDataNewOEM
            Return MyBase.Channel.GetModelDataNewOEM(request)
        End Function
        
        ''' <summary>
        ''' Sends the model code and unit type together with the caller's unit converter dictionary,
        ''' and replaces that dictionary with the one in the response.
        ''' </summary>
        Public Function GetModelDataNewOEM(ByVal database As String, ByVal modelCode As String, ByVal UnitType As TalvaBex.HyDrawDataService.SettingsEnumUnitType, ByRef UnitConverterCollection As System.Collections.Generic.Dictionary(Of String, String)) As System.Data.DataTable
            Dim inValue As TalvaBex.HyDrawDataService.GetModelDataNewOEMRequest = New TalvaBex.HyDrawDataService.GetModelDataNewOEMRequest()
            inValue.database = database
            inValue.modelCode = modelCode
            inValue.UnitType = UnitType
            ' The existing dictionary is sent as input. Passing Nothing sends no entries, and the
            ' write-back still assigns whatever the response holds.
            inValue.UnitConverterCollection = UnitConverterCollection
            ' If this throws, UnitConverterCollection is left as the caller passed it.
            Dim retVal As TalvaBex.HyDrawDataService.GetModelDataNewOEMResponse = CType(Me,TalvaBex.HyDrawDataService.IOEMDataService).GetModelDataNewOEM(inValue)
            ' Reassigns the caller's variable and does not merge into the old dictionary.
            UnitConverterCollection = retVal.UnitConverterCollection
            Return retVal.GetModelDataNewOEMResult
        End Function
        
        ''' <summary>
        ''' Callers of the Task form read UnitConverterCollection from the response object
        ''' themselves.
        ''' </summary>
        Public Function GetModelDataNewOEMAsync(ByVal request As TalvaBex.HyDrawDataService.GetModelDataNewOEMRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetModelDataNewOEMResponse) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetModelDataNewOEMAsync
            Return MyBase.Channel.GetModelDataNewOEMAsync(request)
        End Function
        
        ''' <summary>
        ''' Looks up model data from a symbol name and library id, the reverse direction of the
        ''' symbol-name-by-model-code lookup above.
        ''' </summary>
        Public Function GetModelDataLinkedToSymbolOEM(ByVal database As String, ByVal symbolName As String, ByVal LibraryID As Integer, ByVal Manufacture As String) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetModelDataLinkedToSymbolOEM
            Return MyBase.Channel.GetModelDataLinkedToSymbolOEM(database, symbolName, LibraryID, Manufacture)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the symbol-to-model lookup.
        ''' </summary>
        Public Function GetModelDataLinkedToSymbolOEMAsync(ByVal database As String, ByVal symbolName As String, ByVal LibraryID As Integer, ByVal Manufacture As String) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetModelDataLinkedToSymbolOEMAsync
            Return MyBase.Channel.GetModelDataLinkedToSymbolOEMAsync(database, symbolName, LibraryID, Manufacture)
        End Function
        
        ''' <summary>
        ''' Returns linked documents as a table. GetModelDataAndLinkedDocsOEM returns model data and
        ''' documents, CAD files and accessories in one round trip.
        ''' </summary>
        Public Function GetLinkDocsNewOEM(ByVal database As String, ByVal SerialNumber As String, ByVal modelCode As String, ByVal IsMyOnlineData As Boolean) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetLinkDocsNewOEM
            Return MyBase.Channel.GetLinkDocsNewOEM(database, SerialNumber, modelCode, IsMyOnlineData)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the linked-document query.
        ''' </summary>
        Public Function GetLinkDocsNewOEMAsync(ByVal database As String, ByVal SerialNumber As String, ByVal modelCode As String, ByVal IsMyOnlineData As Boolean) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetLinkDocsNewOEMAsync
            Return MyBase.Channel.GetLinkDocsNewOEMAsync(database, SerialNumber, modelCode, IsMyOnlineData)
        End Function
        
        ''' <summary>
        ''' Returns a dictionary keyed by Integer, each entry holding an ImageData array, and keyed
        ''' by the values sent in nodelist. The whole dictionary is built by the service and arrives
        ''' in one reply, so a large node list means one large message.
        ''' </summary>
        Public Function FetchGIFImagesOEM(ByVal databasename As String, ByVal Genericdatabasename As String, ByVal symbolpath As String, ByVal nodelist() As Integer, ByVal applicationId As Integer, ByVal oculture As String) As System.Collections.Generic.Dictionary(Of Integer, TalvaBex.HyDrawDataService.ImageData()) Implements TalvaBex.HyDrawDataService.IOEMDataService.FetchGIFImagesOEM
            Return MyBase.Channel.FetchGIFImagesOEM(databasename, Genericdatabasename, symbolpath, nodelist, applicationId, oculture)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the image fetch by node. The dictionary is available only after the
        ''' Task completes.
        ''' </summary>
        Public Function FetchGIFImagesOEMAsync(ByVal databasename As String, ByVal Genericdatabasename As String, ByVal symbolpath As String, ByVal nodelist() As Integer, ByVal applicationId As Integer, ByVal oculture As String) As System.Threading.Tasks.Task(Of System.Collections.Generic.Dictionary(Of Integer, TalvaBex.HyDrawDataService.ImageData())) Implements TalvaBex.HyDrawDataService.IOEMDataService.FetchGIFImagesOEMAsync
            Return MyBase.Channel.FetchGIFImagesOEMAsync(databasename, Genericdatabasename, symbolpath, nodelist, applicationId, oculture)
        End Function
        
        ''' <summary>
        ''' Returns an array of VisioFilesData for the given library, path, name and node id. The
        ''' file content travels in the reply, so the binding's message size limit applies.
        ''' </summary>
        Public Function FetchDWGFileOEM(ByVal SymbolLib As String, ByVal DrawingPath As String, ByVal DrawingName As String, ByVal nodeid As Integer) As TalvaBex.HyDrawDataService.VisioFilesData() Implements TalvaBex.HyDrawDataService.IOEMDataService.FetchDWGFileOEM
            Return MyBase.Channel.FetchDWGFileOEM(SymbolLib, DrawingPath, DrawingName, nodeid)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the drawing file fetch.
        ''' </summary>
        Public Function FetchDWGFileOEMAsync(ByVal SymbolLib As String, ByVal DrawingPath As String, ByVal DrawingName As String, ByVal nodeid As Integer) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.VisioFilesData()) Implements TalvaBex.HyDrawDataService.IOEMDataService.FetchDWGFileOEMAsync
            Return MyBase.Channel.FetchDWGFileOEMAsync(SymbolLib, DrawingPath, DrawingName, nodeid)
        End Function
        
        ''' <summary>
        ''' The inverse of GetCompTypeFromCompTypeIDOEM: the component type text, application id and
        ''' culture go out and an Integer comes back.
        ''' </summary>
        Public Function GetCompTypeIDFromCompTypeOEM(ByVal databasename As String, ByVal Comptype As String, ByVal ApplicationId As Integer, ByVal oCulture As String) As Integer Implements TalvaBex.HyDrawDataService.IOEMDataService.GetCompTypeIDFromCompTypeOEM
            Return MyBase.Channel.GetCompTypeIDFromCompTypeOEM(databasename, Comptype, ApplicationId, oCulture)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the name-to-id lookup, returning Task(Of Integer).
        ''' </summary>
        Public Function GetCompTypeIDFromCompTypeOEMAsync(ByVal databasename As String, ByVal Comptype As String, ByVal ApplicationId As Integer, ByVal oCulture As String) As System.Threading.Tasks.Task(Of Integer) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetCompTypeIDFromCompTypeOEMAsync
            Return MyBase.Channel.GetCompTypeIDFromCompTypeOEMAsync(databasename, Comptype, ApplicationId, oCulture)
        End Function
        
        ''' <summary>
        ''' Takes only the database name and returns the property table from the channel unchanged.
        ''' </summary>
        Public Function GetPropertyTypeAndInternalNameOEM(ByVal databasename As String) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetPropertyTypeAndInternalNameOEM
            Return MyBase.Channel.GetPropertyTypeAndInternalNameOEM(databasename)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the property type query.
        ''' </summary>
        Public Function GetPropertyTypeAndInternalNameOEMAsync(ByVal databasename As String) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetPropertyTypeAndInternalNameOEMAsync
            Return MyBase.Channel.GetPropertyTypeAndInternalNameOEMAsync(databasename)
        End Function
        
        ''' <summary>
        ''' Unlike FetchGIFImagesOEM, the result dictionary here is keyed by String, matching the
        ''' SymbolName array sent. The misspelled operation name is part of the contract and must
        ''' stay as it is for the call to match.
        ''' </summary>
        Public Function FetchGIFImagesForLinlkedSymbolOEM(ByVal databasename As String, ByVal genericdatabasename As String, ByVal SymbolName() As String, ByVal SymbolLib As String, ByVal applicationid As Integer, ByVal oculture As String) As System.Collections.Generic.Dictionary(Of String, TalvaBex.HyDrawDataService.ImageData()) Implements TalvaBex.HyDrawDataService.IOEMDataService.FetchGIFImagesForLinlkedSymbolOEM
            Return MyBase.Channel.FetchGIFImagesForLinlkedSymbolOEM(databasename, genericdatabasename, SymbolName, SymbolLib, applicationid, oculture)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the by-symbol-name image fetch.
        ''' </summary>
        Public Function FetchGIFImagesForLinlkedSymbolOEMAsync(ByVal databasename As String, ByVal genericdatabasename As String, ByVal SymbolName() As String, ByVal SymbolLib As String, ByVal applicationid As Integer, ByVal oculture As String) As System.Threading.Tasks.Task(Of System.Collections.Generic.Dictionary(Of String, TalvaBex.HyDrawDataService.ImageData())) Implements TalvaBex.HyDrawDataService.IOEMDataService.FetchGIFImagesForLinlkedSymbolOEMAsync
            Return MyBase.Channel.FetchGIFImagesForLinlkedSymbolOEMAsync(databasename, genericdatabasename, SymbolName, SymbolLib, applicationid, oculture)
        End Function
        
        ''' <summary>
        ''' Same dictionary shape as the by-symbol-name fetch, but selected by an array of model
        ''' codes.
        ''' </summary>
        Public Function FetchGIFImagesForLinlkedSymbolbyModelCodeOEM(ByVal databasename As String, ByVal GenericdatabaseName As String, ByVal ModelCode() As String, ByVal SymbolLib As String, ByVal applicationid As Integer, ByVal oculture As String) As System.Collections.Generic.Dictionary(Of String, TalvaBex.HyDrawDataService.ImageData()) Implements TalvaBex.HyDrawDataService.IOEMDataService.FetchGIFImagesForLinlkedSymbolbyModelCodeOEM
            Return MyBase.Channel.FetchGIFImagesForLinlkedSymbolbyModelCodeOEM(databasename, GenericdatabaseName, ModelCode, SymbolLib, applicationid, oculture)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the by-model-code image fetch.
        ''' </summary>
        Public Function FetchGIFImagesForLinlkedSymbolbyModelCodeOEMAsync(ByVal databasename As String, ByVal GenericdatabaseName As String, ByVal ModelCode() As String, ByVal SymbolLib As String, ByVal applicationid As Integer, ByVal oculture As String) As System.Threading.Tasks.Task(Of System.Collections.Generic.Dictionary(Of String, TalvaBex.HyDrawDataService.ImageData())) Implements TalvaBex.HyDrawDataService.IOEMDataService.FetchGIFImagesForLinlkedSymbolbyModelCodeOEMAsync
            Return MyBase.Channel.FetchGIFImagesForLinlkedSymbolbyModelCodeOEMAsync(databasename, GenericdatabaseName, ModelCode, SymbolLib, applicationid, oculture)
        End Function
        
        ''' <summary>
        ''' Selects images by manufacturer, component type ids and base models. Both CompTypeID and
        ''' baseModel are arrays, sent as given.
        ''' </summary>
        Public Function FetchGIFImagesForLinlkedSymbolbyModelFamilyOEM(ByVal databasename As String, ByVal GenericdatabaseName As String, ByVal Manfacturer As String, ByVal CompTypeID() As Integer, ByVal baseModel() As String, ByVal SymbolLib As String, ByVal applicationid As Integer, ByVal oculture As String) As System.Collections.Generic.Dictionary(Of String, TalvaBex.HyDrawDataService.ImageData()) Implements TalvaBex.HyDrawDataService.IOEMDataService.FetchGIFImagesForLinlkedSymbolbyModelFamilyOEM
            Return MyBase.Channel.FetchGIFImagesForLinlkedSymbolbyModelFamilyOEM(databasename, GenericdatabaseName, Manfacturer, CompTypeID, baseModel, SymbolLib, applicationid, oculture)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the by-model-family image fetch.
        ''' </summary>
        Public Function FetchGIFImagesForLinlkedSymbolbyModelFamilyOEMAsync(ByVal databasename As String, ByVal GenericdatabaseName As String, ByVal Manfacturer As String, ByVal CompTypeID() As Integer, ByVal baseModel() As String, ByVal SymbolLib As String, ByVal applicationid As Integer, ByVal oculture As String) As System.Threading.Tasks.Task(Of System.Collections.Generic.Dictionary(Of String, TalvaBex.HyDrawDataService.ImageData())) Implements TalvaBex.HyDrawDataService.IOEMDataService.FetchGIFImagesForLinlkedSymbolbyModelFamilyOEMAsync
            Return MyBase.Channel.FetchGIFImagesForLinlkedSymbolbyModelFamilyOEMAsync(databasename, GenericdatabaseName, Manfacturer, CompTypeID, baseModel, SymbolLib, applicationid, oculture)
        End Function
        
        ''' <summary>
        ''' Message-object form, reached through the interface cast in the overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetModelDataAndLinkedDocsOEM(ByVal request As TalvaBex.HyDrawDataService.GetModelDataAndLinkedDocsOEMRequest) As TalvaBex.HyDrawDataService.GetModelDataAndLinkedDocsOEMResponse Implements TalvaBex.HyDrawDataService.IOEMDataService.GetModelDataAndLinkedDocsOEM
            Return MyBase.Channel.GetModelDataAndLinkedDocsOEM(request)
        End Function
        
        ''' <summary>
        ''' Returns the model data table and fills four ByRef outputs from one response: linked
        ''' documents, linked CAD geometry, accessories and the unit conversion dictionary. One call
        ''' replaces separate document, accessory and model data requests.
        ''' </summary>
        Public Function GetModelDataAndLinkedDocsOEM(ByVal database As String, ByVal OEMName As String, ByVal ClientCulture As String, ByVal modelCode As String, ByVal UnitType As TalvaBex.HyDrawDataService.SettingsEnumUnitType, ByRef linkeddoc() As TalvaBex.HyDrawDataService.LinkedDocument, ByRef linkedcadfile() As TalvaBex.HyDrawDataService.LinkedGeometry, ByRef LinkedAccssories() As TalvaBex.HyDrawDataService.DTOAccessories, ByRef UnitConverting As System.Collections.Generic.Dictionary(Of String, String)) As System.Data.DataTable
            ' A new request is created on each call.
            Dim inValue As TalvaBex.HyDrawDataService.GetModelDataAndLinkedDocsOEMRequest = New TalvaBex.HyDrawDataService.GetModelDataAndLinkedDocsOEMRequest()
            inValue.database = database
            inValue.OEMName = OEMName
            inValue.ClientCulture = ClientCulture
            inValue.modelCode = modelCode
            inValue.UnitType = UnitType
            ' The three arrays the caller passes go out in the request as they are, including
            ' Nothing, and are replaced after the reply.
            inValue.linkeddoc = linkeddoc
            inValue.linkedcadfile = linkedcadfile
            inValue.LinkedAccssories = LinkedAccssories
            inValue.UnitConverting = UnitConverting
            ' An exception here leaves all four ByRef arguments untouched, because every
            ' write-back below comes after the call.
            Dim retVal As TalvaBex.HyDrawDataService.GetModelDataAndLinkedDocsOEMResponse = CType(Me,TalvaBex.HyDrawDataService.IOEMDataService).GetModelDataAndLinkedDocsOEM(inValue)
            ' The four write-backs all read the same response, so documents, geometry, accessories
            ' and units always belong to one reply.
            linkeddoc = retVal.linkeddoc
            linkedcadfile = retVal.linkedcadfile
            LinkedAccssories = retVal.LinkedAccssories
            UnitConverting = retVal.UnitConverting
            Return retVal.GetModelDataAndLinkedDocsOEMResult
        End Function
        
        ''' <summary>
        ''' The Task form returns the response object, so the four in-out values must be read from
        ''' its fields after awaiting.
        ''' </summary>
        Public Function GetModelDataAndLinkedDocsOEMAsync(ByVal request As TalvaBex.HyDrawDataService.GetModelDataAndLinkedDocsOEMRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetModelDataAndLinkedDocsOEMResponse) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetModelDataAndLinkedDocsOEMAsync
            Return MyBase.Channel.GetModelDataAndLinkedDocsOEMAsync(request)
        End Function
        
        ''' <summary>
        ''' Message-object form, reached through the interface cast in the overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetLinkedSymbolData2022OEM(ByVal request As TalvaBex.HyDrawDataService.GetLinkedSymbolData2022OEMRequest) As TalvaBex.HyDrawDataService.GetLinkedSymbolData2022OEMResponse Implements TalvaBex.HyDrawDataService.IOEMDataService.GetLinkedSymbolData2022OEM
            Return MyBase.Channel.GetLinkedSymbolData2022OEM(request)
        End Function
        
        ''' <summary>
        ''' Sends the symbol library, manufacturer array, model and base model, symbol name and the
        ''' paired SearchCriteria and SearchCondition arrays. UnitConverting is the only value
        ''' returned through a ByRef argument.
        ''' </summary>
        Public Function GetLinkedSymbolData2022OEM(ByVal database As String, ByVal symbollib As String, ByVal manufacturer() As String, ByVal modelCode As String, ByVal BaseModel As String, ByVal symbolName As String, ByVal SearchCriteria() As String, ByVal SearchCondition() As String, ByRef UnitConverting As System.Collections.Generic.Dictionary(Of String, String)) As System.Data.DataTable
            Dim inValue As TalvaBex.HyDrawDataService.GetLinkedSymbolData2022OEMRequest = New TalvaBex.HyDrawDataService.GetLinkedSymbolData2022OEMRequest()
            inValue.database = database
            inValue.symbollib = symbollib
            inValue.manufacturer = manufacturer
            inValue.modelCode = modelCode
            inValue.BaseModel = BaseModel
            inValue.symbolName = symbolName
            inValue.SearchCriteria = SearchCriteria
            inValue.SearchCondition = SearchCondition
            ' The caller's dictionary is sent, and after the reply the variable is replaced by the
            ' response's dictionary.
            inValue.UnitConverting = UnitConverting
            Dim retVal As TalvaBex.HyDrawDataService.GetLinkedSymbolData2022OEMResponse = CType(Me,TalvaBex.HyDrawDataService.IOEMDataService).GetLinkedSymbolData2022OEM(inValue)
            ' Runs only if the call above returned, so a failed call leaves UnitConverting as it
            ' was.
            UnitConverting = retVal.UnitConverting
            Return retVal.GetLinkedSymbolData2022OEMResult
        End Function
        
        ''' <summary>
        ''' Callers of the Task form read UnitConverting from the awaited response.
        ''' </summary>
        Public Function GetLinkedSymbolData2022OEMAsync(ByVal request As TalvaBex.HyDrawDataService.GetLinkedSymbolData2022OEMRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetLinkedSymbolData2022OEMResponse) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetLinkedSymbolData2022OEMAsync
            Return MyBase.Channel.GetLinkedSymbolData2022OEMAsync(request)
        End Function
        
        ''' <summary>
        ''' Takes both a database and a generic database name, along with the partial component type
        ''' text used to narrow the menu rows.
        ''' </summary>
        Public Function GetMenuDataWithPartialName(ByVal databaseName As String, ByVal GenericdatabaseName As String, ByVal ClientCulture As String, ByVal ApplicationId As Integer, ByVal PartialCompType As String) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetMenuDataWithPartialName
            Return MyBase.Channel.GetMenuDataWithPartialName(databaseName, GenericdatabaseName, ClientCulture, ApplicationId, PartialCompType)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the partial-name menu query.
        ''' </summary>
        Public Function GetMenuDataWithPartialNameAsync(ByVal databaseName As String, ByVal GenericdatabaseName As String, ByVal ClientCulture As String, ByVal ApplicationId As Integer, ByVal PartialCompType As String) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetMenuDataWithPartialNameAsync
            Return MyBase.Channel.GetMenuDataWithPartialNameAsync(databaseName, GenericdatabaseName, ClientCulture, ApplicationId, PartialCompType)
        End Function
        
        ''' <summary>
        ''' Sends both database names and returns the page table from the channel unchanged.
        ''' </summary>
        Public Function GetPagedataWithComptypeOEM(ByVal databaseName As String, ByVal GenericdatabaseName As String) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetPagedataWithComptypeOEM
            Return MyBase.Channel.GetPagedataWithComptypeOEM(databaseName, GenericdatabaseName)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the page data query.
        ''' </summary>
        Public Function GetPagedataWithComptypeOEMAsync(ByVal databaseName As String, ByVal GenericdatabaseName As String) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetPagedataWithComptypeOEMAsync
            Return MyBase.Channel.GetPagedataWithComptypeOEMAsync(databaseName, GenericdatabaseName)
        End Function
        
        ''' <summary>
        ''' The table name is sent as an ordinary string argument, and nothing here checks it
        ''' against any list.
        ''' </summary>
        Public Function GetMasterTableByComponentTypeOEM(ByVal databaseName As String, ByVal CompType As String, ByVal TableName As String) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetMasterTableByComponentTypeOEM
            Return MyBase.Channel.GetMasterTableByComponentTypeOEM(databaseName, CompType, TableName)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the master table query.
        ''' </summary>
        Public Function GetMasterTableByComponentTypeOEMAsync(ByVal databaseName As String, ByVal CompType As String, ByVal TableName As String) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetMasterTableByComponentTypeOEMAsync
            Return MyBase.Channel.GetMasterTableByComponentTypeOEMAsync(databaseName, CompType, TableName)
        End Function
        
        ''' <summary>
        ''' Takes no arguments and returns a String array.
        ''' </summary>
        Public Function GetOEMList() As String() Implements TalvaBex.HyDrawDataService.IOEMDataService.GetOEMList
            Return MyBase.Channel.GetOEMList
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the OEM list, as Task(Of String()).
        ''' </summary>
        Public Function GetOEMListAsync() As System.Threading.Tasks.Task(Of String()) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetOEMListAsync
            Return MyBase.Channel.GetOEMListAsync
        End Function
        
        ''' <summary>
        ''' Same result shape as GetOEMList, narrowed by a cavity name.
        ''' </summary>
        Public Function GetOEMListByCavityname(ByVal cavityname As String) As String() Implements TalvaBex.HyDrawDataService.IOEMDataService.GetOEMListByCavityname
            Return MyBase.Channel.GetOEMListByCavityname(cavityname)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the by-cavity OEM list.
        ''' </summary>
        Public Function GetOEMListByCavitynameAsync(ByVal cavityname As String) As System.Threading.Tasks.Task(Of String()) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetOEMListByCavitynameAsync
            Return MyBase.Channel.GetOEMListByCavitynameAsync(cavityname)
        End Function
        
        ''' <summary>
        ''' An OEM name and cavity name go out and a table comes back. GetModelFamilyByCavity takes
        ''' the same two values plus a group type.
        ''' </summary>
        Public Function GetValveTypeByCavityName(ByVal OEMName As String, ByVal cavityName As String) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetValveTypeByCavityName
            Return MyBase.Channel.GetValveTypeByCavityName(OEMName, cavityName)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the valve type query.
        ''' </summary>
        Public Function GetValveTypeByCavityNameAsync(ByVal OEMName As String, ByVal cavityName As String) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetValveTypeByCavityNameAsync
            Return MyBase.Channel.GetValveTypeByCavityNameAsync(OEMName, cavityName)
        End Function
        
        ''' <summary>
        ''' CompGroupType is the third argument after OEM name and cavity name.
        ''' </summary>
        Public Function GetModelFamilyByCavity(ByVal OEMName As String, ByVal cavityName As String, ByVal CompGroupType As String) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetModelFamilyByCavity
            Return MyBase.Channel.GetModelFamilyByCavity(OEMName, cavityName, CompGroupType)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the model family query.
        ''' </summary>
        Public Function GetModelFamilyByCavityAsync(ByVal OEMName As String, ByVal cavityName As String, ByVal CompGroupType As String) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetModelFamilyByCavityAsync
            Return MyBase.Channel.GetModelFamilyByCavityAsync(OEMName, cavityName, CompGroupType)
        End Function
        
        ''' <summary>
        ''' Returns a DTOModelCodeAndCAD array and not a DataTable. The argument order is OEM name,
        ''' base model, then cavity name, which differs from the by-cavity methods above.
        ''' </summary>
        Public Function GetModelCodeByModelFamily(ByVal OEMName As String, ByVal basemodel As String, ByVal cavityname As String) As TalvaBex.HyDrawDataService.DTOModelCodeAndCAD() Implements TalvaBex.HyDrawDataService.IOEMDataService.GetModelCodeByModelFamily
            Return MyBase.Channel.GetModelCodeByModelFamily(OEMName, basemodel, cavityname)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the model code query.
        ''' </summary>
        Public Function GetModelCodeByModelFamilyAsync(ByVal OEMName As String, ByVal basemodel As String, ByVal cavityname As String) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.DTOModelCodeAndCAD()) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetModelCodeByModelFamilyAsync
            Return MyBase.Channel.GetModelCodeByModelFamilyAsync(OEMName, basemodel, cavityname)
        End Function
        
        ''' <summary>
        ''' Takes no arguments and returns a single string from the service.
        ''' </summary>
        Public Function GetCADFilesURL() As String Implements TalvaBex.HyDrawDataService.IOEMDataService.GetCADFilesURL
            Return MyBase.Channel.GetCADFilesURL
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the CAD files address query.
        ''' </summary>
        Public Function GetCADFilesURLAsync() As System.Threading.Tasks.Task(Of String) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetCADFilesURLAsync
            Return MyBase.Channel.GetCADFilesURLAsync
        End Function
        
        ''' <summary>
        ''' Message-object form, reached through the interface cast in the overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetLinkedAccessoryFromCompModelCodeOEMName(ByVal request As TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeOEMNameRequest) As TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeOEMNameResponse Implements TalvaBex.HyDrawDataService.IOEMDataService.GetLinkedAccessoryFromCompModelCodeOEMName
            Return MyBase.Channel.GetLinkedAccessoryFromCompModelCodeOEMName(request)
        End Function
        
        ''' <summary>
        ''' Needs no database name, only the OEM name and model code. LinkedAcc is sent with its
        ''' current contents and replaced by the response's accessory array.
        ''' </summary>
        Public Function GetLinkedAccessoryFromCompModelCodeOEMName(ByVal OEMName As String, ByVal modelCode As String, ByRef LinkedAcc() As TalvaBex.HyDrawDataService.DTOAccessories) As System.Data.DataTable
            Dim inValue As TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeOEMNameRequest = New TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeOEMNameRequest()
            inValue.OEMName = OEMName
            inValue.modelCode = modelCode
            ' The caller's current array goes out in the request, Nothing included.
            inValue.LinkedAcc = LinkedAcc
            ' On an exception the write-back below is skipped and LinkedAcc keeps its input value.
            Dim retVal As TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeOEMNameResponse = CType(Me,TalvaBex.HyDrawDataService.IOEMDataService).GetLinkedAccessoryFromCompModelCodeOEMName(inValue)
            ' Reassigns the caller's array variable, so other references to the old array do not
            ' see the new contents.
            LinkedAcc = retVal.LinkedAcc
            Return retVal.GetLinkedAccessoryFromCompModelCodeOEMNameResult
        End Function
        
        ''' <summary>
        ''' Callers of the Task form read LinkedAcc from the awaited response.
        ''' </summary>
        Public Function GetLinkedAccessoryFromCompModelCodeOEMNameAsync(ByVal request As TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeOEMNameRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeOEMNameResponse) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetLinkedAccessoryFromCompModelCodeOEMNameAsync
            Return MyBase.Channel.GetLinkedAccessoryFromCompModelCodeOEMNameAsync(request)
        End Function
        
        ''' <summary>
        ''' Returns accessory data as a table only. The variant above returns a table and also a
        ''' DTOAccessories array.
        ''' </summary>
        Public Function GetLinkedAccessoryDataFromModelCode(ByVal OEMName As String, ByVal modelCode As String) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetLinkedAccessoryDataFromModelCode
            Return MyBase.Channel.GetLinkedAccessoryDataFromModelCode(OEMName, modelCode)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the accessory table query.
        ''' </summary>
        Public Function GetLinkedAccessoryDataFromModelCodeAsync(ByVal OEMName As String, ByVal modelCode As String) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetLinkedAccessoryDataFromModelCodeAsync
            Return MyBase.Channel.GetLinkedAccessoryDataFromModelCodeAsync(OEMName, modelCode)
        End Function
        
        ''' <summary>
        ''' Takes OEM name, component type, model code, application id and the CompAsAcc flag, in
        ''' that order, and returns the table from the channel unchanged.
        ''' </summary>
        Public Function GetAccessoriesByOEMName(ByVal OEMName As String, ByVal ComponentType As String, ByVal modelCode As String, ByVal ApplicationID As Integer, ByVal CompAsAcc As Boolean) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetAccessoriesByOEMName
            Return MyBase.Channel.GetAccessoriesByOEMName(OEMName, ComponentType, modelCode, ApplicationID, CompAsAcc)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the accessories-by-OEM query.
        ''' </summary>
        Public Function GetAccessoriesByOEMNameAsync(ByVal OEMName As String, ByVal ComponentType As String, ByVal modelCode As String, ByVal ApplicationID As Integer, ByVal CompAsAcc As Boolean) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetAccessoriesByOEMNameAsync
            Return MyBase.Channel.GetAccessoriesByOEMNameAsync(OEMName, ComponentType, modelCode, ApplicationID, CompAsAcc)
        End Function
        
        ''' <summary>
        ''' Message-object form, reached through the interface cast in the overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCompdataAsAccessoryDataWithOEMName(ByVal request As TalvaBex.HyDrawDataService.GetCompdataAsAccessoryDataWithOEMNameRequest) As TalvaBex.HyDrawDataService.GetCompdataAsAccessoryDataWithOEMNameResponse Implements TalvaBex.HyDrawDataService.IOEMDataService.GetCompdataAsAccessoryDataWithOEMName
            Return MyBase.Channel.GetCompdataAsAccessoryDataWithOEMName(request)
        End Function
        
        ''' <summary>
        ''' Sends several model codes at once with an OEM name. linkddata is sent with its current
        ''' value and replaced from the response.
        ''' </summary>
        Public Function GetCompdataAsAccessoryDataWithOEMName(ByVal OEMName As String, ByVal modelCodes() As String, ByRef linkddata() As TalvaBex.HyDrawDataService.DTOAccessories) As System.Data.DataTable
            Dim inValue As TalvaBex.HyDrawDataService.GetCompdataAsAccessoryDataWithOEMNameRequest = New TalvaBex.HyDrawDataService.GetCompdataAsAccessoryDataWithOEMNameRequest()
            inValue.OEMName = OEMName
            inValue.modelCodes = modelCodes
            ' The caller's linkddata array is part of the request, whatever its contents.
            inValue.linkddata = linkddata
            Dim retVal As TalvaBex.HyDrawDataService.GetCompdataAsAccessoryDataWithOEMNameResponse = CType(Me,TalvaBex.HyDrawDataService.IOEMDataService).GetCompdataAsAccessoryDataWithOEMName(inValue)
            ' Runs only after a successful reply, and the variable takes whatever array the
            ' response holds.
            linkddata = retVal.linkddata
            Return retVal.GetCompdataAsAccessoryDataWithOEMNameResult
        End Function
        
        ''' <summary>
        ''' Callers of the Task form read linkddata from the awaited response.
        ''' </summary>
        Public Function GetCompdataAsAccessoryDataWithOEMNameAsync(ByVal request As TalvaBex.HyDrawDataService.GetCompdataAsAccessoryDataWithOEMNameRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetCompdataAsAccessoryDataWithOEMNameResponse) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetCompdataAsAccessoryDataWithOEMNameAsync
            Return MyBase.Channel.GetCompdataAsAccessoryDataWithOEMNameAsync(request)
        End Function
        
        ''' <summary>
        ''' Message-object form, reached through the interface cast in the overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetLinkedAccessoryFromCompModelCode(ByVal request As TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeRequest) As TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeResponse Implements TalvaBex.HyDrawDataService.IOEMDataService.GetLinkedAccessoryFromCompModelCode
            Return MyBase.Channel.GetLinkedAccessoryFromCompModelCode(request)
        End Function
        
        ''' <summary>
        ''' Like GetLinkedAccessoryFromCompModelCodeOEMName, but also takes a database name and
        ''' culture, and returns the unit conversion dictionary alongside the accessory array.
        ''' </summary>
        Public Function GetLinkedAccessoryFromCompModelCode(ByVal databasename As String, ByVal ClientCulture As String, ByVal OEMName As String, ByVal modelCode As String, ByRef LinkedAcc() As TalvaBex.HyDrawDataService.DTOAccessories, ByRef UnitConverting As System.Collections.Generic.Dictionary(Of String, String)) As System.Data.DataTable
            Dim inValue As TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeRequest = New TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeRequest()
            inValue.databasename = databasename
            inValue.ClientCulture = ClientCulture
            inValue.OEMName = OEMName
            inValue.modelCode = modelCode
            ' Both in-out values go out as given and are replaced after the reply.
            inValue.LinkedAcc = LinkedAcc
            inValue.UnitConverting = UnitConverting
            ' An exception from this call leaves LinkedAcc and UnitConverting unchanged.
            Dim retVal As TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeResponse = CType(Me,TalvaBex.HyDrawDataService.IOEMDataService).GetLinkedAccessoryFromCompModelCode(inValue)
            ' Both outputs come from one response, so the accessories and unit conversions always
            ' match each other.
            LinkedAcc = retVal.LinkedAcc
            UnitConverting = retVal.UnitConverting
            Return retVal.GetLinkedAccessoryFromCompModelCodeResult
        End Function
        
        ''' <summary>
        ''' Callers of the Task form read LinkedAcc and UnitConverting from the awaited response.
        ''' </summary>
        Public Function GetLinkedAccessoryFromCompModelCodeAsync(ByVal request As TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetLinkedAccessoryFromCompModelCodeResponse) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetLinkedAccessoryFromCompModelCodeAsync
            Return MyBase.Channel.GetLinkedAccessoryFromCompModelCodeAsync(request)
        End Function
        
        ''' <summary>
        ''' Message-object form, reached through the interface cast in the overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetAccessories(ByVal request As TalvaBex.HyDrawDataService.GetAccessoriesRequest) As TalvaBex.HyDrawDataService.GetAccessoriesResponse Implements TalvaBex.HyDrawDataService.IOEMDataService.GetAccessories
            Return MyBase.Channel.GetAccessories(request)
        End Function
        
        ''' <summary>
        ''' Ten arguments, and UnitConverting is the only ByRef. AsComponent and ByModelCode are
        ''' sent as given, and the paired SearchCriteria and SearchCondition arrays go out in the
        ''' order the caller built them.
        ''' </summary>
        Public Function GetAccessories(ByVal databaseName As String, ByVal ClientCulture As String, ByVal ComponentType As String, ByVal modelCode As String, ByVal SearchCriteria() As String, ByVal ApplicationID As Integer, ByVal SearchCondition() As String, ByVal AsComponent As Boolean, ByVal ByModelCode As Boolean, ByRef UnitConverting As System.Collections.Generic.Dictionary(Of String, String)) As System.Data.DataTable
            Dim inValue As TalvaBex.HyDrawDataService.GetAccessoriesRequest = New TalvaBex.HyDrawDataService.GetAccessoriesRequest()
            inValue.databaseName = databaseName
            inValue.ClientCulture = ClientCulture
            inValue.ComponentType = ComponentType
            inValue.modelCode = modelCode
            inValue.SearchCriteria = SearchCriteria
            inValue.ApplicationID = ApplicationID
            inValue.SearchCondition = SearchCondition
            inValue.AsComponent = AsComponent
            inValue.ByModelCode = ByModelCode
            ' The caller's dictionary is sent as input. If the caller passes a dictionary with two
            ' entries and the response's dictionary holds five, the caller's variable then refers
            ' to the five-entry dictionary.
            inValue.UnitConverting = UnitConverting
            Dim retVal As TalvaBex.HyDrawDataService.GetAccessoriesResponse = CType(Me,TalvaBex.HyDrawDataService.IOEMDataService).GetAccessories(inValue)
            ' Skipped when the call throws, so UnitConverting keeps its input value.
            UnitConverting = retVal.UnitConverting
            Return retVal.GetAccessoriesResult
        End Function
        
        ''' <summary>
        ''' Callers of the Task form read UnitConverting from the awaited response.
        ''' </summary>
        Public Function GetAccessoriesAsync(ByVal request As TalvaBex.HyDrawDataService.GetAccessoriesRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetAccessoriesResponse) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetAccessoriesAsync
            Return MyBase.Channel.GetAccessoriesAsync(request)
        End Function
        
        ''' <summary>
        ''' Selects by database name and model code, where GetLinkedAccessoryDataFromModelCode
        ''' selects by OEM name, and returns the table unchanged.
        ''' </summary>
        Public Function GetLinkedAccessoryData(ByVal databasename As String, ByVal modelCode As String) As System.Data.DataTable Implements TalvaBex.HyDrawDataService.IOEMDataService.GetLinkedAccessoryData
            Return MyBase.Channel.GetLinkedAccessoryData(databasename, modelCode)
        End Function
        
        ''' <summary>
        ''' Asynchronous form of the database-scoped accessory query.
        ''' </summary>
        Public Function GetLinkedAccessoryDataAsync(ByVal databasename As String, ByVal modelCode As String) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetLinkedAccessoryDataAsync
            Return MyBase.Channel.GetLinkedAccessoryDataAsync(databasename, modelCode)
        End Function
        
        ''' <summary>
        ''' Message-object form, reached through the interface cast in the overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCompdataAsAccessory(ByVal request As TalvaBex.HyDrawDataService.GetCompdataAsAccessoryRequest) As TalvaBex.HyDrawDataService.GetCompdataAsAccessoryResponse Implements TalvaBex.HyDrawDataService.IOEMDataService.GetCompdataAsAccessory
            Return MyBase.Channel.GetCompdataAsAccessory(request)
        End Function
        
        ''' <summary>
        ''' Database-scoped form of GetCompdataAsAccessoryDataWithOEMName, which also returns a unit
        ''' conversion dictionary. Both linkddata and UnitConverting are in-out.
        ''' </summary>
        Public Function GetCompdataAsAccessory(ByVal databasename As String, ByVal OEMName As String, ByVal modelCodes() As String, ByRef linkddata() As TalvaBex.HyDrawDataService.DTOAccessories, ByRef UnitConverting As System.Collections.Generic.Dictionary(Of String, String)) As System.Data.DataTable
            Dim inValue As TalvaBex.HyDrawDataService.GetCompdataAsAccessoryRequest = New TalvaBex.HyDrawDataService.GetCompdataAsAccessoryRequest()
            inValue.databasename = databasename
            inValue.OEMName = OEMName
            inValue.modelCodes = modelCodes
            ' The caller's array and dictionary both go out in the request as they are.
            inValue.linkddata = linkddata
            inValue.UnitConverting = UnitConverting
            ' An exception here leaves both ByRef arguments unchanged, because the write-backs
            ' come after the call.
            Dim retVal As TalvaBex.HyDrawDataService.GetCompdataAsAccessoryResponse = CType(Me,TalvaBex.HyDrawDataService.IOEMDataService).GetCompdataAsAccessory(inValue)
            ' Both outputs come from the same response, so the accessory data and units stay
            ' consistent.
            linkddata = retVal.linkddata
            UnitConverting = retVal.UnitConverting
            Return retVal.GetCompdataAsAccessoryResult
        End Function
        
        ''' <summary>
        ''' Callers of the Task form read linkddata and UnitConverting from the awaited response.
        ''' </summary>
        Public Function GetCompdataAsAccessoryAsync(ByVal request As TalvaBex.HyDrawDataService.GetCompdataAsAccessoryRequest) As System.Threading.Tasks.Task(Of TalvaBex.HyDrawDataService.GetCompdataAsAccessoryResponse) Implements TalvaBex.HyDrawDataService.IOEMDataService.GetCompdataAsAccessoryAsync
            Return MyBase.Channel.GetCompdataAsAccessoryAsync(request)
        End Function
    End Class
End Namespace
