' Reads and updates a connection-line database through parameterised SQL, in which the arguments
' after each statement fill @p0, @p1 and so on in order. It covers connection types with their
' drawing attributes, physical line types, the display properties and properties linked to them,
' and pipe and tube sizes. Each public member is one query, or a thin filter over one, run through
' the base class's oConn and the helpers Number, Text, Exists and ToProperties. The class adds no
' state of its own beyond two query prefixes, so its methods need no call order. The first part
' returns DataTables; the second turns property rows into Properties objects through ToProperties.
Imports HyDrawCAD2024_Utility
Imports HyDrawSystem

''' <summary>How UpdateConnectionLine treats the connection type it is given.</summary>
Public Enum EnumImportState
    Update
End Enum

''' <summary>
''' Connection-line types (pressure, return, pilot lines, cables), the physical line types (tube,
''' pipe, hose) linked to them, their properties and display formats, and the pipe and tube sizes.
''' </summary>
Partial Public Class ConnectionLineData
    Inherits PropertyData
    ''' <summary>
    ''' Shared column list for ConnectionType queries; it ends with a space so callers can append a
    ''' WHERE or ORDER BY clause directly.
    ''' </summary>
    Private Const TypeColumns As String = "SELECT ConnectionTypeID, InternalName, DisplayName, Color, LineType, LineWeight, Layer, ApplicationType FROM ConnectionType "
    ''' <summary>
    ''' Joins display properties to their connection-type links; callers append a WHERE on
    ''' l.ConnectionTypeID and l.LineTypeID, or first a further JOIN, which is why it stops after
    ''' the join.
    ''' </summary>
    Private Const LinkedDisplay As String = "SELECT d.DisplayPropID, d.InternalName, d.DisplayName FROM DisplayProperty d JOIN ConnTypeDisplayProperty l ON l.DisplayPropID=d.DisplayPropID "

    Public Sub New(ByVal DataPath As String, ByVal oUtility As CUtility, ByVal ReadOnlyData As Boolean)
        ' The data location is DataPath and the utility's LibraryName joined by a backslash,
        ' handed to the base class together with "Connection".
        MyBase.New(DataPath & "\" & oUtility.LibraryName, "Connection")
    End Sub

    Public Function GetConnectionTypes(ByVal UnitType As Integer) As DataTable
        Return oConn.Table(TypeColumns & "ORDER BY ConnectionTypeID")
    End Function

    Public Function GetConnectionTypeData(ByVal InternalName As String) As DataTable
        ' Returns every row with that InternalName, so the table is empty when the name is
        ' unknown.
        Return oConn.Table(TypeColumns & "WHERE InternalName=@p0", InternalName)
    End Function

    Public Function GetConnectionTypeID(ByVal InternalName As String) As Integer
        Return Number("SELECT ConnectionTypeID FROM ConnectionType WHERE InternalName=@p0", InternalName)
    End Function

    Public Function GetConnectionInternalName(ByVal DisplayName As String) As String
        Return Text("SELECT InternalName FROM ConnectionType WHERE DisplayName=@p0", DisplayName)
    End Function

    Public Function GetConnectionDisplayName(ByVal InternalName As String) As String
        Return Text("SELECT DisplayName FROM ConnectionType WHERE InternalName=@p0", InternalName)
    End Function

    Public Function UpdateConnectionLine(ByVal InternalName As String, ByVal ConnectionName As String, ByVal Color As String, ByVal LineType As String, ByVal LineWeight As Double, ByVal Layer As String, ByVal State As EnumImportState) As Boolean
        ' The weight is written with the invariant culture so the decimal separator is always a
        ' dot, e.g. 0.35 stays "0.35" under a locale that would write "0,35". The result is True
        ' only when Exec returns 1, so a name matching no row gives False.
        Return oConn.Exec("UPDATE ConnectionType SET DisplayName=@p1, Color=@p2, LineType=@p3, LineWeight=@p4, Layer=@p5 WHERE InternalName=@p0", InternalName, ConnectionName, Color, LineType, LineWeight.ToString(Globalization.CultureInfo.InvariantCulture), Layer) = 1
    End Function

    Public Function GetLineTyes() As DataTable
        Return oConn.Table("SELECT LineTypeID, LineType, InternalName, TableName FROM LineType ORDER BY LineTypeID")
    End Function

    Public Function GetLineTypeID(ByVal LineType As String) As Integer
        ' The one parameter is compared with both the display name and the internal name, so
        ' callers may pass either.
        Return Number("SELECT LineTypeID FROM LineType WHERE LineType=@p0 OR InternalName=@p0", LineType)
    End Function

    Public Function GetLineTypeInternalName(ByVal LineType As String) As String
        Return Text("SELECT InternalName FROM LineType WHERE LineType=@p0", LineType)
    End Function

    Public Function IsConnTypeLinkedToPhysicalConnectionType(ByVal ConnTypeID As String, ByVal LineTypeID As Integer) As Boolean
        Return Exists("SELECT 1 FROM ConnTypeLineType WHERE ConnectionTypeID=@p0 AND LineTypeID=@p1", ConnTypeID, LineTypeID)
    End Function

    Public Function GetConnectionLinkedDisplayProperties(ByVal ConnTypeID As Integer) As DataTable
        ' LineTypeID 0 selects the links made to the connection type itself rather than to one
        ' physical line.
        Return oConn.Table(LinkedDisplay & "WHERE l.ConnectionTypeID=@p0 AND l.LineTypeID=0", ConnTypeID)
    End Function

    Private Function LinkedDisplayOfApplication(ByVal ConnTypeID As Integer, ByVal ApplicationType As String) As DataTable
        ' The extra join to ConnectionType means rows come back only when the type's
        ' ApplicationType equals the given value; for any other application the table is empty.
        Return oConn.Table(LinkedDisplay & "JOIN ConnectionType c ON c.ConnectionTypeID=l.ConnectionTypeID WHERE l.ConnectionTypeID=@p0 AND l.LineTypeID=0 AND c.ApplicationType=@p1", ConnTypeID, ApplicationType)
    End Function

    Public Function GetConnectionLinkedDisplayPropertiesExternal(ByVal ConnTypeID As Integer) As DataTable
        Return LinkedDisplayOfApplication(ConnTypeID, "External")
    End Function

    Public Function GetConnectionLinkedDisplayPropertiesInternal(ByVal ConnTypeID As Integer) As DataTable
        Return LinkedDisplayOfApplication(ConnTypeID, "Internal")
    End Function

    Public Function GetConnectionLinkedDisplayPropertiesNewElectrical(ByVal ConnTypeID As Integer) As DataTable
        Return LinkedDisplayOfApplication(ConnTypeID, "Electrical")
    End Function

    Public Function GetConnectionLinkedDisplayPropertiesPhysicalConnectionChanged(ByVal ConnTypeID As Integer, ByVal LineTypeID As Integer) As DataTable
        Return oConn.Table(LinkedDisplay & "WHERE l.ConnectionTypeID=@p0 AND l.LineTypeID=@p1", ConnTypeID, LineTypeID)
    End Function

    Public Function GetConnectionDisplayPropertiesPhysicalConnectionChanged(ByVal LineType As String) As DataTable
        ' The line type is resolved through GetLineTypeID, so display or internal names both work.
        ' DISTINCT lists a display property once even when several connection types link it to
        ' this line type.
        Return oConn.Table("SELECT DISTINCT d.DisplayPropID, d.InternalName, d.DisplayName FROM DisplayProperty d JOIN ConnTypeDisplayProperty l ON l.DisplayPropID=d.DisplayPropID WHERE l.LineTypeID=@p0", GetLineTypeID(LineType))
    End Function

#Region "Pipes and tubes"
    Public Function GetPipeOrTubeMaterials(ByVal LineType As String) As DataTable
        Return oConn.Table("SELECT DISTINCT Material FROM PipeTube WHERE LineType=@p0 ORDER BY Material", LineType)
    End Function

    Public Function GetPipesOrTubes(ByVal LineType As String, ByVal Material As String) As DataTable
        ' Rows are sorted by inner diameter, so the smallest bore comes first.
        Return oConn.Table("SELECT LineID, Size, OD, ID, WallThickness, MaxPressure FROM PipeTube WHERE LineType=@p0 AND Material=@p1 ORDER BY ID", LineType, Material)
    End Function

    ''' <summary>Only the named columns (after LineID) of the pipes or tubes; unknown names are left out.</summary>
    Public Function GetPipesOrTubes(ByVal LineType As String, ByVal Material As String, ByVal Properties() As String) As DataTable
        Dim oTable As DataTable = GetPipesOrTubes(LineType, Material)
        ' The columns are copied to an array first because removing from the collection while
        ' enumerating it directly would throw.
        For Each oColumn As DataColumn In oTable.Columns.Cast(Of DataColumn).ToArray
            ' Ordinal 0, LineID, is always kept, and names match case-insensitively; with
            ' Properties {"od", "MaxPressure"} the table keeps LineID, OD and MaxPressure.
            If oColumn.Ordinal > 0 And Not Properties.Contains(oColumn.ColumnName, StringComparer.OrdinalIgnoreCase) Then oTable.Columns.Remove(oColumn)
        Next
        Return oTable
    End Function

    ''' <summary>The smallest pipes or tubes with at least the inner diameter that hold the pressure.</summary>
    Public Function SelectPipeOrTubeByPressureAndIDForApps(ByVal LineType As String, ByVal Material As String, ByVal InnerDiameter As Double, ByVal Pressure As Double, ByVal UnitType As Integer) As DataTable
        ' Both limits are inclusive. Sorting by ID and then WallThickness puts the smallest
        ' sufficient bore first, with the thinner wall first on a tie; for a request of 10 with
        ' rows of ID 8, 10 and 12, the 8 is dropped and the 10 leads.
        Return oConn.Table("SELECT LineID, Size, OD, ID, WallThickness, MaxPressure FROM PipeTube WHERE LineType=@p0 AND Material=@p1 AND ID>=@p2 AND MaxPressure>=@p3 ORDER BY ID, WallThickness", LineType, Material, InnerDiameter, Pressure)
    End Function

    ''' <summary>The first row of the line-type table for the line, without its LineID.</summary>
    Public Function GetValueOfOtherProperties(ByVal TableName As String, ByVal LineID As Integer) As Object
        ' The table name cannot be a parameter, so it is first looked up in the schema, and
        ' Nothing is returned when no such table exists.
        If oConn.GetSchema("Tables", New String() {Nothing, Nothing, TableName}).Rows.Count = 0 Then Return Nothing
        Dim oTable As DataTable = oConn.Table("SELECT * FROM [" & TableName & "] WHERE LineID=@p0", LineID)
        ' The table must have a LineID column, or Remove throws.
        oTable.Columns.Remove("LineID")
        Return oTable
    End Function
#End Region
End Class

Partial Public Class ConnectionLineData
    ''' <summary>The properties linked to the connection type (of the application when given; LineTypeID 0 = any physical line).</summary>
    Private Function TypeProperties(ByVal InternalName As String, ByVal Design As Boolean, Optional ByVal ApplicationType As String = "") As Properties
        ' When ApplicationType is empty, (@p2='' OR ...) turns off the application filter.
        ' IsDesign is compared with 1 or 0, and the rows are ordered by SortKey.
        Return ToProperties(oConn.Table("SELECT p.PropertyID, p.InternalName, p.DisplayName, p.PropertyDataType, p.UnitCategory, p.SortKey FROM Properties p JOIN ConnTypeProperty l ON l.PropertyID=p.PropertyID JOIN ConnectionType c ON c.ConnectionTypeID=l.ConnectionTypeID " &
                                        "WHERE c.InternalName=@p0 AND p.IsDesign=@p1 AND (@p2='' OR c.ApplicationType=@p2) ORDER BY p.SortKey", InternalName, If(Design, 1, 0), ApplicationType), Nothing, Design)
    End Function

    Public Function GetConnectionPropertiesForApps(ByVal InternalName As String, ByVal UnitType As Integer) As Properties
        Return TypeProperties(InternalName, False)
    End Function

    Public Function GetConnectionDesignPropertiesForApps(ByVal InternalName As String, ByVal UnitType As Integer) As Properties
        Return TypeProperties(InternalName, True)
    End Function

    Public Function GetConnectionModelPropertiesForAppsExternal(ByVal InternalName As String, ByVal UnitType As Integer) As Properties
        Return TypeProperties(InternalName, False, "External")
    End Function

    Public Function GetConnectionModelPropertiesForAppsInternal(ByVal InternalName As String, ByVal UnitType As Integer) As Properties
        Return TypeProperties(InternalName, False, "Internal")
    End Function

    Public Function GetConnectionModelPropertiesForAppsElectrical(ByVal InternalName As String, ByVal UnitType As Integer) As Properties
        Return TypeProperties(InternalName, False, "Electrical")
    End Function

    Public Function GetConnectionDesignPropertiesForAppsExternal(ByVal InternalName As String, ByVal UnitType As Integer) As Properties
        Return TypeProperties(InternalName, True, "External")
    End Function

    Public Function GetConnectionDesignPropertiesForAppsInternal(ByVal InternalName As String, ByVal UnitType As Integer) As Properties
        Return TypeProperties(InternalName, True, "Internal")
    End Function

    Public Function GetConnectionDesignPropertiesForAppsNewElectrical(ByVal InternalName As String, ByVal UnitType As Integer) As Properties
        Return TypeProperties(InternalName, True, "Electrical")
    End Function

    ''' <summary>The properties of a physical line type: its own (ConnTypeProperty with that LineTypeID) and the columns of its pipe/tube table.</summary>
    Private Function LineTypeProperties(ByVal LineType As String, ByVal Design As Boolean) As Properties
        ' Only links carrying this line type's LineTypeID count. DISTINCT keeps a property once
        ' when several connection types link it to the same line type.
        Return ToProperties(oConn.Table("SELECT DISTINCT p.PropertyID, p.InternalName, p.DisplayName, p.PropertyDataType, p.UnitCategory, p.SortKey FROM Properties p JOIN ConnTypeProperty l ON l.PropertyID=p.PropertyID " &
                                        "WHERE l.LineTypeID=@p0 AND p.IsDesign=@p1 ORDER BY p.SortKey", GetLineTypeID(LineType), If(Design, 1, 0)), Nothing, Design)
    End Function

    Public Function GetConnectionModelPropertiesForPhysicalConnectionChanged(ByVal UnitType As Integer, ByVal LineType As String) As Properties
        Return LineTypeProperties(LineType, False)
    End Function

    Public Function GetConnectionDesignPropertiesForPhysicalConnectionChanged(ByVal UnitType As Integer, ByVal LineType As String) As Properties
        Return LineTypeProperties(LineType, True)
    End Function
End Class
