Imports HyDrawSystem
Partial Public Class ExternalPortData
    Public Function GetPortProperties(ByVal UnitType As Integer) As Properties
        Return ScopeProperties(False)
    End Function

    Public Function GetPortPropertiesInsertSymbol(ByVal UnitType As Integer) As Properties
        Return ScopeProperties(False)
    End Function

    Public Function GetPortDesignProperties(ByVal UnitType As Integer) As Properties
        Return ScopeProperties(True)
    End Function

    Public Function GetPortDesignPropertiesInsertSymbol(ByVal UnitType As Integer) As Properties
        Return ScopeProperties(True)
    End Function

    Private Shared Function ValueOf(ByVal PortData As Properties, ByVal InternalName As String) As Object
        Dim oSpec As PropertySpec = PortData(InternalName)
        Return If(oSpec Is Nothing OrElse oSpec.Value Is Nothing, CObj(String.Empty), oSpec.Value)
    End Function

    ''' <summary>Adds a port size from the port data (PortType, PortSize, MaxPressure, MaxFlow, IsPressureLine).</summary>
    Public Function SavePortDataToLibrary(ByVal PortData As Properties, ByVal UnitType As Integer) As Boolean
        Return oConn.Exec("INSERT INTO PortSize(PortType, PortSize, MaxPressure, MaxFlow, IsPressureLine) VALUES(@p0,@p1,@p2,@p3,@p4)", ValueOf(PortData, "PortType"), ValueOf(PortData, "PortSize"),
                          Val(ValueOf(PortData, "MaxPressure")), Val(ValueOf(PortData, "MaxFlow")), If(CStr(ValueOf(PortData, "IsPressureLine")).ToUpperInvariant = "TRUE", 1, 0)) = 1
    End Function

    Public Function UpdatePortData(ByVal PortData As Properties, ByVal UnitType As Integer) As Boolean
        Return oConn.Exec("UPDATE PortSize SET PortType=@p0, MaxPressure=@p2, MaxFlow=@p3, IsPressureLine=@p4 WHERE PortSize=@p1", ValueOf(PortData, "PortType"), ValueOf(PortData, "PortSize"),
                          Val(ValueOf(PortData, "MaxPressure")), Val(ValueOf(PortData, "MaxFlow")), If(CStr(ValueOf(PortData, "IsPressureLine")).ToUpperInvariant = "TRUE", 1, 0)) > 0
    End Function
End Class
