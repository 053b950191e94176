Imports HyDrawCAD2024_Utility
''' <summary>
''' The component library: component types and groups, manufacturers, model codes with their
''' property values, linked symbols, accessories and documents, display formats and the master
''' tables, read from CUtility.LibraryName in the data path.
''' </summary>
Partial Public Class ComponentData
    Inherits PropertyData
    ' The Library Explorer's result grid looks the type ID up as "componenttypeid"; Mono's grid matches column names by case.
    Protected Const ModelColumns As String = "SELECT m.ModelCodeID, m.ModelCode, m.Manufacturer, m.BaseModel, m.PartNumber, c.ComponentType, m.ComponentTypeID AS componenttypeid FROM ModelCode m JOIN ComponentType c ON c.ComponentTypeID=m.ComponentTypeID "
    Protected Const TypeColumns As String = "SELECT ComponentTypeID, ComponentType, InternalName, ComponentCode, ComponentTypeGroupID, ApplicationID, IsAccessory, IsSubSystem FROM ComponentType "

    Public Sub New(ByVal DataPath As String, ByVal oUtility As CUtility, ByVal Mode As Integer)
        MyBase.New(DataPath & "\" & oUtility.LibraryName, "Component")
    End Sub

#Region "Models and search"
    ''' <summary>
    ''' The models a WHERE clause over ModelCode m / ComponentType c selects, one row a model:
    ''' ModelCodeID, ModelCode, Manufacturer, BaseModel, PartNumber, ComponentType, ComponentTypeID, one column a
    ''' property (by internal name) and DataSheet last.
    ''' </summary>
    Protected Function ModelTable(ByVal Where As String, ParamArray Values() As Object) As DataTable
        Return ModelTable(ModelColumns, Where, Values)
    End Function

    ''' <summary>The same, with the leading columns (ModelCodeID among them) of the SELECT given.</summary>
    Protected Function ModelTable(ByVal Columns As String, ByVal Where As String, ByVal Values() As Object) As DataTable
        Dim oTable As DataTable = oConn.Table(Columns & "WHERE " & Where & " ORDER BY m.ModelCode", Values)
        Dim IDs As New List(Of Object)
        For Each oRow As DataRow In oTable.Rows
            IDs.Add(oRow("ModelCodeID"))
        Next
        Dim oValues As DataTable = oConn.Table("SELECT v.ModelCodeID, p.InternalName, v.Value FROM ModelPropertyValue v JOIN Properties p ON p.PropertyID=v.PropertyID WHERE v.ModelCodeID IN (@p0) ORDER BY p.SortKey", CObj(IDs.ToArray))
        For Each oValue As DataRow In oValues.Rows
            Dim sName As String = oValue("InternalName").ToString
            If Not oTable.Columns.Contains(sName) Then oTable.Columns.Add(sName, GetType(Object))
            oTable.Rows(IDs.IndexOf(oValue("ModelCodeID")))(sName) = oValue("Value")
        Next
        oTable.Columns.Add("DataSheet", GetType(String))
        For Each oRow As DataRow In oTable.Rows
            oRow("DataSheet") = Text("SELECT d.DocPath FROM ModelDocument l JOIN Documents d ON d.DocumentID=l.DocumentID WHERE l.ModelCodeID=@p0 AND d.DocCategory='DataSheet'", oRow("ModelCodeID"))
        Next
        Return oTable
    End Function

    Protected Shared Function AsArray(ByVal Value As Object) As Object()
        If Value Is Nothing Then Return New Object() {}
        If TypeOf Value Is String Then Return If(CStr(Value).Trim = String.Empty, New Object() {}, New Object() {Value})
        If TypeOf Value Is IEnumerable Then Return CType(Value, IEnumerable).Cast(Of Object).Where(Function(o) o IsNot Nothing AndAlso o.ToString <> String.Empty).ToArray
        Return New Object() {Value}
    End Function

    ''' <summary>
    ''' The WHERE clause of a search: component types, manufacturers (none = all), a part of the
    ''' model code, the model family and a linked symbol, each left out when empty.
    ''' </summary>
    Protected Function SearchWhere(ByVal ComponentTypeIDs As Object, ByVal Manufacturers As Object, ByVal ModelCode As String, ByVal BaseModel As String, ByVal SymbolName As String, ByVal LibraryID As Integer, Optional ByVal PartNumber As String = "") As Object()
        ' Type ID 0 (all types) leaves the types out.
        Dim Types() As Object = AsArray(ComponentTypeIDs).Where(Function(o) Val(o) <> 0).ToArray, Makers() As Object = AsArray(Manufacturers)
        Dim sWhere As String = "(@p0=0 OR m.ComponentTypeID IN (@p1)) AND (@p2=0 OR m.Manufacturer IN (@p3)) AND m.ModelCode LIKE @p4 AND (@p5='' OR m.BaseModel=@p5) AND m.PartNumber LIKE @p8" &
            " AND (@p6='' OR m.ModelCodeID IN (SELECT ModelCodeID FROM ModelSymbol WHERE SymbolName=@p6 AND (@p7=0 OR LibraryID=@p7)))"
        Return New Object() {sWhere, Types.Length, Types, Makers.Length, Makers, "%" & If(ModelCode, "").Trim & "%", If(BaseModel, "").Trim, If(SymbolName, "").Trim, LibraryID, "%" & If(PartNumber, "").Trim & "%"}
    End Function

    Protected Function Search(ByVal Where() As Object, ByVal SearchCriteria() As String, ByVal SearchCondition() As String) As DataTable
        Dim oTable As DataTable = ModelTable(CStr(Where(0)), Where.Skip(1).ToArray)
        ApplySearchCriteria(oTable, SearchCriteria, SearchCondition)
        Return oTable
    End Function

    ''' <summary>
    ''' Keeps the rows that meet the criteria. SearchCriteria holds three entries a property
    ''' (internal name, value, upper value) and SearchCondition one operator a property; an upper
    ''' value makes a range. Numbers compare as numbers, other values as text.
    ''' </summary>
    Public Shared Sub ApplySearchCriteria(ByRef oTable As DataTable, ByVal SearchCriteria() As String, ByVal SearchCondition() As String)
        If SearchCriteria Is Nothing Then Exit Sub
        For i As Integer = 0 To SearchCriteria.Length \ 3 - 1
            Dim sName As String = SearchCriteria(3 * i), sValue As String = SearchCriteria(3 * i + 1), sUpper As String = SearchCriteria(3 * i + 2)
            Dim sOperator As String = If(SearchCondition IsNot Nothing AndAlso i < SearchCondition.Length AndAlso Not String.IsNullOrEmpty(SearchCondition(i)), SearchCondition(i), "=")
            If String.IsNullOrEmpty(sName) OrElse String.IsNullOrEmpty(sValue) Then Continue For
            For Each oRow As DataRow In oTable.Rows.Cast(Of DataRow).ToArray
                Dim sCell As String = If(oTable.Columns.Contains(sName), oRow(sName).ToString, String.Empty)
                If Not Meets(sCell, sOperator, sValue, sUpper) Then oTable.Rows.Remove(oRow)
            Next
        Next
    End Sub

    Private Shared Function Meets(ByVal Cell As String, ByVal Op As String, ByVal Value As String, ByVal Upper As String) As Boolean
        Dim dCell, dValue, dUpper As Double
        If Double.TryParse(Cell, dCell) And Double.TryParse(Value, dValue) Then
            If Not String.IsNullOrEmpty(Upper) AndAlso Double.TryParse(Upper, dUpper) Then Return dCell >= dValue And dCell <= dUpper
            Select Case Op.Trim
                Case "<" : Return dCell < dValue
                Case ">" : Return dCell > dValue
                Case "<=" : Return dCell <= dValue
                Case ">=" : Return dCell >= dValue
                Case "<>" : Return dCell <> dValue
                Case Else : Return dCell = dValue
            End Select
        End If
        Dim iCompare As Integer = String.Compare(Cell, Value, True)
        Return If(Op.Trim = "<>", iCompare <> 0, iCompare = 0)
    End Function

    Public Function GetSearchDataBaseModel(ByVal ComponentTypeIds As Integer(), ByVal Manufacturer As String(), ByVal ModelCode As String, ByRef SearchBy As String, ByVal ApplicationID As Integer, ByVal UnitType As Integer, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByRef IsMultipleModelFamily As Boolean) As DataTable
        Dim oTable As DataTable = Search(SearchWhere(ComponentTypeIds, Manufacturer, ModelCode, "", "", 0), SearchCriteria, SearchCondition)
        If oTable.Rows.Count = 0 And Not String.IsNullOrEmpty(ModelCode) Then
            oTable = Search(SearchWhere(ComponentTypeIds, Manufacturer, "", "", "", 0, ModelCode), SearchCriteria, SearchCondition)
            If oTable.Rows.Count > 0 Then SearchBy = "PARTNUMBER"
        End If
        IsMultipleModelFamily = oTable.AsEnumerable.Select(Function(r) r("BaseModel").ToString).Distinct.Count > 1
        Return oTable
    End Function

    Public Function GetModelsLinkedByModelFamily(ByVal ComponentTypeIds As Object, ByVal Manufacturer As Object, ByVal BaseModel As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As Integer, ByVal SearchCondition As String()) As DataTable
        Return Search(SearchWhere(ComponentTypeIds, Manufacturer, "", BaseModel, "", 0), SearchCriteria, SearchCondition)
    End Function

    Public Function GetModelsLinkedByPartNumber(ByVal ComponentTypeId As Object, ByVal Manufacturer As Object, ByVal PartNumber As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As Integer, ByVal SearchCondition As String()) As DataTable
        Return Search(SearchWhere(ComponentTypeId, Manufacturer, "", "", "", 0, PartNumber), SearchCriteria, SearchCondition)
    End Function

    ' The callers hand on a unit type or an application ID where the name says library ID, so the
    ' models linked to the symbol are not narrowed by it.
    Public Function GetLinkedCompData(ByVal CompTypeId As Object, ByVal Manufacturer As Object, ByVal ModelCode As String, ByVal SymbolName As String, ByVal LibraryID As Integer, ByVal UnitType As Integer) As DataTable
        Return Search(SearchWhere(CompTypeId, Manufacturer, ModelCode, "", SymbolName, 0), Nothing, Nothing)
    End Function

    Public Function GetLinkedCompData(ByVal CompTypeId As Object, ByVal Manufacturers As Object, ByVal ModelCode As String, ByVal SymbolName As String, ByVal LibraryID As Integer, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByVal UnitType As Integer) As DataTable
        Return Search(SearchWhere(CompTypeId, Manufacturers, ModelCode, "", SymbolName, 0), SearchCriteria, SearchCondition)
    End Function

    Public Function GetLinkedCompDataForApplicatoion(ByVal CompTypeId As Object, ByVal Manufacturer As Object, ByVal ModelCode As String, ByVal SymbolName As String, ByVal LibraryID As Integer, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByVal UnitType As Integer) As DataTable
        Return GetLinkedCompData(CompTypeId, Manufacturer, ModelCode, SymbolName, LibraryID, SearchCriteria, SearchCondition, UnitType)
    End Function

    Public Function GetLinkedCompDataForApplicatoionByPartNumber(ByVal CompTypeId As Object, ByVal Manufacturer As Object, ByVal PartNumber As String, ByVal SymbolName As String, ByVal LibraryID As Integer, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByVal UnitType As Integer) As DataTable
        Return Search(SearchWhere(CompTypeId, Manufacturer, "", "", SymbolName, 0, PartNumber), SearchCriteria, SearchCondition)
    End Function

    Public Function GetComponentListAsAccessory(ByVal ComponentTypeId As Object, ByVal Manufacturer As Object, ByVal ModelCode As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As Integer, ByVal SearchCondition As String()) As DataTable
        Return Search(SearchWhere(ComponentTypeId, Manufacturer, ModelCode, "", "", 0), SearchCriteria, SearchCondition)
    End Function

    Public Function GetAccessories(ByVal ComponentTypeId As Object, ByVal Manufacturer As Object, ByVal ModelCode As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As Integer, ByVal SearchCondition As String(), ByVal AsComponent As Boolean, ByVal ByModelCode As Boolean) As DataTable
        Dim Where() As Object = SearchWhere(ComponentTypeId, Manufacturer, If(ByModelCode, ModelCode, ""), "", "", 0, If(ByModelCode, "", ModelCode))
        Where(0) = CStr(Where(0)) & If(AsComponent, "", " AND c.IsAccessory=1")
        ' The accessory dialog keeps each added row's ComponentTypeID.
        Dim oTable As DataTable = ModelTable(ModelColumns.Replace(" FROM ", ", m.ComponentTypeID FROM "), CStr(Where(0)), Where.Skip(1).ToArray)
        ApplySearchCriteria(oTable, SearchCriteria, SearchCondition)
        Return oTable
    End Function

    Public Function GetAcessoryList(ByVal ApplicationID As Integer, ByVal CompTypeId As Integer, ByVal ModelCode As String, ByVal Manufacturer As String, ByVal SearchCriteria As String(), ByVal UnitType As Integer, ByVal SearchCondition As String()) As DataTable
        Return GetAccessories(CompTypeId, Manufacturer, ModelCode, SearchCriteria, ApplicationID, UnitType, SearchCondition, False, True)
    End Function

    Public Function GetModelList(ByVal ApplicationID As Integer, ByVal CompTypeId As Integer, ByVal Manufacturer As String, ByVal ModelCode As String, ByVal ModelsWithSymbols As Boolean, ByVal IsSubsystem As Boolean, ByVal SymbolName As String, ByVal LibraryID As String) As DataTable
        Dim Where() As Object = SearchWhere(CompTypeId, Manufacturer, ModelCode, "", SymbolName, Val(LibraryID))
        Where(0) = CStr(Where(0)) & " AND c.IsSubSystem=@p9" & If(ModelsWithSymbols, " AND m.ModelCodeID IN (SELECT ModelCodeID FROM ModelSymbol)", "")
        Dim Values As List(Of Object) = Where.Skip(1).ToList : Values.Add(If(IsSubsystem, 1, 0))
        Return ModelTable(CStr(Where(0)), Values.ToArray)
    End Function

    Public Function GetComponentData(ByVal ApplicationID As Integer, ByVal CompTypeId As Integer, ByVal Manufacturer As String, ByVal ModelCode As String, ByVal ModelFamily As String, ByVal UnitType As Integer, ByVal ExactMatch As Boolean, Optional ByVal PartNumber As String = "") As DataTable
        Return ModelTable("m.ComponentTypeID=@p0 AND (@p1='' OR m.Manufacturer=@p1) AND (@p2='' OR m.ModelCode=@p2) AND (@p3='' OR m.BaseModel=@p3) AND (@p4='' OR m.PartNumber=@p4)", CompTypeId, If(Manufacturer, ""), If(ModelCode, ""), If(ModelFamily, ""), If(PartNumber, ""))
    End Function

    Public Function GetComponentData(ByVal ApplicationID As Integer, ByVal CompTypeId As Integer, ByVal Manufacturer As String, ByVal ModelCode As String, ByVal UnitType As Integer, ByVal ExactMatch As Boolean) As DataTable
        Return GetComponentData(ApplicationID, CompTypeId, Manufacturer, ModelCode, "", UnitType, ExactMatch)
    End Function

    Public Function GetModelDataForApp(ByVal CompTypeId As Integer, ByVal ModelCode As String, ByVal UnitType As Integer, Optional ByVal IsAccessory As Boolean = False) As DataTable
        Return ModelTable("(@p0=0 OR m.ComponentTypeID=@p0) AND m.ModelCode=@p1", CompTypeId, ModelCode)
    End Function

    Public Function GetModelDataLinkedToSymbol(ByVal SymbolName As String, ByVal LibraryID As Integer) As DataTable
        Return ModelTable("m.ModelCodeID IN (SELECT ModelCodeID FROM ModelSymbol WHERE SymbolName=@p0 AND (@p1=0 OR LibraryID=@p1))", SymbolName, LibraryID)
    End Function

    Public Function GetModelDataLinkedToSymbolMultModelFamily(ByVal SymbolName As String, ByVal LibraryID As Integer, ByRef IsMultFamily As Boolean) As DataTable
        Dim oTable As DataTable = GetModelDataLinkedToSymbol(SymbolName, LibraryID)
        IsMultFamily = oTable.AsEnumerable.Select(Function(r) r("BaseModel").ToString).Distinct.Count > 1
        Return oTable
    End Function

    Public Function getModelCodeIDbyModelCode(ByVal ModelCode As String) As Integer
        Return Number("SELECT ModelCodeID FROM ModelCode WHERE ModelCode=@p0", ModelCode)
    End Function

    Public Function GetCompTypeIdByModelCodeID(ByVal ModelCodeID As String) As Integer
        Return Number("SELECT ComponentTypeID FROM ModelCode WHERE ModelCodeID=@p0", ModelCodeID)
    End Function

    Public Function GetModelPropertyValues(ByVal PropInternalName As String, ByVal ModelCodeIDs As Object) As DataTable
        Return oConn.Table("SELECT DISTINCT v.Value FROM ModelPropertyValue v JOIN Properties p ON p.PropertyID=v.PropertyID WHERE p.InternalName=@p0 AND (@p1=0 OR v.ModelCodeID IN (@p2)) ORDER BY v.Value", PropInternalName, AsArray(ModelCodeIDs).Length, AsArray(ModelCodeIDs))
    End Function
#End Region

#Region "Symbols, accessories and documents linked to models"
    Private Const SymbolOfModel As String = "SELECT DISTINCT s.SymbolName, s.LibraryID FROM ModelSymbol s JOIN ModelCode m ON m.ModelCodeID=s.ModelCodeID WHERE "

    Public Function GetSymbolsLinkedToModelCodeAndCompType(ByVal ModelCode As String, ByVal ComponentTypeID As String, Optional ByVal LibraryID As Integer = 0) As DataTable
        Return oConn.Table(SymbolOfModel & "m.ModelCode=@p0 AND m.ComponentTypeID=@p1 AND (@p2=0 OR s.LibraryID=@p2)", ModelCode, ComponentTypeID, LibraryID)
    End Function

    Public Function GetSymbolsLinkedToBaseModelManufacturerNCompTypeID(ByVal Manufacturer As String, ByVal CompTypeID As Integer(), ByVal BaseModel As String) As DataTable
        Return oConn.Table(SymbolOfModel & "m.Manufacturer=@p0 AND m.ComponentTypeID IN (@p1) AND m.BaseModel=@p2", Manufacturer, CompTypeID, BaseModel)
    End Function

    Public Function GetSymbolNamesFromBaseModel(ByVal BaseModel As String) As DataTable
        Return oConn.Table(SymbolOfModel & "m.BaseModel=@p0", BaseModel)
    End Function

    Public Function GetSymbolNamesFromModelCode(ByVal ModelCode As String) As DataTable
        Return oConn.Table(SymbolOfModel & "m.ModelCode=@p0", ModelCode)
    End Function

    Public Function GetSymbolNamesFromPartialModelCode(ByVal ModelCode As String) As DataTable
        Return oConn.Table(SymbolOfModel & "m.ModelCode LIKE @p0", "%" & ModelCode & "%")
    End Function

    Public Function GetSymbolNamesFromPartNumber(ByVal PartNumber As String) As DataTable
        Return oConn.Table(SymbolOfModel & "m.PartNumber=@p0", PartNumber)
    End Function

    Public Function LinkComponentToSymbol(ByVal SymbolName As String, ByVal ModelCodeID As Integer, ByVal LibraryID As Integer) As Boolean
        oConn.Exec("DELETE FROM ModelSymbol WHERE SymbolName=@p0 AND ModelCodeID=@p1 AND LibraryID=@p2", SymbolName, ModelCodeID, LibraryID)
        Return oConn.Exec("INSERT INTO ModelSymbol(ModelCodeID, SymbolName, LibraryID) VALUES(@p0,@p1,@p2)", ModelCodeID, SymbolName, LibraryID) = 1
    End Function

    Public Function DeleteModelCodeSymbolLink(ByVal ModelCodeID As Integer) As Boolean
        oConn.Exec("DELETE FROM ModelSymbol WHERE ModelCodeID=@p0", ModelCodeID)
        Return True
    End Function

    Public Function DeleteModelCodeSymbolLink(ByVal SymbolName As String, ByVal LibraryID As Integer) As Boolean
        oConn.Exec("DELETE FROM ModelSymbol WHERE SymbolName=@p0 AND LibraryID=@p1", SymbolName, LibraryID)
        Return True
    End Function

    ''' <summary>
    ''' The accessories linked to a model, in the column order their callers read: ModelCode,
    ''' Manufacturer, ComponentType, ModelCodeID, ComponentTypeID, Qty, then the properties.
    ''' </summary>
    Public Function GetLinkAccessoryData(ByVal ModelCodeID As Integer) As DataTable
        Return ModelTable("SELECT m.ModelCode, m.Manufacturer, c.ComponentType, m.ModelCodeID, m.ComponentTypeID, a.Qty FROM ModelAccessory a JOIN ModelCode m ON m.ModelCodeID=a.AccessoryModelCodeID JOIN ComponentType c ON c.ComponentTypeID=m.ComponentTypeID ",
                          "a.ModelCodeID=@p0", New Object() {ModelCodeID})
    End Function

    Public Function GetLinkedAccessory(ByVal ModelCodeID As Integer) As DataTable
        Return GetLinkAccessoryData(ModelCodeID)
    End Function

    Public Function GetLinkedAccessoryofSameComponentType(ByVal ModelCodeID As Integer) As DataTable
        Return ModelTable("m.ModelCodeID IN (SELECT AccessoryModelCodeID FROM ModelAccessory WHERE ModelCodeID=@p0) AND m.ComponentTypeID=(SELECT ComponentTypeID FROM ModelCode WHERE ModelCodeID=@p0)", ModelCodeID)
    End Function

    Public Function GetLinkDocs(ByVal ModelCodeID As Integer) As DataTable
        Return oConn.Table("SELECT d.DocumentID, d.FileName, d.Description, d.DocPath, d.CommonPath, d.IsExternal, d.DocCategory FROM ModelDocument l JOIN Documents d ON d.DocumentID=l.DocumentID WHERE l.ModelCodeID=@p0", ModelCodeID)
    End Function

    Public Function GetDocPath(ByVal DocumentID As Integer) As String()
        Return oConn.Table("SELECT DocPath, FileName FROM Documents WHERE DocumentID=@p0", DocumentID).AsEnumerable.Select(Function(r) r(0).ToString).ToArray
    End Function

    Public Function GetDocumentDescriptions() As DataTable
        Return oConn.Table("SELECT DISTINCT Description FROM Documents ORDER BY Description")
    End Function

    Public Function GetDocuments(ByVal DocCategory As String, ByVal FileName As String) As DataTable
        ' Callers pass a picked file's full path: the row is found by its file name.
        Return oConn.Table("SELECT DocumentID, FileName, Description, DocPath, CommonPath, IsExternal, DocCategory FROM Documents WHERE (@p0='' OR DocCategory=@p0) AND (@p1='' OR FileName=@p1)", If(DocCategory, ""), If(FileName, "").Split("\"c, "/"c).Last)
    End Function
#End Region
End Class
