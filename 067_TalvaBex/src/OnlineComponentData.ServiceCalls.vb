' Serves the Library Explorer's calls on the HyDraw and OEM component data by forwarding each one
' to the matching data-service operation. Most members pass their arguments straight through,
' adding the current UI culture where the operation takes one. Some members reshape the reply
' instead: service tables become ModelData, linked-document rows become folder paths, image arrays
' become BindingLists, and ByRef counters are refreshed from the response. The HyDraw members
' reach the service through the lazily created oClient of HyDrawComponentDataService. The OEM
' members use the client OEMComponentDataService creates at construction, and they share
' DataSheetOf and ModelDataOf with the other partial part.
Imports System.ComponentModel
Imports TalvaBex.HyDrawDataService
' The calls 036 JalmeLia (Library Explorer) makes on the HyDraw and OEM component data, each
' forwarded to the operation of the data service that answers it.

Partial Public Class HyDrawComponentDataService
    ''' <summary>
    ''' Captured once, when the object is built, as a culture name such as "de-DE". Later changes to
    ''' CurrentUICulture do not reach calls made through this instance.
    ''' </summary>
    Private ReadOnly Culture As String = Globalization.CultureInfo.CurrentUICulture.Name

    ''' <summary>The checked manufacturers of the online data-access settings (OnlineDataAccessSettings.xml).</summary>
    Public Function FetchManufacturersFromXml() As String()
        ' This is the same file the manufacturers dialog writes. Only the names marked IsChecked
        ' there are returned.
        Dim SettingsFile As String = New HyDrawCAD2024_Utility.CUtility().LocalSettingsPath & "\OnlineDataAccessSettings.xml"
        ' With no settings file yet, the result is an empty array rather than Nothing, so callers
        ' can enumerate it directly.
        If Not IO.File.Exists(SettingsFile) Then Return New String() {}
        Using oFile As New IO.FileStream(SettingsFile, IO.FileMode.Open, IO.FileAccess.Read)
            ' The file is opened read-only and closed by the Using block. A file that does not
            ' match the ManufacturersSettings shape makes Deserialize throw to the caller.
            Dim oSettings As ManufacturersSettings = CType(New Xml.Serialization.XmlSerializer(GetType(ManufacturersSettings)).Deserialize(oFile), ManufacturersSettings)
            ' Names come back in file order. For example, entries A (checked), B (unchecked) and C
            ' (checked) give {"A", "C"}.
            Return oSettings.Manufacturers.ManufacturerNames.Where(Function(m) m.IsChecked).Select(Function(m) m.Name).ToArray()
        End Using
    End Function

    Public Function GetCompTypeGroup(ByVal ApplicationID As Integer, ByVal IsAccessory As Boolean, ByVal IsSubSystem As Boolean, Optional ByVal IsFirstTime As Boolean = False) As DataTable
        Return oClient.Service.GetCompTypeGroup(ApplicationID, IsAccessory, IsSubSystem)
    End Function

    Public Function GetCompTypeIDFromCompType(ByVal CompType As String, ByVal ApplicationID As Integer) As Integer
        ' This goes to the _UNI operation, which also takes the culture name captured at
        ' construction.
        Return oClient.Service.GetCompTypeIDFromCompType_UNI(CompType, ApplicationID, Culture)
    End Function

    Public Function GetTableData(ByVal TableName As String) As DataTable
        Return oClient.Service.GetTableData(TableName)
    End Function

    Public Function GetModelDataLinkedToSymbol(ByVal SymbolName As String, ByVal LibraryID As Integer) As DataTable
        Return oClient.Service.GetModelDataLinkedToSymbol(SymbolName, LibraryID)
    End Function

    Public Function GetSymbolNamesFromBaseModelServices(ByVal BaseModel As String, ByVal HydrawSerialNo As String, ByVal IsMyOnlineData As Boolean, ByVal DiskID As String) As DataTable
        Return oClient.Service.GetSymbolNamesFromBaseModelNew(BaseModel, HydrawSerialNo, IsMyOnlineData, DiskID)
    End Function

    Public Function GetSymbolNamesFromModelCodeServices(ByVal ModelCode As String, ByVal HydrawSerialNo As String, ByVal IsMyOnlineData As Boolean, ByVal DiskID As String) As DataTable
        Return oClient.Service.GetSymbolNamesFromModelCodeNew(ModelCode, HydrawSerialNo, IsMyOnlineData, DiskID)
    End Function

    Public Function GetSymbolsLinkedToBaseModelManufacturerNCompTypeID(ByVal HydrawSerialNo As String, ByVal Manufacturer As String, ByVal LibraryID As Integer, ByVal CompTypeID() As Integer, ByVal BaseModel As String, ByVal IsMyOnlineData As Boolean) As DataTable
        Return oClient.Service.GetSymbolsLinkedToBaseModelManufacturerNCompTypeID(HydrawSerialNo, Manufacturer, LibraryID, CompTypeID, BaseModel, IsMyOnlineData)
    End Function

    ''' <summary>The model's properties: the columns of the first row of the table the service returns.</summary>
    Public Function GetModelProperties(ByVal HydrawSerialNo As String, ByVal ModelCode As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal IsMyOnlineData As Boolean) As HyDrawSystem.ModelData
        ' A Nothing reply is replaced with an empty array, so OfType/FirstOrDefault yields Nothing
        ' instead of throwing. Only the first DataTable in the reply is used.
        Dim oTable As DataTable = If(oClient.Service.GetModelPropertiesNew(ModelCode, ServiceUnitType(UnitType), HydrawSerialNo, IsMyOnlineData, ""), {}).OfType(Of DataTable).FirstOrDefault()
        ' With no table or no rows the result is Nothing, unlike the OEM version, which returns an
        ' empty ModelData.
        If oTable Is Nothing OrElse oTable.Rows.Count = 0 Then Return Nothing
        Dim oModel As New HyDrawSystem.ModelData
        For Each oColumn As DataColumn In oTable.Columns
            ' Each column becomes one property, with the column name passed for both of the first
            ' two arguments and row 0's value as text. A DBNull value becomes "".
            oModel.AddProperty(New HyDrawSystem.PropertySpec(oColumn.ColumnName, oColumn.ColumnName, oTable.Rows(0)(oColumn).ToString))
        Next
        Return oModel
    End Function

    ''' <summary>The documents linked to the model (rows: reference id, file name, description, folder, base path, is URL).</summary>
    Public Function GetLnkedDocs(ByVal HydrawSerialNo As String, ByVal ModelCode As String, ByVal IsMyOnlineData As Boolean) As HyDrawSystem.LinkedData
        Dim oLinked As New HyDrawSystem.LinkedData
        Dim oDocs As DataTable = oClient.Service.GetLinkDocsNew(HydrawSerialNo, ModelCode, IsMyOnlineData)
        ' A Nothing table still gives an empty LinkedData, so callers never have to check for
        ' Nothing here.
        If oDocs Is Nothing Then Return oLinked
        For Each oRow As DataRow In oDocs.Rows
            ' Columns are read by position: 1 is the file name, 2 the description, and 3–5 feed
            ' DocumentFolder. A reply with fewer columns throws here.
            oLinked.LinkedDocuments.Add(New HyDrawSystem.LinkedDocument With {.FileName = oRow(1).ToString, .Description = oRow(2).ToString, .FolderPath = DocumentFolder(oRow)})
        Next
        Return oLinked
    End Function

    ''' <summary>The base path joined to the folder with "\" for files, "/" for URLs, unless the folder starts with it.</summary>
    Private Shared Function DocumentFolder(ByVal oRow As DataRow) As String
        ' Column 5 is the is-URL flag. CBool throws on DBNull, so every row must carry a value
        ' there.
        Dim Separator As String = If(CBool(oRow(5)), "/", "\")
        ' For example, base "C:\Docs" with folder "Pumps" gives "C:\Docs\Pumps", and with folder
        ' "\Pumps" it gives the same. A URL row with base "root" and folder "docs" gives
        ' "root/docs".
        Return oRow(4).ToString & If(oRow(3).ToString.StartsWith(Separator), "", Separator) & oRow(3).ToString
    End Function

    ''' <summary>The path of the first linked document whose description names a data sheet, or "".</summary>
    Public Function GetDataSheet(ByVal HydrawSerialNo As String, ByVal ModelCode As String, ByVal IsMyOnlineData As Boolean) As String
        Return DataSheetOf(oClient.Service.GetLinkDocsNew(HydrawSerialNo, ModelCode, IsMyOnlineData))
    End Function

    ''' <summary>
    ''' This is Friend Shared so GetDataSheetOEM applies the same matching and path rule to the OEM
    ''' service's rows.
    ''' </summary>
    Friend Shared Function DataSheetOf(ByVal oDocs As DataTable) As String
        If oDocs Is Nothing Then Return String.Empty
        For Each oRow As DataRow In oDocs.Rows
            ' Spaces are removed and the match ignores case, so "Data Sheet" and "DATASHEET" both
            ' match. The first matching row wins. Its file name is appended with the same
            ' separator, for example "C:\Docs\Pumps\p1.pdf".
            If oRow(2).ToString.Replace(" ", "").IndexOf("datasheet", StringComparison.OrdinalIgnoreCase) >= 0 Then Return DocumentFolder(oRow) & If(CBool(oRow(5)), "/", "\") & oRow(1).ToString
        Next
        Return String.Empty
    End Function

    ''' <summary>The service's model search contracts carry no fields in this build, so these two cannot be asked.</summary>
    Public Function GetSearchDataBaseModelServices(ByVal HydrawSerialNo As String, ByVal CompTypeID As Object, ByVal Manufacturer As Object, ByVal ModelCode As Object, ByVal SearchCriteria As Object, ByVal SearchBy As String, ByVal ApplicationID As Integer, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal SearchOptions As Object, ByRef MaxData As Integer, ByVal IsMyOnlineData As Boolean, ByVal DiskID As String) As DataTable
        ' Every call throws without contacting the service, and MaxData is left unchanged. Callers
        ' must route searches through the OEM overloads or catch NotSupportedException.
        Throw New NotSupportedException("The HyDraw data service's model search contract (GetSearchDataBaseModelNew2021Request) holds no fields.")
    End Function

    Public Function GetModelsLinkedByModelFamilyServices(ByVal HydrawSerialNo As String, ByVal CompTypeID As Object, ByVal Manufacturer As Object, ByVal BaseModel As Object, ByVal SearchCriteria As Object, ByVal ApplicationID As Integer, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal SearchOptions As Object, ByRef MaxData As Integer, ByVal IsMyOnlineData As Boolean, ByVal DiskID As String) As DataTable
        ' Like the model search above, this always throws and never reaches the service.
        Throw New NotSupportedException("The HyDraw data service's model-family contract (GetModelsLinkedByModelFamilyNew2020Request) holds no fields.")
    End Function
End Class

Partial Public Class OEMComponentDataService
    ''' <summary>
    ''' Converts each image array into a BindingList and keeps the keys. A Nothing dictionary stays
    ''' Nothing, and a Nothing array becomes an empty list. For example, {3 → [a, b], 5 → Nothing}
    ''' gives {3 → [a, b], 5 → []}.
    ''' </summary>
    Private Shared Function Listed(Of TKey)(ByVal oImages As Dictionary(Of TKey, ImageData())) As Dictionary(Of TKey, BindingList(Of ImageData))
        If oImages Is Nothing Then Return Nothing
        Return oImages.ToDictionary(Function(kvp) kvp.Key, Function(kvp) New BindingList(Of ImageData)(If(kvp.Value, New ImageData() {}).ToList()))
    End Function

    Private Shared Function ServiceUnitType(ByVal UnitType As HyDrawCAD2024_Utility.Settings.EnumUnitType) As SettingsEnumUnitType
        ' Only kImperial maps to the service's kImperial. Every other unit value is sent as
        ' kMetric.
        Return If(UnitType = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial, SettingsEnumUnitType.kImperial, SettingsEnumUnitType.kMetric)
    End Function

    Public Function FetchDWGFileOEM(ByVal SymbolLib As String, ByVal DrawingPath As String, ByVal DrawingName As String, ByVal NodeID As Integer) As List(Of VisioFilesData)
        ' A Nothing reply becomes an empty list, so callers always get a List.
        Return If(oClient.FetchDWGFileOEM(SymbolLib, DrawingPath, DrawingName, NodeID), {}).ToList()
    End Function

    Public Function FetchGIFImagesOEM(ByVal DatabaseName As String, ByVal GenericDatabaseName As String, ByVal SymbolPath As String, ByVal NodeList() As Integer, ByVal ApplicationID As Integer) As Dictionary(Of Integer, BindingList(Of ImageData))
        Return Listed(oClient.FetchGIFImagesOEM(DatabaseName, GenericDatabaseName, SymbolPath, NodeList, ApplicationID, Culture))
    End Function

    Public Function FetchGIFImagesForLinlkedSymbolOEM(ByVal DatabaseName As String, ByVal GenericDatabaseName As String, ByVal SymbolName As IEnumerable(Of String), ByVal SymbolLib As String, ByVal ApplicationID As Integer) As Dictionary(Of String, BindingList(Of ImageData))
        ' SymbolName is turned into an array for the service, so it must not be Nothing. The
        ' culture is added as the last argument.
        Return Listed(oClient.FetchGIFImagesForLinlkedSymbolOEM(DatabaseName, GenericDatabaseName, SymbolName.ToArray, SymbolLib, ApplicationID, Culture))
    End Function

    Public Function FetchGIFImagesForLinlkedSymbolbyModelCodeOEM(ByVal DatabaseName As String, ByVal GenericDatabaseName As String, ByVal ModelCode As IEnumerable(Of String), ByVal SymbolLib As String, ByVal ApplicationID As Integer) As Dictionary(Of String, BindingList(Of ImageData))
        ' ModelCode must not be Nothing, because ToArray is called on it before the request is
        ' sent.
        Return Listed(oClient.FetchGIFImagesForLinlkedSymbolbyModelCodeOEM(DatabaseName, GenericDatabaseName, ModelCode.ToArray, SymbolLib, ApplicationID, Culture))
    End Function

    Public Function FetchGIFImagesForLinlkedSymbolbyModelFamilyOEM(ByVal DatabaseName As String, ByVal GenericDatabaseName As String, ByVal Manufacturer As String, ByVal CompTypeID As IEnumerable(Of Integer), ByVal BaseModel As IEnumerable(Of String), ByVal SymbolLib As String, ByVal ApplicationID As Integer) As Dictionary(Of String, BindingList(Of ImageData))
        ' Both CompTypeID and BaseModel are turned into arrays, so neither may be Nothing.
        Return Listed(oClient.FetchGIFImagesForLinlkedSymbolbyModelFamilyOEM(DatabaseName, GenericDatabaseName, Manufacturer, CompTypeID.ToArray, BaseModel.ToArray, SymbolLib, ApplicationID, Culture))
    End Function

    Public Function GetCompTypeIDFromCompTypeOEM(ByVal DatabaseName As String, ByVal CompType As String, ByVal ApplicationID As Integer) As Integer
        Return oClient.GetCompTypeIDFromCompTypeOEM(DatabaseName, CompType, ApplicationID, Culture)
    End Function

    Public Function GetComponentTypeGroupOEM(ByVal DatabaseName As String, ByVal ApplicationID As Integer, ByVal IsAccessory As Boolean, ByVal IsSubSystem As Boolean) As DataTable
        Return oClient.GetComponentTypeGroupOEM(DatabaseName, Culture, ApplicationID, IsAccessory, IsSubSystem)
    End Function

    Public Function GetMenuDataOEM(ByVal DatabaseName As String) As DataTable
        Return oClient.GetMenuDataOEM(DatabaseName)
    End Function

    Public Function GetPagedataWithComptypeOEM(ByVal DatabaseName As String, ByVal GenericDatabaseName As String) As DataTable
        Return oClient.GetPagedataWithComptypeOEM(DatabaseName, GenericDatabaseName)
    End Function

    Public Function GetModelDataLinkedToSymbolOEM(ByVal DatabaseName As String, ByVal SymbolName As String, ByVal LibraryID As Integer, ByVal Manufacturer As String) As DataTable
        Return oClient.GetModelDataLinkedToSymbolOEM(DatabaseName, SymbolName, LibraryID, Manufacturer)
    End Function

    Public Function GetSymbolNamesFromModelCodeServicesOEM(ByVal DatabaseName As String, ByVal ModelCode As String, ByVal HydrawSerialNo As String, ByVal IsMyOnlineData As Boolean, ByVal DiskID As String) As DataTable
        Return oClient.GetSymbolNamesFromModelCodeNewOEM(DatabaseName, ModelCode, HydrawSerialNo, IsMyOnlineData, DiskID)
    End Function

    Public Function GetSymbolsLinkedToBaseModelManufacturerNCompTypeIDOEM(ByVal DatabaseName As String, ByVal HydrawSerialNo As String, ByVal Manufacturer As String, ByVal LibraryID As Integer, ByVal CompTypeID() As Integer, ByVal BaseModel As String, ByVal IsMyOnlineData As Boolean) As DataTable
        Return oClient.GetSymbolsLinkedToBaseModelManufacturerNCompTypeIDOEM(DatabaseName, HydrawSerialNo, Manufacturer, LibraryID, CompTypeID, BaseModel, IsMyOnlineData)
    End Function

    Public Function GetDataSheetOEM(ByVal DatabaseName As String, ByVal HydrawSerialNo As String, ByVal ModelCode As String, ByVal IsMyOnlineData As Boolean) As String
        ' Uses the same first-data-sheet rule and path building as the HyDraw GetDataSheet.
        Return HyDrawComponentDataService.DataSheetOf(oClient.GetLinkDocsNewOEM(DatabaseName, HydrawSerialNo, ModelCode, IsMyOnlineData))
    End Function

    ''' <summary>The model's row as properties; UnitConverting receives the units the service converted.</summary>
    Public Function GetModelPropertiesOEM(ByVal DatabaseName As String, ByVal ModelCode As String, ByVal UnitType As HyDrawCAD2024_Utility.Settings.EnumUnitType, ByRef UnitConverting As Dictionary(Of String, String)) As HyDrawSystem.Properties
        ' The current UnitConverting goes out in the request, and the unit type is mapped to the
        ' service's enum first.
        Dim oReply As GetModelDataNewOEMResponse = oClient.GetModelDataNewOEM(New GetModelDataNewOEMRequest With {.database = DatabaseName, .modelCode = ModelCode, .UnitType = ServiceUnitType(UnitType), .UnitConverterCollection = UnitConverting})
        ' The caller's dictionary reference is replaced with the one the reply carries, which may
        ' differ from what was sent.
        UnitConverting = oReply.UnitConverterCollection
        Dim oTable As DataTable = oReply.GetModelDataNewOEMResult
        ' With no table or no rows the result is an empty ModelData, not Nothing. Otherwise row 0
        ' is converted column by column.
        Return If(oTable Is Nothing OrElse oTable.Rows.Count = 0, New HyDrawSystem.ModelData, ModelDataOf(oTable.Rows(0)))
    End Function

    Public Function GetSearchDataBaseModelServicesOEM(ByVal DatabaseName As String, ByVal HydrawSerialNo As String, ByVal CompTypeIDs() As Integer, ByVal Manufacturer() As String, ByVal ModelCode As String, ByVal SearchCriteria() As String, ByVal SearchBy As String, ByVal ApplicationID As Integer, ByVal UnitType As HyDrawCAD2024_Utility.Settings.EnumUnitType, ByVal SearchCondition() As String, ByRef MaxData As Integer, ByVal IsMyOnlineData As Boolean, ByVal UnitConverting As Dictionary(Of String, String)) As DataTable
        Dim oReply As GetSearchDataBaseModelNew2021OEMResponse = oClient.GetSearchDataBaseModelNew2021OEM(New GetSearchDataBaseModelNew2021OEMRequest With {.database = DatabaseName, .HydrawSerialNo = HydrawSerialNo, .ComponentTypeId = CompTypeIDs,
            .manufacturer = Manufacturer, .modelCode = ModelCode, .SearchCriteria = SearchCriteria, .SearchBy = SearchBy, .ApplicationID = ApplicationID, .UnitType = ServiceUnitType(UnitType), .SearchCondition = SearchCondition, .MaxData = MaxData, .IsMyOnlineData = IsMyOnlineData, .UnitConverterCollection = UnitConverting})
        ' MaxData works both ways: the caller's value is sent as the limit, and the reply's value
        ' replaces it.
        MaxData = oReply.MaxData
        Return oReply.GetSearchDataBaseModelNew2021OEMResult
    End Function

    Public Function GetModelsLinkedByModelFamilyServicesOEM(ByVal DatabaseName As String, ByVal HydrawSerialNo As String, ByVal CompTypeIDs As Object, ByVal Manufacturer As Object, ByVal BaseModel As String, ByVal SearchCriteria() As String, ByVal ApplicationID As Integer, ByVal UnitType As HyDrawCAD2024_Utility.Settings.EnumUnitType, ByVal SearchCondition() As String, ByRef MaxData As Integer, ByVal IsMyOnlineData As Boolean, ByVal DiskID As String) As DataTable
        ' A lone comp type ID is wrapped in a one-element array. For example, 7 becomes {7}, and
        ' Nothing becomes {0} through CInt. A lone manufacturer is wrapped the same way, so "X"
        ' becomes {"X"}.
        Dim oReply As GetModelsLinkedByModelFamilyNew2020OEMResponse = oClient.GetModelsLinkedByModelFamilyNew2020OEM(New GetModelsLinkedByModelFamilyNew2020OEMRequest With {.database = DatabaseName, .HydrawSerialNo = HydrawSerialNo, .ComponentTypeId = If(TypeOf CompTypeIDs Is Integer(), CompTypeIDs, New Integer() {CInt(CompTypeIDs)}),
            .manufacturer = If(TypeOf Manufacturer Is String(), Manufacturer, New String() {CStr(Manufacturer)}), .BaseModel = BaseModel, .SearchCriteria = SearchCriteria, .ApplicationID = ApplicationID, .UnitType = ServiceUnitType(UnitType), .SearchCondition = SearchCondition, .MaxData = MaxData, .IsMyOnlineData = IsMyOnlineData, .DiskID = DiskID})
        ' As in the model search, the MaxData sent is replaced by the reply's MaxData.
        MaxData = oReply.MaxData
        Return oReply.GetModelsLinkedByModelFamilyNew2020OEMResult
    End Function
End Class

Partial Public Class OEMLibraryList
    ''' <summary>The list as the Library Explorer makes it, at its load and on a retry; both load it from the OEM service.</summary>
    Public Sub New(ByRef ShowOEMCustomErrorInException As Boolean, ByVal IsOnLoad As Boolean, ByVal IsFirstLoad As Boolean)
        ' Both call paths get the same list, built by the single-argument constructor.
        Me.New(ShowOEMCustomErrorInException)
    End Sub
End Class

Partial Public Class FComponentSelect
    ''' <summary>Makes the listed text columns numeric when every value in them is a number, so they sort as numbers.</summary>
    Public Shared Function CheckAndConvertNumericColumns(ByVal oTable As DataTable, ByVal ColumnNames() As String) As DataTable
        ' A Nothing table is returned as it is.
        If oTable Is Nothing Then Return oTable
        For Each Name As String In ColumnNames
            Dim oColumn As DataColumn = oTable.Columns(Name)
            ' Names missing from the table are skipped, because the indexer returns Nothing.
            ' Columns that are already non-text are skipped too.
            If oColumn Is Nothing OrElse oColumn.DataType IsNot GetType(String) Then Continue For
            Dim Values As New List(Of Double)
            For Each oRow As DataRow In oTable.Rows
                Dim Value As Double
                ' Parsing uses the invariant culture with NumberStyles.Any, so "1,000" reads as
                ' 1000. A single value that fails, including "" from DBNull, leaves the whole
                ' column as text.
                If Not Double.TryParse(oRow(oColumn).ToString, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, Value) Then Values = Nothing : Exit For
                Values.Add(Value)
            Next
            ' An empty table passes this check with no values, so its column is still switched to
            ' Double.
            If Values Is Nothing Then Continue For
            ' The values are captured before the column is removed, because removing it drops its
            ' data. The ordinal keeps the column in the same place.
            Dim Ordinal As Integer = oColumn.Ordinal
            oTable.Columns.Remove(oColumn)
            Dim oNumeric As DataColumn = oTable.Columns.Add(Name, GetType(Double))
            ' For example, a "Size" column at position 2 holding "1.5", "10" and "2" becomes a
            ' Double column at position 2. It then sorts 1.5, 2, 10 rather than "1.5", "10", "2".
            oNumeric.SetOrdinal(Ordinal)
            For i As Integer = 0 To oTable.Rows.Count - 1
                ' Values line up with rows by index, because both were filled in the same row
                ' order.
                oTable.Rows(i)(oNumeric) = Values(i)
            Next
        Next
        Return oTable
    End Function
End Class
