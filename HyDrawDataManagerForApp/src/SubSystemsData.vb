' Manages a sub-system library held in one database, and reads application names, units and
' data-type flags from a second component library. The constructor opens both connections, Dispose
' closes them, and ErrorInDataConnection reports whether either one failed. The private Text,
' Number and Exists helpers run parameterised queries on the sub-system database, binding @p0,
' @p1… to their arguments in order, and turn a missing result into an empty string, zero or False.
' A search runs a base query, then PopulateOptionalProperties adds one column per stored property
' value, then FilterDataByPropertyValue removes rows. Property values are written only through
' SetValue; the second part of the class converts these rows to Properties objects and writes them
' back.
Imports HyDrawCAD2024_Utility
Imports HyDrawSystem

''' <summary>
''' The sub-system library (CUtility.SubsystemDatabaseName in the sub-system path): categories,
''' sub-systems (a drawing with a model code), their properties and values, and the master values
''' of list properties. Application names come from the component library in the data path.
''' </summary>
Partial Public Class SubSystemsData
    Implements IDisposable
    ''' <summary>
    ''' The sub-system database; every query except application, unit and data-type lookups runs
    ''' here.
    ''' </summary>
    Private oConn As HyDrawDataBase
    ''' <summary>
    ''' The component library, which holds the Applications, Units and PropertyDataType tables.
    ''' </summary>
    Private oLibrary As HyDrawDataBase
    ''' <summary>
    ''' Ends in a space so callers can append a WHERE clause directly. The LEFT JOIN keeps a
    ''' sub-system whose CategoryID matches no category, with a null CategoryName.
    ''' GetSubSystemProperties(ModelCode…) reads these column names by name.
    ''' </summary>
    Private Const SubSystemColumns As String = "SELECT s.SubSystemID, s.DrawingName, c.CategoryName, s.ModelCode, s.Description, s.Manufacturer, s.ApplicationID FROM SubSystem s LEFT JOIN Category c ON c.CategoryID=s.CategoryID "
    ''' <summary>
    ''' PropertiesOf reads InternalName, DisplayName, PropertyDataType, UnitCategory and SortKey
    ''' from these columns by name. The trailing space lets callers append WHERE or ORDER BY.
    ''' </summary>
    Private Const PropertyColumns As String = "SELECT PropertyID, InternalName, DisplayName, PropertyDataType, UnitCategory, IsMandatory, SortKey, UsedWithHydraulic, UsedWithPneumatic, UsedWithElectrical, TableName FROM SubSystemProperty "

    ''' <summary>
    ''' Each file path is the folder joined with a backslash to a file name taken from oUtility.
    ''' Both connections belong to this object and are released by Dispose.
    ''' </summary>
    Public Sub New(ByVal SubSystemPath As String, ByVal DataPath As String, ByVal oUtility As CUtility, ByVal Mode As Integer)
        oConn = New HyDrawDataBase(SubSystemPath & "\" & oUtility.SubsystemDatabaseName)
        oLibrary = New HyDrawDataBase(DataPath & "\" & oUtility.LibraryName)
    End Sub

    Public ReadOnly Property ErrorInDataConnection() As Boolean
        Get
            ' Or evaluates both flags, and the result is True if either database failed to open.
            Return oConn.ErrorInDataConnection Or oLibrary.ErrorInDataConnection
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Both connections are closed, so the object cannot run queries afterwards.
        oConn.Dispose()
        oLibrary.Dispose()
    End Sub

    ''' <summary>
    ''' No row gives Nothing, which becomes an empty string. A NULL column comes back as DBNull,
    ''' whose ToString is also empty.
    ''' </summary>
    Private Function Text(ByVal Sql As String, ParamArray Values() As Object) As String
        Return If(oConn.Scalar(Sql, Values), String.Empty).ToString
    End Function

    ''' <summary>
    ''' No row gives 0, and callers such as SetValue treat 0 as not found.
    ''' </summary>
    Private Function Number(ByVal Sql As String, ParamArray Values() As Object) As Integer
        Return CInt(If(oConn.Scalar(Sql, Values), 0))
    End Function

    ''' <summary>
    ''' Loads the matching rows and reports whether there is at least one. The callers select only
    ''' the constant 1.
    ''' </summary>
    Private Function Exists(ByVal Sql As String, ParamArray Values() As Object) As Boolean
        Return oConn.Table(Sql, Values).Rows.Count > 0
    End Function

#Region "Categories"
    Public Function GetCategory() As DataTable
        Return oConn.Table("SELECT CategoryID, CategoryName FROM Category ORDER BY CategoryName")
    End Function

    ''' <summary>
    ''' Gives 0 when no category has this name.
    ''' </summary>
    Public Function GetCategoryID(ByVal CategoryName As String) As Integer
        Return Number("SELECT CategoryID FROM Category WHERE CategoryName=@p0", CategoryName)
    End Function

    Public Function IsCategoryExist(ByVal CategoryName As String) As Boolean
        Return Exists("SELECT 1 FROM Category WHERE CategoryName=@p0", CategoryName)
    End Function

    ''' <summary>
    ''' The inner join makes this True only when some sub-system refers to the category.
    ''' DeleteCategory does not check this itself.
    ''' </summary>
    Public Function IsCategoryUsed(ByVal CategoryName As String) As Boolean
        Return Exists("SELECT 1 FROM SubSystem s JOIN Category c ON c.CategoryID=s.CategoryID WHERE c.CategoryName=@p0", CategoryName)
    End Function

    ''' <summary>
    ''' Exec returns the number of affected rows, so success means exactly one row was inserted.
    ''' </summary>
    Public Function AddCategory(ByVal CategoryName As String) As Boolean
        Return oConn.Exec("INSERT INTO Category(CategoryName) VALUES(@p0)", CategoryName) = 1
    End Function

    Public Function UpdateCategory(ByVal CategoryID As Integer, ByVal CategoryName As String) As Boolean
        ' The name is @p1 and the ID is @p0, bound by position from the argument list.
        Return oConn.Exec("UPDATE Category SET CategoryName=@p1 WHERE CategoryID=@p0", CategoryID, CategoryName) = 1
    End Function

    Public Function UpdateCategory(ByVal OldName As String, ByVal NewName As String) As Boolean
        ' If several categories share OldName, all of them are renamed, but the count is above 1
        ' and the result is False.
        Return oConn.Exec("UPDATE Category SET CategoryName=@p1 WHERE CategoryName=@p0", OldName, NewName) = 1
    End Function

    Public Function DeleteCategory(ByVal CategoryID As Integer) As Boolean
        ' Sub-systems keep their CategoryID after the delete, and the LEFT JOIN in
        ' SubSystemColumns then shows their category name as null.
        Return oConn.Exec("DELETE FROM Category WHERE CategoryID=@p0", CategoryID) = 1
    End Function
#End Region

#Region "Sub-systems"
    Public Function GetSubsystemID(ByVal ModelCode As String) As Integer
        ' Gives 0 for an unknown model code. AddSubSystem(Properties…) relies on this lookup right
        ' after its insert.
        Return Number("SELECT SubSystemID FROM SubSystem WHERE ModelCode=@p0", ModelCode)
    End Function

    Public Function GetDrawingName(ByVal SubSystemID As Integer) As String
        Return Text("SELECT DrawingName FROM SubSystem WHERE SubSystemID=@p0", SubSystemID)
    End Function

    Public Function GetApplicationID(ByVal SubSystemID As Integer) As String
        ' Returned as text, although GetApplicationName takes an Integer. No row or a NULL value
        ' gives "".
        Return Text("SELECT ApplicationID FROM SubSystem WHERE SubSystemID=@p0", SubSystemID)
    End Function

    Public Function GetApplicationName(ByVal ApplicationID As Integer) As String
        Return CStr(If(oLibrary.Scalar("SELECT ApplicationName FROM Applications WHERE ApplicationID=@p0", ApplicationID), String.Empty))
    End Function

    Private Function ApplicationIDOf(ByVal Application As String) As Integer
        ' Matches either the application name or its internal name. An unknown name gives 0, which
        ' is then stored as the sub-system's ApplicationID.
        Return CInt(If(oLibrary.Scalar("SELECT ApplicationID FROM Applications WHERE ApplicationName=@p0 OR InternalName=@p0", Application), 0))
    End Function

    Public Function GetManufacturers() As DataTable
        ' DISTINCT removes repeats. The <> '' test also drops NULL manufacturers, because a
        ' comparison with NULL is never true in SQL.
        Return oConn.Table("SELECT DISTINCT Manufacturer FROM SubSystem WHERE Manufacturer<>'' ORDER BY Manufacturer")
    End Function

    Public Function IsModelCodeExist(ByVal ModelCode As String) As Boolean
        Return Exists("SELECT 1 FROM SubSystem WHERE ModelCode=@p0", ModelCode)
    End Function

    Public Function AddSubSystem(ByVal DrawingName As String, ByVal Category As String, ByVal ModelCode As String, ByVal Description As String, ByVal Manufacturer As String, ByVal Application As String) As Boolean
        ' The category is created if needed before the INSERT's arguments are evaluated, so
        ' GetCategoryID finds it. Uniqueness of the model code is not checked in this overload.
        If Not IsCategoryExist(Category) Then AddCategory(Category)
        Return oConn.Exec("INSERT INTO SubSystem(DrawingName, CategoryID, ModelCode, Description, Manufacturer, ApplicationID) VALUES(@p0,@p1,@p2,@p3,@p4,@p5)", DrawingName, GetCategoryID(Category), ModelCode, Description, Manufacturer, ApplicationIDOf(Application)) = 1
    End Function

    Public Function DeleteSubSystem(ByVal SubSystemID As Integer) As Boolean
        ' Property values are removed first so none stay behind for a deleted sub-system. Only the
        ' second delete decides the result.
        oConn.Exec("DELETE FROM SubSystemPropertyValue WHERE SubSystemID=@p0", SubSystemID)
        Return oConn.Exec("DELETE FROM SubSystem WHERE SubSystemID=@p0", SubSystemID) = 1
    End Function

    ''' <summary>Deletes the sub-system and its drawing SymbolLibraryPath\SymbolLibrary\DrawingName.dwg.</summary>
    Public Function DeleteSubSystemFolder(ByVal SubSystemID As Integer, ByVal SymbolLibraryPath As String, ByVal SymbolLibrary As String) As Boolean
        ' The path must be built before the row is deleted, because GetDrawingName reads that row.
        ' For example, ("C:\Lib", "Valves") with drawing V1 gives C:\Lib\Valves\V1.dwg.
        Dim sDrawing As String = IO.Path.Combine(SymbolLibraryPath, SymbolLibrary, GetDrawingName(SubSystemID) & ".dwg").Replace("\"c, IO.Path.DirectorySeparatorChar)
        ' For an unknown ID the drawing name is "", but the delete affects 0 rows, so the method
        ' returns before touching any file.
        If Not DeleteSubSystem(SubSystemID) Then Return False
        ' A missing drawing file is not an error, and the result is still True.
        If IO.File.Exists(sDrawing) Then IO.File.Delete(sDrawing)
        Return True
    End Function

    ''' <summary>
    ''' The sub-systems of a category (blank = all), manufacturer and part of a model code, one row
    ''' each with one column a property, then narrowed by up to three property ranges.
    ''' </summary>
    Public Function SearchSubSystemsForCAD(ByVal CategoryName As String, ByVal Manufacturer As String, ByVal ModelCode As String, ByVal ApplicationID As Integer, ByVal UnitType As Integer,
                                           ByVal Param1 As String, ByVal Param1Value1 As String, ByVal Param1Value2 As String, ByVal Param2 As String, ByVal Param2Value1 As String, ByVal Param2Value2 As String,
                                           ByVal Param3 As String, ByVal Param3Value1 As String, ByVal Param3Value2 As String) As DataTable
        ' Each blank filter switches itself off through its "='' OR" test, and Nothing arguments
        ' become "". ModelCode is wrapped for a substring match: "V1" becomes "%V1%", and a blank
        ' code becomes "%%", which matches every non-null code. ApplicationID 0 means any
        ' application.
        Dim oTable As DataTable = oConn.Table(SubSystemColumns & "WHERE (@p0='' OR c.CategoryName=@p0) AND (@p1='' OR s.Manufacturer=@p1) AND s.ModelCode LIKE @p2 AND (@p3=0 OR s.ApplicationID=@p3) ORDER BY s.ModelCode",
                                              If(CategoryName, ""), If(Manufacturer, ""), "%" & If(ModelCode, "") & "%", ApplicationID)
        ' The property columns must exist before filtering, because the filter reads them by
        ' internal name.
        PopulateOptionalProperties(oTable)
        ' Each filter narrows the result of the one before it. A filter with a blank name or blank
        ' Value1 leaves the table unchanged.
        FilterDataByPropertyValue(oTable, Param1, Param1Value1, Param1Value2)
        FilterDataByPropertyValue(oTable, Param2, Param2Value1, Param2Value2)
        FilterDataByPropertyValue(oTable, Param3, Param3Value1, Param3Value2)
        Return oTable
    End Function

    ''' <summary>Adds one column a property (by internal name) to a table of sub-systems and fills in their values.</summary>
    Public Sub PopulateOptionalProperties(ByRef TempTable As DataTable)
        ' Runs one value query per row. Columns are added as property names first appear, so rows
        ' without a value hold DBNull in that column.
        For Each oRow As DataRow In TempTable.Rows
            For Each oValue As DataRow In oConn.Table("SELECT p.InternalName, v.Value FROM SubSystemPropertyValue v JOIN SubSystemProperty p ON p.PropertyID=v.PropertyID WHERE v.SubSystemID=@p0 ORDER BY p.SortKey", oRow("SubSystemID")).Rows
                ' Object type lets values of different kinds share a column.
                If Not TempTable.Columns.Contains(oValue(0).ToString) Then TempTable.Columns.Add(oValue(0).ToString, GetType(Object))
                oRow(oValue(0).ToString) = oValue(1)
            Next
        Next
    End Sub

    ''' <summary>Keeps the rows whose property value lies from Value1 to Value2 (numbers), or equals Value1 (text, or with no Value2).</summary>
    Public Sub FilterDataByPropertyValue(ByRef DataToFilter As DataTable, ByVal Param As String, ByVal Value1 As String, ByVal Value2 As String)
        ' Value2 is optional; without Param or Value1 there is nothing to compare.
        If String.IsNullOrEmpty(Param) OrElse String.IsNullOrEmpty(Value1) Then Exit Sub
        ' ToArray takes a snapshot, so removing rows does not disturb the loop.
        For Each oRow As DataRow In DataToFilter.Rows.Cast(Of DataRow).ToArray
            ' If no row has this property, every cell compares as "". A non-empty Value1 then
            ' matches nothing, so every row is removed.
            Dim sCell As String = If(DataToFilter.Columns.Contains(Param), oRow(Param).ToString, String.Empty)
            Dim dCell, d1, d2 As Double
            Dim Keep As Boolean
            ' Both ends of the range are inclusive. With cell "12.5" and Value1 "10", Value2 "20"
            ' keeps the row, while a blank or non-numeric Value2 keeps it only if the cell equals
            ' 10. If Value1 is greater than Value2, no numeric row is kept.
            If Double.TryParse(sCell, dCell) And Double.TryParse(Value1, d1) Then
                Keep = If(Double.TryParse(Value2, d2), dCell >= d1 And dCell <= d2, dCell = d1)
            Else
                ' Reached when the cell or Value1 is not a number. "ABC" matches "abc", but
                ' partial matches do not count.
                Keep = String.Equals(sCell, Value1, StringComparison.OrdinalIgnoreCase)
            End If
            ' Rows.Remove takes the row out of the table entirely rather than marking it deleted.
            If Not Keep Then DataToFilter.Rows.Remove(oRow)
        Next
    End Sub

    Public Function GetSubSystemProperties(ByVal SubSystemID As String) As DataTable
        ' The inner join returns only properties that have a stored value for this sub-system.
        Return oConn.Table("SELECT p.PropertyID, p.InternalName, p.DisplayName, p.PropertyDataType, p.UnitCategory, p.IsMandatory, v.Value FROM SubSystemPropertyValue v JOIN SubSystemProperty p ON p.PropertyID=v.PropertyID WHERE v.SubSystemID=@p0 ORDER BY p.SortKey", SubSystemID)
    End Function

    Public Function GetCustPropDataBySubSystemID(ByVal SubSystemID As String, ByVal PropName As String) As String
        ' Matches on internal name or display name, and gives "" when neither has a value.
        Return Text("SELECT v.Value FROM SubSystemPropertyValue v JOIN SubSystemProperty p ON p.PropertyID=v.PropertyID WHERE v.SubSystemID=@p0 AND (p.InternalName=@p1 OR p.DisplayName=@p1)", SubSystemID, PropName)
    End Function

    Private Function SetValue(ByVal InternalName As String, ByVal SubSystemID As String, ByVal Value As String) As Boolean
        ' An unknown internal name gives 0, so nothing is written and the result is False.
        Dim PropertyID As Integer = Number("SELECT PropertyID FROM SubSystemProperty WHERE InternalName=@p0", InternalName)
        If PropertyID = 0 Then Return False
        ' The old value is deleted before the insert, so a write made here leaves one value per
        ' sub-system and property.
        oConn.Exec("DELETE FROM SubSystemPropertyValue WHERE SubSystemID=@p0 AND PropertyID=@p1", SubSystemID, PropertyID)
        Return oConn.Exec("INSERT INTO SubSystemPropertyValue(SubSystemID, PropertyID, Value) VALUES(@p0,@p1,@p2)", SubSystemID, PropertyID, Value) = 1
    End Function

    Public Function UpdateMandatoryProperty(ByVal InternalName As String, ByVal SubSystemID As String, ByVal Value As String) As Boolean
        ' Mandatory and optional values are stored the same way, and the IsMandatory flag is not
        ' checked.
        Return SetValue(InternalName, SubSystemID, Value)
    End Function

    Public Function UpdateOptionalProperty(ByVal InternalName As String, ByVal SubSystemID As String, ByVal Value As String) As Boolean
        Return SetValue(InternalName, SubSystemID, Value)
    End Function

    Public Function DeleteOptionalProperty(ByVal InternalName As String, ByVal SubSystemID As String) As Boolean
        ' Only non-mandatory properties match the sub-query. For a mandatory property nothing is
        ' deleted and the result is False.
        Return oConn.Exec("DELETE FROM SubSystemPropertyValue WHERE SubSystemID=@p0 AND PropertyID IN (SELECT PropertyID FROM SubSystemProperty WHERE InternalName=@p1 AND IsMandatory=0)", SubSystemID, InternalName) > 0
    End Function
#End Region

#Region "Properties and master values"
    Public Function GetProperties() As DataTable
        Return oConn.Table(PropertyColumns & "ORDER BY SortKey")
    End Function

    Public Function GetProperties(ByVal Application As String) As DataTable
        ' PNEUMATIC and ELECTRICAL are matched without regard to case. Any other application,
        ' including "Hydraulic" or "", uses the hydraulic flag. The column name is always one of
        ' these three fixed strings.
        Dim sColumn As String = If(Application.ToUpperInvariant = "PNEUMATIC", "UsedWithPneumatic", If(Application.ToUpperInvariant = "ELECTRICAL", "UsedWithElectrical", "UsedWithHydraulic"))
        Return oConn.Table(PropertyColumns & "WHERE " & sColumn & "=1 ORDER BY SortKey")
    End Function

    Public Function GetInternalName(ByVal PropertyID As Integer) As String
        Return Text("SELECT InternalName FROM SubSystemProperty WHERE PropertyID=@p0", PropertyID)
    End Function

    Public Function GetInternalName(ByVal DisplayName As String) As String
        Return Text("SELECT InternalName FROM SubSystemProperty WHERE DisplayName=@p0", DisplayName)
    End Function

    Public Function GetPropertyDisplayName(ByVal InternalName As String, Optional ByVal UnitType As Integer = -1) As String
        Dim sName As String = Text("SELECT DisplayName FROM SubSystemProperty WHERE InternalName=@p0", InternalName)
        ' A negative UnitType returns the bare display name. Otherwise the default unit is added
        ' in braces, so Pressure with unit bar gives "Pressure {bar}", and no unit leaves the name
        ' as it is.
        If UnitType < 0 Then Return sName
        Dim sUnit As String = GetPropertyUnits(InternalName, UnitType)
        Return If(sUnit = String.Empty, sName, sName & " {" & sUnit & "}")
    End Function

    Public Function GetPropertyUnits(ByVal InternalName As String, ByVal UnitType As Integer) As String
        ' The unit category comes from the sub-system database and the unit from the library. The
        ' result is the category's default unit for UnitType, or "" if there is none.
        Return CStr(If(oLibrary.Scalar("SELECT DisplayName FROM Units WHERE UnitCategoryID=@p0 AND UnitType=@p1 AND IsDefault=1", GetPropertyUnitCategoryID(InternalName), UnitType), String.Empty))
    End Function

    Public Function GetPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        ' Gives 0 for an unknown property.
        Return Number("SELECT UnitCategory FROM SubSystemProperty WHERE InternalName=@p0", InternalName)
    End Function

    Public Function GetPropertyDataTypeID(ByVal InternalName As String) As Integer
        Return Number("SELECT PropertyDataType FROM SubSystemProperty WHERE InternalName=@p0", InternalName)
    End Function

    Public Function IsNumericProperty(ByVal InternalName As String) As Boolean
        Return IsNumericProperty(GetPropertyDataTypeID(InternalName))
    End Function

    Public Function IsNumericProperty(ByVal PropertyDataTypeID As Integer) As Boolean
        ' An unknown data type gives 0 and therefore False.
        Return CInt(If(oLibrary.Scalar("SELECT IsNumeric FROM PropertyDataType WHERE PropertyDataTypeID=@p0", PropertyDataTypeID), 0)) = 1
    End Function

    Public Function IsYesNoProperty(ByVal PropertyDataTypeID As Integer) As Boolean
        ' An unknown data type gives "", which does not equal "YesNo".
        Return CStr(If(oLibrary.Scalar("SELECT DataType FROM PropertyDataType WHERE PropertyDataTypeID=@p0", PropertyDataTypeID), "")) = "YesNo"
    End Function

    Public Function IsPropertyExist(ByVal DisplayName As String) As Boolean
        Return Exists("SELECT 1 FROM SubSystemProperty WHERE DisplayName=@p0", DisplayName)
    End Function

    Public Function IsSubSysPropertyExist(ByVal InternalName As String) As Boolean
        Return Exists("SELECT 1 FROM SubSystemProperty WHERE InternalName=@p0", InternalName)
    End Function

    Public Function IsMandatoryProperty(ByVal InternalName As String) As Boolean
        Return Exists("SELECT 1 FROM SubSystemProperty WHERE InternalName=@p0 AND IsMandatory=1", InternalName)
    End Function

    Public Function IsPropertyUsed(ByVal InternalName As String, ByVal ApplicationID As Integer) As Boolean
        ' Only values on sub-systems of the given application count.
        Return Exists("SELECT 1 FROM SubSystemPropertyValue v JOIN SubSystemProperty p ON p.PropertyID=v.PropertyID JOIN SubSystem s ON s.SubSystemID=v.SubSystemID WHERE p.InternalName=@p0 AND s.ApplicationID=@p1", InternalName, ApplicationID)
    End Function

    Public Function UpdateProperty(ByVal InternalName As String, ByVal DisplayName As String, ByVal DataType As Integer, ByVal UnitCategoryID As Integer, ByVal UsedWithHydraulic As Boolean, ByVal UsedWithPneumatic As Boolean, ByVal UsedWithElectrical As Boolean) As Boolean
        ' A new property is inserted with IsMandatory 0, SortKey one above the current maximum (1
        ' in an empty table, through IFNULL) and an empty TableName. The UPDATE then fills the
        ' rest, so a single call either creates or edits a property.
        If Not IsSubSysPropertyExist(InternalName) Then oConn.Exec("INSERT INTO SubSystemProperty(InternalName, IsMandatory, SortKey, TableName) VALUES(@p0, 0, (SELECT IFNULL(MAX(SortKey),0)+1 FROM SubSystemProperty), '')", InternalName)
        ' The Booleans are stored as 1 or 0 to match the "=1" tests in GetProperties(Application).
        Return oConn.Exec("UPDATE SubSystemProperty SET DisplayName=@p1, PropertyDataType=@p2, UnitCategory=@p3, UsedWithHydraulic=@p4, UsedWithPneumatic=@p5, UsedWithElectrical=@p6 WHERE InternalName=@p0",
                          InternalName, DisplayName, DataType, UnitCategoryID, If(UsedWithHydraulic, 1, 0), If(UsedWithPneumatic, 1, 0), If(UsedWithElectrical, 1, 0)) = 1
    End Function

    Public Function UpdateSortKey(ByVal InternalName As String, ByVal SortKey As Integer) As Boolean
        Return oConn.Exec("UPDATE SubSystemProperty SET SortKey=@p1 WHERE InternalName=@p0", InternalName, SortKey) = 1
    End Function

    Public Function GetModelPropertyValues(ByVal InternalName As String) As DataTable
        ' Master values are keyed by internal name, not by PropertyID.
        Return oConn.Table("SELECT Value FROM MasterPropertyValue WHERE InternalName=@p0 ORDER BY Value", InternalName)
    End Function

    Public Function InsertMasterPropertyValue(ByVal InternalName As String, ByVal Value As String) As Boolean
        ' Duplicates are not checked here; IsMasterPropertyValueExists can check beforehand.
        Return oConn.Exec("INSERT INTO MasterPropertyValue(InternalName, Value) VALUES(@p0,@p1)", InternalName, Value) = 1
    End Function

    Public Function UpdateMasterPropertyValue(ByVal InternalName As String, ByVal OldValue As String, ByVal NewValue As String) As Boolean
        ' Stored values of every sub-system using the property are renamed first, so they keep
        ' matching the list. Only the master update decides the result, so a value that is in use
        ' but missing from the master list is still renamed, and the result is False.
        oConn.Exec("UPDATE SubSystemPropertyValue SET Value=@p2 WHERE Value=@p1 AND PropertyID IN (SELECT PropertyID FROM SubSystemProperty WHERE InternalName=@p0)", InternalName, OldValue, NewValue)
        Return oConn.Exec("UPDATE MasterPropertyValue SET Value=@p2 WHERE InternalName=@p0 AND Value=@p1", InternalName, OldValue, NewValue) > 0
    End Function

    Public Function DeletePropertyValueFromMaster(ByVal InternalName As String, ByVal Value As String) As Boolean
        ' Stored sub-system values are left as they are; IsMasterPropValueUsed reports whether any
        ' still use the value.
        Return oConn.Exec("DELETE FROM MasterPropertyValue WHERE InternalName=@p0 AND Value=@p1", InternalName, Value) > 0
    End Function

    Public Function IsMasterPropValueUsed(ByVal InternalName As String, ByVal Value As String) As Boolean
        Return Exists("SELECT 1 FROM SubSystemPropertyValue v JOIN SubSystemProperty p ON p.PropertyID=v.PropertyID WHERE p.InternalName=@p0 AND v.Value=@p1", InternalName, Value)
    End Function

    Public Function IsMasterPropertyValueExists(ByVal TableName As String, ByVal FieldName As String, ByVal Value As String) As Boolean
        ' FieldName is compared against the InternalName column.
        Return Exists("SELECT 1 FROM MasterPropertyValue WHERE InternalName=@p0 AND Value=@p1", FieldName, Value)
    End Function

    Public Function GetMasterPropertyID(ByVal TableName As String, ByVal ColumnName As String, ByVal Value As String) As Integer
        ' rowid is SQLite's implicit row key, and 0 means the value is not in the list.
        Return Number("SELECT rowid FROM MasterPropertyValue WHERE InternalName=@p0 AND Value=@p1", ColumnName, Value)
    End Function

    Public Function GetCurrentDataUnitType() As Integer
        ' Val reads the leading number of the stored text, so a missing setting gives "" and then
        ' 0.
        Return CInt(Val(Text("SELECT Value FROM Settings WHERE Name='CurrentUnitType'")))
    End Function

    Public Function SetCurrentUnit(ByVal UnitType As Integer) As Boolean
        ' The setting is stored as text. Only an existing row is updated, so without the row the
        ' result is False.
        Return oConn.Exec("UPDATE Settings SET Value=@p0 WHERE Name='CurrentUnitType'", CInt(UnitType).ToString) = 1
    End Function
#End Region
End Class

Partial Public Class SubSystemsData
    ''' <summary>
    ''' Builds one PropertySpec per row in the given order. A value is filled only when the Values
    ''' row has a column with that internal name, and DBNull becomes "". InitalValue then records
    ''' the loaded value alongside Value.
    ''' </summary>
    Private Function PropertiesOf(ByVal oRows As DataTable, ByVal Values As DataRow) As Properties
        Dim oProperties As New Properties
        For Each oRow As DataRow In oRows.Rows
            Dim oSpec As New PropertySpec(oRow("InternalName").ToString, oRow("DisplayName").ToString)
            oSpec.Datatype = CInt(oRow("PropertyDataType"))
            oSpec.UnitCategory = CInt(oRow("UnitCategory"))
            oSpec.SortKey = CInt(oRow("SortKey"))
            If Values IsNot Nothing AndAlso Values.Table.Columns.Contains(oSpec.InternalName) Then oSpec.Value = If(Values(oSpec.InternalName) Is DBNull.Value, String.Empty, Values(oSpec.InternalName))
            oSpec.InitalValue = oSpec.Value
            oProperties.AddProperty(oSpec)
        Next
        Return oProperties
    End Function

    ''' <summary>The properties of the sub-system with the model code and their values; SubsystemTypeProp gets the sub-system's own fields.</summary>
    Public Function GetSubSystemProperties(ByVal ModelCode As String, ByVal UnitType As Integer, ByRef SubsystemTypeProp As Properties) As Properties
        ' Fixed fields and property columns end up on the same row.
        Dim oTable As DataTable = oConn.Table(SubSystemColumns & "WHERE s.ModelCode=@p0", ModelCode)
        PopulateOptionalProperties(oTable)
        ' For an unknown model code there is no row: the fixed fields become "" and application ID
        ' 1 is used.
        Dim oRow As DataRow = If(oTable.Rows.Count > 0, oTable.Rows(0), Nothing)
        SubsystemTypeProp = New Properties
        For Each sName As String In New String() {"ModelCode", "Manufacturer", "Description", "CategoryName", "DrawingName"}
            ' These names must match the column names of SubSystemColumns; CategoryName comes from
            ' the join.
            SubsystemTypeProp.AddProperty(New PropertySpec(sName, sName) With {.Value = If(oRow Is Nothing, "", oRow(sName).ToString)})
        Next
        ' The property list follows the application's flags: ApplicationID gives the library name,
        ' which selects the column in GetProperties. An unknown ID gives "", which falls back to
        ' hydraulic.
        Return PropertiesOf(GetProperties(GetApplicationName(CInt(If(oRow Is Nothing, 1, oRow("ApplicationID"))))), oRow)
    End Function

    Public Function GetHyDrawSubSystemProperties(ByVal Application As String, ByRef SubsystemTypeProp As Properties, ByVal UnitType As Integer) As Properties
        SubsystemTypeProp = New Properties
        For Each sName As String In New String() {"ModelCode", "Manufacturer", "Description", "CategoryName", "DrawingName"}
            SubsystemTypeProp.AddProperty(New PropertySpec(sName, sName))
        Next
        ' No values are passed, so each property keeps PropertySpec's own default value.
        Return PropertiesOf(GetProperties(Application), Nothing)
    End Function

    Private Sub WriteValues(ByVal SubSystemData As Properties, ByVal SubSystemID As Integer)
        For Each oSpec As PropertySpec In SubSystemData
            ' Only these three names update SubSystem columns, and the Select Case limits which
            ' name is joined into the SQL. CategoryName and DrawingName are not written here. Any
            ' other name is stored only if it is a defined property; otherwise it is skipped.
            Select Case oSpec.InternalName.ToUpperInvariant
                Case "MODELCODE", "MANUFACTURER", "DESCRIPTION"
                    oConn.Exec("UPDATE SubSystem SET " & oSpec.InternalName & "=@p1 WHERE SubSystemID=@p0", SubSystemID, If(oSpec.Value, "").ToString)
                Case Else
                    If IsSubSysPropertyExist(oSpec.InternalName) Then SetValue(oSpec.InternalName, SubSystemID.ToString, If(oSpec.Value, "").ToString)
            End Select
        Next
    End Sub

    Public Function UpdatesubSystem(ByVal SubSystemData As Properties, ByVal SubSystemID As Integer, ByVal Category As String, ByVal UnitType As Integer) As Boolean
        If Not IsCategoryExist(Category) Then AddCategory(Category)
        ' The category is set first; 0 affected rows means the sub-system does not exist, so no
        ' values are written.
        If oConn.Exec("UPDATE SubSystem SET CategoryID=@p1 WHERE SubSystemID=@p0", SubSystemID, GetCategoryID(Category)) = 0 Then Return False
        WriteValues(SubSystemData, SubSystemID)
        Return True
    End Function

    Public Function AddSubSystem(ByVal SubSystemData As Properties, ByVal DrawingName As String, ByVal Application As String, ByVal Category As String, ByVal UnitType As Integer) As Boolean
        Dim oCode As PropertySpec = SubSystemData("ModelCode")
        ' Without a ModelCode property the drawing name becomes the code, so drawing "V1" is
        ' stored as model code "V1".
        Dim sCode As String = If(oCode Is Nothing, DrawingName, If(oCode.Value, "").ToString)
        ' An existing code is rejected before any insert. Description and Manufacturer are
        ' inserted blank and then filled by WriteValues.
        If IsModelCodeExist(sCode) OrElse Not AddSubSystem(DrawingName, Category, sCode, "", "", Application) Then Return False
        ' The new ID is found by the model code just inserted.
        WriteValues(SubSystemData, GetSubsystemID(sCode))
        Return True
    End Function
End Class
