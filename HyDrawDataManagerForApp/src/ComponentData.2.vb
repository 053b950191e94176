Partial Public Class ComponentData
#Region "Component types, groups and manufacturers"
    Public Function GetComponentType(ByVal ApplicationID As Integer, ByVal IsSubSystem As Boolean, ByVal PartialName As String) As DataTable
        Return oConn.Table(TypeColumns & "WHERE (@p0=0 OR ApplicationID=@p0) AND IsSubSystem=@p1 AND ComponentType LIKE @p2 ORDER BY ComponentType", ApplicationID, If(IsSubSystem, 1, 0), "%" & PartialName & "%")
    End Function

    Public Function GetComponentTypeWithPartialName(ByVal ApplicationID As Integer, ByVal IsSubSystem As Boolean, ByVal PartialCompType As String) As DataTable
        Return GetComponentType(ApplicationID, IsSubSystem, PartialCompType)
    End Function

    Public Function GetComponentTypeWithPartialName(ByVal IsSubSystem As Boolean, ByVal PartialCompType As String) As DataTable
        Return GetComponentType(0, IsSubSystem, PartialCompType)
    End Function

    Public Function GetComponentTypesWithSymbol(ByVal ApplicationID As Integer, ByVal IsSubSystem As Boolean) As DataTable
        Return oConn.Table(TypeColumns & "WHERE ApplicationID=@p0 AND IsSubSystem=@p1 AND ComponentTypeID IN (SELECT m.ComponentTypeID FROM ModelCode m JOIN ModelSymbol s ON s.ModelCodeID=m.ModelCodeID) ORDER BY ComponentType", ApplicationID, If(IsSubSystem, 1, 0))
    End Function

    Public Function GetComponentTypeAcce(ByVal ApplicationID As Integer) As DataTable
        Return oConn.Table(TypeColumns & "WHERE ApplicationID=@p0 AND IsAccessory=1 ORDER BY ComponentType", ApplicationID)
    End Function

    ''' <summary>The names of the component types with these IDs (column 0), with their IDs (column 1).</summary>
    Public Function GetComponentTypeNames(ByVal ComponentTypeIDs As DataTable) As DataTable
        Return oConn.Table("SELECT ComponentType, ComponentTypeID FROM ComponentType WHERE ComponentTypeID IN (@p0) ORDER BY ComponentType", CObj(ComponentTypeIDs.AsEnumerable.Select(Function(r) r(0)).ToArray))
    End Function

    Public Function CompTypeExists(ByVal ComponentType As String, ByVal ApplicationID As Integer) As Boolean
        Return Exists("SELECT 1 FROM ComponentType WHERE ComponentType=@p0 AND ApplicationID=@p1", ComponentType, ApplicationID)
    End Function

    Public Function GetCompTypeIDFromCompType(ByVal CompType As Object, ByVal ApplicationID As Integer) As Integer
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
        Return oConn.Table("SELECT " & PropertyColumns & " FROM Properties WHERE Scope='Component' AND IsDesign=0 AND PropertyID IN (SELECT PropertyID FROM CompTypeProperty t JOIN ComponentType c ON c.ComponentTypeID=t.ComponentTypeID WHERE c.ApplicationID=@p0 GROUP BY PropertyID HAVING COUNT(*)=(SELECT COUNT(*) FROM ComponentType WHERE ApplicationID=@p0)) ORDER BY SortKey", ApplicationID)
    End Function

    ''' <summary>The properties every accessory type (of an application, of the types in a table, or of one type) has, after the model's own columns (as TypeProperties gives them).</summary>
    Private Function AccessoryCommon(ByVal TypeFilter As String, ParamArray Values() As Object) As DataTable
        Dim oTable As DataTable = oConn.Table("SELECT " & PropertyColumns & " FROM Properties WHERE IsDesign=0 AND PropertyID IN (SELECT PropertyID FROM CompTypeProperty t JOIN ComponentType c ON c.ComponentTypeID=t.ComponentTypeID WHERE c.IsAccessory=1 AND " & TypeFilter &
                           " GROUP BY PropertyID HAVING COUNT(*)=(SELECT COUNT(*) FROM ComponentType c WHERE c.IsAccessory=1 AND " & TypeFilter & ")) ORDER BY SortKey", Values)
        For Each sName As String In {"PartNumber", "BaseModel", "Manufacturer", "ModelCode"}
            Dim oRow As DataRow = oTable.NewRow()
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
        Return oConn.Table("SELECT " & PropertyColumns & ", SearchOperator, SearchDeviation, LinkedModelPropertyID AS ModelPropertyID FROM Properties WHERE IsDesign=1 AND InternalName=@p0", InternalName)
    End Function

    Public Function GetPropertyDetailsByID(ByVal PropertyID As Integer) As DataTable
        Return oConn.Table("SELECT * FROM Properties WHERE PropertyID=@p0", PropertyID)
    End Function

    Public Function GetPermanentProperty(ByVal ModelCodeID As Integer) As DataTable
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
        Return CDbl(If(oConn.Scalar("SELECT SearchDeviation FROM Properties WHERE IsDesign=1 AND InternalName=@p0", InternalName), 0))
    End Function

    Public Function GetDesignPropLinkedModelPropertyID(ByVal InternalName As String) As Integer
        Return Number("SELECT LinkedModelPropertyID FROM Properties WHERE IsDesign=1 AND InternalName=@p0", InternalName)
    End Function
#End Region

#Region "Master tables"
    Private Function MasterTableName(ByVal TableName As String) As String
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

    Public Function SelectPumpMotorAdaptor(ByVal FTFLength As Double, ByVal FrameSize As String, ByVal PumpMount As String, ByVal ApplicationID As Integer) As DataTable
        ' No frame size or pump mount (no motor or pump beside the adaptor) leaves it out, as in the search below.
        Return oConn.Table("SELECT * FROM PumpMotorAdaptor WHERE (@p0='' OR FrameSize=@p0) AND (@p1='' OR PumpMount=@p1) AND (@p2<=0 OR FTFLength>=@p2) AND ApplicationID=@p3 ORDER BY FTFLength", If(FrameSize, ""), If(PumpMount, ""), FTFLength, ApplicationID)
    End Function

    Public Function SelectPumpMotorAdaptor(ByVal Manufacturers As String(), ByVal ModelCodeOrPartNumber As String, ByVal FTFLength As Double, ByVal FrameSize As String, ByVal PumpMount As String, ByVal SearchCriteria As String(), ByVal SearchCondition As String(), ByVal IsModelCodeSearch As Boolean, ByVal ApplicationID As Integer, ByVal IsItalian As Boolean) As DataTable
        Dim Makers() As Object = AsArray(Manufacturers)
        Dim oTable As DataTable = oConn.Table("SELECT * FROM PumpMotorAdaptor WHERE (@p0='' OR FrameSize=@p0) AND (@p1='' OR PumpMount=@p1) AND (@p2<=0 OR FTFLength>=@p2) AND ApplicationID=@p3 AND (@p4=0 OR Manufacturer IN (@p5)) AND " &
                                              If(IsModelCodeSearch, "ModelCode", "PartNumber") & " LIKE @p6 ORDER BY FTFLength", If(FrameSize, ""), If(PumpMount, ""), FTFLength, ApplicationID, Makers.Length, Makers, "%" & If(ModelCodeOrPartNumber, "") & "%")
        ApplySearchCriteria(oTable, SearchCriteria, SearchCondition)
        Return oTable
    End Function

    Public Function SelectOrificeData(ByVal ApplicationID As Integer, ByVal ComponentTypeID As Integer, ByVal UnitType As Integer) As DataTable
        Return oConn.Table("SELECT OrificeID, Diameter, Description FROM Orifice WHERE ApplicationID=@p0 AND ComponentTypeID=@p1 ORDER BY Diameter", ApplicationID, ComponentTypeID)
    End Function

    Public Function isDataAlreadyMigrated() As Boolean
        Return Text("SELECT Value FROM Settings WHERE Name='DataMigrated'") = "1"
    End Function

    Public Function isDataAlreadyMigratedIn700() As Boolean
        Return Text("SELECT Value FROM Settings WHERE Name='DataMigratedIn700'") = "1"
    End Function

    ''' <summary>The shipped library is already in the current form, so there is nothing to bring up to date; a library file given by path must open.</summary>
    Public Function UpdatetoCAD2018(Optional ByVal Path As String = "") As Boolean
        Return Not ErrorInDataConnection AndAlso isDataAlreadyMigrated()
    End Function

    Public Function UpdatetoCAD2019(Optional ByVal Path As String = "") As Boolean
        Return Not ErrorInDataConnection AndAlso isDataAlreadyMigratedIn700()
    End Function
#End Region
End Class
