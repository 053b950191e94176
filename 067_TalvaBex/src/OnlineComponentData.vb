' Wraps the two online data services behind two IDisposable classes. HyDrawComponentDataService
' creates its service client only when oClient is first read, so an instance that is never used
' opens nothing. OEMComponentDataService creates its client as soon as it is constructed. Both
' forward calls to their client, copy ByRef outputs out of response objects, and map HyDrawSystem
' unit types to the service enum. The OEM class also turns table rows and accessory DTOs into
' HyDrawSystem ModelData, Accessories and LinkedData. Dispose aborts a client only if one was
' created.
Imports TalvaBex.HyDrawDataService
''' <summary>
''' The HyDraw online component data (the HyDraw data service at the first endpoint of
''' TalvaBex.dll.config, through HyDrawDataServiceClientConfigurator).
''' </summary>
Public Class HyDrawComponentDataService
    Implements IDisposable
    ''' <summary>
    ''' Stays Nothing until oClient is first read. Dispose checks this field, not the property, so
    ''' disposing never creates a client.
    ''' </summary>
    Private oConfiguredClient As HyDrawDataServiceClient

    ''' <summary>The service client, configured at the first call: a local search makes this object too and calls nothing on it.</summary>
    Private ReadOnly Property oClient As HyDrawDataServiceClient
        Get
            ' Creation happens on the first read only. Later reads return the same client.
            If oConfiguredClient Is Nothing Then oConfiguredClient = HyDrawDataServiceClientConfigurator.GetConfiguredClient()
            Return oConfiguredClient
        End Get
    End Property

    Public Function ValidateVESTOnlineDataUser(ByVal SerialNumber As String, ByRef IsError As Boolean, ByRef SubscriptionStartDate As DateTime, ByRef SubscriptionExpiryDate As DateTime, ByRef SubscriptionExpired As Boolean) As Boolean
        ' The response object carries all four ByRef outputs and the result. They are copied out
        ' one by one after a single service call.
        Dim oReply As ValidateUserBySerialNumberResponse = oClient.Service.ValidateUserBySerialNumber(New ValidateUserBySerialNumberRequest With {.SerialNumber = SerialNumber})
        IsError = oReply.IsError
        SubscriptionStartDate = oReply.SubscriptionStartDate
        SubscriptionExpiryDate = oReply.SubscriptionExpiryDate
        SubscriptionExpired = oReply.SubscriptionExpired
        Return oReply.ValidateUserBySerialNumberResult
    End Function

    Public Function ISUserDataAvailable(ByVal SerialNumber As String) As Boolean
        Return oClient.Service.IsUserOnlineDataAvailable(SerialNumber)
    End Function

    ''' <summary>The users of the licence's online data; UsageLimited is set when the list is not empty.</summary>
    Public Function UserLicenseUsed(ByVal SerialNumber As String, ByRef UsageLimited As Boolean) As String()
        Dim Users() As String = oClient.Service.UserLicenseUsed(SerialNumber)
        ' Nothing and an empty array both give False, while {"a"} gives True. The array itself is
        ' returned unchanged, so it may be Nothing.
        UsageLimited = Users IsNot Nothing AndAlso Users.Length > 0
        Return Users
    End Function

    Public Function GetMasterTableByComponentType(ByVal CompType As String, ByVal TableName As String) As DataTable
        Return oClient.Service.GetMasterTableByComponentType(CompType, TableName)
    End Function

    Public Function GetLinkedSymbolData(ByVal HydrawSerialNo As String, ByVal Manufacturer() As String, ByVal ModelCode As String, ByVal BaseModel As String, ByVal SymbolName As String, ByVal ModelUnitType As Integer, ByVal SearchCriteria() As String, ByVal SearchCondition() As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal UnitConverting As Dictionary(Of String, String), ByVal IsMyOnlineData As Boolean, ByVal DiskID As String) As DataTable
        ' The unit type is mapped to the service enum before sending, and only the result property
        ' of the response is returned.
        Return oClient.Service.GetLinkedSymbolData2022(New GetLinkedSymbolData2022Request With {.HydrawSerialNo = HydrawSerialNo, .manufacturer = Manufacturer, .modelCode = ModelCode, .BaseModel = BaseModel, .symbolName = SymbolName, .ModelUnitType = ModelUnitType,
            .SearchCriteria = SearchCriteria, .SearchCondition = SearchCondition, .UnitType = ServiceUnitType(UnitType), .UnitConverting = UnitConverting, .IsMyOnlineData = IsMyOnlineData, .DiskID = DiskID}).GetLinkedSymbolData2022Result
    End Function

    ''' <summary>
    ''' This is Friend Shared so the OEM class can map the HyDrawSystem unit type too. Imperial
    ''' becomes kImperial, and every other value becomes kMetric.
    ''' </summary>
    Friend Shared Function ServiceUnitType(ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As SettingsEnumUnitType
        Return If(UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial, SettingsEnumUnitType.kImperial, SettingsEnumUnitType.kMetric)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A client that was never created is left alone, so disposing an unused instance contacts
        ' nothing.
        If oConfiguredClient IsNot Nothing Then oConfiguredClient.Abort()
    End Sub
End Class

''' <summary>
''' The OEM (manufacturer-certified) component data (the OEM data service of TalvaBex.dll.config,
''' through OEMDataServiceClientConfigurator), as tables and as the accessories and model data of
''' HyDrawSystem.
''' </summary>
Public Class OEMComponentDataService
    Implements IDisposable
    ''' <summary>
    ''' Created as soon as the object is constructed, unlike the HyDraw client. A failure in the
    ''' configurator therefore surfaces from New.
    ''' </summary>
    Private ReadOnly oClient As OEMDataServiceClient = OEMDataServiceClientConfigurator.GetConfiguredClient()
    ''' <summary>
    ''' Captured once when the object is built. It is sent with the calls that take a culture.
    ''' </summary>
    Private ReadOnly Culture As String = Globalization.CultureInfo.CurrentUICulture.Name

    ''' <summary>The manufacturers served (Manufacturer, DatabaseName, SymbolLibrary, SymbolData), or Nothing when the service fails.</summary>
    Public Function GetAllManufacturesOEM(ByRef ShowOEMCustomErrorInException As Boolean) As DataTable
        ' Any exception from the service is swallowed here. The caller learns of it only through
        ' the flag and a Nothing result.
        Try
            Return oClient.GetAllManufacturesOEM()
        Catch
            ' The flag is only ever set to True, never cleared. A caller reusing the variable must
            ' reset it first.
            ShowOEMCustomErrorInException = True
            Return Nothing
        End Try
    End Function

    Public Function GetComponentTypeTableOEM(ByVal DatabaseName As String) As DataTable
        Return oClient.GetComponentTypeTableOEM(DatabaseName, Culture)
    End Function

    Public Function GetMasterTableByComponentType(ByVal DatabaseName As String, ByVal CompType As String, ByVal TableName As String) As DataTable
        Return oClient.GetMasterTableByComponentTypeOEM(DatabaseName, CompType, TableName)
    End Function

    Public Function GetLinkedAccessoryData(ByVal DatabaseName As String, ByVal ModelCode As String) As DataTable
        Return oClient.GetLinkedAccessoryData(DatabaseName, ModelCode)
    End Function

    Public Function GetLinkedSymbolDataOEM(ByVal DatabaseName As String, ByVal SymbolLibrary As String, ByVal Manufacturer() As String, ByVal ModelCode As String, ByVal BaseModel As String, ByVal SymbolName As String, ByVal SearchCriteria() As String, ByVal SearchCondition() As String, ByRef UnitConverting As Dictionary(Of String, String)) As DataTable
        ' UnitConverting is handed straight to the client call. The returned table is passed back
        ' as it is.
        Return oClient.GetLinkedSymbolData2022OEM(DatabaseName, SymbolLibrary, Manufacturer, ModelCode, BaseModel, SymbolName, SearchCriteria, SearchCondition, UnitConverting)
    End Function

    Public Function GetAccessories(ByVal DatabaseName As String, ByVal ComponentType As String, ByVal ModelCode As String, ByVal SearchCriteria() As String, ByVal ApplicationID As Integer, ByVal SearchCondition() As String, ByVal AsComponent As Boolean, ByVal ByModelCode As Boolean, ByRef UnitConverting As Dictionary(Of String, String)) As DataTable
        Return oClient.GetAccessories(DatabaseName, Culture, ComponentType, ModelCode, SearchCriteria, ApplicationID, SearchCondition, AsComponent, ByModelCode, UnitConverting)
    End Function

    ''' <summary>The model rows of the model codes, in one table.</summary>
    Public Function GetMultipleModelData(ByVal DatabaseName As String, ByVal OEMName As String, ByVal ModelCodes() As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As DataTable
        ' Starts as Nothing, so an empty ModelCodes array gives Nothing.
        Dim oTable As DataTable = Nothing
        For Each ModelCode As String In ModelCodes
            Dim oModel As DataTable = oClient.GetModelDataNewOEM(DatabaseName, ModelCode, HyDrawComponentDataService.ServiceUnitType(UnitType), Nothing)
            ' The first non-Nothing table becomes the result, and later ones are merged into it.
            ' For codes A, B and C, A's table receives B's and C's rows. Codes the service answers
            ' with Nothing are skipped.
            If oTable Is Nothing Then oTable = oModel Else If oModel IsNot Nothing Then oTable.Merge(oModel)
        Next
        Return oTable
    End Function

    ''' <summary>The models (model code and quantity) as accessories: each row's columns as model properties, with the documents and CAD files linked to the model.</summary>
    Public Function GetCompdataAsAccessoryData(ByVal DatabaseName As String, ByVal OEMName As String, ByVal ModelCodes As Dictionary(Of String, Integer), ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As HyDrawSystem.Accessories
        Dim Linked() As DTOAccessories = Nothing
        ' Linked is read after the call. If it is still Nothing, If(Linked, {}) makes every lookup
        ' below miss.
        Dim oTable As DataTable = oClient.GetCompdataAsAccessory(DatabaseName, OEMName, ModelCodes.Keys.ToArray, Linked, Nothing)
        Dim oAccessories As New HyDrawSystem.Accessories
        ' A Nothing table gives an empty Accessories collection, not Nothing.
        If oTable Is Nothing Then Return oAccessories
        For Each oRow As DataRow In oTable.Rows
            ' Each row must have a ModelCode column. All of the row's columns, including
            ' ModelCode, become model properties.
            Dim oAccessory As New HyDrawSystem.Accessory With {.NameID = oRow("ModelCode").ToString, .ModelData = ModelDataOf(oRow)}
            If oTable.Columns.Contains("ComponentType") Then oAccessory.ComponentType = oRow("ComponentType").ToString
            ' The quantity comes from the caller's dictionary by model code. For example, {"A": 3}
            ' sets A's quantity to 3. Rows whose code is not a key keep the default quantity.
            If ModelCodes.ContainsKey(oAccessory.NameID) Then oAccessory.Quantity.Value = ModelCodes(oAccessory.NameID)
            ' When several DTOs share a model code, only the first one supplies linked data.
            Dim oLinked As DTOAccessories = If(Linked, {}).FirstOrDefault(Function(l) l.ModelCode = oAccessory.NameID)
            If oLinked IsNot Nothing Then oAccessory.LinkedData = LinkedDataOf(oLinked.LinkedDocsAccesories, oLinked.LinkedCADFilesAccesories)
            oAccessories.Add(oAccessory)
        Next
        Return oAccessories
    End Function

    ''' <summary>The accessories linked to the model of the OEM library, each with its model properties and linked documents and CAD files.</summary>
    Public Function GetLinkedAccessoryFromModelCode(ByVal DatabaseName As String, ByVal OEMName As String, ByVal ModelCode As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As HyDrawSystem.Accessories
        Dim Linked() As DTOAccessories = Nothing
        ' As above, Linked is read after the call and treated as empty when it is Nothing.
        Dim oTable As DataTable = oClient.GetLinkedAccessoryFromCompModelCode(DatabaseName, Culture, OEMName, ModelCode, Linked, Nothing)
        Dim oAccessories As New HyDrawSystem.Accessories
        If oTable Is Nothing Then Return oAccessories
        For Each oRow As DataRow In oTable.Rows
            Dim oAccessory As New HyDrawSystem.Accessory With {.NameID = oRow("ModelCode").ToString, .ModelData = ModelDataOf(oRow)}
            If oTable.Columns.Contains("ComponentType") Then oAccessory.ComponentType = oRow("ComponentType").ToString
            Dim oLinked As DTOAccessories = If(Linked, {}).FirstOrDefault(Function(l) l.ModelCode = oAccessory.NameID)
            ' Both the quantity and the linked data come from the matching DTO. With no match, the
            ' accessory keeps the default quantity and no linked data.
            If oLinked IsNot Nothing Then oAccessory.Quantity.Value = oLinked.Quantity : oAccessory.LinkedData = LinkedDataOf(oLinked.LinkedDocsAccesories, oLinked.LinkedCADFilesAccesories)
            oAccessories.Add(oAccessory)
        Next
        Return oAccessories
    End Function

    ''' <summary>The model's properties with its linked documents and CAD files and its accessories.</summary>
    Public Function GetModelPropertiesAndLinkedDocOEM(ByVal DatabaseName As String, ByVal OEMName As String, ByVal ModelCode As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByRef UnitConverting As Dictionary(Of String, String)) As Dictionary(Of HyDrawSystem.ModelData, (HyDrawSystem.LinkedData, HyDrawSystem.Accessories))
        Dim Docs() As LinkedDocument = Nothing, Geometries() As LinkedGeometry = Nothing, Linked() As DTOAccessories = Nothing
        ' Docs, Geometries and Linked are read after the call. UnitConverting is passed on ByRef.
        Dim oTable As DataTable = oClient.GetModelDataAndLinkedDocsOEM(DatabaseName, OEMName, Culture, ModelCode, HyDrawComponentDataService.ServiceUnitType(UnitType), Docs, Geometries, Linked, UnitConverting)
        Dim oResult As New Dictionary(Of HyDrawSystem.ModelData, (HyDrawSystem.LinkedData, HyDrawSystem.Accessories))
        ' With no rows the dictionary is returned empty, so callers check Count rather than
        ' Nothing.
        If oTable Is Nothing OrElse oTable.Rows.Count = 0 Then Return oResult
        Dim oAccessories As New HyDrawSystem.Accessories
        ' Accessories here come only from the DTOs. They carry a name, type, quantity and linked
        ' files, but no model data.
        For Each oLinked As DTOAccessories In If(Linked, {})
            Dim oAccessory As New HyDrawSystem.Accessory With {.NameID = oLinked.ModelCode, .ComponentType = oLinked.ComponentType, .LinkedData = LinkedDataOf(oLinked.LinkedDocsAccesories, oLinked.LinkedCADFilesAccesories)}
            oAccessory.Quantity.Value = oLinked.Quantity
            oAccessories.Add(oAccessory)
        Next
        ' The dictionary holds at most this one entry, keyed by the first row's ModelData.
        oResult.Add(ModelDataOf(oTable.Rows(0)), (LinkedDataOf(Docs, Geometries), oAccessories))
        Return oResult
    End Function

    Private Shared Function ModelDataOf(ByVal oRow As DataRow) As HyDrawSystem.ModelData
        Dim oModel As New HyDrawSystem.ModelData
        For Each oColumn As DataColumn In oRow.Table.Columns
            ' Each column becomes one property, with the name used for both of the first two
            ' arguments. DBNull values become "".
            oModel.AddProperty(New HyDrawSystem.PropertySpec(oColumn.ColumnName, oColumn.ColumnName, oRow(oColumn).ToString))
        Next
        Return oModel
    End Function

    Private Shared Function LinkedDataOf(ByVal Docs As IEnumerable(Of LinkedDocument), ByVal Geometries As IEnumerable(Of LinkedGeometry)) As HyDrawSystem.LinkedData
        Dim oLinked As New HyDrawSystem.LinkedData
        ' Nothing inputs give empty lists.
        oLinked.LinkedDocuments.AddRange(If(Docs, {}).Select(Function(d) New HyDrawSystem.LinkedDocument With {.FileName = d.FileName, .FolderPath = d.FolderPath, .Description = d.Discription}))
        ' Geometries are stored as LinkedDocument items in LinkedGeometries, with the same three
        ' fields copied.
        oLinked.LinkedGeometries.AddRange(If(Geometries, {}).Select(Function(g) New HyDrawSystem.LinkedDocument With {.FileName = g.FileName, .FolderPath = g.FolderPath, .Description = g.Discription}))
        Return oLinked
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Aborts the client, which exists from construction.
        If oClient IsNot Nothing Then oClient.Abort()
    End Sub
End Class
