' Stand-in for the online and OEM component data services that 067 TalvaBex's HyDrawComponentDataService
' and OEMComponentDataService call (IHyDrawDataService, IOEMDataService: servers that can't be had here):
' a small working replacement on 127.0.0.1 that answers from the shipped component library through the
' data manager's ComponentData. Each OEM's "database" is its manufacturer's part of the library, its values and search
' criteria in the units the client names (UnitConverting: unit category to unit). The
' online subscription and data-access checks always refuse.
' Start: mono ComponentServices.exe http://127.0.0.1:PORT DATAFOLDER ; the client addresses are the first
' (BASE/HyDrawDataService) and second (BASE/OEMDataService) endpoints in TalvaBex.dll.config.
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports HyDrawCAD2024_Utility
Imports TalvaBex.HyDrawDataService

''' <summary>The operations of IHyDrawDataService that TalvaBex calls, under the same actions.</summary>
<ServiceContract(Name:="IHyDrawDataService", [Namespace]:="http://tempuri.org/")>
Public Interface IHyDrawComponentService
    <OperationContract(Action:="http://tempuri.org/IHyDrawDataService/ValidateUserBySerialNumber", ReplyAction:="http://tempuri.org/IHyDrawDataService/ValidateUserBySerialNumberResponse")>
    Function ValidateUserBySerialNumber(ByVal request As ValidateUserBySerialNumberRequest) As ValidateUserBySerialNumberResponse
    <OperationContract(Action:="http://tempuri.org/IHyDrawDataService/IsUserOnlineDataAvailable", ReplyAction:="http://tempuri.org/IHyDrawDataService/IsUserOnlineDataAvailableResponse")>
    Function IsUserOnlineDataAvailable(ByVal SerialNumber As String) As Boolean
    <OperationContract(Action:="http://tempuri.org/IHyDrawDataService/GetMasterTableByComponentType", ReplyAction:="http://tempuri.org/IHyDrawDataService/GetMasterTableByComponentTypeResponse")>
    Function GetMasterTableByComponentType(ByVal CompType As String, ByVal TableName As String) As DataTable
    <OperationContract(Action:="http://tempuri.org/IHyDrawDataService/GetLinkedSymbolData2022", ReplyAction:="http://tempuri.org/IHyDrawDataService/GetLinkedSymbolData2022Response")>
    Function GetLinkedSymbolData2022(ByVal request As GetLinkedSymbolData2022Request) As GetLinkedSymbolData2022Response
End Interface

''' <summary>The operations of IOEMDataService that TalvaBex calls, under the same actions.</summary>
<ServiceContract(Name:="IOEMDataService", [Namespace]:="http://tempuri.org/")>
Public Interface IOEMComponentService
    <OperationContract(Action:="http://tempuri.org/IOEMDataService/GetAllManufacturesOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetAllManufacturesOEMResponse")>
    Function GetAllManufacturesOEM() As DataTable
    <OperationContract(Action:="http://tempuri.org/IOEMDataService/GetComponentTypeTableOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetComponentTypeTableOEMResponse")>
    Function GetComponentTypeTableOEM(ByVal database As String, ByVal ClientCulture As String) As DataTable
    <OperationContract(Action:="http://tempuri.org/IOEMDataService/GetMasterTableByComponentTypeOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetMasterTableByComponentTypeOEMResponse")>
    Function GetMasterTableByComponentTypeOEM(ByVal databaseName As String, ByVal CompType As String, ByVal TableName As String) As DataTable
    <OperationContract(Action:="http://tempuri.org/IOEMDataService/GetLinkedSymbolData2022OEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetLinkedSymbolData2022OEMResponse")>
    Function GetLinkedSymbolData2022OEM(ByVal request As GetLinkedSymbolData2022OEMRequest) As GetLinkedSymbolData2022OEMResponse
    <OperationContract(Action:="http://tempuri.org/IOEMDataService/GetAccessories", ReplyAction:="http://tempuri.org/IOEMDataService/GetAccessoriesResponse")>
    Function GetAccessories(ByVal request As GetAccessoriesRequest) As GetAccessoriesResponse
    <OperationContract(Action:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryData", ReplyAction:="http://tempuri.org/IOEMDataService/GetLinkedAccessoryDataResponse")>
    Function GetLinkedAccessoryData(ByVal databasename As String, ByVal modelCode As String) As DataTable
    <OperationContract(Action:="http://tempuri.org/IOEMDataService/GetModelDataNewOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetModelDataNewOEMResponse")>
    Function GetModelDataNewOEM(ByVal request As GetModelDataNewOEMRequest) As GetModelDataNewOEMResponse
    <OperationContract(Action:="http://tempuri.org/IOEMDataService/GetModelDataAndLinkedDocsOEM", ReplyAction:="http://tempuri.org/IOEMDataService/GetModelDataAndLinkedDocsOEMResponse")>
    Function GetModelDataAndLinkedDocsOEM(ByVal request As GetModelDataAndLinkedDocsOEMRequest) As GetModelDataAndLinkedDocsOEMResponse
End Interface

<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, UseSynchronizationContext:=False)>
Public Class ComponentDataServices
    Implements IHyDrawComponentService, IOEMComponentService
    Private ReadOnly oData As HyDrawDataManagerForApp.ComponentData

    ''' <summary>Serves the library of the data folder (CUtility's library name in it).</summary>
    Private ReadOnly oGeometry As HyDrawDataManagerForApp.GeometryData

    Public Sub New(ByVal DataPath As String)
        oData = New HyDrawDataManagerForApp.ComponentData(DataPath, New CUtility, 0)
        oGeometry = New HyDrawDataManagerForApp.GeometryData(DataPath, New CUtility)
    End Sub

    ''' <summary>A table crosses the wire only with a name, and (under Mono) with no column of type Object: those carry their values as text.</summary>
    Private Shared Function Named(ByVal oTable As DataTable, ByVal TableName As String) As DataTable
        Dim oCopy As DataTable = oTable.Clone()
        oCopy.TableName = TableName
        For Each oColumn As DataColumn In oCopy.Columns
            If oColumn.DataType Is GetType(Object) Then oColumn.DataType = GetType(String)
        Next
        For Each oRow As DataRow In oTable.Rows
            oCopy.ImportRow(oRow)
        Next
        Return oCopy
    End Function

    ''' <summary>The rows of the OEM's (the manufacturer's) models.</summary>
    Private Shared Function OfMaker(ByVal oTable As DataTable, ByVal Manufacturer As String) As DataTable
        For Each oRow As DataRow In oTable.Select().Where(Function(r) r("Manufacturer").ToString <> Manufacturer)
            oTable.Rows.Remove(oRow)
        Next
        Return oTable
    End Function

    ''' <summary>The factor (and target precision) from the library's unit of the property's unit category to the unit the client names for
    ''' that category (category internal name to unit internal name); the inverse when ToLibrary. Nothing when there is no conversion.</summary>
    Private Function UnitFactor(ByVal PropertyName As String, ByVal Units As Dictionary(Of String, String), ByVal ToLibrary As Boolean) As Double()
        Dim sCategory As Object = oData.oConn.Scalar("SELECT c.InternalName FROM Properties p JOIN UnitCategory c ON c.UnitCategoryID=p.UnitCategory WHERE p.InternalName=@p0", PropertyName)
        If Units Is Nothing OrElse sCategory Is Nothing OrElse Not Units.ContainsKey(sCategory.ToString) Then Return Nothing
        Dim oRows As DataTable = oData.oConn.Table("SELECT k.MultiplicationFactor, CASE WHEN @p2=1 THEN f.UnitPrecision ELSE t.UnitPrecision END FROM UnitCategory c JOIN Units f ON f.UnitID=CASE (SELECT Value FROM Settings WHERE Name='CurrentUnitType') WHEN '1' THEN c.UnitIDImperial ELSE c.UnitIDMetric END " &
            "JOIN Units t ON t.UnitCategoryID=c.UnitCategoryID AND t.InternalName=@p1 JOIN UnitConversion k ON k.FromUnitID=CASE WHEN @p2=1 THEN t.UnitID ELSE f.UnitID END AND k.ToUnitID=CASE WHEN @p2=1 THEN f.UnitID ELSE t.UnitID END WHERE c.InternalName=@p0", sCategory, Units(sCategory.ToString), If(ToLibrary, 1, 0))
        Return If(oRows.Rows.Count = 0, Nothing, {CDbl(oRows.Rows(0)(0)), CDbl(oRows.Rows(0)(1))})
    End Function

    ''' <summary>The table's values in the client's units (UnitConverting), from the library's.</summary>
    Private Function InUnits(ByVal oTable As DataTable, ByVal Units As Dictionary(Of String, String)) As DataTable
        For Each oColumn As DataColumn In oTable.Columns
            Dim Factor() As Double = UnitFactor(oColumn.ColumnName, Units, False), Value As Double
            If Factor IsNot Nothing Then
                For Each oRow As DataRow In oTable.Rows
                    If Double.TryParse(oRow(oColumn).ToString, Value) Then oRow(oColumn) = Math.Round(Value * Factor(0), CInt(Factor(1))).ToString
                Next
            End If
        Next
        Return oTable
    End Function

    ''' <summary>Search criteria (name, lower and upper value triples) given in the client's units, in the library's.</summary>
    Private Function InLibraryUnits(ByVal Criteria() As String, ByVal Units As Dictionary(Of String, String)) As String()
        If Criteria Is Nothing Then Return Nothing
        Dim oCopy() As String = CType(Criteria.Clone(), String()), Value As Double
        For i As Integer = 0 To oCopy.Length - 3 Step 3
            Dim Factor() As Double = UnitFactor(oCopy(i), Units, True)
            For j As Integer = i + 1 To i + 2
                If Factor IsNot Nothing AndAlso Double.TryParse(oCopy(j), Value) Then oCopy(j) = Math.Round(Value * Factor(0), CInt(Factor(1))).ToString
            Next
        Next
        Return oCopy
    End Function

    ''' <summary>The online data subscription: this stand-in holds none, so every serial number is refused.</summary>
    Public Function ValidateUserBySerialNumber(ByVal request As ValidateUserBySerialNumberRequest) As ValidateUserBySerialNumberResponse Implements IHyDrawComponentService.ValidateUserBySerialNumber
        Return New ValidateUserBySerialNumberResponse With {.ValidateUserBySerialNumberResult = False, .IsError = False, .SubscriptionExpired = True}
    End Function

    Public Function IsUserOnlineDataAvailable(ByVal SerialNumber As String) As Boolean Implements IHyDrawComponentService.IsUserOnlineDataAvailable
        Return False
    End Function

    Public Function GetMasterTableByComponentType(ByVal CompType As String, ByVal TableName As String) As DataTable Implements IHyDrawComponentService.GetMasterTableByComponentType
        Return Named(oData.GetMasterTableByComponentType(CompType, TableName), TableName)
    End Function

    ''' <summary>The models linked to the symbol that meet the criteria (the client narrows the model family).</summary>
    Public Function GetLinkedSymbolData2022(ByVal request As GetLinkedSymbolData2022Request) As GetLinkedSymbolData2022Response Implements IHyDrawComponentService.GetLinkedSymbolData2022
        With request
            Dim oTable As DataTable = oData.GetLinkedCompData(Nothing, .manufacturer, .modelCode, .symbolName, 0, .SearchCriteria, .SearchCondition, .ModelUnitType)
            Return New GetLinkedSymbolData2022Response With {.GetLinkedSymbolData2022Result = Named(oTable, "LinkedSymbolData"), .UnitConverting = request.UnitConverting}
        End With
    End Function

    ''' <summary>One row a manufacturer of the library: its name is its database; the library holds its symbol links.</summary>
    Public Function GetAllManufacturesOEM() As DataTable Implements IOEMComponentService.GetAllManufacturesOEM
        Dim oTable As New DataTable("Manufacturers")
        For Each sColumn As String In {"Manufacturer", "DatabaseName", "SymbolLibrary", "SymbolData"}
            oTable.Columns.Add(sColumn, GetType(String))
        Next
        Dim sLibrary As String = New CUtility().LibraryName
        For Each oRow As DataRow In oData.GetManufacturersWithComponentData().Rows
            oTable.Rows.Add(oRow("Manufacturer"), oRow("Manufacturer"), sLibrary, sLibrary)
        Next
        Return oTable
    End Function

    ''' <summary>The component types, with HasSymbol (models of the type are linked to symbols) and IsSubSystems.</summary>
    Public Function GetComponentTypeTableOEM(ByVal database As String, ByVal ClientCulture As String) As DataTable Implements IOEMComponentService.GetComponentTypeTableOEM
        Dim oTable As DataTable = oData.GetComponentTypeWithPartialName(False, "")
        oTable.Columns.Add("HasSymbol", GetType(Integer))
        oTable.Columns.Add("IsSubSystems", GetType(Integer))
        For Each oRow As DataRow In oTable.Rows
            Dim WithSymbol As DataTable = oData.GetComponentTypesWithSymbol(CInt(oRow("ApplicationID")), False)
            oRow("HasSymbol") = If(WithSymbol.Select("ComponentTypeID=" & CInt(oRow("ComponentTypeID"))).Length > 0, 1, 0)
            oRow("IsSubSystems") = oRow("IsSubSystem")
        Next
        Return Named(oTable, "ComponentType")
    End Function

    Public Function GetMasterTableByComponentTypeOEM(ByVal databaseName As String, ByVal CompType As String, ByVal TableName As String) As DataTable Implements IOEMComponentService.GetMasterTableByComponentTypeOEM
        Return GetMasterTableByComponentType(CompType, TableName)
    End Function

    Public Function GetLinkedSymbolData2022OEM(ByVal request As GetLinkedSymbolData2022OEMRequest) As GetLinkedSymbolData2022OEMResponse Implements IOEMComponentService.GetLinkedSymbolData2022OEM
        With request
            Dim oTable As DataTable = oData.GetLinkedCompData(Nothing, .manufacturer, .modelCode, .symbolName, 0, InLibraryUnits(.SearchCriteria, .UnitConverting), .SearchCondition, 0)
            Return New GetLinkedSymbolData2022OEMResponse With {.GetLinkedSymbolData2022OEMResult = InUnits(Named(OfMaker(oTable, request.database), "LinkedSymbolData"), request.UnitConverting), .UnitConverting = request.UnitConverting}
        End With
    End Function

    ''' <summary>The OEM's accessories of the type (all types when the type is not in the library).</summary>
    Public Function GetAccessories(ByVal request As GetAccessoriesRequest) As GetAccessoriesResponse Implements IOEMComponentService.GetAccessories
        With request
            Dim TypeID As Integer = oData.GetCompTypeIDFromCompType(.ComponentType, .ApplicationID)
            Dim oTable As DataTable = oData.GetAccessories(If(TypeID = 0, Nothing, CObj(TypeID)), New String() {.databaseName}, .modelCode, InLibraryUnits(.SearchCriteria, .UnitConverting), .ApplicationID, 0, .SearchCondition, .AsComponent, .ByModelCode)
            Return New GetAccessoriesResponse With {.GetAccessoriesResult = InUnits(Named(oTable, "Accessories"), request.UnitConverting), .UnitConverting = request.UnitConverting}
        End With
    End Function

    Public Function GetLinkedAccessoryData(ByVal databasename As String, ByVal modelCode As String) As DataTable Implements IOEMComponentService.GetLinkedAccessoryData
        Return Named(oData.GetLinkedAccessory(oData.getModelCodeIDbyModelCode(modelCode)), "LinkedAccessories")
    End Function

    Public Function GetModelDataNewOEM(ByVal request As GetModelDataNewOEMRequest) As GetModelDataNewOEMResponse Implements IOEMComponentService.GetModelDataNewOEM
        With request
            Return New GetModelDataNewOEMResponse With {.GetModelDataNewOEMResult = InUnits(Named(OfMaker(oData.GetModelDataForApp(0, request.modelCode, 0), request.database), "ModelData"), request.UnitConverterCollection), .UnitConverterCollection = request.UnitConverterCollection}
        End With
    End Function

    ''' <summary>The OEM's model with the documents and CAD files linked to it and its linked accessories.</summary>
    Public Function GetModelDataAndLinkedDocsOEM(ByVal request As GetModelDataAndLinkedDocsOEMRequest) As GetModelDataAndLinkedDocsOEMResponse Implements IOEMComponentService.GetModelDataAndLinkedDocsOEM
        Dim ModelCodeID As Integer = oData.getModelCodeIDbyModelCode(request.modelCode)
        Dim oAccessories As DataTable = oData.GetLinkAccessoryData(ModelCodeID)
        Return New GetModelDataAndLinkedDocsOEMResponse With {.GetModelDataAndLinkedDocsOEMResult = InUnits(Named(OfMaker(oData.GetModelDataForApp(0, request.modelCode, 0), request.database), "ModelData"), request.UnitConverting),
            .linkeddoc = Linked(Of LinkedDocument)(oData.GetLinkDocs(ModelCodeID)), .linkedcadfile = Linked(Of LinkedGeometry)(oGeometry.GetLinkDataByModelCodeID(ModelCodeID)),
            .LinkedAccssories = oAccessories.AsEnumerable.Select(Function(r) New DTOAccessories With {.ModelCode = r("ModelCode").ToString, .ComponentType = r("ComponentType").ToString, .Quantity = CInt(r("Qty"))}).ToArray, .UnitConverting = request.UnitConverting}
    End Function

    ''' <summary>Linked files from rows of ID, file name, description, folder, root and a web-address flag: the folder is the root joined with the folder.</summary>
    Private Shared Function Linked(Of T As New)(ByVal oRows As DataTable) As T()
        Return oRows.AsEnumerable.Select(Function(r)
                                             Dim oFile As Object = New T
                                             oFile.FileName = r(1).ToString : oFile.Discription = r(2).ToString
                                             oFile.FolderPath = r(4).ToString & If(CInt(r(5)) = 0, "\", "/") & r(3).ToString
                                             Return CType(oFile, T)
                                         End Function).ToArray
    End Function
End Class

Public Class ComponentServicesHost
    ''' <summary>
    ''' Serves the library of the data folder at BASE/HyDrawDataService and BASE/OEMDataService (SOAP 1.2 with
    ''' WS-Addressing, as the clients' wsHttpBinding without security sends).
    ''' </summary>
    Public Shared Function Start(ByVal BaseAddress As String, ByVal DataPath As String) As ServiceHost
        Dim oHost As New ServiceHost(New ComponentDataServices(DataPath), New Uri(BaseAddress.TrimEnd("/"c) & "/"))
        For Each oEndpoint In {(GetType(IHyDrawComponentService), "HyDrawDataService"), (GetType(IOEMComponentService), "OEMDataService")}
            oHost.AddServiceEndpoint(oEndpoint.Item1, New CustomBinding(New TextMessageEncodingBindingElement(MessageVersion.Soap12WSAddressing10, Text.Encoding.UTF8), New HttpTransportBindingElement With {.MaxReceivedMessageSize = Integer.MaxValue}), oEndpoint.Item2)
        Next
        oHost.Open()
        Return oHost
    End Function

    Public Shared Sub Main(ByVal Args() As String)
        Dim oHost As ServiceHost = Start(Args(0), Args(1))
        Console.WriteLine("Component services at " & Args(0) & "; end with Ctrl+D.")
        While Console.ReadLine() IsNot Nothing
        End While
        oHost.Close()
    End Sub
End Class
