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

    ''' <summary>Adds a port size from the port's model data (PortType, PortSize, Description, RatedPressure, PressureLineMaxFlow, ReturnLineMaxFlow).</summary>
    Public Function SavePortDataToLibrary(ByVal PortData As Properties, ByVal UnitType As Integer) As Boolean
        Return oConn.Exec("INSERT INTO PortSize(PortType, PortSize, Description, RatedPressure, PressureLineMaxFlow, ReturnLineMaxFlow) VALUES(@p0,@p1,@p2,@p3,@p4,@p5)", ValueOf(PortData, "PortType"), ValueOf(PortData, "PortSize"),
                          ValueOf(PortData, "Description"), Val(ValueOf(PortData, "RatedPressure")), Val(ValueOf(PortData, "PressureLineMaxFlow")), Val(ValueOf(PortData, "ReturnLineMaxFlow"))) = 1
    End Function

    Public Function UpdatePortData(ByVal PortData As Properties, ByVal UnitType As Integer) As Boolean
        Return oConn.Exec("UPDATE PortSize SET PortType=@p0, Description=@p2, RatedPressure=@p3, PressureLineMaxFlow=@p4, ReturnLineMaxFlow=@p5 WHERE PortSize=@p1", ValueOf(PortData, "PortType"), ValueOf(PortData, "PortSize"),
                          ValueOf(PortData, "Description"), Val(ValueOf(PortData, "RatedPressure")), Val(ValueOf(PortData, "PressureLineMaxFlow")), Val(ValueOf(PortData, "ReturnLineMaxFlow"))) > 0
    End Function
End Class
