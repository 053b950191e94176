Imports HyDrawDataManagerForApp
''' <summary>
''' Applications, symbol libraries, units and unit conversions of the component library
''' (CUtility.DataPath\CUtility.LibraryName): the Applications, Libraries, UnitCategory, Units,
''' UnitConversion and Settings tables.
''' </summary>
Public Class HyDrawGenData
    Implements IDisposable
    Private oConn As HyDrawDataBase

    ''' <summary>The value type of a property whose values carry a unit.</summary>
    Public Enum ProprtyValueDataType
        Dimensional = HyDrawSystem.PropertySpec.EnumDataType.Double
    End Enum

    Public Sub New()
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oConn = New HyDrawDataBase(oUtility.DataPath & "\" & oUtility.LibraryName)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oConn.Dispose()
    End Sub

    Private Function Value(ByVal Sql As String, ParamArray Values() As Object) As Object
        Return oConn.Scalar(Sql, Values)
    End Function

#Region "Applications and libraries"
    ''' <summary>The applications, the name first (callers list column 0).</summary>
    Public Function GetApplications() As DataTable
        Return oConn.Table("SELECT ApplicationName, ApplicationID, InternalName FROM Applications ORDER BY ApplicationID")
    End Function

    Public Function GetApplicationID(ByVal ApplicationName As String) As Integer
        Return CInt(If(Value("SELECT ApplicationID FROM Applications WHERE ApplicationName=@p0 OR InternalName=@p0", ApplicationName), 0))
    End Function

    ''' <summary>The application names, as a property's selection list.</summary>
    Public Function GetApplicationList() As String()
        Return GetApplications().AsEnumerable.Select(Function(r) r("ApplicationName").ToString).ToArray
    End Function

    Public Function GetApplicationName(ByVal ApplicationID As Integer) As String
        Return CStr(If(Value("SELECT ApplicationName FROM Applications WHERE ApplicationID=@p0", ApplicationID), String.Empty))
    End Function

    Public Function GetLibraryID(ByVal LibraryName As String) As Integer
        Return CInt(If(Value("SELECT LibraryID FROM Libraries WHERE LibraryName=@p0", LibraryName), 0))
    End Function

    Public Function GetLibraryName(ByVal LibraryID As Integer) As String
        Return CStr(If(Value("SELECT LibraryName FROM Libraries WHERE LibraryID=@p0", LibraryID), String.Empty))
    End Function

    Public Function GetParentLibraryID(ByVal LibraryName As String) As Integer
        Return CInt(If(Value("SELECT ParentLibraryID FROM Libraries WHERE LibraryName=@p0", LibraryName), 0))
    End Function

    Public Function GetLibraryDetail(ByVal LibraryID As Integer) As DataTable
        Return oConn.Table("SELECT * FROM Libraries WHERE LibraryID=@p0", LibraryID)
    End Function

    ''' <summary>The library of that name, with its ID also under the column name ID.</summary>
    Public Function GetLibraryDetails(ByVal LibraryName As String) As DataTable
        Return oConn.Table("SELECT LibraryID AS ID, * FROM Libraries WHERE LibraryName=@p0", LibraryName)
    End Function

    ''' <summary>Every library, in ID order, with its ID also under the column name ID.</summary>
    Public Function GetLibraryDetailsList() As DataTable
        Return oConn.Table("SELECT LibraryID AS ID, * FROM Libraries ORDER BY LibraryID")
    End Function
#End Region

#Region "Units"
    Public Function GetCurrentDataUnitType() As HyDrawSystem.Utilities.EnumUnitType
        Return CType(CInt(Val(If(Value("SELECT Value FROM Settings WHERE Name='CurrentUnitType'"), "0"))), HyDrawSystem.Utilities.EnumUnitType)
    End Function

    Public Function GetUnitsTable() As DataTable
        Return oConn.Table("SELECT UnitID, InternalName, DisplayName, UnitCategoryID, UnitPrecision, UnitType, IsDefault FROM Units ORDER BY UnitID")
    End Function

    Public Function GetUnitConversiontable() As DataTable
        Return oConn.Table("SELECT FromUnitID, ToUnitID, MultiplicationFactor FROM UnitConversion")
    End Function

    Public Function GetUnitsCategories() As DataTable
        Return oConn.Table("SELECT UnitCategoryID, InternalName, DisplayName, UnitIDMetric, UnitIDImperial FROM UnitCategory ORDER BY UnitCategoryID")
    End Function

    ''' <summary>The unit categories with the library's unit setting (CurrentUnitType).</summary>
    Public Function GetUnitCategoryWithUnitSetting() As DataTable
        Return oConn.Table("SELECT UnitCategoryID, InternalName, DisplayName, UnitIDMetric, UnitIDImperial, (SELECT Value FROM Settings WHERE Name='CurrentUnitType') AS CurrentUnitType FROM UnitCategory ORDER BY UnitCategoryID")
    End Function

    Public Function GetUnitWithUnitPrecision() As DataTable
        Return oConn.Table("SELECT UnitID, InternalName, DisplayName, UnitCategoryID, UnitPrecision FROM Units ORDER BY UnitID")
    End Function

    Public Function GetUnitsByCategoryID(ByVal CategoryID As Integer) As DataTable
        Return oConn.Table("SELECT DisplayName AS Unit, InternalName, UnitID, UnitPrecision, UnitType FROM Units WHERE UnitCategoryID=@p0 ORDER BY UnitID", CategoryID)
    End Function

    Public Function IsUnitCategoryExist(ByVal CategoryID As Integer) As Boolean
        Return Value("SELECT 1 FROM UnitCategory WHERE UnitCategoryID=@p0", CategoryID) IsNot Nothing
    End Function

    Public Function GetCategoryIDByInternalName(ByVal InternalName As String) As Integer
        Return CInt(If(Value("SELECT UnitCategoryID FROM UnitCategory WHERE InternalName=@p0", InternalName), 0))
    End Function

    ''' <summary>One row a unit category of the table (column UnitCategory): UnitCategoryID, InternalName, UnitIDMetric, UnitIDImperial, CurrentUnitType.</summary>
    Public Function GetUnitDetailsForProperties(ByVal PropertyUnitCategories As DataTable) As DataTable
        If PropertyUnitCategories Is Nothing Then Return Nothing
        Dim IDs() As Object = PropertyUnitCategories.AsEnumerable.Select(Function(r) r("UnitCategory")).Distinct.ToArray
        Return oConn.Table("SELECT UnitCategoryID, InternalName, UnitIDMetric, UnitIDImperial, (SELECT Value FROM Settings WHERE Name='CurrentUnitType') AS CurrentUnitType FROM UnitCategory WHERE UnitCategoryID IN (@p0)", CObj(IDs))
    End Function

    Public Function GetUnitID(ByVal DisplayName As String) As Integer
        Return CInt(If(Value("SELECT UnitID FROM Units WHERE DisplayName=@p0", DisplayName), 0))
    End Function

    Public Function GetUnitCatIDByUnitDisplayname(ByVal DisplayName As String) As Integer
        Return CInt(If(Value("SELECT UnitCategoryID FROM Units WHERE DisplayName=@p0", DisplayName), 0))
    End Function

    Public Function GetUnitIDByInternalName(ByVal InternalName As String) As Integer
        Return CInt(If(Value("SELECT UnitID FROM Units WHERE InternalName=@p0", InternalName), 0))
    End Function

    Public Function GetUnitInternalName(ByVal DisplayName As String) As String
        Return CStr(If(Value("SELECT InternalName FROM Units WHERE DisplayName=@p0 OR InternalName=@p0", DisplayName), String.Empty))
    End Function

    Public Function GetUnitDisplayName(ByVal InternalName As String) As String
        Return CStr(If(Value("SELECT DisplayName FROM Units WHERE InternalName=@p0", InternalName), String.Empty))
    End Function

    ''' <summary>The default unit (display name) of the category, given by its internal or display name, in the unit system.</summary>
    Public Function GetDefaultUnit(ByVal Category As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As String
        Return CStr(If(Value("SELECT u.DisplayName FROM Units u JOIN UnitCategory c ON c.UnitCategoryID=u.UnitCategoryID WHERE (c.InternalName=@p0 OR c.DisplayName=@p0) AND u.UnitType=@p1 AND u.IsDefault=1", Category, CInt(UnitType)), String.Empty))
    End Function

    ''' <summary>Converts between two units (by ID) of a category, rounded to the target unit's precision; the value is returned unchanged when no conversion is known.</summary>
    Public Function GetConvertedValue(ByVal Value As String, ByVal FromUnitID As Integer, ByVal ToUnitID As Integer) As String
        Dim dValue As Double
        If FromUnitID = ToUnitID OrElse Not Double.TryParse(Value, dValue) Then Return Value
        Dim oFactor As Object = Me.Value("SELECT MultiplicationFactor FROM UnitConversion WHERE FromUnitID=@p0 AND ToUnitID=@p1", FromUnitID, ToUnitID)
        If oFactor Is Nothing Then Return Value
        Dim Precision As Integer = CInt(If(Me.Value("SELECT UnitPrecision FROM Units WHERE UnitID=@p0", ToUnitID), 2))
        Return Math.Round(dValue * CDbl(oFactor), Precision).ToString
    End Function

    Private Function DataUnitID(ByVal CategoryID As Integer) As Integer
        Return CInt(If(Value("SELECT CASE @p1 WHEN 1 THEN UnitIDImperial ELSE UnitIDMetric END FROM UnitCategory WHERE UnitCategoryID=@p0", CategoryID, CInt(GetCurrentDataUnitType())), 0))
    End Function

    Private Function UnitIDOf(ByVal Unit As Object) As Integer
        If IsNumeric(Unit) Then Return CInt(Unit)
        Return CInt(If(Value("SELECT UnitID FROM Units WHERE InternalName=@p0 OR DisplayName=@p0", Unit), 0))
    End Function

    ''' <summary>From the library's unit of the category to the given unit (internal name, display name or ID).</summary>
    Public Function GetConvertedValueFromDBUnit(ByVal Value As Object, ByVal ToUnit As Object, ByVal CategoryID As Integer, Optional ByVal PrecisionRow As Object = Nothing, Optional ByVal FromRow As Object = Nothing) As String
        Return GetConvertedValue(If(Value, "").ToString, DataUnitID(CategoryID), UnitIDOf(ToUnit))
    End Function

    ''' <summary>From the given unit to the library's unit of the category.</summary>
    Public Function GetConvertedValueToDBUnit(ByVal Value As Object, ByVal FromUnit As Object, ByVal CategoryID As Integer, Optional ByVal PrecisionRow As Object = Nothing, Optional ByVal ToRow As Object = Nothing) As String
        Return GetConvertedValue(If(Value, "").ToString, UnitIDOf(FromUnit), DataUnitID(CategoryID))
    End Function

    ''' <summary>Every unit: UnitID, DisplayName, UnitPrecision, InternalName.</summary>
    Public Function GetAllUnits() As DataTable
        Return oConn.Table("SELECT UnitID, DisplayName, UnitPrecision, InternalName FROM Units ORDER BY UnitID")
    End Function
#End Region

#Region "Connection lines"
    ''' <summary>ISO 1219 line styles for the hydraulic connection types: pilot and drain lines dashed, working lines continuous.</summary>
    Public Sub UpdateConnectionLineAsperISO()
        oConn.Exec("UPDATE ConnectionType SET LineType=CASE WHEN InternalName LIKE @p0 OR InternalName LIKE @p1 THEN @p2 ELSE @p3 END WHERE ApplicationType<>@p4", "%Pilot%", "%Drain%", "Dashed", "Continuous", "Electrical")
    End Sub

    ''' <summary>The model or design properties (DisplayName, InternalName) linked to the physical line types, given as one string "A','B".</summary>
    Private Function LineTypeProperties(ByVal LineTypes As String, ByVal Design As Boolean) As DataTable
        Return oConn.Table("SELECT DISTINCT p.DisplayName, p.InternalName, p.SortKey FROM Properties p JOIN ConnTypeProperty l ON l.PropertyID=p.PropertyID JOIN LineType t ON t.LineTypeID=l.LineTypeID " &
                           "WHERE (t.LineType IN (@p0) OR t.InternalName IN (@p0)) AND p.IsDesign=@p1 ORDER BY p.SortKey", CObj(Split(LineTypes, "','")), If(Design, 1, 0))
    End Function

    Public Function GetLinkedModelPropertiesToConnectionType(ByVal LineTypes As String) As DataTable
        Return LineTypeProperties(LineTypes, False)
    End Function

    Public Function GetLinkedDesignPropertiesToConnectionType(ByVal LineTypes As String) As DataTable
        Return LineTypeProperties(LineTypes, True)
    End Function
#End Region
End Class
