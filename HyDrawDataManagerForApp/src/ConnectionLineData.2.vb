Imports HyDrawSystem
Partial Public Class ConnectionLineData
    ''' <summary>The properties linked to the connection type (of the application when given; LineTypeID 0 = any physical line).</summary>
    Private Function TypeProperties(ByVal InternalName As String, ByVal Design As Boolean, Optional ByVal ApplicationType As String = "") As Properties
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
