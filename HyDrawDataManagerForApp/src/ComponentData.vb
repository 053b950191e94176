' Reads and writes the component library, a SQLite database reached through the inherited
' connection helpers oConn.Table, Exec and Scalar and the Text, Number and Exists readers, with
' positional @p0, @p1… parameters filled in argument order. Model searches run in three steps:
' SearchWhere builds a WHERE clause and its values, ModelTable fetches the matching models and
' turns their property values into extra columns plus a DataSheet column, and ApplySearchCriteria
' then drops rows in memory. The type and model property readers build Properties collections for
' the symbol dialogs. WriteModel writes such a collection back, splitting the four model columns
' from the per-property value rows. The remaining regions are single queries over types, groups,
' symbols, documents, display formats and master tables.
Imports HyDrawCAD2024_Utility
Imports HyDrawSystem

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
        ' The ParamArray arrives here as one array, so it passes straight on as the Values of the
        ' three-argument overload.
        Return ModelTable(ModelColumns, Where, Values)
    End Function

    ''' <summary>The same, with the leading columns (ModelCodeID among them) of the SELECT given.</summary>
    Protected Function ModelTable(ByVal Columns As String, ByVal Where As String, ByVal Values() As Object) As DataTable
        ' Columns must end in a space, as ModelColumns does, and Where must not hold its own ORDER
        ' BY, because both are spliced around fixed text. The rows come back ordered by model
        ' code.
        Dim oTable As DataTable = oConn.Table(Columns & "WHERE " & Where & " ORDER BY m.ModelCode", Values)
        ' IDs is filled in the same order as oTable's rows, so a model ID's index in the list is
        ' also its row index.
        Dim IDs As New List(Of Object)
        For Each oRow As DataRow In oTable.Rows
            IDs.Add(oRow("ModelCodeID"))
        Next
        ' CObj makes the whole ID array a single parameter value for the IN list instead of being
        ' taken as the ParamArray itself. ORDER BY SortKey means property columns are created in
        ' sort-key order as each name first appears.
        Dim oValues As DataTable = oConn.Table("SELECT v.ModelCodeID, p.InternalName, v.Value FROM ModelPropertyValue v JOIN Properties p ON p.PropertyID=v.PropertyID WHERE v.ModelCodeID IN (@p0) ORDER BY p.SortKey", CObj(IDs.ToArray))
        For Each oValue As DataRow In oValues.Rows
            Dim sName As String = oValue("InternalName").ToString
            ' A property becomes a column the first time any model has a value for it, so models
            ' without that value keep DBNull in the column.
            If Not oTable.Columns.Contains(sName) Then oTable.Columns.Add(sName, GetType(Object))
            ' Writes into the first row whose ModelCodeID matches, found through the parallel IDs
            ' list.
            oTable.Rows(IDs.IndexOf(oValue("ModelCodeID")))(sName) = oValue("Value")
        Next
        oTable.Columns.Add("DataSheet", GetType(String))
        For Each oRow As DataRow In oTable.Rows
            ' This runs one query per model row, and it reads only documents in the DataSheet
            ' category.
            oRow("DataSheet") = Text("SELECT d.DocPath FROM ModelDocument l JOIN Documents d ON d.DocumentID=l.DocumentID WHERE l.ModelCodeID=@p0 AND d.DocCategory='DataSheet'", oRow("ModelCodeID"))
        Next
        Return oTable
    End Function

    Protected Shared Function AsArray(ByVal Value As Object) As Object()
        ' Turns a filter argument into a list of values, where a count of zero means "no filter".
        ' For example, Nothing and "  " give {}, "Valve" gives {"Valve"}, {1, Nothing, ""} gives
        ' {1}, and 5 gives {5}.
        If Value Is Nothing Then Return New Object() {}
        ' The String test comes before the IEnumerable test because a string is itself enumerable
        ' and would otherwise split into characters.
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
        ' The parameters are numbered @p0 types count, @p1 types, @p2 makers count, @p3 makers,
        ' @p4 model pattern, @p5 family, @p6 symbol, @p7 library, @p8 part-number pattern. A zero
        ' count, an empty string or a library of 0 switches that test off.
        Dim sWhere As String = "(@p0=0 OR m.ComponentTypeID IN (@p1)) AND (@p2=0 OR m.Manufacturer IN (@p3)) AND m.ModelCode LIKE @p4 AND (@p5='' OR m.BaseModel=@p5) AND m.PartNumber LIKE @p8" &
            " AND (@p6='' OR m.ModelCodeID IN (SELECT ModelCodeID FROM ModelSymbol WHERE SymbolName=@p6 AND (@p7=0 OR LibraryID=@p7)))"
        ' For example, ComponentTypeIDs=3, no manufacturers and ModelCode " ab " give {clause, 1,
        ' {3}, 0, {}, "%ab%", "", "", 0, "%%"}. An empty part number becomes "%%", which matches
        ' any non-null part number.
        Return New Object() {sWhere, Types.Length, Types, Makers.Length, Makers, "%" & If(ModelCode, "").Trim & "%", If(BaseModel, "").Trim, If(SymbolName, "").Trim, LibraryID, "%" & If(PartNumber, "").Trim & "%"}
    End Function

    Protected Function Search(ByVal Where() As Object, ByVal SearchCriteria() As String, ByVal SearchCondition() As String) As DataTable
        ' Where(0) is the clause and the remaining entries are its values in @p order, exactly as
        ' SearchWhere lays them out.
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
        ' Integer division ignores an incomplete trailing triple. Seven entries give two criteria,
        ' and the seventh entry is never read.
        For i As Integer = 0 To SearchCriteria.Length \ 3 - 1
            Dim sName As String = SearchCriteria(3 * i), sValue As String = SearchCriteria(3 * i + 1), sUpper As String = SearchCriteria(3 * i + 2)
            ' Condition i belongs to triple i. A missing, null or empty condition means "=".
            Dim sOperator As String = If(SearchCondition IsNot Nothing AndAlso i < SearchCondition.Length AndAlso Not String.IsNullOrEmpty(SearchCondition(i)), SearchCondition(i), "=")
            ' A criterion with no property name or no value is skipped entirely, so it removes no
            ' rows.
            If String.IsNullOrEmpty(sName) OrElse String.IsNullOrEmpty(sValue) Then Continue For
            ' The rows are copied to an array first, so removing rows does not disturb the
            ' enumeration.
            For Each oRow As DataRow In oTable.Rows.Cast(Of DataRow).ToArray
                ' If the table has no such column, every cell counts as empty. An empty cell fails
                ' any non-empty "=" value and is removed, while "<>" keeps it.
                Dim sCell As String = If(oTable.Columns.Contains(sName), oRow(sName).ToString, String.Empty)
                If Not Meets(sCell, sOperator, sValue, sUpper) Then oTable.Rows.Remove(oRow)
            Next
        Next
    End Sub

    Private Shared Function Meets(ByVal Cell As String, ByVal Op As String, ByVal Value As String, ByVal Upper As String) As Boolean
        Dim dCell, dValue, dUpper As Double
        ' Non-short-circuit And runs both parses, and both results are needed anyway. Parsing
        ' follows the current culture.
        If Double.TryParse(Cell, dCell) And Double.TryParse(Value, dValue) Then
            ' A parsable upper value makes an inclusive range and ignores Op. For example, cell
            ' 150 with value 100 and upper 200 is kept, and cell 250 is dropped.
            If Not String.IsNullOrEmpty(Upper) AndAlso Double.TryParse(Upper, dUpper) Then Return dCell >= dValue And dCell <= dUpper
            Select Case Op.Trim
                Case "<" : Return dCell < dValue
                Case ">" : Return dCell > dValue
                Case "<=" : Return dCell <= dValue
                Case ">=" : Return dCell >= dValue
                Case "<>" : Return dCell <> dValue
                ' An unknown or empty operator falls back to numeric equality.
                Case Else : Return dCell = dValue
            End Select
        End If
        ' For text only "<>" and equality are possible. "<", ">" and the other ordering operators
        ' fall back to a case-insensitive equality test, so "abc" with ">" and "ABC" still
        ' matches.
        Dim iCompare As Integer = String.Compare(Cell, Value, True)
        Return If(Op.Trim = "<>", iCompare <> 0, iCompare = 0)
    End Function

    Public Function GetSearchDataBaseModel(ByVal ComponentTypeIds As Integer(), ByVal Manufacturer As String(), ByVal ModelCode As String, ByRef SearchBy As String, ByVal ApplicationID As Integer, ByVal UnitType As Integer, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByRef IsMultipleModelFamily As Boolean) As DataTable
        Dim oTable As DataTable = Search(SearchWhere(ComponentTypeIds, Manufacturer, ModelCode, "", "", 0), SearchCriteria, SearchCondition)
        ' If the model-code search finds nothing, the same text is tried as a part number.
        ' SearchBy changes only when that retry finds rows.
        If oTable.Rows.Count = 0 And Not String.IsNullOrEmpty(ModelCode) Then
            oTable = Search(SearchWhere(ComponentTypeIds, Manufacturer, "", "", "", 0, ModelCode), SearchCriteria, SearchCondition)
            If oTable.Rows.Count > 0 Then SearchBy = "PARTNUMBER"
        End If
        ' The result is True only when more than one distinct BaseModel is present. An empty table
        ' gives False.
        IsMultipleModelFamily = oTable.AsEnumerable.Select(Function(r) r("BaseModel").ToString).Distinct.Count > 1
        Return oTable
    End Function

    Public Function GetModelsLinkedByModelFamily(ByVal ComponentTypeIds As Object, ByVal Manufacturer As Object, ByVal BaseModel As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As Integer, ByVal SearchCondition As String()) As DataTable
        ' The family must match exactly, while the type and manufacturer filters follow
        ' SearchWhere's empty-means-all rules.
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
        ' The part-number text is matched as a substring, and the model code is left unfiltered.
        Return Search(SearchWhere(CompTypeId, Manufacturer, "", "", SymbolName, 0, PartNumber), SearchCriteria, SearchCondition)
    End Function

    Public Function GetComponentListAsAccessory(ByVal ComponentTypeId As Object, ByVal Manufacturer As Object, ByVal ModelCode As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As Integer, ByVal SearchCondition As String()) As DataTable
        Return Search(SearchWhere(ComponentTypeId, Manufacturer, ModelCode, "", "", 0), SearchCriteria, SearchCondition)
    End Function

    Public Function GetAccessories(ByVal ComponentTypeId As Object, ByVal Manufacturer As Object, ByVal ModelCode As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As Integer, ByVal SearchCondition As String(), ByVal AsComponent As Boolean, ByVal ByModelCode As Boolean) As DataTable
        ' ByModelCode decides whether the text filters ModelCode or PartNumber. The other field is
        ' given "", which matches everything.
        Dim Where() As Object = SearchWhere(ComponentTypeId, Manufacturer, If(ByModelCode, ModelCode, ""), "", "", 0, If(ByModelCode, "", ModelCode))
        ' Unless AsComponent is set, only types flagged as accessories qualify.
        Where(0) = CStr(Where(0)) & If(AsComponent, "", " AND c.IsAccessory=1")
        ' The accessory dialog reads each row's type ID as ComponentTypeId; Mono's grid matches column names by case.
        Dim oTable As DataTable = ModelTable(ModelColumns.Replace("AS componenttypeid", "AS ComponentTypeId"), CStr(Where(0)), Where.Skip(1).ToArray)
        ApplySearchCriteria(oTable, SearchCriteria, SearchCondition)
        Return oTable
    End Function

    Public Function GetAcessoryList(ByVal ApplicationID As Integer, ByVal CompTypeId As Integer, ByVal ModelCode As String, ByVal Manufacturer As String, ByVal SearchCriteria As String(), ByVal UnitType As Integer, ByVal SearchCondition As String()) As DataTable
        ' This searches accessory types only and treats the text as a model code.
        Return GetAccessories(CompTypeId, Manufacturer, ModelCode, SearchCriteria, ApplicationID, UnitType, SearchCondition, False, True)
    End Function

    Public Function GetModelList(ByVal ApplicationID As Integer, ByVal CompTypeId As Integer, ByVal Manufacturer As String, ByVal ModelCode As String, ByVal ModelsWithSymbols As Boolean, ByVal IsSubsystem As Boolean, ByVal SymbolName As String, ByVal LibraryID As String) As DataTable
        ' Val turns a non-numeric LibraryID into 0, which matches every library.
        Dim Where() As Object = SearchWhere(CompTypeId, Manufacturer, ModelCode, "", SymbolName, Val(LibraryID))
        ' SearchWhere's values fill @p0 to @p8, so IsSubsystem is appended as the tenth value to
        ' become @p9. ModelsWithSymbols keeps only models that have at least one symbol link.
        Where(0) = CStr(Where(0)) & " AND c.IsSubSystem=@p9" & If(ModelsWithSymbols, " AND m.ModelCodeID IN (SELECT ModelCodeID FROM ModelSymbol)", "")
        Dim Values As List(Of Object) = Where.Skip(1).ToList : Values.Add(If(IsSubsystem, 1, 0))
        Return ModelTable(CStr(Where(0)), Values.ToArray)
    End Function

    Public Function GetComponentData(ByVal ApplicationID As Integer, ByVal CompTypeId As Integer, ByVal Manufacturer As String, ByVal ModelCode As String, ByVal ModelFamily As String, ByVal UnitType As Integer, ByVal ExactMatch As Boolean, Optional ByVal PartNumber As String = "") As DataTable
        ' All tests are exact matches, and an empty or null argument matches anything. The
        ' component type is always required.
        Return ModelTable("m.ComponentTypeID=@p0 AND (@p1='' OR m.Manufacturer=@p1) AND (@p2='' OR m.ModelCode=@p2) AND (@p3='' OR m.BaseModel=@p3) AND (@p4='' OR m.PartNumber=@p4)", CompTypeId, If(Manufacturer, ""), If(ModelCode, ""), If(ModelFamily, ""), If(PartNumber, ""))
    End Function

    Public Function GetComponentData(ByVal ApplicationID As Integer, ByVal CompTypeId As Integer, ByVal Manufacturer As String, ByVal ModelCode As String, ByVal UnitType As Integer, ByVal ExactMatch As Boolean) As DataTable
        Return GetComponentData(ApplicationID, CompTypeId, Manufacturer, ModelCode, "", UnitType, ExactMatch)
    End Function

    ''' <summary>The model's row; for an accessory (whose readers make a property of every column after the first) without
    ''' the search grid's type and data-sheet columns, as GetModelPropertiesForApplicationNew gives a model's properties.</summary>
    Public Function GetModelDataForApp(ByVal CompTypeId As Integer, ByVal ModelCode As String, ByVal UnitType As Integer, Optional ByVal IsAccessory As Boolean = False) As DataTable
        ' A CompTypeId of 0 matches the model code under any type.
        Dim oTable As DataTable = ModelTable("(@p0=0 OR m.ComponentTypeID=@p0) AND m.ModelCode=@p1", CompTypeId, ModelCode)
        If IsAccessory Then
            ' These three columns always exist, because ModelColumns selects the type name and its
            ' alias and ModelTable adds DataSheet.
            For Each sName As String In {"ComponentType", "componenttypeid", "DataSheet"}
                oTable.Columns.Remove(sName)
            Next
        End If
        Return oTable
    End Function

    Public Function GetModelDataLinkedToSymbol(ByVal SymbolName As String, ByVal LibraryID As Integer) As DataTable
        ' A LibraryID of 0 accepts the symbol name from any library.
        Return ModelTable("m.ModelCodeID IN (SELECT ModelCodeID FROM ModelSymbol WHERE SymbolName=@p0 AND (@p1=0 OR LibraryID=@p1))", SymbolName, LibraryID)
    End Function

    Public Function GetModelDataLinkedToSymbolMultModelFamily(ByVal SymbolName As String, ByVal LibraryID As Integer, ByRef IsMultFamily As Boolean) As DataTable
        Dim oTable As DataTable = GetModelDataLinkedToSymbol(SymbolName, LibraryID)
        ' The family flag is computed the same way as in GetSearchDataBaseModel.
        IsMultFamily = oTable.AsEnumerable.Select(Function(r) r("BaseModel").ToString).Distinct.Count > 1
        Return oTable
    End Function

    Public Function getModelCodeIDbyModelCode(ByVal ModelCode As String) As Integer
        ' InsertCompData treats a result of 0 as "no such model".
        Return Number("SELECT ModelCodeID FROM ModelCode WHERE ModelCode=@p0", ModelCode)
    End Function

    Public Function GetCompTypeIdByModelCodeID(ByVal ModelCodeID As String) As Integer
        Return Number("SELECT ComponentTypeID FROM ModelCode WHERE ModelCodeID=@p0", ModelCodeID)
    End Function

    Public Function GetModelPropertyValues(ByVal PropInternalName As String, ByVal ModelCodeIDs As Object) As DataTable
        ' An empty or null ModelCodeIDs gives a count of 0 in @p1, which reads the property's
        ' values over all models.
        Return oConn.Table("SELECT DISTINCT v.Value FROM ModelPropertyValue v JOIN Properties p ON p.PropertyID=v.PropertyID WHERE p.InternalName=@p0 AND (@p1=0 OR v.ModelCodeID IN (@p2)) ORDER BY v.Value", PropInternalName, AsArray(ModelCodeIDs).Length, AsArray(ModelCodeIDs))
    End Function
#End Region

#Region "Symbols, accessories and documents linked to models"
    ''' <summary>
    ''' DISTINCT collapses a symbol linked to several matching models into one row per symbol and
    ''' library.
    ''' </summary>
    Private Const SymbolOfModel As String = "SELECT DISTINCT s.SymbolName, s.LibraryID FROM ModelSymbol s JOIN ModelCode m ON m.ModelCodeID=s.ModelCodeID WHERE "

    Public Function GetSymbolsLinkedToModelCodeAndCompType(ByVal ModelCode As String, ByVal ComponentTypeID As String, Optional ByVal LibraryID As Integer = 0) As DataTable
        Return oConn.Table(SymbolOfModel & "m.ModelCode=@p0 AND m.ComponentTypeID=@p1 AND (@p2=0 OR s.LibraryID=@p2)", ModelCode, ComponentTypeID, LibraryID)
    End Function

    Public Function GetSymbolsLinkedToBaseModelManufacturerNCompTypeID(ByVal Manufacturer As String, ByVal CompTypeID As Integer(), ByVal BaseModel As String) As DataTable
        ' An Integer array is not an Object array, so it reaches the ParamArray as the single
        ' value for the IN list.
        Return oConn.Table(SymbolOfModel & "m.Manufacturer=@p0 AND m.ComponentTypeID IN (@p1) AND m.BaseModel=@p2", Manufacturer, CompTypeID, BaseModel)
    End Function

    Public Function GetSymbolNamesFromBaseModel(ByVal BaseModel As String) As DataTable
        Return oConn.Table(SymbolOfModel & "m.BaseModel=@p0", BaseModel)
    End Function

    Public Function GetSymbolNamesFromModelCode(ByVal ModelCode As String) As DataTable
        Return oConn.Table(SymbolOfModel & "m.ModelCode=@p0", ModelCode)
    End Function

    Public Function GetSymbolNamesFromPartialModelCode(ByVal ModelCode As String) As DataTable
        ' The text is matched anywhere in the model code, with no trimming.
        Return oConn.Table(SymbolOfModel & "m.ModelCode LIKE @p0", "%" & ModelCode & "%")
    End Function

    Public Function GetSymbolNamesFromPartNumber(ByVal PartNumber As String) As DataTable
        Return oConn.Table(SymbolOfModel & "m.PartNumber=@p0", PartNumber)
    End Function

    Public Function LinkComponentToSymbol(ByVal SymbolName As String, ByVal ModelCodeID As Integer, ByVal LibraryID As Integer) As Boolean
        ' Removing an existing identical link first means a repeat call leaves one link, not two.
        ' The result is True only when the insert wrote exactly one row.
        oConn.Exec("DELETE FROM ModelSymbol WHERE SymbolName=@p0 AND ModelCodeID=@p1 AND LibraryID=@p2", SymbolName, ModelCodeID, LibraryID)
        Return oConn.Exec("INSERT INTO ModelSymbol(ModelCodeID, SymbolName, LibraryID) VALUES(@p0,@p1,@p2)", ModelCodeID, SymbolName, LibraryID) = 1
    End Function

    Public Function DeleteModelCodeSymbolLink(ByVal ModelCodeID As Integer) As Boolean
        oConn.Exec("DELETE FROM ModelSymbol WHERE ModelCodeID=@p0", ModelCodeID)
        ' The result is True whether or not any link existed.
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
        ' The given column list fixes the leading column order. ModelTable appends the property
        ' columns and DataSheet, and sorts the rows by the accessory's model code.
        Return ModelTable("SELECT m.ModelCode, m.Manufacturer, c.ComponentType, m.ModelCodeID, m.ComponentTypeID, a.Qty FROM ModelAccessory a JOIN ModelCode m ON m.ModelCodeID=a.AccessoryModelCodeID JOIN ComponentType c ON c.ComponentTypeID=m.ComponentTypeID ",
                          "a.ModelCodeID=@p0", New Object() {ModelCodeID})
    End Function

    Public Function GetLinkedAccessory(ByVal ModelCodeID As Integer) As DataTable
        Return GetLinkAccessoryData(ModelCodeID)
    End Function

    Public Function GetLinkedAccessoryofSameComponentType(ByVal ModelCodeID As Integer) As DataTable
        ' Only linked accessories whose component type equals that of the model itself are
        ' returned.
        Return ModelTable("m.ModelCodeID IN (SELECT AccessoryModelCodeID FROM ModelAccessory WHERE ModelCodeID=@p0) AND m.ComponentTypeID=(SELECT ComponentTypeID FROM ModelCode WHERE ModelCodeID=@p0)", ModelCodeID)
    End Function

    Public Function GetLinkDocs(ByVal ModelCodeID As Integer) As DataTable
        Return oConn.Table("SELECT d.DocumentID, d.FileName, d.Description, d.DocPath, d.CommonPath, d.IsExternal, d.DocCategory FROM ModelDocument l JOIN Documents d ON d.DocumentID=l.DocumentID WHERE l.ModelCodeID=@p0", ModelCodeID)
    End Function

    Public Function GetDocPath(ByVal DocumentID As Integer) As String()
        ' Only the DocPath column is returned, one entry per matching row, so a missing ID gives
        ' an empty array.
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

Partial Public Class ComponentData
#Region "Component types, groups and manufacturers"
    Public Function GetComponentType(ByVal ApplicationID As Integer, ByVal IsSubSystem As Boolean, ByVal PartialName As String) As DataTable
        ' An ApplicationID of 0 means any application. A null PartialName gives "%%", which
        ' matches every type name.
        Return oConn.Table(TypeColumns & "WHERE (@p0=0 OR ApplicationID=@p0) AND IsSubSystem=@p1 AND ComponentType LIKE @p2 ORDER BY ComponentType", ApplicationID, If(IsSubSystem, 1, 0), "%" & PartialName & "%")
    End Function

    Public Function GetComponentTypeWithPartialName(ByVal ApplicationID As Integer, ByVal IsSubSystem As Boolean, ByVal PartialCompType As String) As DataTable
        Return GetComponentType(ApplicationID, IsSubSystem, PartialCompType)
    End Function

    Public Function GetComponentTypeWithPartialName(ByVal IsSubSystem As Boolean, ByVal PartialCompType As String) As DataTable
        Return GetComponentType(0, IsSubSystem, PartialCompType)
    End Function

    Public Function GetComponentTypesWithSymbol(ByVal ApplicationID As Integer, ByVal IsSubSystem As Boolean) As DataTable
        ' These are the application's types that have at least one model linked to some symbol.
        Return oConn.Table(TypeColumns & "WHERE ApplicationID=@p0 AND IsSubSystem=@p1 AND ComponentTypeID IN (SELECT m.ComponentTypeID FROM ModelCode m JOIN ModelSymbol s ON s.ModelCodeID=m.ModelCodeID) ORDER BY ComponentType", ApplicationID, If(IsSubSystem, 1, 0))
    End Function

    Public Function GetComponentTypeAcce(ByVal ApplicationID As Integer) As DataTable
        Return oConn.Table(TypeColumns & "WHERE ApplicationID=@p0 AND IsAccessory=1 ORDER BY ComponentType", ApplicationID)
    End Function

    ''' <summary>The names of the component types with these IDs (column 0), with their IDs (column 1).</summary>
    Public Function GetComponentTypeNames(ByVal ComponentTypeIDs As DataTable) As DataTable
        ' Column 0 of the input table supplies the IDs. CObj passes them as one IN-list value.
        Return oConn.Table("SELECT ComponentType, ComponentTypeID FROM ComponentType WHERE ComponentTypeID IN (@p0) ORDER BY ComponentType", CObj(ComponentTypeIDs.AsEnumerable.Select(Function(r) r(0)).ToArray))
    End Function

    Public Function CompTypeExists(ByVal ComponentType As String, ByVal ApplicationID As Integer) As Boolean
        Return Exists("SELECT 1 FROM ComponentType WHERE ComponentType=@p0 AND ApplicationID=@p1", ComponentType, ApplicationID)
    End Function

    Public Function GetCompTypeIDFromCompType(ByVal CompType As Object, ByVal ApplicationID As Integer) As Integer
        ' A single name or a list is accepted, and each one may be a display name or an internal
        ' name.
        Return Number("SELECT ComponentTypeID FROM ComponentType WHERE (ComponentType IN (@p0) OR InternalName IN (@p0)) AND (@p1=0 OR ApplicationID=@p1)", AsArray(CompType), ApplicationID)
    End Function

    Public Function GetCompTypeFromCompTypeID(ByVal CompID As Integer) As String
        Return Text("SELECT ComponentType FROM ComponentType WHERE ComponentTypeID=@p0", CompID)
    End Function

    Public Function GetComponentCode(ByVal ComponentTypeID As Integer) As String
        Return Text("SELECT ComponentCode FROM ComponentType WHERE ComponentTypeID=@p0", ComponentTypeID)
    End Function

    Public Function GetComponentCodeFromComponentType(ByVal ComponentType As String) As String
        Return Text("SELECT ComponentCode FROM ComponentType WHERE ComponentType=@p0 OR InternalName=@p0", ComponentType)
    End Function

    Public Function GetMediumCode(ByVal ComponentGroup As String) As String
        ' The group may be named by either its display name or its internal name.
        Return Text("SELECT c.MediumCode FROM ComponentType c JOIN ComponentTypeGroup g ON g.ComponentTypeGroupID=c.ComponentTypeGroupID WHERE g.ComponentTypeGroup=@p0 OR g.InternalName=@p0", ComponentGroup)
    End Function

    Public Function GetComponentCategories() As DataTable
        Return GetComponentTypeGroup()
    End Function

    Public Function GetComponentTypeGroup() As DataTable
        Return oConn.Table("SELECT ComponentTypeGroupID, ComponentTypeGroup, InternalName FROM ComponentTypeGroup ORDER BY ComponentTypeGroup")
    End Function

    ''' <summary>The groups of the application's types; the group's name (column 1) is also its GroupDisplayName, which the explorer sorts on.</summary>
    Public Function GetComponentTypeGroup(ByVal ApplicationID As Integer, ByVal IsAccessory As Boolean, ByVal IsSubSystem As Boolean) As DataTable
        ' Only groups that hold at least one type matching all three flags are listed.
        Return oConn.Table("SELECT ComponentTypeGroupID, ComponentTypeGroup AS GroupDisplayName, InternalName FROM ComponentTypeGroup WHERE ComponentTypeGroupID IN (SELECT ComponentTypeGroupID FROM ComponentType WHERE ApplicationID=@p0 AND IsAccessory=@p1 AND IsSubSystem=@p2) ORDER BY ComponentTypeGroup", ApplicationID, If(IsAccessory, 1, 0), If(IsSubSystem, 1, 0))
    End Function

    Public Function GetComponentTypeGroupName(ByVal CompType As String) As String
        Return Text("SELECT g.ComponentTypeGroup FROM ComponentTypeGroup g JOIN ComponentType c ON c.ComponentTypeGroupID=g.ComponentTypeGroupID WHERE c.ComponentType=@p0", CompType)
    End Function

    Public Function GetComponentTypeGroupInternalName(ByVal CompType As String) As String
        Return Text("SELECT g.InternalName FROM ComponentTypeGroup g JOIN ComponentType c ON c.ComponentTypeGroupID=g.ComponentTypeGroupID WHERE c.ComponentType=@p0", CompType)
    End Function

    Public Function GetComponentTypeGroupFromCompGroupInternalName(ByVal CompGroupName As String) As String
        Return Text("SELECT InternalName FROM ComponentTypeGroup WHERE ComponentTypeGroup=@p0", CompGroupName)
    End Function

    Public Function GetIdByComponentTypeGroupInternalName(ByVal InternalName As String) As String
        Return Text("SELECT ComponentTypeGroupID FROM ComponentTypeGroup WHERE InternalName=@p0", InternalName)
    End Function

    Public Function GetComponentTypeFromComponentGroup(ByVal GroupInternalName As String) As DataTable
        Return oConn.Table(TypeColumns & "WHERE ComponentTypeGroupID IN (SELECT ComponentTypeGroupID FROM ComponentTypeGroup WHERE InternalName=@p0) ORDER BY ComponentType", GroupInternalName)
    End Function

    ''' <summary>The application's types of the group: the type's name (column 0), its ID (column 1).</summary>
    Public Function GetCompTypeFromCompGroupAndAppID(ByVal GroupInternalName As String, ByVal ApplicationID As Integer) As DataTable
        Return oConn.Table("SELECT ComponentType, ComponentTypeID, InternalName FROM ComponentType WHERE ApplicationID=@p1 AND ComponentTypeGroupID IN (SELECT ComponentTypeGroupID FROM ComponentTypeGroup WHERE InternalName=@p0) ORDER BY ComponentType", GroupInternalName, ApplicationID)
    End Function

    Public Function GetCompTypeIdByCompTypeGroupId(ByVal GroupID As Integer) As DataTable
        Return oConn.Table("SELECT ComponentTypeID FROM ComponentType WHERE ComponentTypeGroupID=@p0", GroupID)
    End Function

    Public Function GetManufacturers() As DataTable
        Return oConn.Table("SELECT ManufacturerID, Manufacturer FROM Manufacturer ORDER BY Manufacturer")
    End Function

    Public Function GetManufacturersWithComponentData() As DataTable
        Return oConn.Table("SELECT ManufacturerID, Manufacturer FROM Manufacturer WHERE Manufacturer IN (SELECT Manufacturer FROM ModelCode) ORDER BY Manufacturer")
    End Function
#End Region

#Region "Properties of component types"
    Private Const TypeProperty As String = "SELECT p.PropertyID, p.InternalName, p.DisplayName, p.PropertyDataType, p.UnitCategory, p.SortKey, p.IsDesign, t.IsPermanent FROM Properties p JOIN CompTypeProperty t ON t.PropertyID=p.PropertyID "

    Public Function GetCompCustProperty(ByVal ComTypeID As String) As DataTable
        Return oConn.Table(TypeProperty & "WHERE t.ComponentTypeID=@p0 AND p.IsDesign=0 ORDER BY p.SortKey", ComTypeID)
    End Function

    Public Function GetComponentModelProperties(ByVal ComTypeIDs As Integer()) As DataTable
        Return oConn.Table("SELECT DISTINCT p.PropertyID, p.InternalName, p.DisplayName, p.PropertyDataType, p.UnitCategory, p.SortKey FROM Properties p JOIN CompTypeProperty t ON t.PropertyID=p.PropertyID WHERE t.ComponentTypeID IN (@p0) AND p.IsDesign=0 ORDER BY p.SortKey", ComTypeIDs)
    End Function

    ''' <summary>The properties that every component type of the application has.</summary>
    Public Function GetCommonProperties(ByVal ApplicationID As Integer) As DataTable
        ' A property is kept when its link count equals the application's type count. For example,
        ' with three types, a property linked to all three is kept and one linked to two is
        ' dropped.
        Return oConn.Table("SELECT " & PropertyColumns & " FROM Properties WHERE Scope='Component' AND IsDesign=0 AND PropertyID IN (SELECT PropertyID FROM CompTypeProperty t JOIN ComponentType c ON c.ComponentTypeID=t.ComponentTypeID WHERE c.ApplicationID=@p0 GROUP BY PropertyID HAVING COUNT(*)=(SELECT COUNT(*) FROM ComponentType WHERE ApplicationID=@p0)) ORDER BY SortKey", ApplicationID)
    End Function

    ''' <summary>The properties every accessory type (of an application, of the types in a table, or of one type) has, after the model's own columns (as TypeProperties gives them).</summary>
    Private Function AccessoryCommon(ByVal TypeFilter As String, ParamArray Values() As Object) As DataTable
        ' TypeFilter appears twice, in the link count and in the type count, and both uses read
        ' the same Values.
        Dim oTable As DataTable = oConn.Table("SELECT " & PropertyColumns & " FROM Properties WHERE IsDesign=0 AND PropertyID IN (SELECT PropertyID FROM CompTypeProperty t JOIN ComponentType c ON c.ComponentTypeID=t.ComponentTypeID WHERE c.IsAccessory=1 AND " & TypeFilter &
                           " GROUP BY PropertyID HAVING COUNT(*)=(SELECT COUNT(*) FROM ComponentType c WHERE c.IsAccessory=1 AND " & TypeFilter & ")) ORDER BY SortKey", Values)
        ' Each name is inserted at index 0, so after the loop the first four rows are ModelCode,
        ' Manufacturer, BaseModel, PartNumber.
        For Each sName As String In {"PartNumber", "BaseModel", "Manufacturer", "ModelCode"}
            Dim oRow As DataRow = oTable.NewRow()
            ' Each row gets ID 0, the name as both internal and display name, and zeros in the
            ' next three columns.
            oRow.ItemArray = {0, sName, sName, 0, 0, 0}
            oTable.Rows.InsertAt(oRow, 0)
        Next
        Return oTable
    End Function

    Public Function GetAccesCommonProperties(ByVal ApplicationID As Integer) As DataTable
        Return AccessoryCommon("c.ApplicationID=@p0", ApplicationID)
    End Function

    Public Function GetAccesCommonProperties(ByVal CompIDTable As DataTable) As DataTable
        Return AccessoryCommon("c.ComponentTypeID IN (@p0)", CObj(CompIDTable.AsEnumerable.Select(Function(r) r("ComponentTypeID")).ToArray))
    End Function

    Public Function GetAccesCommonProperties(ByVal ComponentType As String) As DataTable
        Return AccessoryCommon("c.ComponentType=@p0", ComponentType)
    End Function

    Public Function GetAllAccesCommonProperties() As DataTable
        ' The condition "1=1" makes the common set span every accessory type.
        Return AccessoryCommon("1=1")
    End Function

    Public Function IsPropertyLinkedToComponentType(ByVal ComponentType As String, ByVal PropertyID As Integer, ByVal ApplicationID As Integer) As Boolean
        Return Exists("SELECT 1 FROM CompTypeProperty t JOIN ComponentType c ON c.ComponentTypeID=t.ComponentTypeID WHERE c.ComponentType=@p0 AND t.PropertyID=@p1 AND c.ApplicationID=@p2", ComponentType, PropertyID, ApplicationID)
    End Function

    Public Overloads Function GetProperties() As DataTable
        Return oConn.Table("SELECT " & PropertyColumns & " FROM Properties WHERE Scope='Component' AND IsDesign=0 ORDER BY SortKey")
    End Function

    Public Function GetDesignProperties() As DataTable
        Return oConn.Table("SELECT " & PropertyColumns & ", SearchOperator, SearchDeviation, LinkedModelPropertyID FROM Properties WHERE Scope='Component' AND IsDesign=1 ORDER BY SortKey")
    End Function

    Public Function GetDesignProperties(ByVal InternalName As String) As DataTable
        ' LinkedModelPropertyID is renamed ModelPropertyID here, unlike the overload without
        ' arguments.
        Return oConn.Table("SELECT " & PropertyColumns & ", SearchOperator, SearchDeviation, LinkedModelPropertyID AS ModelPropertyID FROM Properties WHERE IsDesign=1 AND InternalName=@p0", InternalName)
    End Function

    Public Function GetPropertyDetailsByID(ByVal PropertyID As Integer) As DataTable
        Return oConn.Table("SELECT * FROM Properties WHERE PropertyID=@p0", PropertyID)
    End Function

    Public Function GetPermanentProperty(ByVal ModelCodeID As Integer) As DataTable
        ' The type is taken from the model, and only properties flagged permanent for that type
        ' are returned.
        Return oConn.Table(TypeProperty & "WHERE t.IsPermanent=1 AND t.ComponentTypeID=(SELECT ComponentTypeID FROM ModelCode WHERE ModelCodeID=@p0) ORDER BY p.SortKey", ModelCodeID)
    End Function

    Public Function GetPermanentProperty(ByVal CompType As String, ByVal ApplicationID As Integer) As DataTable
        Return oConn.Table(TypeProperty & "JOIN ComponentType c ON c.ComponentTypeID=t.ComponentTypeID WHERE t.IsPermanent=1 AND c.ComponentType=@p0 AND c.ApplicationID=@p1 ORDER BY p.SortKey", CompType, ApplicationID)
    End Function

    Public Function GetDisplayableModelProperties(ByVal ComponentTypeID As Integer) As DataTable
        Return oConn.Table(TypeProperty & "WHERE t.ComponentTypeID=@p0 AND p.IsDesign=0 AND p.IsDisplayable=1 ORDER BY p.SortKey", ComponentTypeID)
    End Function

    Public Function GetDisplayableDesignProperties(ByVal ComponentTypeID As Integer) As DataTable
        Return oConn.Table(TypeProperty & "WHERE t.ComponentTypeID=@p0 AND p.IsDesign=1 AND p.IsDisplayable=1 ORDER BY p.SortKey", ComponentTypeID)
    End Function

    Public Function GetPropertiesDisplayNameAndInternalName() As DataTable
        Return oConn.Table("SELECT DisplayName, InternalName FROM Properties WHERE Scope='Component' ORDER BY SortKey")
    End Function

    Public Function GetPropertyTypeAndInternalName() As DataTable
        Return oConn.Table("SELECT PropertyDataType, InternalName FROM Properties WHERE Scope='Component'")
    End Function

    Public Function GetPropertyUnitTypeAndDisplayName() As DataTable
        Return oConn.Table("SELECT UnitCategory, DisplayName, InternalName FROM Properties WHERE Scope='Component'")
    End Function

    Public Function IsPropertyCurencyType(ByVal InternalName As String) As Boolean
        Return Exists("SELECT 1 FROM Properties WHERE IsCurrency=1 AND InternalName=@p0", InternalName)
    End Function

    Public Function GetDesignPropSearchOperator(ByVal InternalName As String) As String
        Return Text("SELECT SearchOperator FROM Properties WHERE IsDesign=1 AND InternalName=@p0", InternalName)
    End Function

    Public Function GetDesignPropSearchDeviation(ByVal InternalName As String) As Double
        ' A null scalar becomes 0.
        Return CDbl(If(oConn.Scalar("SELECT SearchDeviation FROM Properties WHERE IsDesign=1 AND InternalName=@p0", InternalName), 0))
    End Function

    Public Function GetDesignPropLinkedModelPropertyID(ByVal InternalName As String) As Integer
        Return Number("SELECT LinkedModelPropertyID FROM Properties WHERE IsDesign=1 AND InternalName=@p0", InternalName)
    End Function
#End Region

#Region "Master tables"
    Private Function MasterTableName(ByVal TableName As String) As String
        ' Checking the name against sqlite_master means only a name that is an existing table is
        ' ever placed between the brackets below. Any other name throws ArgumentException.
        Dim sName As String = Text("SELECT name FROM sqlite_master WHERE type='table' AND name=@p0", TableName)
        If sName = String.Empty Then Throw New ArgumentException("No master table " & TableName)
        Return sName
    End Function

    Public Function GetTableData(ByVal TableName As String) As DataTable
        Return oConn.Table("SELECT * FROM [" & MasterTableName(TableName) & "]")
    End Function

    Public Function GetMasterTableByModelFamily(ByVal ModelFamily As String, ByVal TableName As String) As DataTable
        Return oConn.Table("SELECT * FROM [" & MasterTableName(TableName) & "] WHERE ModelFamily=@p0", ModelFamily)
    End Function

    Public Function GetMasterTableByComponentType(ByVal CompType As String, ByVal TableName As String) As DataTable
        Return oConn.Table("SELECT * FROM [" & MasterTableName(TableName) & "] WHERE ComponentType=@p0", CompType)
    End Function

    ''' <summary>
    ''' The result is True when the named column exists in the master table, and nothing is changed.
    ''' </summary>
    Public Function UpdateTableSize(ByVal TableName As String, ByVal ColumnName As String, ByVal DataType As String, ByVal Size As Double) As Boolean
        ' SQLite columns have no declared size: a text column already takes any length.
        Return oConn.Table("SELECT 1 FROM pragma_table_info(@p0) WHERE name=@p1", MasterTableName(TableName), ColumnName).Rows.Count > 0
    End Function

    Public Function GetCavities(Optional ByVal DefinedBy As String = "", Optional ByVal Name As String = "") As DataTable
        Return oConn.Table("SELECT CavityID, Name, DefinedBy FROM Cavities WHERE (@p0='' OR DefinedBy=@p0) AND (@p1='' OR Name=@p1) ORDER BY Name", If(DefinedBy, ""), If(Name, ""))
    End Function

    Public Function GetCavitiesDefinedBy() As DataTable
        Return oConn.Table("SELECT DISTINCT DefinedBy FROM Cavities ORDER BY DefinedBy")
    End Function

    Public Function GetPumpMount() As DataTable
        Return oConn.Table("SELECT PumpMountID, PumpMount FROM PumpMount ORDER BY PumpMount")
    End Function

    Public Function GetMotorFrameSize() As DataTable
        Return oConn.Table("SELECT FrameSizeID, FrameSize FROM MotorFrameSize ORDER BY FrameSize")
    End Function

    ''' <summary>
    ''' An FTFLength of 0 or less disables the length test. Otherwise only adaptors at least that
    ''' long qualify, shortest first.
    ''' </summary>
    Public Function SelectPumpMotorAdaptor(ByVal FTFLength As Double, ByVal FrameSize As String, ByVal PumpMount As String, ByVal ApplicationID As Integer) As DataTable
        ' No frame size or pump mount (no motor or pump beside the adaptor) leaves it out, as in the search below.
        Return oConn.Table("SELECT * FROM PumpMotorAdaptor WHERE (@p0='' OR FrameSize=@p0) AND (@p1='' OR PumpMount=@p1) AND (@p2<=0 OR FTFLength>=@p2) AND ApplicationID=@p3 ORDER BY FTFLength", If(FrameSize, ""), If(PumpMount, ""), FTFLength, ApplicationID)
    End Function

    Public Function SelectPumpMotorAdaptor(ByVal Manufacturers As String(), ByVal ModelCodeOrPartNumber As String, ByVal FTFLength As Double, ByVal FrameSize As String, ByVal PumpMount As String, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByVal IsModelCodeSearch As Boolean, ByVal ApplicationID As Integer, ByVal IsItalian As Boolean) As DataTable
        Dim Makers() As Object = AsArray(Manufacturers)
        ' The spliced column is one of two fixed names. An empty manufacturer list (@p4=0) accepts
        ' every manufacturer.
        Dim oTable As DataTable = oConn.Table("SELECT * FROM PumpMotorAdaptor WHERE (@p0='' OR FrameSize=@p0) AND (@p1='' OR PumpMount=@p1) AND (@p2<=0 OR FTFLength>=@p2) AND ApplicationID=@p3 AND (@p4=0 OR Manufacturer IN (@p5)) AND " &
                                              If(IsModelCodeSearch, "ModelCode", "PartNumber") & " LIKE @p6 ORDER BY FTFLength", If(FrameSize, ""), If(PumpMount, ""), FTFLength, ApplicationID, Makers.Length, Makers, "%" & If(ModelCodeOrPartNumber, "") & "%")
        ApplySearchCriteria(oTable, SearchCriteria, SearchCondition)
        Return oTable
    End Function

    Public Function SelectOrificeData(ByVal ApplicationID As Integer, ByVal ComponentTypeID As Integer, ByVal UnitType As Integer) As DataTable
        Return oConn.Table("SELECT OrificeID, Diameter, Description FROM Orifice WHERE ApplicationID=@p0 AND ComponentTypeID=@p1 ORDER BY Diameter", ApplicationID, ComponentTypeID)
    End Function

    Public Function isDataAlreadyMigrated() As Boolean
        ' Only a stored value of exactly "1" counts as migrated.
        Return Text("SELECT Value FROM Settings WHERE Name='DataMigrated'") = "1"
    End Function

    Public Function isDataAlreadyMigratedIn700() As Boolean
        Return Text("SELECT Value FROM Settings WHERE Name='DataMigratedIn700'") = "1"
    End Function

    ''' <summary>The shipped library is already in the current form, so there is nothing to bring up to date; a library file given by path must open.</summary>
    Public Function UpdatetoCAD2018(Optional ByVal Path As String = "") As Boolean
        ' AndAlso skips the query when the connection has already failed.
        Return Not ErrorInDataConnection AndAlso isDataAlreadyMigrated()
    End Function

    Public Function UpdatetoCAD2019(Optional ByVal Path As String = "") As Boolean
        Return Not ErrorInDataConnection AndAlso isDataAlreadyMigratedIn700()
    End Function
#End Region
End Class

Partial Public Class ComponentData
#Region "Display formats of component types"
    Private Const TypeDisplay As String = "SELECT d.DisplayPropID, d.InternalName, d.DisplayName, l.IsVisible FROM DisplayProperty d JOIN CompTypeDisplayProperty l ON l.DisplayPropID=d.DisplayPropID "

    Public Function GetComponentDisplayProperties(ByVal ComponentType As String, ByVal ApplicationID As Integer) As DataTable
        ' The component type is chosen by name within the application, not by ID.
        Return oConn.Table(TypeDisplay & "JOIN ComponentType c ON c.ComponentTypeID=l.ComponentTypeID WHERE c.ComponentType=@p0 AND c.ApplicationID=@p1", ComponentType, ApplicationID)
    End Function

    Public Function GetComponentDisplayProperties(ByVal ComponentTypeID As Integer) As DataTable
        Return oConn.Table(TypeDisplay & "WHERE l.ComponentTypeID=@p0", ComponentTypeID)
    End Function

    Public Function GetDisplayPropertyID(ByVal DisplayName As String) As Integer
        Return Number("SELECT DisplayPropID FROM DisplayProperty WHERE DisplayName=@p0", DisplayName)
    End Function

    Public Function GetDisplayPropertyInternalName(ByVal DisplayName As String) As String
        Return Text("SELECT InternalName FROM DisplayProperty WHERE DisplayName=@p0", DisplayName)
    End Function

    Public Function GetDisplayPropertyDisplayName(ByVal InternalName As String) As String
        Return Text("SELECT DisplayName FROM DisplayProperty WHERE InternalName=@p0", InternalName)
    End Function

    Public Function AddDisplayProperty(ByVal Name As String, ByVal InternalName As String, Optional ByVal oTrans As Object = Nothing) As Integer
        ' The new ID is taken first, so the insert and the return value share it.
        Dim ID As Integer = oConn.NewID("DisplayProperty", "DisplayPropID")
        oConn.Exec("INSERT INTO DisplayProperty(DisplayPropID, DisplayName, InternalName, Scope) VALUES(@p0,@p1,@p2,'Component')", ID, Name, InternalName)
        Return ID
    End Function

    Public Function UpdateDisplayProperty(ByVal Name As String, ByVal DisplayPropID As Integer) As Boolean
        Return oConn.Exec("UPDATE DisplayProperty SET DisplayName=@p0 WHERE DisplayPropID=@p1", Name, DisplayPropID) = 1
    End Function

    Public Function LinkDisplayPropertyToComponent(ByVal ComponentTypeID As Integer, ByVal DisplayName As String, ByVal IsVisible As Boolean, ByVal oTrans As Object) As Boolean
        ' The display property is found by its display name before the link is made.
        Return LinkDisplayPropertyToComponent(GetDisplayPropertyID(DisplayName), ComponentTypeID, IsVisible, oTrans)
    End Function

    Public Function LinkDisplayPropertyToComponent(ByVal DisplayPropID As Integer, ByVal ComponentTypeID As Integer, ByVal IsVisible As Boolean, ByVal oTrans As Object) As Boolean
        ' Any existing link is removed first, so calling again just replaces IsVisible.
        DeleteDisplayPropertyCompTypelink(ComponentTypeID, DisplayPropID)
        Return oConn.Exec("INSERT INTO CompTypeDisplayProperty(ComponentTypeID, DisplayPropID, IsVisible) VALUES(@p0,@p1,@p2)", ComponentTypeID, DisplayPropID, If(IsVisible, 1, 0)) = 1
    End Function

    Public Function AddComponentDisplayProperty(ByVal DisplayPropID As Integer, ByVal ComponentTypeID As Integer, ByVal IsVisible As Boolean) As Boolean
        Return LinkDisplayPropertyToComponent(DisplayPropID, ComponentTypeID, IsVisible, Nothing)
    End Function

    Public Function DeleteDisplayPropertyCompTypelink(ByVal ComponentTypeID As Integer, ByVal DisplayPropID As Integer) As Boolean
        ' The result is True when at least one link was removed.
        Return oConn.Exec("DELETE FROM CompTypeDisplayProperty WHERE ComponentTypeID=@p0 AND DisplayPropID=@p1", ComponentTypeID, DisplayPropID) > 0
    End Function

    Public Function IsDisplayPropertyLinkedToComponentType(ByVal ComponentTypeID As Integer, ByVal DisplayPropID As Integer) As Boolean
        Return Exists("SELECT 1 FROM CompTypeDisplayProperty WHERE ComponentTypeID=@p0 AND DisplayPropID=@p1", ComponentTypeID, DisplayPropID)
    End Function

    Public Function AddDisplayPropertyInfo(ByVal DisplayPropID As Integer, ByVal PropertyID As Integer, ByVal IsDesignProp As Boolean, ByVal Prefix As String, ByVal Suffix As String, ByVal ShowUnit As Boolean, ByVal PropIndex As Integer, Optional ByVal oTrans As Object = Nothing) As Boolean
        Return oConn.Exec("INSERT INTO DisplayPropertyInfo(DisplayPropID, PropertyID, IsDesignProp, Prefix, Suffix, ShowUnit, PropIndex) VALUES(@p0,@p1,@p2,@p3,@p4,@p5,@p6)", DisplayPropID, PropertyID, If(IsDesignProp, 1, 0), Prefix, Suffix, If(ShowUnit, 1, 0), PropIndex) = 1
    End Function

    Public Function UpdateDisplayPropertyInfo(ByVal DisplayPropID As Integer, ByVal PropertyID As Integer, ByVal IsDesignProp As Boolean, ByVal Prefix As String, ByVal Suffix As String, ByVal ShowUnit As Boolean, ByVal PropIndex As Integer) As Boolean
        ' A display property and index pair with no row yet is inserted instead of updated. @p6 is
        ' the index, which the UPDATE only uses as its key.
        If Not DisplayPropertyInfoExist(DisplayPropID, PropIndex) Then Return AddDisplayPropertyInfo(DisplayPropID, PropertyID, IsDesignProp, Prefix, Suffix, ShowUnit, PropIndex)
        Return oConn.Exec("UPDATE DisplayPropertyInfo SET PropertyID=@p1, IsDesignProp=@p2, Prefix=@p3, Suffix=@p4, ShowUnit=@p5 WHERE DisplayPropID=@p0 AND PropIndex=@p6", DisplayPropID, PropertyID, If(IsDesignProp, 1, 0), Prefix, Suffix, If(ShowUnit, 1, 0), PropIndex) = 1
    End Function

    Public Function DeleteDisplayPropertyInfo(ByVal DisplayPropID As Integer, ByVal PropIndex As Integer) As Boolean
        Return oConn.Exec("DELETE FROM DisplayPropertyInfo WHERE DisplayPropID=@p0 AND PropIndex=@p1", DisplayPropID, PropIndex) > 0
    End Function

    Public Function DisplayPropertyInfoExist(ByVal DisplayPropID As Integer, ByVal PropIndex As Integer) As Boolean
        Return Exists("SELECT 1 FROM DisplayPropertyInfo WHERE DisplayPropID=@p0 AND PropIndex=@p1", DisplayPropID, PropIndex)
    End Function
#End Region
End Class

Partial Public Class ComponentData
#Region "Properties of a component type or model, and saving models"
    Private Function ApplicationIDOf(ByVal Application As Object) As Integer
        ' A numeric argument such as "3" or 3 is taken as the ID itself. Anything else is looked
        ' up by display or internal application name.
        If IsNumeric(Application) Then Return CInt(Application)
        Return Number("SELECT ApplicationID FROM Applications WHERE ApplicationName=@p0 OR InternalName=@p0", Application)
    End Function

    Private Function TypeIDOf(ByVal ComponentType As String, ByVal Application As Object) As Integer
        Return GetCompTypeIDFromCompType(ComponentType, ApplicationIDOf(Application))
    End Function

    ''' <summary>The model properties of the component type, with the values of the model (by model code or part number) when one is named.</summary>
    Private Function TypeProperties(ByVal ComponentTypeID As Integer, ByVal ModelCode As String, Optional ByVal PartNumber As String = "") As Properties
        ' The model is matched by code or by part number, and an empty argument never matches. If
        ' both are empty, no model is found and every value stays empty.
        Dim oModel As DataTable = ModelTable("m.ComponentTypeID=@p0 AND ((@p1<>'' AND m.ModelCode=@p1) OR (@p2<>'' AND m.PartNumber=@p2))", ComponentTypeID, If(ModelCode, ""), If(PartNumber, ""))
        Dim oProperties As Properties = ToProperties(GetCompCustProperty(ComponentTypeID.ToString), If(oModel.Rows.Count > 0, oModel.Rows(0), Nothing))
        ' The model's own columns, which the callers read as properties (ModelCode); empty when no model is named.
        For Each sName As String In New String() {"ModelCode", "Manufacturer", "BaseModel", "PartNumber"}
            ' Only the first matching model's values are used.
            Dim sValue As String = If(oModel.Rows.Count > 0, oModel.Rows(0)(sName).ToString, String.Empty)
            oProperties.AddProperty(New PropertySpec(sName, sName) With {.Value = sValue, .InitalValue = sValue})
        Next
        Return oProperties
    End Function

    Private Function TypeDesignProperties(ByVal ComponentTypeID As Integer) As Properties
        Return ToProperties(oConn.Table(TypeProperty & "WHERE t.ComponentTypeID=@p0 AND p.IsDesign=1 ORDER BY p.SortKey", ComponentTypeID), Nothing, True)
    End Function

    Public Function GetPropertiesInsertSymbolByID(ByVal ComponentTypeID As Integer, ByVal ApplicationID As Integer, ByVal UnitType As Integer, Optional ByVal ModelCode As String = "") As Properties
        Return TypeProperties(ComponentTypeID, ModelCode)
    End Function

    Public Function GetPropertiesInsertSymbol(ByVal ComponentType As String, ByVal Application As Object, ByVal UnitType As Integer, Optional ByVal ModelCode As String = "") As Properties
        Return TypeProperties(TypeIDOf(ComponentType, Application), ModelCode)
    End Function

    Public Function GetPropertiesInsertSymbolByPartNumber(ByVal ComponentType As String, ByVal Application As Object, ByVal UnitType As Integer, ByVal PartNumber As String) As Properties
        Return TypeProperties(TypeIDOf(ComponentType, Application), "", PartNumber)
    End Function

    Public Function GetComponentDesignPropertiesInsertSymbolByID(ByVal ComponentTypeID As Integer, ByVal ApplicationID As Integer, ByVal UnitType As Integer) As Properties
        Return TypeDesignProperties(ComponentTypeID)
    End Function

    Public Function GetComponentDesignProperties(ByVal ComponentType As String, ByVal Application As Object, ByVal UnitType As Integer) As Properties
        Return TypeDesignProperties(TypeIDOf(ComponentType, Application))
    End Function

    Public Function GetComponentDesignPropertiesInsertSymbol(ByVal ComponentType As String, ByVal Application As Object, ByVal UnitType As Integer) As Properties
        Return TypeDesignProperties(TypeIDOf(ComponentType, Application))
    End Function

    Public Function GetModelPropertiesForApplicationNew(ByVal ModelCode As String, ByVal UnitType As Integer) As Properties
        ' The type comes from the model code itself, so no type or application needs to be given.
        Return TypeProperties(Number("SELECT ComponentTypeID FROM ModelCode WHERE ModelCode=@p0", ModelCode), ModelCode)
    End Function

    ''' <summary>Writes the values of the model properties; ModelCode, Manufacturer, BaseModel and PartNumber go to the model's own columns.</summary>
    Private Sub WriteModel(ByVal oCompData As Properties, ByVal ModelCodeID As Integer)
        For Each oSpec As PropertySpec In oCompData
            Dim sValue As String = If(oSpec.Value, String.Empty).ToString
            ' The test ignores case, so the name spliced into the UPDATE below is always one of
            ' the four model columns in some casing.
            Select Case oSpec.InternalName.ToUpperInvariant
                Case "MODELCODE", "MANUFACTURER", "BASEMODEL", "PARTNUMBER"
                    oConn.Exec("UPDATE ModelCode SET " & oSpec.InternalName & "=@p1 WHERE ModelCodeID=@p0", ModelCodeID, sValue)
                Case Else
                    Dim PropertyID As Integer = Number("SELECT PropertyID FROM Properties WHERE Scope='Component' AND IsDesign=0 AND InternalName=@p0", oSpec.InternalName)
                    ' Names that are not component model properties, such as design properties,
                    ' are skipped.
                    If PropertyID = 0 Then Continue For
                    ' Delete then insert keeps at most one value per model and property. An empty
                    ' value only deletes, which clears the property.
                    oConn.Exec("DELETE FROM ModelPropertyValue WHERE ModelCodeID=@p0 AND PropertyID=@p1", ModelCodeID, PropertyID)
                    If sValue <> String.Empty Then oConn.Exec("INSERT INTO ModelPropertyValue(ModelCodeID, PropertyID, Value) VALUES(@p0,@p1,@p2)", ModelCodeID, PropertyID, sValue)
            End Select
        Next
    End Sub

    Public Function UpdateComponentData(ByVal oCompData As Properties, ByVal ModelCodeID As Integer, ByRef Message As String, ByVal UnitType As Integer, ByVal Overwrite As Boolean) As Boolean
        ' UpdateComponentData refuses an unknown model ID and reports it in Message instead of
        ' creating the model.
        If Number("SELECT COUNT(*) FROM ModelCode WHERE ModelCodeID=@p0", ModelCodeID) = 0 Then
            Message = "Model " & ModelCodeID & " not found"
            Return False
        End If
        WriteModel(oCompData, ModelCodeID)
        Return True
    End Function

    ''' <summary>Adds a model of the component type; its ModelCode property must be set and new to the library.</summary>
    Public Function InsertCompData(ByVal oCompData As Properties, ByVal ComponentTypeID As Integer, ByVal ApplicationID As Integer, ByVal UnitType As Integer, ByVal Overwrite As Boolean) As Boolean
        Dim oCode As PropertySpec = oCompData("ModelCode")
        ' If the ModelCode property is missing, null or blank, nothing is written.
        If oCode Is Nothing OrElse If(oCode.Value, "").ToString.Trim = String.Empty Then Return False
        Dim ModelCodeID As Integer = getModelCodeIDbyModelCode(oCode.Value.ToString)
        ' An existing model is rejected unless Overwrite is set. When it is set, the values are
        ' written over it and its component type is not changed.
        If ModelCodeID > 0 And Not Overwrite Then Return False
        If ModelCodeID = 0 Then
            ModelCodeID = oConn.NewID("ModelCode", "ModelCodeID")
            ' The new row starts with empty Manufacturer, BaseModel and PartNumber, which
            ' WriteModel then fills from the properties.
            oConn.Exec("INSERT INTO ModelCode(ModelCodeID, ModelCode, ComponentTypeID, Manufacturer, BaseModel, PartNumber, ApplicationID) VALUES(@p0,@p1,@p2,'','','',@p3)", ModelCodeID, oCode.Value.ToString, ComponentTypeID, ApplicationID)
        End If
        WriteModel(oCompData, ModelCodeID)
        Return True
    End Function

    ''' <summary>Saves the accessory as a model of its component type (added, or updated when its model code is known).</summary>
    Public Function SaveAccessory(ByVal oAccessory As Accessory, ByVal Application As String, ByVal UnitType As Integer) As Boolean
        Dim ApplicationID As Integer = ApplicationIDOf(Application)
        ' Overwrite is always True here, so a known model code updates that model.
        Return InsertCompData(oAccessory.ModelData, GetCompTypeIDFromCompType(oAccessory.ComponentType, ApplicationID), ApplicationID, UnitType, True)
    End Function

    Public Function SaveAccessories(ByVal oAccessories As Accessories, ByVal Application As String, ByVal UnitType As Integer) As Boolean
        Dim bSaved As Boolean = True
        For Each oAccessory As Accessory In oAccessories
            ' The save is called first, so each accessory is still saved after an earlier failure.
            ' The result is False if any save fails, and an empty collection gives True.
            bSaved = SaveAccessory(oAccessory, Application, UnitType) And bSaved
        Next
        Return bSaved
    End Function
#End Region
End Class
