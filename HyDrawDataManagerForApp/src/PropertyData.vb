' A shared base for managers that each read one Scope of the Properties table from a library file
' through one HyDrawDataBase connection. It answers property names, IDs, data types, unit
' categories and default units, and the display-format definitions: DisplayProperty rows with
' their ordered DisplayPropertyInfo lines. Model and design properties share the Properties table,
' told apart by IsDesign, so the design lookups add IsDesign=1. Single-value lookups go through
' Text, Number and Exists, which turn a missing row into an empty string, 0 or False. ToProperties
' and ScopeProperties build a Properties collection of PropertySpec objects from such rows for a
' derived class.
Imports HyDrawSystem

''' <summary>
''' The property, unit and display-format lookups that the component, connection-line and port
''' managers share; each reads the Properties rows of its own Scope.
''' </summary>
Public MustInherit Class PropertyData
    Implements IDisposable
    ''' <summary>
    ''' Public, so other code can query the same open file; Dispose closes it.
    ''' </summary>
    Public oConn As HyDrawDataBase
    Protected Scope As String
    ''' <summary>
    ''' ToProperties reads these columns by name, so any query that feeds it must select them.
    ''' </summary>
    Protected Const PropertyColumns As String = "PropertyID, InternalName, DisplayName, PropertyDataType, UnitCategory, SortKey"

    Protected Sub New(ByVal FilePath As String, ByVal PropertyScope As String)
        oConn = New HyDrawDataBase(FilePath)
        Scope = PropertyScope
    End Sub

    Public ReadOnly Property ErrorInDataConnection() As Boolean
        Get
            Return oConn.ErrorInDataConnection
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        oConn.Dispose()
    End Sub

    Protected Function Text(ByVal Sql As String, ParamArray Values() As Object) As String
        ' Values is passed on as the ParamArray itself, so @p0 and @p1 keep the caller's
        ' positions. No row or a NULL gives an empty string.
        Dim oValue As Object = oConn.Scalar(Sql, Values)
        Return If(oValue Is Nothing, String.Empty, oValue.ToString)
    End Function

    Protected Function Number(ByVal Sql As String, ParamArray Values() As Object) As Integer
        Dim oValue As Object = oConn.Scalar(Sql, Values)
        ' No row or a NULL gives 0; a non-numeric value makes CInt throw.
        Return If(oValue Is Nothing, 0, CInt(oValue))
    End Function

    Protected Function Exists(ByVal Sql As String, ParamArray Values() As Object) As Boolean
        ' True when the query returns any row; the queries select 1, so only the row count
        ' matters.
        Return oConn.Table(Sql, Values).Rows.Count > 0
    End Function

    Public Function GetProperties() As DataTable
        ' Model properties only, in SortKey order.
        Return oConn.Table("SELECT " & PropertyColumns & " FROM Properties WHERE Scope=@p0 AND IsDesign=0 ORDER BY SortKey", Scope)
    End Function

    Public Function GetPropertyID(ByVal DisplayName As String) As Integer
        ' Matches either the display name or the internal name, so either can be passed; when
        ' several rows match, the first one wins.
        Return Number("SELECT PropertyID FROM Properties WHERE Scope=@p0 AND (DisplayName=@p1 OR InternalName=@p1)", Scope, DisplayName)
    End Function

    Public Function GetPropertyDisplayName(ByVal PropertyID As Integer, Optional ByVal UnitType As Integer = -1) As String
        ' Looks across all scopes, since the ID names one row.
        Return Text("SELECT DisplayName FROM Properties WHERE PropertyID=@p0", PropertyID)
    End Function

    Public Function GetPropertyDisplayName(ByVal InternalName As String, Optional ByVal UnitType As Integer = -1) As String
        ' Not limited to the scope or to model properties; an unknown name gives an empty string
        ' before the fallback below.
        Dim sName As String = Text("SELECT DisplayName FROM Properties WHERE InternalName=@p0", InternalName)
        ' The model's own columns are named as the library names them (as a model's properties name them).
        If sName = String.Empty AndAlso {"MODELCODE", "MANUFACTURER", "BASEMODEL", "PARTNUMBER"}.Contains(InternalName.ToUpperInvariant) Then sName = InternalName
        Return sName
    End Function

    Public Function GetPortPropertyDisplayName(ByVal InternalName As String) As String
        Return GetPropertyDisplayName(InternalName)
    End Function

    Public Function GetPropertyInternalName(ByVal PropertyID As Integer) As String
        Return Text("SELECT InternalName FROM Properties WHERE PropertyID=@p0", PropertyID)
    End Function

    Public Function GetPropertyInternalName(ByVal DisplayName As String) As String
        ' Unlike the ID overload, this lookup is limited to this Scope.
        Return Text("SELECT InternalName FROM Properties WHERE Scope=@p0 AND DisplayName=@p1", Scope, DisplayName)
    End Function

    Public Function GetDesignPropertyDisplayName(ByVal PropertyID As Integer) As String
        ' Empty when the ID names a model property.
        Return Text("SELECT DisplayName FROM Properties WHERE IsDesign=1 AND PropertyID=@p0", PropertyID)
    End Function

    Public Function GetDesignPropertyDisplayName(ByVal InternalName As String) As String
        Return Text("SELECT DisplayName FROM Properties WHERE IsDesign=1 AND InternalName=@p0", InternalName)
    End Function

    Public Function GetDesignPropertyInternalName(ByVal DisplayName As String) As String
        Return Text("SELECT InternalName FROM Properties WHERE IsDesign=1 AND Scope=@p0 AND DisplayName=@p1", Scope, DisplayName)
    End Function

    Public Function GetDesignPropertyInternalName(ByVal PropertyID As Integer) As String
        Return Text("SELECT InternalName FROM Properties WHERE IsDesign=1 AND PropertyID=@p0", PropertyID)
    End Function

    Public Function GetPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        ' 0 when the name is unknown or has no unit category.
        Return Number("SELECT UnitCategory FROM Properties WHERE InternalName=@p0", InternalName)
    End Function

    Public Function GetPropertyUnitCategoryID(ByVal PropertyID As Integer) As Integer
        Return Number("SELECT UnitCategory FROM Properties WHERE PropertyID=@p0", PropertyID)
    End Function

    Public Function GetDesignPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        Return Number("SELECT UnitCategory FROM Properties WHERE IsDesign=1 AND InternalName=@p0", InternalName)
    End Function

    ''' <summary>The display name of the category's default unit in the given unit system.</summary>
    Public Function GetPropertyUnits(ByVal InternalName As String, ByVal UnitType As Integer) As String
        ' Joins the property to the units of its category and keeps that unit system's default
        ' unit. The answer is an empty string when the property has no category or the category
        ' has no default unit.
        Return Text("SELECT u.DisplayName FROM Units u JOIN Properties p ON p.UnitCategory=u.UnitCategoryID WHERE p.InternalName=@p0 AND u.UnitType=@p1 AND u.IsDefault=1", InternalName, UnitType)
    End Function

    Public Function GetDesignPropertyUnits(ByVal InternalName As String, ByVal UnitType As Integer) As String
        ' The same query as GetPropertyUnits: design properties are in the same table, so no
        ' IsDesign filter is applied.
        Return GetPropertyUnits(InternalName, UnitType)
    End Function

    Public Function GetPropertyDataTypeID(ByVal InternalName As String) As Integer
        Return Number("SELECT PropertyDataType FROM Properties WHERE InternalName=@p0", InternalName)
    End Function

    Public Function GetDesignPropertyDataTypeID(ByVal InternalName As String) As Integer
        Return Number("SELECT PropertyDataType FROM Properties WHERE IsDesign=1 AND InternalName=@p0", InternalName)
    End Function

    Public Function isDesignProperty(ByVal InternalName As String) As Boolean
        Return Exists("SELECT 1 FROM Properties WHERE IsDesign=1 AND InternalName=@p0", InternalName)
    End Function

    Public Function IsNumericProperty(ByVal InternalName As String) As Boolean
        ' Whether a property is numeric comes from the IsNumeric flag of its data type row.
        Return Exists("SELECT 1 FROM Properties p JOIN PropertyDataType d ON d.PropertyDataTypeID=p.PropertyDataType WHERE d.IsNumeric=1 AND p.InternalName=@p0", InternalName)
    End Function

    Public Function IsNumericProperty(ByVal PropertyID As Integer) As Boolean
        Return Exists("SELECT 1 FROM Properties p JOIN PropertyDataType d ON d.PropertyDataTypeID=p.PropertyDataType WHERE d.IsNumeric=1 AND p.PropertyID=@p0", PropertyID)
    End Function

    Public Function GetDisplayableModelProperties() As DataTable
        ' Like GetProperties, narrowed to IsDisplayable=1.
        Return oConn.Table("SELECT " & PropertyColumns & " FROM Properties WHERE Scope=@p0 AND IsDesign=0 AND IsDisplayable=1 ORDER BY SortKey", Scope)
    End Function

    Public Function GetDisplayableDesignProperties() As DataTable
        Return oConn.Table("SELECT " & PropertyColumns & " FROM Properties WHERE Scope=@p0 AND IsDesign=1 AND IsDisplayable=1 ORDER BY SortKey", Scope)
    End Function

    ''' <summary>One row a property name: InternalName, UnitCategory.</summary>
    Public Function GetPropertyUnitCategoryIDFromInternalName(ByVal InternalName() As String) As DataTable
        ' CObj makes the name array a single value that becomes the IN list. Names that are
        ' unknown or have no unit category (0 or below) give no row.
        Return oConn.Table("SELECT InternalName, UnitCategory FROM Properties WHERE UnitCategory>0 AND InternalName IN (@p0)", CObj(InternalName))
    End Function

    Public Function GetUnitCategorywithInternalName() As DataTable
        Return oConn.Table("SELECT InternalName, UnitCategory FROM Properties WHERE Scope=@p0 AND UnitCategory>0", Scope)
    End Function

    Public Function GetUnitCategorywithInternalNameForDisplayFormat(ByVal Prop1 As String, ByVal Prop2 As String, ByVal Prop3 As String) As DataTable
        ' A Nothing among the three names binds as NULL, which matches nothing, and a repeated
        ' name still gives one row per matching property.
        Return oConn.Table("SELECT InternalName, UnitCategory FROM Properties WHERE InternalName IN (@p0)", CObj(New String() {Prop1, Prop2, Prop3}))
    End Function

    Public Function GetDisplayProperties() As DataTable
        Return oConn.Table("SELECT DisplayPropID, InternalName, DisplayName FROM DisplayProperty WHERE Scope=@p0", Scope)
    End Function

    Public Function GetDisplayPropertyIDByInternalName(ByVal InternalName As String) As Integer
        Return Number("SELECT DisplayPropID FROM DisplayProperty WHERE InternalName=@p0", InternalName)
    End Function

    Public Function GetDisplayPropertyInfo(ByVal DisplayPropID As Integer) As DataTable
        ' The lines come in PropIndex order.
        Return oConn.Table("SELECT DisplayPropID, PropertyID, IsDesignProp AS isDesignProperty, Prefix, Suffix, ShowUnit, PropIndex FROM DisplayPropertyInfo WHERE DisplayPropID=@p0 ORDER BY PropIndex", DisplayPropID)
    End Function

    ''' <summary>The format lines of the display properties in the first column of the given table, with each property's names and unit category and the display property's internal name
    ''' (design properties stand in Properties too, so their Design* columns name the same row).</summary>
    Public Function GetDisplayPropertyInfoWithPropDetails(ByVal DisplayPropIDs As DataTable) As DataTable
        ' Only column 0 of each row is read; an empty table gives IN (NULL) and so no rows.
        Dim IDs As New List(Of Object)
        For Each oRow As DataRow In DisplayPropIDs.Rows
            IDs.Add(oRow(0))
        Next
        ' The inner joins drop lines whose property or display property row is missing. Rows are
        ' grouped by display property and ordered by PropIndex within each group.
        Return oConn.Table("SELECT i.DisplayPropID, i.PropertyID, i.IsDesignProp AS isDesignProperty, i.Prefix, i.Suffix, i.ShowUnit, i.PropIndex, p.InternalName, p.DisplayName, p.UnitCategory, p.PropertyDataType, " &
                           "p.InternalName AS DesignInternalName, p.DisplayName AS DesignDispName, p.UnitCategory AS DesignUnitCat, d.InternalName AS DisplayPropInternalName " &
                           "FROM DisplayPropertyInfo i JOIN Properties p ON p.PropertyID=i.PropertyID JOIN DisplayProperty d ON d.DisplayPropID=i.DisplayPropID WHERE i.DisplayPropID IN (@p0) ORDER BY i.DisplayPropID, i.PropIndex", CObj(IDs.ToArray))
    End Function

    Public Function GetDisplayPropertyWithUnitCategory() As DataTable
        ' One row for each format line of each display property in the scope, joined to its
        ' property; a display property with no lines is left out by the inner join.
        Return oConn.Table("SELECT d.InternalName, d.DisplayName, d.DisplayPropID, i.PropertyID, i.IsDesignProp AS isDesignProperty, i.Prefix, i.Suffix, i.ShowUnit, i.PropIndex, " &
                           "p.InternalName AS PropertyInternalName, p.DisplayName AS PropertyDisplayName, p.UnitCategory FROM DisplayProperty d JOIN DisplayPropertyInfo i ON i.DisplayPropID=d.DisplayPropID JOIN Properties p ON p.PropertyID=i.PropertyID WHERE d.Scope=@p0", Scope)
    End Function
End Class

Partial Public MustInherit Class PropertyData
    ''' <summary>
    ''' One PropertySpec a row of a property query (PropertyID, InternalName, DisplayName,
    ''' PropertyDataType, UnitCategory, SortKey[, IsDesign]), its value taken from Values by
    ''' internal name when given.
    ''' </summary>
    Protected Shared Function ToProperties(ByVal oRows As DataTable, Optional ByVal Values As DataRow = Nothing, Optional ByVal Design As Boolean = False) As Properties
        Dim oProperties As New Properties
        For Each oRow As DataRow In oRows.Rows
            Dim oSpec As New PropertySpec(oRow("InternalName").ToString, oRow("DisplayName").ToString)
            ' CInt throws on a NULL PropertyDataType, UnitCategory or SortKey, so these columns
            ' must hold numbers.
            oSpec.Datatype = CInt(oRow("PropertyDataType"))
            oSpec.UnitCategory = CInt(oRow("UnitCategory"))
            oSpec.SortKey = CInt(oRow("SortKey"))
            ' With Design set, every spec is a design property. Otherwise an IsDesign column, when
            ' the query has one, decides row by row, and without that column every spec is a model
            ' property.
            oSpec.DesignProperty = Design OrElse (oRows.Columns.Contains("IsDesign") AndAlso CInt(oRow("IsDesign")) = 1)
            ' A value is taken only when Values has a column named as the internal name; a NULL
            ' there becomes an empty string.
            If Values IsNot Nothing AndAlso Values.Table.Columns.Contains(oSpec.InternalName) Then oSpec.Value = If(Values(oSpec.InternalName) Is DBNull.Value, String.Empty, Values(oSpec.InternalName))
            ' InitalValue takes whatever Value holds after the step above.
            oSpec.InitalValue = oSpec.Value
            oProperties.AddProperty(oSpec)
        Next
        Return oProperties
    End Function

    Protected Function ScopeProperties(ByVal Design As Boolean) As Properties
        ' IsDesign is compared as 1 or 0. No Values row is passed, so no spec gets a value from
        ' data.
        Return ToProperties(oConn.Table("SELECT " & PropertyColumns & " FROM Properties WHERE Scope=@p0 AND IsDesign=@p1 ORDER BY SortKey", Scope, If(Design, 1, 0)), Nothing, Design)
    End Function
End Class
